Imports C1.Win.C1FlexGrid
Imports Common.Exceptions

Namespace FlexGrid

''' <summary>
''' Manages the hosting by a C1FlexGrid of an arbitrary Control instance in
''' one of its cells.  The hosted control is resized to fill the client area
''' of the cell whenever the grid resizes, and it is shown or hidden based on
''' whether the cell is at least partially visible in the grid's client area.
''' This manager implements no means by which the hosted control is invoked or
''' brought into focus.  That must be implemented by the creator of the hosted
''' control, and/or that of its owner, if a pop-up or child window isn't used.
''' </summary>
Public Class HostedControlManager(Of ContT As Control)

#Region "Instance Data"

  ''' <summary>
  ''' The grid being managed.
  ''' </summary>
  Protected WithEvents myGrid As C1FlexGrid

  ''' <summary>
  ''' Designates the control being hosted.
  ''' </summary>
  Private _HostedControl As ContT

  ''' <summary>
  ''' Specifies the row index of the cell that is hosting _HostedControl.
  ''' </summary>
  Private _r As Integer

  ''' <summary>
  ''' Specifies the column index of the cell that is hosting _HostedControl.
  ''' </summary>
  Private _c As Integer

  ''' <summary>
  ''' Specifies the number of rows that the hosted cell intrudes upon.
  ''' </summary>
  Private _rowSpan As Integer

  ''' <summary>
  ''' Specifies the number of columns that the hosted cell intrudes upon.
  ''' </summary>
  Private _colSpan As Integer

  ''' <summary>
  ''' True iff the row containing the hosted cell is being resized.
  ''' </summary>
  Private _autoResizing As Boolean = False

  ''' <summary>
  ''' Specifies the height of the grid row that hosts the designated control.
  ''' </summary>
  Private _prefHeight As Integer

#End Region

#Region "Exposed Properties"

  ''' <summary>
  ''' The hosted control designated at construction time.
  ''' </summary>
  Public ReadOnly Property HostedControl As ContT
    Get
      Return _HostedControl
    End Get
  End Property

  ''' <summary>
  ''' The grid whose hosted dropdown is being managed.
  ''' </summary>
  Public ReadOnly Property Grid As C1FlexGrid
    Get
      Return myGrid
    End Get
  End Property

  ''' <summary>
  ''' The row index of the cell holding the designated control.
  ''' If this is less than 0 then no update operation will be performed.
  ''' </summary>
  Public Property RowIndex As Integer
    Get
      Return _r
    End Get
    Set(value As Integer)
      _r = value
      ' Invalidate causes a Paint, and the Paint handler calls UpdatePosition. No range check is
      ' made here, and a negative value stops updates.
      myGrid.Invalidate()     ' < -This will trigger an update operation.
    End Set
  End Property

  ''' <summary>
  ''' The number of rows that fall under the control's cell.
  ''' </summary>
  Public Property RowSpan As Integer
    Get
      Return _rowSpan
    End Get
    Set(value As Integer)
      ' A span must cover at least its own cell.
      If value < 1 Then
        Throw New ArgumentException("The row span of a hosted control cannot be less than 1.")
      ElseIf _r + value - 1 >= myGrid.Rows.Count Then
        Throw New ArgumentException("The row span of a hosted control cannot be such that " _
           + "the last effected row is greater than the total number of rows.")
      Else
        _rowSpan = value
        myGrid.Invalidate()     ' < -This will trigger an update operation.
      End If
    End Set
  End Property

  ''' <summary>
  ''' Indicates the preferred row height of the row containing the hosted control.
  ''' If this is -1, then no height constraints are applied.
  ''' If it is 0, then the host row is height is set to 0.
  ''' </summary>
  Public Property PreferredRowHeight As Integer
    Get
      Return _prefHeight
    End Get
    Set(value As Integer)
      ' This setter does not invalidate the grid. The value takes effect the next time the host
      ' row is autosized.
      _prefHeight = value
    End Set
  End Property

  ''' <summary>
  ''' The column index of the cell holding the designated control.
  ''' </summary>
  Public Property ColumnIndex As Integer
    Get
      Return _c
    End Get
    Set(value As Integer)
      _c = value
      myGrid.Invalidate()     ' < -This will trigger an update operation.
    End Set
  End Property

  ''' <summary>
  ''' The number of columns that fall under the control's cell.
  ''' </summary>
  Public Property ColumnSpan As Integer
    Get
      Return _colSpan
    End Get
    Set(value As Integer)
      If value < 1 Then
        Throw New ArgumentException("The column span of a hosted control cannot be less than 1.")
      ElseIf _c + value - 1 >= myGrid.Cols.Count Then
        Throw New ArgumentException("The column span of a hosted control cannot be such that " _
           + "the last effected column is greater than the total number of columns.")
      Else
        _colSpan = value
        myGrid.Invalidate()     ' < -This will trigger an update operation.
      End If
    End Set
  End Property

  ''' <summary>
  ''' Removes the hosted control from its parent grid, hides it,
  ''' and nullifies Grid.  Thereafter, this HostedControlManager
  ''' is disabled.
  ''' </summary>
  Public Sub Detach()
    ' Setting the WithEvents field to Nothing unhooks the grid handlers, so Paint no longer moves
    ' the control. After this, the index and span setters must not be called because they use the
    ' grid.
    myGrid.Controls.Remove(HostedControl)
    myGrid = Nothing
    HostedControl.Visible = False
  End Sub

