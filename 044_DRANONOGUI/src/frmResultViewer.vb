Public Class frmResultViewer

  Public Sub AddFormView(ByVal f As Form)
    ' A form must stop being top-level before it can be added to the panel as a child control.
    f.TopLevel = False
    f.FormBorderStyle = Windows.Forms.FormBorderStyle.None
    f.MaximizeBox = False
    f.ControlBox = False
    f.MinimizeBox = False
    f.Dock = Windows.Forms.DockStyle.Fill

    Dim tlpcp As TableLayoutPanelCellPosition = FindPanel()
    tlpMain.Controls.Add(f, tlpcp.Column, tlpcp.Row)

    ' A hosted form stays hidden until it is shown.
    f.Show()

  End Sub

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)
  End Sub

  Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)
  End Sub

  Private Function FindPanel() As TableLayoutPanelCellPosition

    ' Find an empty cell. If all cells are filled, then determine whether increasing # of rows or # of columns
    ' would result in a proper ratio of width/height.
    For ck_col As Integer = 0 To tlpMain.ColumnCount - 1
      For ck_row As Integer = 0 To tlpMain.RowCount - 1
        If tlpMain.GetControlFromPosition(ck_col, ck_row) Is Nothing Then
          Return New TableLayoutPanelCellPosition(ck_col, ck_row)
        End If
      Next
    Next

    ' Portion each new HEV view so that the ratio of its width to height is closer to the ratio of the overall panel dimensions
    Dim wid2hei As Double = Me.Width / Me.Height
    ' Example: a 1200x600 grid at 1x1 with a window ratio of 2.0 gives col = 1.0 and row = 4.0, so
    ' a column is added. Ties also add a column.
    Dim col As Double = (tlpMain.Width / (tlpMain.ColumnCount + 1)) / (tlpMain.Height / tlpMain.RowCount)
    Dim row As Double = (tlpMain.Width / tlpMain.ColumnCount) / (tlpMain.Height / (tlpMain.RowCount + 1))

    If Math.Abs(col - wid2hei) <= Math.Abs(row - wid2hei) Then
      tlpMain.ColumnCount += 1
    Else
      tlpMain.RowCount += 1
    End If

    ' Now that rows or columns have been increased, we are guaranteed to have at least one empty cell
    Return FindPanel()

  End Function

  Public Sub New()
    InitializeComponent()
  End Sub

End Class
