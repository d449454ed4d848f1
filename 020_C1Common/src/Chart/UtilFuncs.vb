' Static helpers for C1Chart controls that render the control into a bitmap and crop it for return
' or for the clipboard, and that print a region of the chart. The overloads without a rectangle
' pass the whole control, or its Bounds when printing, to the rectangle overloads.
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports System.Drawing.Printing

Namespace Chart

  Public NotInheritable Class UtilFuncs

#Region " Sub-New "

    ''' <summary>
    ''' The private constructor stops instances from being created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

    Public Shared Function CopyChartToImage( _
        chrt As C1Chart) As Image

      Return CopyChartToImage(chrt, New Rectangle(0, 0, chrt.Width, chrt.Height))

    End Function

    ''' <summary>
    ''' Draws the whole control into a full-size bitmap, then clones only the requested area, which
    ''' must lie inside the control's bounds. The full bitmap is disposed, and the caller owns the
    ''' cropped image.
    ''' </summary>
    Public Shared Function CopyChartToImage( _
        chrt As C1Chart, _
        area As Rectangle) As Image

      Dim full As New Bitmap(chrt.Width, chrt.Height)
      chrt.DrawToBitmap(full, New Rectangle(0, 0, chrt.Width, chrt.Height))
      Dim bmp As Bitmap = full.Clone(area, full.PixelFormat)
      full.Dispose()
      Return bmp

    End Function

    Public Shared Sub CopyChartToClipboard(chrt As C1Chart)
      CopyChartToClipboard(chrt, New Rectangle(0, 0, chrt.Width, chrt.Height))
    End Sub

    Public Shared Sub CopyChartToClipboard( _
        chrt As C1Chart, _
        area As Rectangle)

      ' The clipboard requires the calling thread to be STA. The image stays the clipboard's: Mono
      ' keeps it and renders it only when another program pastes, so it is not disposed here.
      Clipboard.SetImage(CopyChartToImage(chrt, area))

    End Sub

    Public Shared Sub PrintChart( _
        chrt As C1Chart, _
        Optional scale As PrintScaleEnum = PrintScaleEnum.SinglePage, _
        Optional pgSettings As PageSettings = Nothing, _
        Optional showPrintDlg As Boolean = True)

      PrintChart(chrt, chrt.Bounds, scale, pgSettings, showPrintDlg)

    End Sub

    ''' <summary>
    ''' PrintDialogUsage is set only for this call and restored afterwards. When no page settings
    ''' are given, a landscape page is used.
    ''' </summary>
    Public Shared Sub PrintChart( _
        chrt As C1Chart, _
        printArea As Rectangle, _
        Optional scale As PrintScaleEnum = PrintScaleEnum.SinglePage, _
        Optional pgSettings As PageSettings = Nothing, _
        Optional showPrintDlg As Boolean = True)

      Dim prevShowPrintDlg As Boolean = chrt.PrintDialogUsage
      chrt.PrintDialogUsage = showPrintDlg
      If pgSettings Is Nothing Then
        pgSettings = New PageSettings With {.Landscape = True}
      End If
      chrt.PrintChart(scale, printArea, pgSettings)
      chrt.PrintDialogUsage = prevShowPrintDlg

    End Sub

  End Class

End Namespace
