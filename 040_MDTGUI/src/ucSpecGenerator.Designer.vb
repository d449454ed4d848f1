<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSpecGenerator
    Inherits MDT.GUI.MDTUserControl

    'UserControl overrides dispose to release the entity and the grid bindings.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        RemoveAllFailureModeHandlers()
        mySpecGen = Nothing ' release memory
        gridFailModes.DataSource = EMPTY_FM_SRC

        If _notesBinder IsNot Nothing Then
            _notesBinder.Close()
            _notesBinder.Dispose()
        End If

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSpecGenerator))
        Me.gbName = New System.Windows.Forms.GroupBox()
        Me.btnInsertTag = New System.Windows.Forms.Button()
        Me.comboNameTags = New System.Windows.Forms.ComboBox()
        Me.txtNamePat = New System.Windows.Forms.TextBox()
        Me.SpecificationGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbFailModes = New System.Windows.Forms.GroupBox()
        Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
        Me.gridFailModes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FailureModeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbProps = New System.Windows.Forms.GroupBox()
        Me.labBaseInst = New System.Windows.Forms.Label()
        Me.txtVolMult = New System.Windows.Forms.TextBox()
        Me.txtOpCostMult = New System.Windows.Forms.TextBox()
        Me.txtWeightMult = New System.Windows.Forms.TextBox()
        Me.txtCostMult = New System.Windows.Forms.TextBox()
        Me.txtBaseVol = New System.Windows.Forms.TextBox()
        Me.labVolMult = New System.Windows.Forms.Label()
        Me.txtBaseOpCost = New System.Windows.Forms.TextBox()
        Me.labOpCostMult = New System.Windows.Forms.Label()
        Me.txtBaseWeight = New System.Windows.Forms.TextBox()
        Me.labWeightMult = New System.Windows.Forms.Label()
        Me.labBaseVol = New System.Windows.Forms.Label()
        Me.labBaseOpCost = New System.Windows.Forms.Label()
        Me.txtBaseCost = New System.Windows.Forms.TextBox()
        Me.labBaseWeight = New System.Windows.Forms.Label()
        Me.labCostMult = New System.Windows.Forms.Label()
        Me.labBaseCost = New System.Windows.Forms.Label()
        Me.labMultInst = New System.Windows.Forms.Label()
        Me.gbName.SuspendLayout()
        CType(Me.SpecificationGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFailModes.SuspendLayout()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbProps.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)))
        '
        'gbName
        '
        Me.gbName.Controls.Add(Me.btnInsertTag)
        Me.gbName.Controls.Add(Me.comboNameTags)
        Me.gbName.Controls.Add(Me.txtNamePat)
        Me.gbName.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbName.Location = New System.Drawing.Point(0, 0)
        Me.gbName.Name = "gbName"
        Me.gbName.Size = New System.Drawing.Size(704, 53)
        Me.gbName.TabIndex = 0
        Me.gbName.TabStop = False
        Me.gbName.Text = "Name Pattern"
        '
        'btnInsertTag
        '
        Me.btnInsertTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInsertTag.Image = CType(resources.GetObject("btnInsertTag.Image"), System.Drawing.Image)
        Me.btnInsertTag.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInsertTag.Location = New System.Drawing.Point(469, 18)
        Me.btnInsertTag.Name = "btnInsertTag"
        Me.btnInsertTag.Size = New System.Drawing.Size(58, 21)
        Me.btnInsertTag.TabIndex = 2
        Me.btnInsertTag.Text = "   Insert"
        Me.btnInsertTag.UseVisualStyleBackColor = True
        '
        'comboNameTags
        '
        Me.comboNameTags.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboNameTags.FormattingEnabled = True
        Me.comboNameTags.Location = New System.Drawing.Point(544, 19)
        Me.comboNameTags.Name = "comboNameTags"
        Me.comboNameTags.Size = New System.Drawing.Size(129, 21)
        Me.comboNameTags.TabIndex = 1
        '
        'txtNamePat
        '
        Me.txtNamePat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNamePat.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "NamePattern", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtNamePat.Location = New System.Drawing.Point(6, 19)
        Me.txtNamePat.Name = "txtNamePat"
        Me.txtNamePat.Size = New System.Drawing.Size(424, 20)
        Me.txtNamePat.TabIndex = 0
        '
        'SpecificationGeneratorBindingSource
        '
        Me.SpecificationGeneratorBindingSource.DataSource = GetType(SpecificationGenerator)
        '
        'gbFailModes
        '
        Me.gbFailModes.Controls.Add(Me.cddcDistEdit)
        Me.gbFailModes.Controls.Add(Me.gridFailModes)
        Me.gbFailModes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbFailModes.Location = New System.Drawing.Point(0, 306)
        Me.gbFailModes.Name = "gbFailModes"
        Me.gbFailModes.Size = New System.Drawing.Size(704, 182)
        Me.gbFailModes.TabIndex = 1
        Me.gbFailModes.TabStop = False
        Me.gbFailModes.Text = "Failure Modes"
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDistEdit.Location = New System.Drawing.Point(205, 49)
        Me.cddcDistEdit.Name = "cddcDistEdit"
        Me.cddcDistEdit.Size = New System.Drawing.Size(136, 18)
        Me.cddcDistEdit.TabIndex = 6
        Me.cddcDistEdit.Tag = Nothing
        Me.cddcDistEdit.VisibleButtons = CType(C1.Win.C1Input.DropDownControlButtonFlags.DropDown, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'gridFailModes
        '
        Me.gridFailModes.AllowAddNew = True
        Me.gridFailModes.AllowDelete = True
        Me.gridFailModes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFailModes.AutoGenerateColumns = False
        Me.gridFailModes.ColumnInfo = resources.GetString("gridFailModes.ColumnInfo")
        Me.gridFailModes.DataSource = Me.FailureModeBindingSource
        Me.gridFailModes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFailModes.ExtendLastCol = True
        Me.gridFailModes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFailModes.Location = New System.Drawing.Point(3, 16)
        Me.gridFailModes.Name = "gridFailModes"
        Me.gridFailModes.NewRowWatermark = "double-click or type to add new"
        Me.gridFailModes.Rows.Count = 1
        Me.gridFailModes.Size = New System.Drawing.Size(698, 163)
        Me.gridFailModes.TabIndex = 0
        '
        'FailureModeBindingSource
        '
        Me.FailureModeBindingSource.DataSource = GetType(FailureMode)
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.labMultInst)
        Me.gbProps.Controls.Add(Me.labBaseInst)
        Me.gbProps.Controls.Add(Me.txtVolMult)
        Me.gbProps.Controls.Add(Me.txtOpCostMult)
        Me.gbProps.Controls.Add(Me.txtWeightMult)
        Me.gbProps.Controls.Add(Me.txtCostMult)
        Me.gbProps.Controls.Add(Me.txtBaseVol)
        Me.gbProps.Controls.Add(Me.labVolMult)
        Me.gbProps.Controls.Add(Me.txtBaseOpCost)
        Me.gbProps.Controls.Add(Me.labOpCostMult)
        Me.gbProps.Controls.Add(Me.txtBaseWeight)
        Me.gbProps.Controls.Add(Me.labWeightMult)
        Me.gbProps.Controls.Add(Me.labBaseVol)
        Me.gbProps.Controls.Add(Me.labBaseOpCost)
        Me.gbProps.Controls.Add(Me.txtBaseCost)
        Me.gbProps.Controls.Add(Me.labBaseWeight)
        Me.gbProps.Controls.Add(Me.labCostMult)
        Me.gbProps.Controls.Add(Me.labBaseCost)
        Me.gbProps.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbProps.Location = New System.Drawing.Point(0, 53)
        Me.gbProps.Name = "gbProps"
        Me.gbProps.Size = New System.Drawing.Size(704, 253)
        Me.gbProps.TabIndex = 2
        Me.gbProps.TabStop = False
        Me.gbProps.Text = "Properties"
        '
        'labBaseInst
        '
        Me.labBaseInst.AutoSize = True
        Me.labBaseInst.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labBaseInst.Location = New System.Drawing.Point(19, 26)
        Me.labBaseInst.Name = "labBaseInst"
        Me.labBaseInst.Size = New System.Drawing.Size(298, 16)
        Me.labBaseInst.TabIndex = 2
        Me.labBaseInst.Text = "Base values are applied in a fixed fashion"
        '
        'txtVolMult
        '
        Me.txtVolMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "VolumeMultiplier", True))
        Me.txtVolMult.Location = New System.Drawing.Point(500, 190)
        Me.txtVolMult.Name = "txtVolMult"
        Me.txtVolMult.Size = New System.Drawing.Size(148, 20)
        Me.txtVolMult.TabIndex = 1
        '
        'txtOpCostMult
        '
        Me.txtOpCostMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "OperationalCostMultiplier", True))
        Me.txtOpCostMult.Location = New System.Drawing.Point(500, 109)
        Me.txtOpCostMult.Name = "txtOpCostMult"
        Me.txtOpCostMult.Size = New System.Drawing.Size(148, 20)
        Me.txtOpCostMult.TabIndex = 1
        '
        'txtWeightMult
        '
        Me.txtWeightMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "WeightMultiplier", True))
        Me.txtWeightMult.Location = New System.Drawing.Point(500, 152)
        Me.txtWeightMult.Name = "txtWeightMult"
        Me.txtWeightMult.Size = New System.Drawing.Size(148, 20)
        Me.txtWeightMult.TabIndex = 1
        '
        'txtCostMult
        '
        Me.txtCostMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "CostMultiplier", True))
        Me.txtCostMult.Location = New System.Drawing.Point(500, 66)
        Me.txtCostMult.Name = "txtCostMult"
        Me.txtCostMult.Size = New System.Drawing.Size(148, 20)
        Me.txtCostMult.TabIndex = 1
        '
        'txtBaseVol
        '
        Me.txtBaseVol.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "BaseVolume", True))
        Me.txtBaseVol.Location = New System.Drawing.Point(158, 190)
        Me.txtBaseVol.Name = "txtBaseVol"
        Me.txtBaseVol.Size = New System.Drawing.Size(148, 20)
        Me.txtBaseVol.TabIndex = 1
        '
        'labVolMult
        '
        Me.labVolMult.AutoSize = True
        Me.labVolMult.Location = New System.Drawing.Point(353, 193)
        Me.labVolMult.Name = "labVolMult"
        Me.labVolMult.Size = New System.Drawing.Size(86, 13)
        Me.labVolMult.TabIndex = 0
        Me.labVolMult.Text = "Volume Multiplier"
        '
        'txtBaseOpCost
        '
        Me.txtBaseOpCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "BaseOperationalCost", True))
        Me.txtBaseOpCost.Location = New System.Drawing.Point(158, 109)
        Me.txtBaseOpCost.Name = "txtBaseOpCost"
        Me.txtBaseOpCost.Size = New System.Drawing.Size(148, 20)
        Me.txtBaseOpCost.TabIndex = 1
        '
        'labOpCostMult
        '
        Me.labOpCostMult.AutoSize = True
        Me.labOpCostMult.Location = New System.Drawing.Point(353, 112)
        Me.labOpCostMult.Name = "labOpCostMult"
        Me.labOpCostMult.Size = New System.Drawing.Size(129, 13)
        Me.labOpCostMult.TabIndex = 0
        Me.labOpCostMult.Text = "Operational Cost Multiplier"
        '
        'txtBaseWeight
        '
        Me.txtBaseWeight.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "BaseWeight", True))
        Me.txtBaseWeight.Location = New System.Drawing.Point(158, 152)
        Me.txtBaseWeight.Name = "txtBaseWeight"
        Me.txtBaseWeight.Size = New System.Drawing.Size(148, 20)
        Me.txtBaseWeight.TabIndex = 1
        '
        'labWeightMult
        '
        Me.labWeightMult.AutoSize = True
        Me.labWeightMult.Location = New System.Drawing.Point(353, 155)
        Me.labWeightMult.Name = "labWeightMult"
        Me.labWeightMult.Size = New System.Drawing.Size(85, 13)
        Me.labWeightMult.TabIndex = 0
        Me.labWeightMult.Text = "Weight Multiplier"
        '
        'labBaseVol
        '
        Me.labBaseVol.AutoSize = True
        Me.labBaseVol.Location = New System.Drawing.Point(19, 193)
        Me.labBaseVol.Name = "labBaseVol"
        Me.labBaseVol.Size = New System.Drawing.Size(96, 13)
        Me.labBaseVol.TabIndex = 0
        Me.labBaseVol.Text = "Base Volume (ft^3)"
        '
        'labBaseOpCost
        '
        Me.labBaseOpCost.AutoSize = True
        Me.labBaseOpCost.Location = New System.Drawing.Point(19, 112)
        Me.labBaseOpCost.Name = "labBaseOpCost"
        Me.labBaseOpCost.Size = New System.Drawing.Size(127, 13)
        Me.labBaseOpCost.TabIndex = 0
        Me.labBaseOpCost.Text = "Base Operational Cost ($)"
        '
        'txtBaseCost
        '
        Me.txtBaseCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SpecificationGeneratorBindingSource, "BaseCost", True))
        Me.txtBaseCost.Location = New System.Drawing.Point(158, 66)
        Me.txtBaseCost.Name = "txtBaseCost"
        Me.txtBaseCost.Size = New System.Drawing.Size(148, 20)
        Me.txtBaseCost.TabIndex = 1
        '
        'labBaseWeight
        '
        Me.labBaseWeight.AutoSize = True
        Me.labBaseWeight.Location = New System.Drawing.Point(19, 155)
        Me.labBaseWeight.Name = "labBaseWeight"
        Me.labBaseWeight.Size = New System.Drawing.Size(90, 13)
        Me.labBaseWeight.TabIndex = 0
        Me.labBaseWeight.Text = "Base Weight (lbs)"
        '
        'labCostMult
        '
        Me.labCostMult.AutoSize = True
        Me.labCostMult.Location = New System.Drawing.Point(353, 69)
        Me.labCostMult.Name = "labCostMult"
        Me.labCostMult.Size = New System.Drawing.Size(72, 13)
        Me.labCostMult.TabIndex = 0
        Me.labCostMult.Text = "Cost Multiplier"
        '
        'labBaseCost
        '
        Me.labBaseCost.AutoSize = True
        Me.labBaseCost.Location = New System.Drawing.Point(19, 69)
        Me.labBaseCost.Name = "labBaseCost"
        Me.labBaseCost.Size = New System.Drawing.Size(70, 13)
        Me.labBaseCost.TabIndex = 0
        Me.labBaseCost.Text = "Base Cost ($)"
        '
        'labMultInst
        '
        Me.labMultInst.AutoSize = True
        Me.labMultInst.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMultInst.Location = New System.Drawing.Point(336, 26)
        Me.labMultInst.Name = "labMultInst"
        Me.labMultInst.Size = New System.Drawing.Size(312, 16)
        Me.labMultInst.TabIndex = 3
        Me.labMultInst.Text = "Multipliers multiply the default property ({0})."
        '
        'ucSpecGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbFailModes)
        Me.Controls.Add(Me.gbProps)
        Me.Controls.Add(Me.gbName)
        Me.Name = "ucSpecGenerator"
        Me.Size = New System.Drawing.Size(704, 488)
        Me.gbName.ResumeLayout(False)
        Me.gbName.PerformLayout()
        CType(Me.SpecificationGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFailModes.ResumeLayout(False)
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbProps.ResumeLayout(False)
        Me.gbProps.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gbName As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtNamePat As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbFailModes As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbProps As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridFailModes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtCostMult As TextBox
    Protected Friend WithEvents txtBaseCost As TextBox
    Protected Friend WithEvents labCostMult As Label
    Protected Friend WithEvents labBaseCost As Label
    Protected Friend WithEvents txtVolMult As TextBox
    Protected Friend WithEvents txtWeightMult As TextBox
    Protected Friend WithEvents txtBaseVol As TextBox
    Protected Friend WithEvents labVolMult As Label
    Protected Friend WithEvents txtBaseWeight As TextBox
    Protected Friend WithEvents labWeightMult As Label
    Protected Friend WithEvents labBaseVol As Label
    Protected Friend WithEvents labBaseWeight As Label
    Protected Friend WithEvents txtOpCostMult As TextBox
    Protected Friend WithEvents txtBaseOpCost As TextBox
    Protected Friend WithEvents labOpCostMult As Label
    Protected Friend WithEvents labBaseOpCost As Label
    Protected Friend WithEvents btnInsertTag As Button
    Protected Friend WithEvents comboNameTags As ComboBox
    Protected Friend WithEvents SpecificationGeneratorBindingSource As BindingSource
    Protected Friend WithEvents FailureModeBindingSource As BindingSource
    Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents labMultInst As Label
    Protected Friend WithEvents labBaseInst As Label
End Class