#End Region

#Region "Private Properties"

  ''' <summary>
  ''' The index of the last row that the hosted dropdown cell intrudes upon.
  ''' </summary>
  Protected ReadOnly Property EndRow As Integer
    Get
      ' For example, _r = 3 with _rowSpan = 2 gives EndRow = 4.
      Return _r + _rowSpan - 1
    End Get
  End Property

  ''' <summary>
  ''' The index of the last column that the hosted dropdown cell intrudes upon.
  ''' </summary>
  Protected ReadOnly Property EndColumn As Integer
    Get
      Return _c + _colSpan - 1
    End Get
  End Property

#End Region

#Region "Private functions"

#Region "Helper functions"

  ''' <summary>
  ''' Resizes the hosted control if and only if its host cell intersects the grid's
  ''' visible client area.  If it does not intersect the client area, then it is
  ''' hidden.
  ''' </summary>
  ''' <returns>True iff _r >= 0.</returns>
  Protected Function UpdatePosition() As Boolean
    ' iF _r is negative, then don't perform this task.
    If _r < 0 OrElse _c < 0 Then
      ' The control's visibility is left as it was when either index is negative.
      Return False
    End If

    ' Get the required dimensions.
    Dim hostCell As Rectangle = myGrid.GetCellRect(_r, _c)
    If _rowSpan > 1 OrElse _colSpan > 1 Then
      Dim hostBorder As Rectangle = myGrid.GetCellRect(EndRow, EndColumn)
      ' The rectangle runs from the first cell's top-left corner to the last cell's bottom-right.
      ' For example, a first cell at X 10, Y 20 and a last cell with Right 160 and Bottom 56 give
      ' 150x36.
      hostCell = New Rectangle(hostCell.X, hostCell.Y,
                               hostBorder.Right - hostCell.Left,
                               hostBorder.Bottom - hostCell.Top)
    End If

    ' If the cell intersects the client area of the grid, then resize
    ' and show the hosted control.  Otherwise, hide it.
    If _
      hostCell.Width <= 0 OrElse hostCell.Height <= 0 OrElse _
      Not hostCell.IntersectsWith(myGrid.ClientRectangle) _
      Then
      ' Hide HostedControl:
      HostedControl.Visible = False
    Else
      ' Position and show HostedControl:
      HostedControl.Bounds = hostCell
      ' The bounds cover the whole cell even when only part of it is in the client area. The grid
      ' clips the rest.
      HostedControl.Visible = True
    End If
    ' True only means the indexes were non-negative; the control may still be hidden.
    Return True
  End Function

#End Region

