<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOS
    Inherits TMOSOSForm

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtSOSName = New System.Windows.Forms.TextBox()
        Me.SOSBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labSOSName = New System.Windows.Forms.Label()
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.comboUnits = New System.Windows.Forms.ComboBox()
        Me.txtDuration = New System.Windows.Forms.TextBox()
        Me.txtSOSDesc = New System.Windows.Forms.RichTextBox()
        Me.txtEndDate = New System.Windows.Forms.TextBox()
        Me.labStartDate = New System.Windows.Forms.Label()
        Me.labUnits = New System.Windows.Forms.Label()
        Me.labDuration = New System.Windows.Forms.Label()
        Me.labEndDate = New System.Windows.Forms.Label()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.cscDescFeatures = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFeatures = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.flpFeatures = New System.Windows.Forms.FlowLayoutPanel()
        Me.ckbFunctions = New System.Windows.Forms.CheckBox()
        Me.ckbReliability = New System.Windows.Forms.CheckBox()
        Me.ckbResources = New System.Windows.Forms.CheckBox()
        Me.ckbSuboptDeps = New System.Windows.Forms.CheckBox()
        Me.ckbTechOpts = New System.Windows.Forms.CheckBox()
        Me.ckbTechVars = New System.Windows.Forms.CheckBox()
        Me.ckbTechAreas = New System.Windows.Forms.CheckBox()
        Me.cspDesc = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.SOSBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        CType(Me.cscDescFeatures, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscDescFeatures.SuspendLayout()
        Me.cspFeatures.SuspendLayout()
        Me.flpFeatures.SuspendLayout()
        Me.cspDesc.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2213, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2132, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 484)
        Me.panFormBtns.Size = New System.Drawing.Size(864, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 513)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 513)
        Me.tspBottom.Size = New System.Drawing.Size(864, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(864, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 513)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(864, 74)
        '
        'txtSOSName
        '
        Me.txtSOSName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtSOSName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOSBindingSource, "StringID", True))
        Me.txtSOSName.Location = New System.Drawing.Point(81, 3)
        Me.txtSOSName.Name = "txtSOSName"
        Me.txtSOSName.Size = New System.Drawing.Size(756, 20)
        Me.txtSOSName.TabIndex = 0
        Me.toolTip.SetToolTip(Me.txtSOSName, "The name given to this system of systems.")
        '
        'SOSBindingSource
        '
        Me.SOSBindingSource.DataSource = GetType(SystemOfSystems)
        '
        'labSOSName
        '
        Me.labSOSName.AutoSize = True
        Me.labSOSName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSOSName.Location = New System.Drawing.Point(10, 6)
        Me.labSOSName.Name = "labSOSName"
        Me.labSOSName.Size = New System.Drawing.Size(57, 20)
        Me.labSOSName.TabIndex = 0
        Me.labSOSName.Text = "Name"
        '
        'dtpStartDate
        '
        Me.dtpStartDate.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.SOSBindingSource, "StartDate", True))
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpStartDate.Location = New System.Drawing.Point(81, 81)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.Size = New System.Drawing.Size(210, 20)
        Me.dtpStartDate.TabIndex = 3
        Me.toolTip.SetToolTip(Me.dtpStartDate, "The date at which the duration of this system of systems begins.")
        '
        'comboUnits
        '
        Me.comboUnits.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.comboUnits.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOSBindingSource, "TimeUnits", True))
        Me.comboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUnits.FormattingEnabled = True
        Me.comboUnits.Location = New System.Drawing.Point(381, 43)
        Me.comboUnits.Name = "comboUnits"
        Me.comboUnits.Size = New System.Drawing.Size(456, 28)
        Me.comboUnits.TabIndex = 2
        Me.toolTip.SetToolTip(Me.comboUnits, "The time units of the supplied duration.")
        '
        'txtDuration
        '
        Me.txtDuration.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOSBindingSource, "NumTimeIntervals", True))
        Me.txtDuration.Location = New System.Drawing.Point(81, 43)
        Me.txtDuration.Name = "txtDuration"
        Me.txtDuration.Size = New System.Drawing.Size(210, 20)
        Me.txtDuration.TabIndex = 1
        Me.toolTip.SetToolTip(Me.txtDuration, "The total duration in the supplied units of this system of systems.")
        '
        'txtSOSDesc
        '
        Me.txtSOSDesc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOSBindingSource, "Notes", True))
        Me.txtSOSDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSOSDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSOSDesc.Location = New System.Drawing.Point(0, 0)
        Me.txtSOSDesc.Name = "txtSOSDesc"
        Me.txtSOSDesc.Size = New System.Drawing.Size(858, 193)
        Me.txtSOSDesc.TabIndex = 0
        Me.txtSOSDesc.Text = ""
        Me.toolTip.SetToolTip(Me.txtSOSDesc, "Any user supplied notes for this system of systems.")
        '
        'txtEndDate
        '
        Me.txtEndDate.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtEndDate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOSBindingSource, "EndDate", True))
        Me.txtEndDate.Location = New System.Drawing.Point(381, 82)
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.ReadOnly = True
        Me.txtEndDate.Size = New System.Drawing.Size(456, 20)
        Me.txtEndDate.TabIndex = 13
        Me.txtEndDate.TabStop = False
        Me.toolTip.SetToolTip(Me.txtEndDate, "The date at which the duration of this system of systems ends.")
        '
        'labStartDate
        '
        Me.labStartDate.AutoSize = True
        Me.labStartDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStartDate.Location = New System.Drawing.Point(10, 85)
        Me.labStartDate.Name = "labStartDate"
        Me.labStartDate.Size = New System.Drawing.Size(96, 20)
        Me.labStartDate.TabIndex = 18
        Me.labStartDate.Text = "Start Date"
        '
        'labUnits
        '
        Me.labUnits.AutoSize = True
        Me.labUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labUnits.Location = New System.Drawing.Point(339, 46)
        Me.labUnits.Name = "labUnits"
        Me.labUnits.Size = New System.Drawing.Size(53, 20)
        Me.labUnits.TabIndex = 14
        Me.labUnits.Text = "Units"
        '
        'labDuration
        '
        Me.labDuration.AutoSize = True
        Me.labDuration.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDuration.Location = New System.Drawing.Point(10, 47)
        Me.labDuration.Name = "labDuration"
        Me.labDuration.Size = New System.Drawing.Size(81, 20)
        Me.labDuration.TabIndex = 12
        Me.labDuration.Text = "Duration"
        '
        'labEndDate
        '
        Me.labEndDate.AutoSize = True
        Me.labEndDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labEndDate.Location = New System.Drawing.Point(315, 85)
        Me.labEndDate.Name = "labEndDate"
        Me.labEndDate.Size = New System.Drawing.Size(87, 20)
        Me.labEndDate.TabIndex = 14
        Me.labEndDate.Text = "End Date"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.cscDescFeatures)
        Me.panMain.Controls.Add(Me.labSOSName)
        Me.panMain.Controls.Add(Me.comboUnits)
        Me.panMain.Controls.Add(Me.txtSOSName)
        Me.panMain.Controls.Add(Me.labUnits)
        Me.panMain.Controls.Add(Me.dtpStartDate)
        Me.panMain.Controls.Add(Me.labDuration)
        Me.panMain.Controls.Add(Me.txtEndDate)
        Me.panMain.Controls.Add(Me.txtDuration)
        Me.panMain.Controls.Add(Me.labStartDate)
        Me.panMain.Controls.Add(Me.labEndDate)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 74)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(864, 410)
        Me.panMain.TabIndex = 21
        '
        'cscDescFeatures
        '
        Me.cscDescFeatures.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.cscDescFeatures.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscDescFeatures.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscDescFeatures.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscDescFeatures.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscDescFeatures.Location = New System.Drawing.Point(3, 107)
        Me.cscDescFeatures.Name = "cscDescFeatures"
        Me.cscDescFeatures.Panels.Add(Me.cspFeatures)
        Me.cscDescFeatures.Panels.Add(Me.cspDesc)
        Me.cscDescFeatures.Size = New System.Drawing.Size(858, 300)
        Me.cscDescFeatures.TabIndex = 22
        '
        'cspFeatures
        '
        Me.cspFeatures.Collapsible = True
        Me.cspFeatures.Controls.Add(Me.flpFeatures)
        Me.cspFeatures.Height = 82
        Me.cspFeatures.KeepRelativeSize = False
        Me.cspFeatures.Location = New System.Drawing.Point(0, 21)
        Me.cspFeatures.Name = "cspFeatures"
        Me.cspFeatures.Size = New System.Drawing.Size(858, 51)
        Me.cspFeatures.SizeRatio = 24.773R
        Me.cspFeatures.TabIndex = 0
        Me.cspFeatures.Text = "Features"
        '
        'flpFeatures
        '
        Me.flpFeatures.Controls.Add(Me.ckbFunctions)
        Me.flpFeatures.Controls.Add(Me.ckbReliability)
        Me.flpFeatures.Controls.Add(Me.ckbResources)
        Me.flpFeatures.Controls.Add(Me.ckbSuboptDeps)
        Me.flpFeatures.Controls.Add(Me.ckbTechOpts)
        Me.flpFeatures.Controls.Add(Me.ckbTechVars)
        Me.flpFeatures.Controls.Add(Me.ckbTechAreas)
        Me.flpFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpFeatures.Location = New System.Drawing.Point(0, 0)
        Me.flpFeatures.Name = "flpFeatures"
        Me.flpFeatures.Size = New System.Drawing.Size(858, 51)
        Me.flpFeatures.TabIndex = 0
        '
        'ckbFunctions
        '
        Me.ckbFunctions.AutoSize = True
        Me.ckbFunctions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbFunctions.Location = New System.Drawing.Point(3, 3)
        Me.ckbFunctions.Name = "ckbFunctions"
        Me.ckbFunctions.Size = New System.Drawing.Size(108, 24)
        Me.ckbFunctions.TabIndex = 0
        Me.ckbFunctions.Text = "Functions"
        Me.toolTip.SetToolTip(Me.ckbFunctions, "Whether or not to include functions in this system of systems.  This will automatically turn off reliability calculations as well.")
        Me.ckbFunctions.UseVisualStyleBackColor = True
        '
        'ckbReliability
        '
        Me.ckbReliability.AutoSize = True
        Me.ckbReliability.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbReliability.Location = New System.Drawing.Point(117, 3)
        Me.ckbReliability.Name = "ckbReliability"
        Me.ckbReliability.Size = New System.Drawing.Size(107, 24)
        Me.ckbReliability.TabIndex = 0
        Me.ckbReliability.Text = "Reliability"
        Me.toolTip.SetToolTip(Me.ckbReliability, "Whether or not to include reliability calculations in the system of systems.")
        Me.ckbReliability.UseVisualStyleBackColor = True
        '
        'ckbResources
        '
        Me.ckbResources.AutoSize = True
        Me.ckbResources.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbResources.Location = New System.Drawing.Point(230, 3)
        Me.ckbResources.Name = "ckbResources"
        Me.ckbResources.Size = New System.Drawing.Size(116, 24)
        Me.ckbResources.TabIndex = 5
        Me.ckbResources.Text = "Resources"
        Me.toolTip.SetToolTip(Me.ckbResources, "Whether or not to include resources in the system of systems.")
        Me.ckbResources.UseVisualStyleBackColor = True
        '
        'ckbSuboptDeps
        '
        Me.ckbSuboptDeps.AutoSize = True
        Me.ckbSuboptDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbSuboptDeps.Location = New System.Drawing.Point(352, 3)
        Me.ckbSuboptDeps.Name = "ckbSuboptDeps"
        Me.ckbSuboptDeps.Size = New System.Drawing.Size(221, 24)
        Me.ckbSuboptDeps.TabIndex = 6
        Me.ckbSuboptDeps.Text = "Suboption Dependencies"
        Me.toolTip.SetToolTip(Me.ckbSuboptDeps, "Whether or not to include suboption dependencies in the system of systems.")
        Me.ckbSuboptDeps.UseVisualStyleBackColor = True
        '
        'ckbTechOpts
        '
        Me.ckbTechOpts.AutoSize = True
        Me.ckbTechOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechOpts.Location = New System.Drawing.Point(579, 3)
        Me.ckbTechOpts.Name = "ckbTechOpts"
        Me.ckbTechOpts.Size = New System.Drawing.Size(183, 24)
        Me.ckbTechOpts.TabIndex = 7
        Me.ckbTechOpts.Text = "Technology Options"
        Me.toolTip.SetToolTip(Me.ckbTechOpts, "Whether or not to include technology options in the system of systems.")
        Me.ckbTechOpts.UseVisualStyleBackColor = True
        '
        'ckbTechVars
        '
        Me.ckbTechVars.AutoSize = True
        Me.ckbTechVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechVars.Location = New System.Drawing.Point(3, 33)
        Me.ckbTechVars.Name = "ckbTechVars"
        Me.ckbTechVars.Size = New System.Drawing.Size(195, 24)
        Me.ckbTechVars.TabIndex = 8
        Me.ckbTechVars.Text = "Technology Variables"
        Me.toolTip.SetToolTip(Me.ckbTechVars, "Whether or not to include technology variables in the system of systems.")
        Me.ckbTechVars.UseVisualStyleBackColor = True
        '
        'ckbTechAreas
        '
        Me.ckbTechAreas.AutoSize = True
        Me.ckbTechAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechAreas.Location = New System.Drawing.Point(204, 33)
        Me.ckbTechAreas.Name = "ckbTechAreas"
        Me.ckbTechAreas.Size = New System.Drawing.Size(169, 24)
        Me.ckbTechAreas.TabIndex = 9
        Me.ckbTechAreas.Text = "Technology Areas"
        Me.toolTip.SetToolTip(Me.ckbTechAreas, "Whether or not to include technology areas in the system of systems.")
        Me.ckbTechAreas.UseVisualStyleBackColor = True
        '
        'cspDesc
        '
        Me.cspDesc.Controls.Add(Me.txtSOSDesc)
        Me.cspDesc.Height = 214
        Me.cspDesc.Location = New System.Drawing.Point(0, 107)
        Me.cspDesc.Name = "cspDesc"
        Me.cspDesc.Size = New System.Drawing.Size(858, 193)
        Me.cspDesc.TabIndex = 1
        Me.cspDesc.Text = "Description"
        '
        'frmEditSOS
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(864, 545)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(650, 375)
        Me.Name = "frmEditSOS"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit System of Systems Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.SOSBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        CType(Me.cscDescFeatures, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscDescFeatures.ResumeLayout(False)
        Me.cspFeatures.ResumeLayout(False)
        Me.flpFeatures.ResumeLayout(False)
        Me.flpFeatures.PerformLayout()
        Me.cspDesc.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents txtSOSName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labSOSName As System.Windows.Forms.Label
    Protected Friend WithEvents txtSOSDesc As System.Windows.Forms.RichTextBox
    Protected Friend WithEvents SOSBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents labStartDate As System.Windows.Forms.Label
    Protected Friend WithEvents comboUnits As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labUnits As System.Windows.Forms.Label
    Protected Friend WithEvents labDuration As System.Windows.Forms.Label
    Protected Friend WithEvents txtDuration As System.Windows.Forms.TextBox
    Protected Friend WithEvents labEndDate As System.Windows.Forms.Label
    Protected Friend WithEvents txtEndDate As System.Windows.Forms.TextBox
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents cscDescFeatures As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFeatures As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents flpFeatures As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents ckbFunctions As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbReliability As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbResources As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbSuboptDeps As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechOpts As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechVars As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechAreas As System.Windows.Forms.CheckBox
    Protected Friend WithEvents cspDesc As C1.Win.C1SplitContainer.C1SplitterPanel
#End Region
End Class
