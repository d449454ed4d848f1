Imports Common.Collections
Imports Common.Databinding

''' <summary>
''' The constructors the other pieces chain to (New(mg) calls New(mg, name), New(copy) calls
''' New(copy, forMG, copyUID)), written from those callers and from the collections the class holds.
''' </summary>
Partial Public Class MicrogridDesignOption

  ''' <summary>
  ''' An empty design option of microgrid <paramref name="mg"/> named <paramref name="name"/>. It is
  ''' not added to the microgrid's design options; callers do that.
  ''' </summary>
  Public Sub New(ByVal mg As Microgrid, ByVal name As String)
    MyBase.New(mg, name)
    CreateCollections()
  End Sub

  ''' <summary>
  ''' Copies <paramref name="copy"/> into <paramref name="forMG"/>: every asset is cloned for that
  ''' microgrid (bus options clone their bus too), and the taboo realizations and colour are kept.
  ''' </summary>
  Public Sub New(ByVal copy As MicrogridDesignOption, ByVal forMG As Microgrid, Optional copyUID As Boolean = False)
    MyBase.New(copy, forMG, copyUID)
    CreateCollections()
    _color = copy._color
    Me.DuplicateAll(Of Node)(copy.myNodes, myNodes, copyUID)
    Me.DuplicateAll(Of Line)(copy.myLines, myLines, copyUID)
    Me.DuplicateAll(Of Switch)(copy.mySwitches, mySwitches, copyUID)
    Me.DuplicateAll(Of Transformer)(copy.myTransformers, myTransformers, copyUID)
    Me.DuplicateAll(Of DieselTank)(copy.myDieselTanks, myDieselTanks, copyUID)
    Me.DuplicateAll(Of PropaneTank)(copy.myPropaneTanks, myPropaneTanks, copyUID)
    Me.DuplicateAll(Of ThermalLoad)(copy.myThermalLoads, myThermalLoads, copyUID)
    Me.DuplicateAll(Of MicrogridDesignOptionNodeInsertion)(copy.myInsertions, myInsertions, copyUID)
    For Each bo As BusDesignOption In copy.myBusOpts
      Dim cl As New BusDesignOption(bo, forMG, copyUID)
      myBusOpts.Add(cl)
      IDMapManager.AbsorbFrom(cl)
      If Not copyUID Then IDMapManager(bo) = cl.GUID
    Next
    For Each tag As String In copy.myTabooReals
      myTabooReals.Add(tag)
    Next
  End Sub

  ''' <summary>Creates the empty asset collections and ties them to this option.</summary>
  Private Sub CreateCollections()
    myNodes = New UIDObservableKeyedBindingListWithUndo(Of Node)(8, SortType.Default)
    myBusOpts = New BusOptionMap()
    myLines = New UIDObservableKeyedBindingListWithUndo(Of Line)(8, SortType.Default)
    mySwitches = New UIDObservableKeyedBindingListWithUndo(Of Switch)(8, SortType.Default)
    myTransformers = New UIDObservableKeyedBindingListWithUndo(Of Transformer)(8, SortType.Default)
    myDieselTanks = New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8, SortType.Default)
    myPropaneTanks = New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, SortType.Default)
    myThermalLoads = New UIDObservableKeyedBindingListWithUndo(Of ThermalLoad)(8, SortType.Default)
    myInsertions = New UIDObservableKeyedBindingListWithUndo(Of MicrogridDesignOptionNodeInsertion)(8, SortType.Default)
    myTabooReals = New TabooList()
    TieAllCollections()
  End Sub

End Class
