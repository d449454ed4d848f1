Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' Implements a serializable ObservableDictionary with Undo support
''' </summary>
<Serializable()>
Public Class ObservableDictionaryWithUndo(Of KeyT, T)
  Inherits ObservableDictionary(Of KeyT, T)
  Implements IDictionaryWithUndo(Of KeyT, T)

  Private _lastUndos As IUndoPack = Nothing

#Region "Inherited from IUndoRedo"

  Public Property LastUndoPack As IUndoPack Implements IUndoRedo.LastUndoPack
    Get
      Return _lastUndos
    End Get
    Set(ByVal value As IUndoPack)
      _lastUndos = value
    End Set
  End Property

#End Region

#Region "Inherited from IDictionaryWithUndo"

  Public Overloads Function Remove(ByVal key As KeyT, ByVal undos As IUndoPack) As Boolean Implements IDictionaryWithUndo(Of KeyT, T).Remove
    ' The pack is visible through LastUndoPack only while the inner Remove runs, then it is set
    ' back to Nothing.
    _lastUndos = undos
    Dim retval = Remove(key)
    _lastUndos = Nothing
    Return retval
  End Function

  Public Overloads Sub Add(ByVal key As KeyT, ByVal item As T, ByVal undos As IUndoPack) Implements IDictionaryWithUndo(Of KeyT, T).Add
    _lastUndos = undos
    Try
      Add(key, item)
    Finally
      _lastUndos = Nothing
    End Try
  End Sub

  Public Overloads Sub Clear(ByVal undos As IUndoPack) Implements IDictionaryWithUndo(Of KeyT, T).Clear
    ' Removes one entry at a time through the pack-taking Remove, so each removal runs with the
    ' pack set. An empty dictionary skips the loop and leaves the pack unused. The keys are taken
    ' up front, so a canceled removal leaves its entry and does not stop the loop.
    For Each key As KeyT In Keys.ToList()
      Remove(key, undos)
    Next
  End Sub

  Public Overloads WriteOnly Property Item(ByVal key As KeyT, ByVal undos As IUndoPack) As T Implements IDictionaryWithUndo(Of KeyT, T).Item
    Set(ByVal value As T)
      _lastUndos = undos
      ' This resolves to the single-key indexer, not this overload, so the assignment runs while
      ' the pack is set.
      Me(key) = value
      _lastUndos = Nothing
    End Set
  End Property


#End Region

#Region "Constructors"

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal copy As System.Collections.Generic.IDictionary(Of KeyT, T))
    MyBase.New(copy)
  End Sub

  Public Sub New(ByVal copy As Common.Collections.IReadOnlyDictionary(Of KeyT, T))
    ' Delegates to the two-argument overload with Nothing as the comparer.
    Me.New(copy, Nothing)
  End Sub

  Public Sub New(ByVal comparer As IEqualityComparer(Of KeyT))
    MyBase.New(comparer)
  End Sub

  Public Sub New(ByVal initCap As Integer)
    MyBase.New(initCap)
  End Sub

  Public Sub New(ByVal copy As System.Collections.Generic.IDictionary(Of KeyT, T), ByVal comparer As IEqualityComparer(Of KeyT))
    MyBase.New(copy, comparer)
  End Sub


  Public Sub New(ByVal copy As Common.Collections.IReadOnlyDictionary(Of KeyT, T), ByVal comparer As IEqualityComparer(Of KeyT))
    MyBase.New(copy, comparer)
  End Sub

  Public Sub New(ByVal initCap As Integer, ByVal comparer As IEqualityComparer(Of KeyT))
    MyBase.New(initCap, comparer)
  End Sub

#End Region

End Class
