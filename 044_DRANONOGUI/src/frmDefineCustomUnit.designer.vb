<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDefineCustomUnit
    Inherits TMOForm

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
        Me.panMain = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbCustomUnit = New System.Windows.Forms.GroupBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.labPlural = New System.Windows.Forms.Label()
        Me.labAbbrev = New System.Windows.Forms.Label()
        Me.labName = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.gbBaseUnit = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.labBaseUnit = New System.Windows.Forms.Label()
        Me.labConvFactor = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbCustomUnit.SuspendLayout()
        Me.gbBaseUnit.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 216)
        Me.panFormBtns.Size = New System.Drawing.Size(540, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 245)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 245)
        Me.tspBottom.Size = New System.Drawing.Size(540, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(540, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 245)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(540, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.SplitContainer1)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(540, 167)
        Me.panMain.TabIndex = 11
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbCustomUnit)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbBaseUnit)
        Me.SplitContainer1.Size = New System.Drawing.Size(540, 167)
        Me.SplitContainer1.SplitterDistance = 255
        Me.SplitContainer1.TabIndex = 1
        '
        'gbCustomUnit
        '
        Me.gbCustomUnit.Controls.Add(Me.TextBox3)
        Me.gbCustomUnit.Controls.Add(Me.TextBox2)
        Me.gbCustomUnit.Controls.Add(Me.labPlural)
        Me.gbCustomUnit.Controls.Add(Me.labAbbrev)
        Me.gbCustomUnit.Controls.Add(Me.labName)
        Me.gbCustomUnit.Controls.Add(Me.TextBox1)
        Me.gbCustomUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbCustomUnit.Location = New System.Drawing.Point(0, 0)
        Me.gbCustomUnit.Name = "gbCustomUnit"
        Me.gbCustomUnit.Size = New System.Drawing.Size(255, 167)
        Me.gbCustomUnit.TabIndex = 0
        Me.gbCustomUnit.TabStop = False
        Me.gbCustomUnit.Text = "Custom Unit"
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox3.Location = New System.Drawing.Point(86, 116)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(133, 20)
        Me.TextBox3.TabIndex = 3
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(86, 71)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(133, 20)
        Me.TextBox2.TabIndex = 2
        '
        'labPlural
        '
        Me.labPlural.AutoSize = True
        Me.labPlural.Location = New System.Drawing.Point(8, 119)
        Me.labPlural.Name = "labPlural"
        Me.labPlural.Size = New System.Drawing.Size(59, 13)
        Me.labPlural.TabIndex = 1
        Me.labPlural.Text = "Plural Form"
        '
        'labAbbrev
        '
        Me.labAbbrev.AutoSize = True
        Me.labAbbrev.Location = New System.Drawing.Point(8, 74)
        Me.labAbbrev.Name = "labAbbrev"
        Me.labAbbrev.Size = New System.Drawing.Size(66, 13)
        Me.labAbbrev.TabIndex = 1
        Me.labAbbrev.Text = "Abbreviation"
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Location = New System.Drawing.Point(8, 28)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(35, 13)
        Me.labName.TabIndex = 1
        Me.labName.Text = "Name"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(86, 28)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(133, 20)
        Me.TextBox1.TabIndex = 0
        '
        'gbBaseUnit
        '
        Me.gbBaseUnit.Controls.Add(Me.ComboBox1)
        Me.gbBaseUnit.Controls.Add(Me.labBaseUnit)
        Me.gbBaseUnit.Controls.Add(Me.labConvFactor)
        Me.gbBaseUnit.Controls.Add(Me.TextBox6)
        Me.gbBaseUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbBaseUnit.Location = New System.Drawing.Point(0, 0)
        Me.gbBaseUnit.Name = "gbBaseUnit"
        Me.gbBaseUnit.Size = New System.Drawing.Size(281, 167)
        Me.gbBaseUnit.TabIndex = 0
        Me.gbBaseUnit.TabStop = False
        Me.gbBaseUnit.Text = "Conversion to Known Unit"
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(83, 96)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(158, 21)
        Me.ComboBox1.TabIndex = 2
        '
        'labBaseUnit
        '
        Me.labBaseUnit.AutoSize = True
        Me.labBaseUnit.Location = New System.Drawing.Point(8, 98)
        Me.labBaseUnit.Name = "labBaseUnit"
        Me.labBaseUnit.Size = New System.Drawing.Size(69, 13)
        Me.labBaseUnit.TabIndex = 1
        Me.labBaseUnit.Text = "Baseline Unit"
        '
        'labConvFactor
        '
        Me.labConvFactor.AutoSize = True
        Me.labConvFactor.Location = New System.Drawing.Point(8, 52)
        Me.labConvFactor.Name = "labConvFactor"
        Me.labConvFactor.Size = New System.Drawing.Size(93, 13)
        Me.labConvFactor.TabIndex = 1
        Me.labConvFactor.Text = "Conversion Factor"
        '
        'TextBox6
        '
        Me.TextBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox6.Location = New System.Drawing.Point(107, 50)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(134, 20)
        Me.TextBox6.TabIndex = 0
        '
        'frmDefineCustomUnit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(540, 267)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmDefineCustomUnit"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbCustomUnit.ResumeLayout(False)
        Me.gbCustomUnit.PerformLayout()
        Me.gbBaseUnit.ResumeLayout(False)
        Me.gbBaseUnit.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents gbCustomUnit As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Protected Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Protected Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPlural As System.Windows.Forms.Label
    Protected Friend WithEvents labAbbrev As System.Windows.Forms.Label
    Protected Friend WithEvents gbBaseUnit As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labBaseUnit As System.Windows.Forms.Label
    Protected Friend WithEvents labConvFactor As System.Windows.Forms.Label
    Protected Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
End Class
