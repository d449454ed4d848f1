Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization

Partial Public NotInheritable Class UtilFuncs

  ''' <summary>
  ''' Puts the given items on the clipboard as one <see cref="Archive"/> in the given format, each
  ''' item in a node of its own; the counterpart of <see cref="PasteItemsFromClipboard"/>.
  ''' </summary>
  ''' <param name="ver">The application version the items are written for; the running version when Nothing.</param>
  Public Shared Function CopyItemsToClipboard(Of T As IEntity)(ByVal items As IEnumerable(Of T), Optional ByVal format As String = "Archive",
                                                               Optional ByVal ver As Version = Nothing, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If ver Is Nothing Then ver = My.Application.Info.Version
    Dim arch As New Archive(ver)
    For Each item As T In items
      item.Serialize("INPUT", arch.AddEmptyNode(item.GetType()), ver, errLog)
    Next
    My.Computer.Clipboard.SetData(format, arch)
    Return errLog
  End Function

  ''' <summary>
  ''' The colour of <paramref name="value"/> on a rainbow scale from <paramref name="min"/> to
  ''' <paramref name="max"/>: blue at the minimum through green and yellow to red at the maximum, or
  ''' the other way round when <paramref name="reverse"/> is True. Values outside the range take the
  ''' colour of the nearer end; an empty range (min = max) gives the colour of the minimum.
  ''' </summary>
  ''' <param name="alpha">The opacity of the colour (0 to 255).</param>
  Public Shared Function ComputeRainbowColor(ByVal value As Double, ByVal min As Double, ByVal max As Double,
                                             ByVal alpha As Integer, Optional ByVal reverse As Boolean = False) As Color
    Dim frac As Double = If(max > min, (value - min) / (max - min), 0.0)
    frac = Math.Max(0.0, Math.Min(1.0, frac))
    If reverse Then frac = 1.0 - frac
    ' Hue runs from 240 degrees (blue) down to 0 (red), at full saturation and brightness.
    Dim hue As Double = (1.0 - frac) * 240.0
    Dim sector As Integer = CInt(Math.Floor(hue / 60.0)) Mod 6
    Dim f As Double = hue / 60.0 - Math.Floor(hue / 60.0)
    Dim up As Integer = CInt(Math.Round(255 * f)), down As Integer = CInt(Math.Round(255 * (1 - f)))
    Select Case sector
      Case 0 : Return Color.FromArgb(alpha, 255, up, 0)
      Case 1 : Return Color.FromArgb(alpha, down, 255, 0)
      Case 2 : Return Color.FromArgb(alpha, 0, 255, up)
      Case 3 : Return Color.FromArgb(alpha, 0, down, 255)
      Case Else : Return Color.FromArgb(alpha, up, 0, 255)
    End Select
  End Function

End Class
