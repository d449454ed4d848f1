' Provides the fuel tank form of the capacitated spec generator control, hiding the failure-mode
' group after the base load.
Imports C1.Win.C1FlexGrid
Imports Common.Util
Imports Common.Databinding
Imports Common.Undoing

Partial Public Class ucFuelTankSpecGenerator
   Inherits ucCapacitatedSpecGenerator

   Protected Overrides Sub OnLoad(ByVal e As EventArgs)
      MyBase.OnLoad(e)
      gbFailModes.Visible = False
   End Sub

   Public Sub New()
      InitializeComponent()
   End Sub

End Class
