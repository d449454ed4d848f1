Imports C1.Win.C1SuperTooltip

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucParamStudy
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucParamStudy))
        Me.cscParamStudy = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFixComplexVars = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panChooseSpecs = New System.Windows.Forms.Panel()
        Me.cddcRealizations = New C1.Win.C1Input.C1DropDownControl()
        Me.gridComplexVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.VariableBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspFixOtherVars = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panFixVarFeatures = New System.Windows.Forms.Panel()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspSelectParamSpecs = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panFixComplexVarFeatures = New System.Windows.Forms.Panel()
        Me.gridRealizations = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.RealizationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SpecificationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ComplexVariableBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.cscParamStudy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscParamStudy.SuspendLayout()
        Me.cspFixComplexVars.SuspendLayout()
        Me.panChooseSpecs.SuspendLayout()
        CType(Me.cddcRealizations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridComplexVars, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VariableBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspFixOtherVars.SuspendLayout()
        Me.panFixVarFeatures.SuspendLayout()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspSelectParamSpecs.SuspendLayout()
        Me.panFixComplexVarFeatures.SuspendLayout()
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RealizationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpecificationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComplexVariableBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cscParamStudy
        '
        Me.cscParamStudy.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscParamStudy.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscParamStudy.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscParamStudy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscParamStudy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscParamStudy.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscParamStudy.Location = New System.Drawing.Point(0, 0)
        Me.cscParamStudy.Name = "cscParamStudy"
        Me.cscParamStudy.Panels.Add(Me.cspFixComplexVars)
        Me.cscParamStudy.Panels.Add(Me.cspFixOtherVars)
        Me.cscParamStudy.Panels.Add(Me.cspSelectParamSpecs)
        Me.cscParamStudy.Size = New System.Drawing.Size(737, 595)
        Me.cscParamStudy.TabIndex = 0
        '
        'cspFixComplexVars
        '
        Me.cspFixComplexVars.Collapsible = True
        Me.cspFixComplexVars.Controls.Add(Me.panChooseSpecs)
        Me.cspFixComplexVars.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspFixComplexVars.Height = 205
        Me.cspFixComplexVars.Location = New System.Drawing.Point(0, 420)
        Me.cspFixComplexVars.Name = "cspFixComplexVars"
        Me.cspFixComplexVars.Size = New System.Drawing.Size(737, 175)
        Me.cspFixComplexVars.SizeRatio = 34.642R
        Me.cspFixComplexVars.TabIndex = 1
        Me.cspFixComplexVars.Text = "Fix Variable Complex Design Options"
        '
        'panChooseSpecs
        '
        Me.panChooseSpecs.Controls.Add(Me.cddcRealizations)
        Me.panChooseSpecs.Controls.Add(Me.gridComplexVars)
        Me.panChooseSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panChooseSpecs.Location = New System.Drawing.Point(0, 0)
        Me.panChooseSpecs.Name = "panChooseSpecs"
        Me.panChooseSpecs.Size = New System.Drawing.Size(737, 175)
        Me.panChooseSpecs.TabIndex = 0
        '
        'cddcRealizations
        '
        Me.cddcRealizations.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcRealizations.Location = New System.Drawing.Point(182, 29)
        Me.cddcRealizations.Name = "cddcRealizations"
        Me.cddcRealizations.Size = New System.Drawing.Size(134, 20)
        Me.cddcRealizations.TabIndex = 10
        Me.cddcRealizations.Tag = Nothing
        Me.cddcRealizations.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridComplexVars
        '
        Me.gridComplexVars.AutoGenerateColumns = False
        Me.gridComplexVars.ColumnInfo = resources.GetString("gridComplexVars.ColumnInfo")
        Me.gridComplexVars.DataSource = Me.VariableBindingSource
        Me.gridComplexVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridComplexVars.ExtendLastCol = True
        Me.gridComplexVars.Location = New System.Drawing.Point(0, 0)
        Me.gridComplexVars.Name = "gridComplexVars"
        Me.gridComplexVars.Rows.Count = 1
        Me.gridComplexVars.Rows.DefaultSize = 19
        Me.gridComplexVars.Size = New System.Drawing.Size(737, 175)
        Me.gridComplexVars.TabIndex = 0
        '
        'VariableBindingSource
        '
        Me.VariableBindingSource.DataSource = GetType(VariableSelection)
        '
        'cspFixOtherVars
        '
        Me.cspFixOtherVars.Collapsible = True
        Me.cspFixOtherVars.Controls.Add(Me.panFixVarFeatures)
        Me.cspFixOtherVars.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspFixOtherVars.Height = 191
        Me.cspFixOtherVars.Location = New System.Drawing.Point(0, 225)
        Me.cspFixOtherVars.Name = "cspFixOtherVars"
        Me.cspFixOtherVars.Size = New System.Drawing.Size(737, 161)
        Me.cspFixOtherVars.TabIndex = 0
        Me.cspFixOtherVars.Text = "Fix Other Variable Microgrid Features"
        '
        'panFixVarFeatures
        '
        Me.panFixVarFeatures.AutoScroll = True
        Me.panFixVarFeatures.Controls.Add(Me.cddcSpecs)
        Me.panFixVarFeatures.Controls.Add(Me.gridVars)
        Me.panFixVarFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panFixVarFeatures.Location = New System.Drawing.Point(0, 0)
        Me.panFixVarFeatures.Name = "panFixVarFeatures"
        Me.panFixVarFeatures.Size = New System.Drawing.Size(737, 161)
        Me.panFixVarFeatures.TabIndex = 0
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(182, 26)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcSpecs.TabIndex = 9
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridVars
        '
        Me.gridVars.AutoGenerateColumns = False
        Me.gridVars.ColumnInfo = resources.GetString("gridVars.ColumnInfo")
        Me.gridVars.DataSource = Me.VariableBindingSource
        Me.gridVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridVars.ExtendLastCol = True
        Me.gridVars.Location = New System.Drawing.Point(0, 0)
        Me.gridVars.Name = "gridVars"
        Me.gridVars.Rows.Count = 1
        Me.gridVars.Rows.DefaultSize = 19
        Me.gridVars.Size = New System.Drawing.Size(737, 161)
        Me.gridVars.TabIndex = 0
        '
        'cspSelectParamSpecs
        '
        Me.cspSelectParamSpecs.Controls.Add(Me.panFixComplexVarFeatures)
        Me.cspSelectParamSpecs.Height = 191
        Me.cspSelectParamSpecs.Location = New System.Drawing.Point(0, 21)
        Me.cspSelectParamSpecs.Name = "cspSelectParamSpecs"
        Me.cspSelectParamSpecs.Size = New System.Drawing.Size(737, 170)
        Me.cspSelectParamSpecs.TabIndex = 2
        Me.cspSelectParamSpecs.Text = "Select Included Specifications"
        '
        'panFixComplexVarFeatures
        '
        Me.panFixComplexVarFeatures.AutoScroll = True
        Me.panFixComplexVarFeatures.Controls.Add(Me.gridRealizations)
        Me.panFixComplexVarFeatures.Controls.Add(Me.gridSpecs)
        Me.panFixComplexVarFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panFixComplexVarFeatures.Location = New System.Drawing.Point(0, 0)
        Me.panFixComplexVarFeatures.Name = "panFixComplexVarFeatures"
        Me.panFixComplexVarFeatures.Size = New System.Drawing.Size(737, 170)
        Me.panFixComplexVarFeatures.TabIndex = 1
        '
        'gridRealizations
        '
        Me.gridRealizations.AllowFiltering = True
        Me.gridRealizations.AutoGenerateColumns = False
        Me.gridRealizations.ColumnInfo = resources.GetString("gridRealizations.ColumnInfo")
        Me.gridRealizations.DataSource = Me.RealizationBindingSource
        Me.gridRealizations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRealizations.ExtendLastCol = True
        Me.gridRealizations.Location = New System.Drawing.Point(0, 0)
        Me.gridRealizations.Name = "gridRealizations"
        Me.gridRealizations.Rows.Count = 1
        Me.gridRealizations.Rows.DefaultSize = 19
        Me.gridRealizations.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridRealizations.Size = New System.Drawing.Size(737, 170)
        Me.gridRealizations.TabIndex = 1
        '
        'RealizationBindingSource
        '
        Me.RealizationBindingSource.DataSource = GetType(MicrogridDesignOptionRealization)
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowFiltering = True
        Me.gridSpecs.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.DataSource = Me.SpecificationBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.Location = New System.Drawing.Point(0, 0)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.Rows.Count = 2
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Rows.Fixed = 2
        Me.gridSpecs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridSpecs.Size = New System.Drawing.Size(737, 170)
        Me.gridSpecs.TabIndex = 0
        '
        'SpecificationBindingSource
        '
        Me.SpecificationBindingSource.DataSource = GetType(Specification)
        '
        'ComplexVariableBindingSource
        '
        Me.ComplexVariableBindingSource.DataSource = GetType(ComplexVariableSelection)
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucParamStudy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscParamStudy)
        Me.Name = "ucParamStudy"
        Me.Size = New System.Drawing.Size(737, 595)
        CType(Me.cscParamStudy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscParamStudy.ResumeLayout(False)
        Me.cspFixComplexVars.ResumeLayout(False)
        Me.panChooseSpecs.ResumeLayout(False)
        CType(Me.cddcRealizations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridComplexVars, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VariableBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspFixOtherVars.ResumeLayout(False)
        Me.panFixVarFeatures.ResumeLayout(False)
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspSelectParamSpecs.ResumeLayout(False)
        Me.panFixComplexVarFeatures.ResumeLayout(False)
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RealizationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpecificationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComplexVariableBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents cscParamStudy As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFixOtherVars As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspFixComplexVars As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents panFixVarFeatures As System.Windows.Forms.Panel
    Protected Friend WithEvents panChooseSpecs As System.Windows.Forms.Panel
    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SpecificationBindingSource As BindingSource
    Protected Friend WithEvents gridVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents VariableBindingSource As BindingSource
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cspSelectParamSpecs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents panFixComplexVarFeatures As Panel
    Protected Friend WithEvents gridComplexVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ComplexVariableBindingSource As BindingSource
    Protected Friend WithEvents cddcRealizations As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridRealizations As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents RealizationBindingSource As BindingSource
    Protected Friend WithEvents toolTip As C1SuperTooltip
End Class
