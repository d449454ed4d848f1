''' <summary>
''' Lets the user edit a wind data generator configuration, starting from the default wind settings,
''' and then confirm or cancel. On load, the controls are bound to the DataConfig object, so edits
''' change that object directly. Each button only sets DialogResult, which the caller checks before
''' reading DataConfig.
''' </summary>
Public Class ucGenerateWindData
    Inherits C1.Win.C1Input.DropDownForm

    Private _DataConfig As DataGeneratorConfig = Nothing
    Public ReadOnly Property DataConfig() As DataGeneratorConfig
        Get
            Return Me._DataConfig
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)

        ' Because the binding source points at the same object that DataConfig returns, the caller
        ' sees the edits without any copy-back step.
        Me.DataGeneratorConfigBindingSource.DataSource = Me.DataConfig

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel

    End Sub

    Private Sub btnGenerate_Click(sender As Object, e As System.EventArgs) Handles btnGenerate.Click

        Me.DialogResult = DialogResult.OK

    End Sub

    Sub New() 

        ' Created before InitializeComponent, so DataConfig is never Nothing once the form exists.
        Me._DataConfig = DataGeneratorConfig.GetDefaultWindConfiguration

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
