''' <summary>
''' Form used to edit DRANONO-AC application settings
''' </summary>
''' <remarks></remarks>
Public Class frmEditSettings
End Class
