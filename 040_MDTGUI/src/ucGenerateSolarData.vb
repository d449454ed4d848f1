''' <summary>
''' Exposes a default solar generator configuration, binds it for editing on load, and signals
''' Generate or Cancel through DialogResult so a caller can then read DataConfig.
''' </summary>
Public Class ucGenerateSolarData

    Public ReadOnly Property DataConfig As DataGeneratorConfig = DataGeneratorConfig.GetDefaultSolarConfiguration()

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Bound controls edit this same DataConfig instance, so no copy-back step is needed.
        Me.DataGeneratorConfigBindingSource.DataSource = Me.DataConfig
    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
