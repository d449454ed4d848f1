Imports Common.GUI.Util
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditModel
    Inherits TMOModelForm

    'Form overrides dispose to clean up the component list.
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

    Protected Friend WithEvents txtModelName As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtDuration As System.Windows.Forms.TextBox
    Protected Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents comboUnits As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtUtilization As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtSOSName As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEndDate As System.Windows.Forms.TextBox
    Protected Friend WithEvents labModelName As System.Windows.Forms.Label
    Protected Friend WithEvents labDuration As System.Windows.Forms.Label
    Protected Friend WithEvents labUnits As System.Windows.Forms.Label
    Protected Friend WithEvents labUtilization As System.Windows.Forms.Label
    Protected Friend WithEvents labStartDate As System.Windows.Forms.Label
    Protected Friend WithEvents labSOSName As System.Windows.Forms.Label
    Protected Friend WithEvents labEndDate As System.Windows.Forms.Label
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents SystemOfSystemsBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents flpFeatures As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents ckbFunctions As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbReliability As System.Windows.Forms.CheckBox
    Protected Friend WithEvents txtModelDesc As System.Windows.Forms.RichTextBox
    Protected Friend WithEvents ckbResources As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbSuboptDeps As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechOpts As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechVars As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbTechAreas As System.Windows.Forms.CheckBox
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFeatures As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labModelName = New System.Windows.Forms.Label()
        Me.labDuration = New System.Windows.Forms.Label()
        Me.txtDuration = New System.Windows.Forms.TextBox()
        Me.labUnits = New System.Windows.Forms.Label()
        Me.comboUnits = New System.Windows.Forms.ComboBox()
        Me.labUtilization = New System.Windows.Forms.Label()
        Me.txtUtilization = New System.Windows.Forms.TextBox()
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.txtSOSName = New System.Windows.Forms.TextBox()
        Me.SystemOfSystemsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtEndDate = New System.Windows.Forms.TextBox()
        Me.labStartDate = New System.Windows.Forms.Label()
        Me.labSOSName = New System.Windows.Forms.Label()
        Me.labEndDate = New System.Windows.Forms.Label()
        Me.txtModelDesc = New System.Windows.Forms.RichTextBox()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFeatures = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.flpFeatures = New System.Windows.Forms.FlowLayoutPanel()
        Me.ckbFunctions = New System.Windows.Forms.CheckBox()
        Me.ckbReliability = New System.Windows.Forms.CheckBox()
        Me.ckbResources = New System.Windows.Forms.CheckBox()
        Me.ckbSuboptDeps = New System.Windows.Forms.CheckBox()
        Me.ckbTechOpts = New System.Windows.Forms.CheckBox()
        Me.ckbTechVars = New System.Windows.Forms.CheckBox()
        Me.ckbTechAreas = New System.Windows.Forms.CheckBox()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SystemOfSystemsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspFeatures.SuspendLayout()
        Me.flpFeatures.SuspendLayout()
        Me.C1SplitterPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(3543, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(3462, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 628)
        Me.panFormBtns.Size = New System.Drawing.Size(1172, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 657)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 657)
        Me.tspBottom.Size = New System.Drawing.Size(1172, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1172, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 657)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1172, 66)
        '
        'txtModelName
        '
        Me.txtModelName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "StringID", True))
        Me.txtModelName.Location = New System.Drawing.Point(127, 7)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.Size = New System.Drawing.Size(216, 26)
        Me.txtModelName.TabIndex = 0
        Me.toolTip.SetToolTip(Me.txtModelName, "The name of this TMO Model.")
        '
        'ModelBindingSource
        '
        Me.ModelBindingSource.DataSource = GetType(Model)
        '
        'labModelName
        '
        Me.labModelName.AutoSize = True
        Me.labModelName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labModelName.Location = New System.Drawing.Point(8, 10)
        Me.labModelName.Name = "labModelName"
        Me.labModelName.Size = New System.Drawing.Size(113, 20)
        Me.labModelName.TabIndex = 0
        Me.labModelName.Text = "Model Name"
        '
        'labDuration
        '
        Me.labDuration.AutoSize = True
        Me.labDuration.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDuration.Location = New System.Drawing.Point(8, 52)
        Me.labDuration.Name = "labDuration"
        Me.labDuration.Size = New System.Drawing.Size(81, 20)
        Me.labDuration.TabIndex = 2
        Me.labDuration.Text = "Duration"
        '
        'txtDuration
        '
        Me.txtDuration.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "NumTimeIntervals", True))
        Me.txtDuration.Location = New System.Drawing.Point(116, 49)
        Me.txtDuration.Name = "txtDuration"
        Me.txtDuration.Size = New System.Drawing.Size(131, 26)
        Me.txtDuration.TabIndex = 1
        Me.toolTip.SetToolTip(Me.txtDuration, "The number of time increments in the model.")
        '
        'labUnits
        '
        Me.labUnits.AutoSize = True
        Me.labUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labUnits.Location = New System.Drawing.Point(302, 52)
        Me.labUnits.Name = "labUnits"
        Me.labUnits.Size = New System.Drawing.Size(53, 20)
        Me.labUnits.TabIndex = 4
        Me.labUnits.Text = "Units"
        '
        'comboUnits
        '
        Me.comboUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboUnits.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.ModelBindingSource, "TimeUnits", True))
        Me.comboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUnits.FormattingEnabled = True
        Me.comboUnits.Location = New System.Drawing.Point(374, 49)
        Me.comboUnits.Name = "comboUnits"
        Me.comboUnits.Size = New System.Drawing.Size(769, 28)
        Me.comboUnits.TabIndex = 2
        Me.toolTip.SetToolTip(Me.comboUnits, "The time discretization increments for the model.")
        '
        'labUtilization
        '
        Me.labUtilization.AutoSize = True
        Me.labUtilization.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labUtilization.Location = New System.Drawing.Point(8, 94)
        Me.labUtilization.Name = "labUtilization"
        Me.labUtilization.Size = New System.Drawing.Size(94, 20)
        Me.labUtilization.TabIndex = 6
        Me.labUtilization.Text = "Utilization"
        '
        'txtUtilization
        '
        Me.txtUtilization.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "Utilization", True, System.Windows.Forms.DataSourceUpdateMode.OnValidation, Nothing, "0.00######"))
        Me.txtUtilization.Location = New System.Drawing.Point(116, 91)
        Me.txtUtilization.Name = "txtUtilization"
        Me.txtUtilization.Size = New System.Drawing.Size(131, 26)
        Me.txtUtilization.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtUtilization, "The utilization rate of the system for which this is a model.")
        '
        'dtpStartDate
        '
        Me.dtpStartDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpStartDate.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.ModelBindingSource, "StartDate", True))
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStartDate.Location = New System.Drawing.Point(374, 89)
        Me.dtpStartDate.MinimumSize = New System.Drawing.Size(100, 20)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.Size = New System.Drawing.Size(571, 26)
        Me.dtpStartDate.TabIndex = 4
        Me.toolTip.SetToolTip(Me.dtpStartDate, "The date at which to start considering technology management of this model.")
        '
        'txtSOSName
        '
        Me.txtSOSName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSOSName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SystemOfSystemsBindingSource, "StringID", True))
        Me.txtSOSName.Location = New System.Drawing.Point(537, 7)
        Me.txtSOSName.Name = "txtSOSName"
        Me.txtSOSName.ReadOnly = True
        Me.txtSOSName.Size = New System.Drawing.Size(606, 26)
        Me.txtSOSName.TabIndex = 15
        Me.txtSOSName.TabStop = False
        Me.toolTip.SetToolTip(Me.txtSOSName, "The name of the System of Systems that owns this TMO model.")
        '
        'SystemOfSystemsBindingSource
        '
        Me.SystemOfSystemsBindingSource.DataSource = GetType(SystemOfSystems)
        '
        'txtEndDate
        '
        Me.txtEndDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndDate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "EndDate", True))
        Me.txtEndDate.Location = New System.Drawing.Point(1080, 89)
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.ReadOnly = True
        Me.txtEndDate.Size = New System.Drawing.Size(63, 26)
        Me.txtEndDate.TabIndex = 7
        Me.txtEndDate.TabStop = False
        Me.toolTip.SetToolTip(Me.txtEndDate, "The end date of the technology management time frame.")
        '
        'labStartDate
        '
        Me.labStartDate.AutoSize = True
        Me.labStartDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStartDate.Location = New System.Drawing.Point(259, 92)
        Me.labStartDate.Name = "labStartDate"
        Me.labStartDate.Size = New System.Drawing.Size(96, 20)
        Me.labStartDate.TabIndex = 8
        Me.labStartDate.Text = "Start Date"
        '
        'labSOSName
        '
        Me.labSOSName.AutoSize = True
        Me.labSOSName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSOSName.Location = New System.Drawing.Point(360, 10)
        Me.labSOSName.Name = "labSOSName"
        Me.labSOSName.Size = New System.Drawing.Size(171, 20)
        Me.labSOSName.TabIndex = 14
        Me.labSOSName.Text = "System of Systems"
        '
        'labEndDate
        '
        Me.labEndDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labEndDate.AutoSize = True
        Me.labEndDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labEndDate.Location = New System.Drawing.Point(987, 94)
        Me.labEndDate.Name = "labEndDate"
        Me.labEndDate.Size = New System.Drawing.Size(87, 20)
        Me.labEndDate.TabIndex = 8
        Me.labEndDate.Text = "End Date"
        '
        'txtModelDesc
        '
        Me.txtModelDesc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "Notes", True))
        Me.txtModelDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtModelDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtModelDesc.Location = New System.Drawing.Point(0, 0)
        Me.txtModelDesc.Name = "txtModelDesc"
        Me.txtModelDesc.Size = New System.Drawing.Size(1160, 328)
        Me.txtModelDesc.TabIndex = 1
        Me.txtModelDesc.Text = ""
        Me.toolTip.SetToolTip(Me.txtModelDesc, "A field in which to enter any desired text.")
        '
        'panMain
        '
        Me.panMain.BackColor = System.Drawing.Color.Transparent
        Me.panMain.Controls.Add(Me.cscMain)
        Me.panMain.Controls.Add(Me.txtSOSName)
        Me.panMain.Controls.Add(Me.txtEndDate)
        Me.panMain.Controls.Add(Me.labSOSName)
        Me.panMain.Controls.Add(Me.txtModelName)
        Me.panMain.Controls.Add(Me.dtpStartDate)
        Me.panMain.Controls.Add(Me.txtDuration)
        Me.panMain.Controls.Add(Me.labEndDate)
        Me.panMain.Controls.Add(Me.labModelName)
        Me.panMain.Controls.Add(Me.labStartDate)
        Me.panMain.Controls.Add(Me.labDuration)
        Me.panMain.Controls.Add(Me.labUtilization)
        Me.panMain.Controls.Add(Me.txtUtilization)
        Me.panMain.Controls.Add(Me.labUnits)
        Me.panMain.Controls.Add(Me.comboUnits)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 66)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1172, 562)
        Me.panMain.TabIndex = 17
        '
        'cscMain
        '
        Me.cscMain.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(9, 136)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspFeatures)
        Me.cscMain.Panels.Add(Me.C1SplitterPanel2)
        Me.cscMain.Size = New System.Drawing.Size(1160, 420)
        Me.cscMain.TabIndex = 19
        '
        'cspFeatures
        '
        Me.cspFeatures.Collapsible = True
        Me.cspFeatures.Controls.Add(Me.flpFeatures)
        Me.cspFeatures.Height = 67
        Me.cspFeatures.KeepRelativeSize = False
        Me.cspFeatures.Location = New System.Drawing.Point(0, 21)
        Me.cspFeatures.Name = "cspFeatures"
        Me.cspFeatures.Size = New System.Drawing.Size(1160, 36)
        Me.cspFeatures.SizeRatio = 16.106R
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
        Me.flpFeatures.Size = New System.Drawing.Size(1160, 36)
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
        Me.toolTip.SetToolTip(Me.ckbFunctions, "Whether or not to include functions in this model.  This will automatically turn" & _
        " off reliability calculations as well.")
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
        Me.toolTip.SetToolTip(Me.ckbReliability, "Whether or not to include reliability calculations in the model.")
        Me.ckbReliability.UseVisualStyleBackColor = True
        '
        'ckbResources
        '
        Me.ckbResources.AutoSize = True
        Me.ckbResources.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbResources.Location = New System.Drawing.Point(230, 3)
        Me.ckbResources.Name = "ckbResources"
        Me.ckbResources.Size = New System.Drawing.Size(116, 24)
        Me.ckbResources.TabIndex = 0
        Me.ckbResources.Text = "Resources"
        Me.toolTip.SetToolTip(Me.ckbResources, "Whether or not to include resources in the model.")
        Me.ckbResources.UseVisualStyleBackColor = True
        '
        'ckbSuboptDeps
        '
        Me.ckbSuboptDeps.AutoSize = True
        Me.ckbSuboptDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbSuboptDeps.Location = New System.Drawing.Point(352, 3)
        Me.ckbSuboptDeps.Name = "ckbSuboptDeps"
        Me.ckbSuboptDeps.Size = New System.Drawing.Size(221, 24)
        Me.ckbSuboptDeps.TabIndex = 1
        Me.ckbSuboptDeps.Text = "Suboption Dependencies"
        Me.toolTip.SetToolTip(Me.ckbSuboptDeps, "Whether or not to include suboption dependencies in the model.")
        Me.ckbSuboptDeps.UseVisualStyleBackColor = True
        '
        'ckbTechOpts
        '
        Me.ckbTechOpts.AutoSize = True
        Me.ckbTechOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechOpts.Location = New System.Drawing.Point(579, 3)
        Me.ckbTechOpts.Name = "ckbTechOpts"
        Me.ckbTechOpts.Size = New System.Drawing.Size(183, 24)
        Me.ckbTechOpts.TabIndex = 2
        Me.ckbTechOpts.Text = "Technology Options"
        Me.toolTip.SetToolTip(Me.ckbTechOpts, "Whether or not to include technology options in the model.")
        Me.ckbTechOpts.UseVisualStyleBackColor = True
        '
        'ckbTechVars
        '
        Me.ckbTechVars.AutoSize = True
        Me.ckbTechVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechVars.Location = New System.Drawing.Point(768, 3)
        Me.ckbTechVars.Name = "ckbTechVars"
        Me.ckbTechVars.Size = New System.Drawing.Size(195, 24)
        Me.ckbTechVars.TabIndex = 3
        Me.ckbTechVars.Text = "Technology Variables"
        Me.toolTip.SetToolTip(Me.ckbTechVars, "Whether or not to include technology variables in the model.")
        Me.ckbTechVars.UseVisualStyleBackColor = True
        '
        'ckbTechAreas
        '
        Me.ckbTechAreas.AutoSize = True
        Me.ckbTechAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTechAreas.Location = New System.Drawing.Point(969, 3)
        Me.ckbTechAreas.Name = "ckbTechAreas"
        Me.ckbTechAreas.Size = New System.Drawing.Size(169, 24)
        Me.ckbTechAreas.TabIndex = 4
        Me.ckbTechAreas.Text = "Technology Areas"
        Me.ckbTechAreas.UseVisualStyleBackColor = True
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.txtModelDesc)
        Me.C1SplitterPanel2.Height = 349
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 92)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1160, 328)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Description & Notes"
        '
        'frmEditModel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1172, 689)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(650, 430)
        Me.Name = "frmEditModel"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SystemOfSystemsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspFeatures.ResumeLayout(False)
        Me.flpFeatures.ResumeLayout(False)
        Me.flpFeatures.PerformLayout()
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
