' Settings dialog that edits the auto-backup interval and the database-manager startup flag. The
' form is its own binding source, so the text box edits BackupIntervalInSeconds, which converts to
' and from the millisecond value kept in My.Settings. Key filtering, the Validating check and the
' Enter handler all guard that text box before the binding writes back. The checkbox writes
' straight to the application flag, and the restart button closes the dialog with Abort.
Imports System.Globalization

Public Partial Class frmEditSettings

#Region " PROPERTIES "

    Public Property BackupIntervalInSeconds As Integer
        Get
            ' Dividing gives a Double that CType rounds, so 2500 ms reads back as 2 seconds.
            Dim frequency As Integer = CType( My.Settings.AutoBackupFrequency / 1000, Integer )
            Return frequency
        End Get
        Set( value As Integer )
            ' Setting 60 stores 60000 ms.
            My.Settings.AutoBackupFrequency = value * 1000
        End Set
    End Property

#End Region

    Public Sub New()
        InitializeComponent()

        ' Designer bindings on this form read and write the form's own properties.
        FrmEditSettingsBindingSource.DataSource = Me
        cbNav2InputOnError.Enabled = False
        ckbChngFormErrorCk.Enabled = False
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The handler is detached while the initial state is loaded so the assignment doesn't
        ' write the same value back, then reattached.
        RemoveHandler ckbRunDBMgr.CheckedChanged, AddressOf Me.ckbRunDBMgr_CheckedChanged
        ckbRunDBMgr.Checked = My.MyApplication.RunDBManager
        AddHandler ckbRunDBMgr.CheckedChanged, AddressOf Me.ckbRunDBMgr_CheckedChanged
        AddHandler txtAutoBackupInterval.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtAutoBackupInterval.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        ' "N0" shows thousands separators, which is why the Validating parse allows them; the
        ' source updates only after validation succeeds.
        txtAutoBackupInterval.DataBindings.Add( New Binding( "Text", Me, "BackupIntervalInSeconds", True, DataSourceUpdateMode.OnValidation, Nothing, "N0" ) )
    End Sub

    Private Sub ckbRunDBMgr_CheckedChanged(sender As Object, e As System.EventArgs) Handles ckbRunDBMgr.CheckedChanged
        My.MyApplication.RunDBManager = ckbRunDBMgr.Checked
    End Sub

    Private Sub txtAutoBackupInterval_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtAutoBackupInterval.Validating
        Dim value As ULong = Nothing
        ' Only thousands separators are allowed, so a sign, a decimal point or empty text fails.
        If Not ULong.TryParse( txtAutoBackupInterval.Text, NumberStyles.AllowThousands, CultureInfo.CurrentCulture, value ) THEN
            MsgBox( "The Auto Backup Interval must be a positive integer.", MsgBoxStyle.OkOnly, "Invalid Input" )
            e.Cancel = True
        Else
            e.Cancel = False
        End If
    End Sub

    Private Sub txtAutoBackupInterval_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoBackupInterval.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            'keypress was a return key, validate the input from the User
            Dim ce As New System.ComponentModel.CancelEventArgs
            ' Enter runs the same check and commits without leaving the box, keeping the caret at
            ' the end.
            txtAutoBackupInterval_Validating( sender, ce )
            If( Not ce.Cancel ) Then
                txtAutoBackupInterval.DataBindings.Item( "Text" ).WriteValue()
                txtAutoBackupInterval.Select( txtAutoBackupInterval.Text.Length, 0 )
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub btnRestart_Click(sender As Object, e As EventArgs) Handles btnRestart.Click
        ' Abort lets the opener tell a restart request apart from OK or Cancel.
        Me.DialogResult = DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub txtAutoBackupInterval_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAutoBackupInterval.KeyDown
        If( Not IsUsableKeyCode( e.KeyCode ) ) Then
            ' Suppressing here also stops KeyPress, so the character never reaches the box.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Shared ReadOnly Property IsUsableKeyCode( kc As Keys ) As Boolean
        Get
            Return ( ( IsDigit( kc ) ) OrElse ( kc = Keys.Back Or kc = Keys.Delete Or kc = Keys.Enter Or kc = Keys.Escape Or kc = Keys.Left Or kc = Keys.Enter Or kc = Keys.Right Or kc = Keys.Tab ) )
        End Get
    End Property
    Private Shared ReadOnly Property IsDigit( kc As Keys ) As Boolean
        Get
            ' AndAlso binds tighter than OrElse, so keypad Decimal also counts as a digit.
            If( ( kc < Keys.D0 OrElse kc > Keys.D9 ) AndAlso ( kc < Keys.NumPad0 OrElse kc > Keys.NumPad9 AndAlso kc <> Keys.Decimal ) ) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

End Class
