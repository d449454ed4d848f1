' Common.Util.UtilFuncs (009) is a class, so its FirstCharUpper cannot be called as an extension
' of a String, as this part (and 038, 040, 044) call it. Kept Friend, so that an extension
' written in 009 later serves the other parts without a clash.
Friend Module StringExtensions

    ''' <summary>The string with its first character in upper case (Common.Util.UtilFuncs.FirstCharUpper).</summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Function FirstCharUpper(ByVal ofStr As String) As String
        Return Common.Util.UtilFuncs.FirstCharUpper(ofStr)
    End Function

End Module
