''' <summary>
''' Declares a public class with no members, so it adds no state or behavior.
''' </summary>
Public Class frmCustomUnits

End Class
