Imports Common.Exceptions

''' <summary>
''' Shared base for the list insert, remove and value-change operations, holding the list, the item
''' and the position they act on. A null list is rejected at construction, while the item and the
''' index are stored unchecked.
''' </summary>
Public MustInherit Class UndoableListItemOperation(Of T)
  Inherits BasicUndoableImpl

#Region " Properties "

  Public ReadOnly Property List As IList(Of T)

  Public ReadOnly Property Item As T

  Public ReadOnly Property Index As Integer

#End Region

#Region " Constructors "

  Sub New(list As IList(Of T), item As T, index As Integer, _
    Optional desc As String = "")

    MyBase.New(desc)
    _List = list
    If List Is Nothing Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoableListItemOperation " & _
        "object with a null IList."
        )
    End If
    _Item = item
    _Index = index
  End Sub

#End Region

End Class
