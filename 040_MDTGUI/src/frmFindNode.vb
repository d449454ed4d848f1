' Relays the find, before-text-changed and text-changed events of the embedded ucNodeFinder
' control, re-raising each with this form as sender and the same FindNodeEventArgs. It also
' exposes the real-time scroll checkbox state.
Imports C1.Win.C1FlexGrid
Imports Common

Public Class frmFindNode

#Region " Events "

  Public Event OnFindNode(sender As frmFindNode, nodeName As FindNodeEventArgs)

  Public Event OnTextChanged(sender As frmFindNode, nodeName As FindNodeEventArgs)

  Public Event OnBeforeTextChanged(sender As frmFindNode, nodeName As FindNodeEventArgs)

  ''' <summary>
  ''' Reads the checkbox on every access, so handlers see its current state.
  ''' </summary>
  Public ReadOnly Property RealTimeScroll As Boolean
    Get
      Return ckbRTScroll.Checked
    End Get
  End Property

#End Region

#Region " Procedures "

  ''' <summary>
  ''' Listeners subscribe to this form and need no reference to the inner control.
  ''' </summary>
  Private Sub ucNodeFinder_OnFindNode(sender As ucFindNode, findInfo As FindNodeEventArgs) Handles ucNodeFinder.OnFindNode
    RaiseEvent OnFindNode(Me, findInfo)
  End Sub

  Private Sub ucNodeFinder_OnBeforeTextChanged(sender As ucFindNode, findInfo As FindNodeEventArgs) Handles ucNodeFinder.OnBeforeTextChanged
    RaiseEvent OnBeforeTextChanged(Me, findInfo)
  End Sub

  Private Sub ucNodeFinder_OnTextChanged(sender As ucFindNode, findInfo As FindNodeEventArgs) Handles ucNodeFinder.OnTextChanged
    RaiseEvent OnTextChanged(Me, findInfo)
  End Sub

#End Region

End Class
