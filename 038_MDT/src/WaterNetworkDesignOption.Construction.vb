Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities

''' <summary>
''' The constructors the other pieces chain to (New(wn) calls New(wn, name), New(copy) calls
''' New(copy, forWN, copyUID), WaterNetwork's factory calls New(wn, name)), written from those
''' callers and from the collections the class holds.
''' </summary>
Partial Public Class WaterNetworkDesignOption

  ''' <summary>
  ''' An empty design option of water network <paramref name="wn"/> named <paramref name="name"/>.
  ''' It is not added to the network's design options; callers do that.
  ''' </summary>
  Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
    MyBase.New(wn, name)
    CreateCollections()
  End Sub

  ''' <summary>
  ''' Copies <paramref name="copy"/> into <paramref name="forWN"/>: every asset is cloned for that
  ''' network, and the taboo realizations and colour are kept.
  ''' </summary>
  Public Sub New(ByVal copy As WaterNetworkDesignOption, ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forWN, copyUID)
    CreateCollections()
    _color = copy._color
    DuplicateAll(Of WaterJunction)(copy.myJunctions, myJunctions, copyUID)
    DuplicateAll(Of WaterReservoir)(copy.myReservoirs, myReservoirs, copyUID)
    DuplicateAll(Of WaterStorageTank)(copy.myTanks, myTanks, copyUID)
    DuplicateAll(Of WaterPipe)(copy.myPipes, myPipes, copyUID)
    DuplicateAll(Of WaterPump)(copy.myPumps, myPumps, copyUID)
    DuplicateAll(Of WaterValve)(copy.myValves, myValves, copyUID)
    For Each tag As String In copy.myTabooReals
      myTabooReals.Add(tag)
    Next
  End Sub

  ''' <summary>Creates the empty asset collections and ties them to this option.</summary>
  Private Sub CreateCollections()
    myPipes = New UIDObservableKeyedBindingListWithUndo(Of WaterPipe)(8, SortType.Default)
    myPumps = New UIDObservableKeyedBindingListWithUndo(Of WaterPump)(8, SortType.Default)
    myTanks = New UIDObservableKeyedBindingListWithUndo(Of WaterStorageTank)(8, SortType.Default)
    myValves = New UIDObservableKeyedBindingListWithUndo(Of WaterValve)(8, SortType.Default)
    myReservoirs = New UIDObservableKeyedBindingListWithUndo(Of WaterReservoir)(8, SortType.Default)
    myJunctions = New UIDObservableKeyedBindingListWithUndo(Of WaterJunction)(8, SortType.Default)
    myTabooReals = New TabooList()
    TieAllCollections()
  End Sub

  ''' <summary>
  ''' Clones each entity for this option's network. When fresh GUIDs are issued, the original is
  ''' mapped to its clone's GUID so references can be redirected.
  ''' </summary>
  Private Sub DuplicateAll(Of ET As {Entity, IWaterEntity})(ByVal from As IEnumerable(Of ET),
                                                            ByVal into As IKeyedCollection(Of Guid, ET),
                                                            ByVal copyUID As Boolean)
    For Each f As ET In from
      Dim cl As ET = DirectCast(CType(f, IWaterEntity).Clone(Me.WaterNetwork, copyUID), ET)
      into.Add(cl)
      IDMapManager.AbsorbFrom(cl)
      If Not copyUID Then IDMapManager(f) = cl.GUID
    Next
  End Sub

End Class
