' Drop-down form that binds a default hydro generator configuration to its controls on load, then
' reports OK or Cancel so the caller can decide whether to use DataConfig.
Imports System.ComponentModel

Public Class ucGenerateHydroData
    Inherits C1.Win.C1Input.DropDownForm

    ''' <summary>
    ''' Created once per form instance from the default hydro settings; being read-only, every
    ''' caller gets this same object.
    ''' </summary>
    Public ReadOnly Property DataConfig As DataGeneratorConfig = DataGeneratorConfig.GetDefaultHydroConfiguration()

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DataGeneratorConfigBindingSource.DataSource = DataConfig
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