#Region "Event handlers"

  ''' <summary>
  ''' Tests whether the non-null row to be resized is equal to _r and whether
  ''' _prefHeight != -1 and if they do equal each other then _autoSizing is
  ''' set to true.
  ''' </summary>
  ''' <param name="sender">The grid to which this handler was attached.</param>
  ''' <param name="e">Event arguments describing the row that is about to resize.</param>
  Private Sub myGrid_BeforeAutosizeRow(sender As Object, e As RowColEventArgs) Handles myGrid.BeforeAutosizeRow
    ' This records whether an autosize of the host row will go ahead, taking account of a cancel
    ' set by an earlier handler. It does so only when a preferred height is set.
    If e.Row = _r AndAlso _prefHeight <> -1 Then
      _autoResizing = Not e.Cancel
    End If
  End Sub

  ''' <summary>
  ''' If _autoSizing is true then the row whose autosizing was canceled is set to its
  ''' preferred height and _autosizing is set to false.
  ''' </summary>
  ''' <param name="sender">The grid to which this handler was attached.</param>
  ''' <param name="e">Event arguments describing the row that has just resized.</param>
  Private Sub myGrid_AfterResizeRow(sender As Object, e As RowColEventArgs) Handles myGrid.AfterResizeRow
    ' The flag is cleared after one use, so a later manual resize of the row is not adjusted.
    If _autoResizing Then
      With myGrid.Rows(e.Row)
        ' The preferred height acts as a minimum. With 40 preferred, an autosized height of 25
        ' becomes 40, while 60 stays 60.
        .Height = Math.Max(_prefHeight, .Height)
      End With
      _autoResizing = False
    End If
  End Sub

  ''' <summary>
  ''' Updates the position of the child control with respect to the
  ''' client area of the grid, based on the layout of the grid, and
  ''' shows or hides the child control as it moves in or out of the
  ''' client area of the grid.
  ''' </summary>
  ''' <param name="sender">The grid to which this handler was attached.</param>
  ''' <param name="args">The arguments associated with the Paint event.</param>
  Private Sub myGrid_Paint(sender As Object, args As PaintEventArgs) Handles myGrid.Paint
    ' Paint runs on scrolls, resizes and invalidations, so the control follows the cell.
    UpdatePosition()
  End Sub

#End Region

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Constructs a new HostedControlManager for the specified combo cell
  ''' and adds the hosted control to the grid as a control.
  ''' </summary>
  ''' <param name="flexGrid">Grid to which cont will be added.</param>
  ''' <param name="cont">Hosted control.</param>
  ''' <param name="rIndex">
  ''' Designates the row index of the cell that will host the hosted control.
  ''' </param>
  ''' <param name="cIndex">
  ''' Designates the column index of the cell that will host the hosted control.
  ''' </param>
  ''' <param name="rSpan">Number of rows below rIndex that the hosted cell effects.</param>
  ''' <param name="cSpan">Number of columns right of cIndex that the hosted cell effects.</param>
  ''' <param name="prefRowHeight">
  ''' The preferred row height of the host cell's row.  -1 will allow the
  ''' row's preferred height to be unconstrained.
  ''' </param>
  ''' <exception cref=" ApplicationError">
  ''' Thrown if the provided grid or cont is null.
  ''' </exception>
  Public Sub New(flexGrid As C1FlexGrid, cont As ContT,
                 rIndex As Integer, cIndex As Integer,
                 Optional rSpan As Integer = 1, Optional cSpan As Integer = 1,
                 Optional prefRowHeight As Integer = -1)
    ' Assigning the WithEvents field hooks the grid handlers at once, so it is done after the
    ' argument checks.
    _HostedControl = cont

    ' Check arguments
    If flexGrid Is Nothing Then
      Throw New ApplicationError("A null flex grid was received by a HostedControlManager constructor.")
    ElseIf HostedControl Is Nothing Then
      Throw New ApplicationError("A null control was received by a HostedControlManager constructor.")
    Else
      Me.myGrid = flexGrid
      ' Initialize indexing information
      _r = rIndex : _c = cIndex
      ' The index fields and the grid must be set before this, because the span setters use them.
      ' Going through the setters applies the span checks and invalidates the grid.
      Try
        RowSpan = rSpan
        ColumnSpan = cSpan
      Catch
        myGrid = Nothing
        Throw
      End Try
      ' The preferred height is stored without any validation.
      _prefHeight = prefRowHeight

      ' Add the hosted control to the grid.
      myGrid.Controls.Add(HostedControl)
    End If
  End Sub

#End Region

End Class
End Namespace
