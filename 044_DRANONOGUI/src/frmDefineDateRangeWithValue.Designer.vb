<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDefineDateRangeWithValue
    Inherits DRANONO.GUI.TMOForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dtpRngStart = New System.Windows.Forms.DateTimePicker()
        Me.dtpRngEnd = New System.Windows.Forms.DateTimePicker()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.labRngStart = New System.Windows.Forms.Label()
        Me.labRngEnd = New System.Windows.Forms.Label()
        Me.labValue = New System.Windows.Forms.Label()
        Me.panMain = New System.Windows.Forms.Panel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 160)
        Me.panFormBtns.Size = New System.Drawing.Size(353, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 189)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 189)
        Me.tspBottom.Size = New System.Drawing.Size(353, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(353, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 189)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(353, 49)
        '
        'dtpRngStart
        '
        Me.dtpRngStart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpRngStart.CustomFormat = "M/d/yyyy h:mm:ss tt"
        Me.dtpRngStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRngStart.Location = New System.Drawing.Point(95, 5)
        Me.dtpRngStart.Name = "dtpRngStart"
        Me.dtpRngStart.Size = New System.Drawing.Size(230, 20)
        Me.dtpRngStart.TabIndex = 1
        '
        'dtpRngEnd
        '
        Me.dtpRngEnd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpRngEnd.CustomFormat = "M/d/yyyy h:mm:ss tt"
        Me.dtpRngEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRngEnd.Location = New System.Drawing.Point(95, 40)
        Me.dtpRngEnd.Name = "dtpRngEnd"
        Me.dtpRngEnd.Size = New System.Drawing.Size(230, 20)
        Me.dtpRngEnd.TabIndex = 2
        '
        'txtValue
        '
        Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue.Location = New System.Drawing.Point(95, 78)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(230, 20)
        Me.txtValue.TabIndex = 0
        '
        'labRngStart
        '
        Me.labRngStart.AutoSize = True
        Me.labRngStart.Location = New System.Drawing.Point(10, 9)
        Me.labRngStart.Name = "labRngStart"
        Me.labRngStart.Size = New System.Drawing.Size(64, 13)
        Me.labRngStart.TabIndex = 12
        Me.labRngStart.Text = "Range Start"
        '
        'labRngEnd
        '
        Me.labRngEnd.AutoSize = True
        Me.labRngEnd.Location = New System.Drawing.Point(10, 44)
        Me.labRngEnd.Name = "labRngEnd"
        Me.labRngEnd.Size = New System.Drawing.Size(61, 13)
        Me.labRngEnd.TabIndex = 13
        Me.labRngEnd.Text = "Range End"
        '
        'labValue
        '
        Me.labValue.AutoSize = True
        Me.labValue.Location = New System.Drawing.Point(10, 81)
        Me.labValue.Name = "labValue"
        Me.labValue.Size = New System.Drawing.Size(34, 13)
        Me.labValue.TabIndex = 14
        Me.labValue.Text = "Value"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.dtpRngEnd)
        Me.panMain.Controls.Add(Me.labValue)
        Me.panMain.Controls.Add(Me.dtpRngStart)
        Me.panMain.Controls.Add(Me.labRngEnd)
        Me.panMain.Controls.Add(Me.txtValue)
        Me.panMain.Controls.Add(Me.labRngStart)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(353, 111)
        Me.panMain.TabIndex = 15
        '
        'frmDefineDateRangeWithValue
        '
        Me.AcceptButton = Me.btnFinish
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(353, 211)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmDefineDateRangeWithValue"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Enter Date Range Information"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents dtpRngStart As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents dtpRngEnd As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Protected Friend WithEvents labRngStart As System.Windows.Forms.Label
    Protected Friend WithEvents labRngEnd As System.Windows.Forms.Label
    Protected Friend WithEvents labValue As System.Windows.Forms.Label
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
End Class
