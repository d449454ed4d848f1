' Makes a GoDiagram port that refuses new links when it was built read-only or when its link count
' has reached MaxLinks. It also asks the owning MDTGoNode whether the two nodes may connect.
' Changes to MaxLinks are recorded through Changed under a custom subhint, so ChangeValue can
' apply them again on undo and redo. Link checks show their result log as a tooltip on the node's
' view, and painting can add a black outline.
Imports Common.Logging
Imports Northwoods.Go

''' <summary>
''' A <see cref="GoPort"/> implementation that adds a maximum number of links for nodes.
''' 
''' </summary>
Public Class MDTGoNodePort
  Inherits GoPort

  ''' <summary>
  ''' Subhint that marks MaxLinks changes in change records. ChangeValue matches on it.
  ''' </summary>
  Public Const ChangedMaxLinks As Integer = 2121

  Private _maxLinks As Integer = 999999
  Private ReadOnly _readOnly As Boolean
  Public Property DrawSelf As Boolean = False

  Public ReadOnly Property MultiPortNode As MDTGoNode
    Get
      Return TryCast(Parent, MDTGoNode)
    End Get
  End Property

  Public Property PortImage As GoImage
    Get
      Return TryCast(MyBase.PortObject, GoImage)
    End Get
    Set(value As GoImage)
      MyBase.PortObject = value
      Style = If(value Is Nothing, GoPortStyle.Ellipse, GoPortStyle.Object)
    End Set
  End Property

  Public Property MaxLinks As Integer
    Get
      Return _maxLinks
    End Get
    Set(value As Integer)
      ' Zero, negative or unchanged values are ignored, and no change record is made for them.
      If _maxLinks <> value AndAlso value > 0 Then
        Dim old As Integer = _maxLinks
        _maxLinks = value
        Changed(ChangedMaxLinks, old, Nothing, NullRect, value, Nothing, NullRect)
      End If
    End Set
  End Property

  Public Overrides Function CanLinkFrom() As Boolean
    ' With MaxLinks 2 and two links attached, 2 < 2 fails, so no further link can start here.
    Return MyBase.CanLinkFrom() AndAlso Not (_readOnly) AndAlso LinksCount < MaxLinks
  End Function

  Public Overrides Function CanLinkTo() As Boolean
    Return MyBase.CanLinkTo() AndAlso Not (_readOnly) AndAlso LinksCount < MaxLinks
  End Function

  Public Overrides Sub Paint(g As Graphics, view As GoView)
    MyBase.Paint(g, view)

    If (DrawSelf) Then
      Dim bounds As RectangleF = Me.Bounds
      ' CInt rounds the float bounds to whole pixels for DrawRectangle.
      Dim rectangle As New Rectangle(CInt(bounds.X), CInt(bounds.Y), CInt(bounds.Width), CInt(bounds.Height))
      g.DrawRectangle(Pens.Black, rectangle)
    End If

  End Sub


  Public Overrides Sub ChangeValue(e As GoChangedEventArgs, undo As Boolean)
    Select Case e.SubHint
      Case ChangedMaxLinks
        ' GetInt(undo) gives the old limit when undoing and the new one when redoing.
        MaxLinks = e.GetInt(undo)
        Return
    End Select
    MyBase.ChangeValue(e, undo)
  End Sub

  Public Overrides Function IsValidLink(toPort As IGoPort) As Boolean
    Dim fromNode As MDTGoNode = TryCast(Node, MDTGoNode)
    Dim toNode As MDTGoNode = TryCast(toPort.Node, MDTGoNode)

    ' A link is always rejected unless both ends belong to MDTGoNode instances.
    If (fromNode Is Nothing OrElse toNode Is Nothing) Then
      Return False
    Else
      Dim message As Common.Logging.Log = fromNode.CanBeConnectedTo(toNode)
      ' The log becomes the tooltip even when it holds no errors.
      CType(Node, MDTGoNode).MDTView.SetToolTip(message)
      Return Not message.HasErrors
    End If

  End Function

  Public Sub New(Optional [readOnly] As Boolean = False)
    ' The port is 3x3 with no brush, no fixed spots and no rescaling, and it cannot link to its
    ' own node.
    Style = GoPortStyle.Object
    Brush = Nothing
    Size = New SizeF(3, 3)
    FromSpot = GoObject.NoSpot
    ToSpot = GoObject.NoSpot
    AutoRescales = False
    IsValidSelfNode = False
    _readOnly = [readOnly]
  End Sub
End Class
