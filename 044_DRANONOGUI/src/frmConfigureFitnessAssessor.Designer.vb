<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureFitnessAssessor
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
        Me.components = New System.ComponentModel.Container()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.btnNotes = New System.Windows.Forms.Button()
        Me.comboNorm = New System.Windows.Forms.ComboBox()
        Me.labNorm = New System.Windows.Forms.Label()
        Me.labName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.FitnessAssessorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbNormInput = New Common.Identified.GUI.StringIDBoundGroupBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.FitnessAssessorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 489)
        Me.panFormBtns.Size = New System.Drawing.Size(1058, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 518)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 518)
        Me.tspBottom.Size = New System.Drawing.Size(1058, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1058, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 518)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1058, 49)
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.btnNotes)
        Me.splitMain.Panel1.Controls.Add(Me.comboNorm)
        Me.splitMain.Panel1.Controls.Add(Me.labNorm)
        Me.splitMain.Panel1.Controls.Add(Me.labName)
        Me.splitMain.Panel1.Controls.Add(Me.txtName)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.gbNormInput)
        Me.splitMain.Panel2.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.splitMain.Size = New System.Drawing.Size(1058, 440)
        Me.splitMain.SplitterDistance = 71
        Me.splitMain.TabIndex = 11
        '
        'btnNotes
        '
        Me.btnNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotes.Location = New System.Drawing.Point(950, 10)
        Me.btnNotes.Name = "btnNotes"
        Me.btnNotes.Size = New System.Drawing.Size(75, 23)
        Me.btnNotes.TabIndex = 3
        Me.btnNotes.Text = "Edit Notes"
        Me.btnNotes.UseVisualStyleBackColor = True
        '
        'comboNorm
        '
        Me.comboNorm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboNorm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboNorm.FormattingEnabled = True
        Me.comboNorm.Location = New System.Drawing.Point(103, 41)
        Me.comboNorm.Name = "comboNorm"
        Me.comboNorm.Size = New System.Drawing.Size(922, 21)
        Me.comboNorm.TabIndex = 2
        '
        'labNorm
        '
        Me.labNorm.AutoSize = True
        Me.labNorm.Location = New System.Drawing.Point(12, 44)
        Me.labNorm.Name = "labNorm"
        Me.labNorm.Size = New System.Drawing.Size(83, 13)
        Me.labNorm.TabIndex = 1
        Me.labNorm.Text = "Normalizer Type"
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Location = New System.Drawing.Point(12, 15)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(35, 13)
        Me.labName.TabIndex = 1
        Me.labName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FitnessAssessorBindingSource, "StringID", True))
        Me.txtName.Location = New System.Drawing.Point(103, 12)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(822, 20)
        Me.txtName.TabIndex = 0
        '
        'FitnessAssessorBindingSource
        '
        Me.FitnessAssessorBindingSource.DataSource = GetType(FitnessAssessor)
        '
        'gbNormInput
        '
        Me.gbNormInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbNormInput.EmptyString = "Normalizer Input"
        Me.gbNormInput.Location = New System.Drawing.Point(4, 0)
        Me.gbNormInput.Name = "gbNormInput"
        Me.gbNormInput.Size = New System.Drawing.Size(1050, 365)
        Me.gbNormInput.StringIdentified = Nothing
        Me.gbNormInput.TabIndex = 0
        Me.gbNormInput.TabStop = False
        Me.gbNormInput.TemplateString = "%s Input"
        Me.gbNormInput.Text = "Normalizer Input"
        '
        'frmConfigureFitnessAssessor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1058, 540)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureFitnessAssessor"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Fitness Assessor"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        CType(Me.FitnessAssessorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents splitMain As SplitContainer
    Protected Friend WithEvents gbNormInput As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents comboNorm As ComboBox
    Protected Friend WithEvents labNorm As Label
    Protected Friend WithEvents labName As Label
    Protected Friend WithEvents txtName As TextBox
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents FitnessAssessorBindingSource As System.Windows.Forms.BindingSource
End Class
