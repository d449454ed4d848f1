Imports C1.Win.C1Command

Namespace NavBar

''' <summary>
''' The navigation bar of the program's main navigation forms: a C1NavBar whose panels (input,
''' progress, results) are chosen by its stack of buttons. The forms set it up through the
''' members of C1NavBar.
''' </summary>
Public Class ExtendedNavBar
  Inherits C1NavBar
End Class

End Namespace
