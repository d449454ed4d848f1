<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDefineDateRangeWithResponseData
    Inherits DRANONO.GUI.TMOForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components Is Nothing = False Then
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
        Me.txtLimit = New System.Windows.Forms.TextBox()
        Me.labRngStart = New System.Windows.Forms.Label()
        Me.labRngEnd = New System.Windows.Forms.Label()
        Me.labValue = New System.Windows.Forms.Label()
        Me.txtObjective = New System.Windows.Forms.TextBox()
        Me.labObjective = New System.Windows.Forms.Label()
        Me.labLimStiffness = New System.Windows.Forms.Label()
        Me.labRelImp = New System.Windows.Forms.Label()
        Me.comboLimStiff = New System.Windows.Forms.ComboBox()
        Me.comboRelImp = New System.Windows.Forms.ComboBox()
        Me.labValAboveObj = New System.Windows.Forms.Label()
        Me.comboValAboveObj = New System.Windows.Forms.ComboBox()
        Me.panMain = New System.Windows.Forms.Panel()
        CType(Me.MMInputCheckFailedBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.panFormBtns.SuspendLayout
        Me.panMain.SuspendLayout
        Me.SuspendLayout
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 314)
        Me.panFormBtns.Size = New System.Drawing.Size(340, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 343)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 343)
        Me.tspBottom.Size = New System.Drawing.Size(340, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(340, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 343)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(340, 49)
        '
        'dtpRngStart
        '
        Me.dtpRngStart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.dtpRngStart.CustomFormat = "M/d/yyyy h:mm:ss tt"
        Me.dtpRngStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRngStart.Location = New System.Drawing.Point(137, 6)
        Me.dtpRngStart.Name = "dtpRngStart"
        Me.dtpRngStart.Size = New System.Drawing.Size(171, 20)
        Me.dtpRngStart.TabIndex = 4
        '
        'dtpRngEnd
        '
        Me.dtpRngEnd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.dtpRngEnd.CustomFormat = "M/d/yyyy h:mm:ss tt"
        Me.dtpRngEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRngEnd.Location = New System.Drawing.Point(137, 41)
        Me.dtpRngEnd.Name = "dtpRngEnd"
        Me.dtpRngEnd.Size = New System.Drawing.Size(171, 20)
        Me.dtpRngEnd.TabIndex = 5
        '
        'txtLimit
        '
        Me.txtLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtLimit.Location = New System.Drawing.Point(137, 79)
        Me.txtLimit.Name = "txtLimit"
        Me.txtLimit.Size = New System.Drawing.Size(171, 20)
        Me.txtLimit.TabIndex = 0
        '
        'labRngStart
        '
        Me.labRngStart.AutoSize = true
        Me.labRngStart.Location = New System.Drawing.Point(12, 10)
        Me.labRngStart.Name = "labRngStart"
        Me.labRngStart.Size = New System.Drawing.Size(64, 13)
        Me.labRngStart.TabIndex = 12
        Me.labRngStart.Text = "Range Start"
        '
        'labRngEnd
        '
        Me.labRngEnd.AutoSize = true
        Me.labRngEnd.Location = New System.Drawing.Point(12, 45)
        Me.labRngEnd.Name = "labRngEnd"
        Me.labRngEnd.Size = New System.Drawing.Size(61, 13)
        Me.labRngEnd.TabIndex = 13
        Me.labRngEnd.Text = "Range End"
        '
        'labValue
        '
        Me.labValue.AutoSize = true
        Me.labValue.Location = New System.Drawing.Point(12, 82)
        Me.labValue.Name = "labValue"
        Me.labValue.Size = New System.Drawing.Size(28, 13)
        Me.labValue.TabIndex = 14
        Me.labValue.Text = "Limit"
        '
        'txtObjective
        '
        Me.txtObjective.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtObjective.Location = New System.Drawing.Point(137, 155)
        Me.txtObjective.Name = "txtObjective"
        Me.txtObjective.Size = New System.Drawing.Size(171, 20)
        Me.txtObjective.TabIndex = 1
        '
        'labObjective
        '
        Me.labObjective.AutoSize = true
        Me.labObjective.Location = New System.Drawing.Point(12, 158)
        Me.labObjective.Name = "labObjective"
        Me.labObjective.Size = New System.Drawing.Size(52, 13)
        Me.labObjective.TabIndex = 14
        Me.labObjective.Text = "Objective"
        '
        'labLimStiffness
        '
        Me.labLimStiffness.AutoSize = true
        Me.labLimStiffness.Location = New System.Drawing.Point(12, 119)
        Me.labLimStiffness.Name = "labLimStiffness"
        Me.labLimStiffness.Size = New System.Drawing.Size(71, 13)
        Me.labLimStiffness.TabIndex = 14
        Me.labLimStiffness.Text = "Limit Stiffness"
        '
        'labRelImp
        '
        Me.labRelImp.AutoSize = true
        Me.labRelImp.Location = New System.Drawing.Point(12, 235)
        Me.labRelImp.Name = "labRelImp"
        Me.labRelImp.Size = New System.Drawing.Size(102, 13)
        Me.labRelImp.TabIndex = 14
        Me.labRelImp.Text = "Relative Importance"
        '
        'comboLimStiff
        '
        Me.comboLimStiff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comboLimStiff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLimStiff.FormattingEnabled = true
        Me.comboLimStiff.Location = New System.Drawing.Point(137, 116)
        Me.comboLimStiff.Name = "comboLimStiff"
        Me.comboLimStiff.Size = New System.Drawing.Size(171, 21)
        Me.comboLimStiff.TabIndex = 2
        '
        'comboRelImp
        '
        Me.comboRelImp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comboRelImp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboRelImp.FormatString = "N1"
        Me.comboRelImp.FormattingEnabled = true
        Me.comboRelImp.Location = New System.Drawing.Point(137, 232)
        Me.comboRelImp.Name = "comboRelImp"
        Me.comboRelImp.Size = New System.Drawing.Size(171, 21)
        Me.comboRelImp.TabIndex = 3
        '
        'labValAboveObj
        '
        Me.labValAboveObj.AutoSize = true
        Me.labValAboveObj.Location = New System.Drawing.Point(12, 197)
        Me.labValAboveObj.Name = "labValAboveObj"
        Me.labValAboveObj.Size = New System.Drawing.Size(116, 13)
        Me.labValAboveObj.TabIndex = 14
        Me.labValAboveObj.Text = "Value Above Objective"
        '
        'comboValAboveObj
        '
        Me.comboValAboveObj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comboValAboveObj.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboValAboveObj.FormattingEnabled = true
        Me.comboValAboveObj.Location = New System.Drawing.Point(137, 194)
        Me.comboValAboveObj.Name = "comboValAboveObj"
        Me.comboValAboveObj.Size = New System.Drawing.Size(171, 21)
        Me.comboValAboveObj.TabIndex = 2
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.comboRelImp)
        Me.panMain.Controls.Add(Me.dtpRngStart)
        Me.panMain.Controls.Add(Me.comboValAboveObj)
        Me.panMain.Controls.Add(Me.dtpRngEnd)
        Me.panMain.Controls.Add(Me.comboLimStiff)
        Me.panMain.Controls.Add(Me.txtLimit)
        Me.panMain.Controls.Add(Me.labValAboveObj)
        Me.panMain.Controls.Add(Me.txtObjective)
        Me.panMain.Controls.Add(Me.labRelImp)
        Me.panMain.Controls.Add(Me.labRngStart)
        Me.panMain.Controls.Add(Me.labLimStiffness)
        Me.panMain.Controls.Add(Me.labRngEnd)
        Me.panMain.Controls.Add(Me.labObjective)
        Me.panMain.Controls.Add(Me.labValue)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(340, 265)
        Me.panMain.TabIndex = 15
        '
        'frmDefineDateRangeWithResponseData
        '
        Me.AcceptButton = Me.btnFinish
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 365)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmDefineDateRangeWithResponseData"
        Me.hpMain.SetShowHelp(Me, true)
        Me.Text = "Enter Date Range Information"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.panFormBtns.ResumeLayout(false)
        Me.panMain.ResumeLayout(false)
        Me.panMain.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Protected Friend WithEvents dtpRngStart As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents dtpRngEnd As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents txtLimit As System.Windows.Forms.TextBox
    Protected Friend WithEvents labRngStart As System.Windows.Forms.Label
    Protected Friend WithEvents labRngEnd As System.Windows.Forms.Label
    Protected Friend WithEvents labValue As System.Windows.Forms.Label
    Protected Friend WithEvents txtObjective As System.Windows.Forms.TextBox
    Protected Friend WithEvents labObjective As System.Windows.Forms.Label
    Protected Friend WithEvents labLimStiffness As System.Windows.Forms.Label
    Protected Friend WithEvents labRelImp As System.Windows.Forms.Label
    Protected Friend WithEvents comboLimStiff As System.Windows.Forms.ComboBox
    Protected Friend WithEvents comboRelImp As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labValAboveObj As System.Windows.Forms.Label
    Protected Friend WithEvents comboValAboveObj As System.Windows.Forms.ComboBox
    Protected Friend WithEvents panMain As Panel
End Class
