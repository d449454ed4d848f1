<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEnterpriseTechOptControl
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Dim CentralTabMinimumSize1 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEnterpriseTechOptControl))
        Me.ccdStructure = New C1.Win.C1Command.C1CommandDock()
        Me.cdtStructure = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpStructure = New C1.Win.C1Command.C1DockingTabPage()
        Me.cspEnterpriseOptions = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFilters = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.btnClearFilters = New System.Windows.Forms.Button()
        Me.btnAddFilter = New System.Windows.Forms.Button()
        Me.txtFilterString = New System.Windows.Forms.TextBox()
        Me.comboContainment = New System.Windows.Forms.ComboBox()
        Me.comboColumn = New System.Windows.Forms.ComboBox()
        Me.labOpts = New System.Windows.Forms.Label()
        Me.gridOptionFilters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.comboShowOrHide = New System.Windows.Forms.ComboBox()
        Me.cspTechOpts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridOptions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnClearChecks = New System.Windows.Forms.Button()
        CType(Me.ccdStructure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdStructure.SuspendLayout()
        CType(Me.cdtStructure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtStructure.SuspendLayout()
        Me.cdtpStructure.SuspendLayout()
        CType(Me.cspEnterpriseOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspEnterpriseOptions.SuspendLayout()
        Me.cspFilters.SuspendLayout()
        CType(Me.gridOptionFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspTechOpts.SuspendLayout()
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdStructure
        '
        CentralTabMinimumSize1.Width = 20
        CentralTabMinimumSize1.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdStructure.CentralTabMinimumSize = CentralTabMinimumSize1
        Me.ccdStructure.Controls.Add(Me.cdtStructure)
        Me.ccdStructure.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdStructure.Id = 1
        Me.ccdStructure.Location = New System.Drawing.Point(0, 0)
        Me.ccdStructure.Name = "ccdStructure"
        Me.ccdStructure.Size = New System.Drawing.Size(449, 745)
        '
        'cdtStructure
        '
        Me.cdtStructure.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtStructure.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtStructure.CanAutoHide = True
        Me.cdtStructure.CanMoveTabs = True
        Me.cdtStructure.Controls.Add(Me.cdtpStructure)
        Me.cdtStructure.Location = New System.Drawing.Point(0, 0)
        Me.cdtStructure.Name = "cdtStructure"
        Me.cdtStructure.ShowCaption = True
        Me.cdtStructure.ShowSingleTab = False
        Me.cdtStructure.Size = New System.Drawing.Size(449, 745)
        Me.cdtStructure.TabIndex = 0
        Me.cdtStructure.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FillHorizontally
        Me.cdtStructure.TabsSpacing = 0
        Me.cdtStructure.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me.cdtStructure.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Black
        Me.cdtStructure.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpStructure
        '
        Me.cdtpStructure.CaptionVisible = True
        Me.cdtpStructure.Controls.Add(Me.cspEnterpriseOptions)
        Me.cdtpStructure.Location = New System.Drawing.Point(0, 0)
        Me.cdtpStructure.Name = "cdtpStructure"
        Me.cdtpStructure.Size = New System.Drawing.Size(446, 744)
        Me.cdtpStructure.TabIndex = 0
        Me.cdtpStructure.Text = "Structure"
        '
        'cspEnterpriseOptions
        '
        Me.cspEnterpriseOptions.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspEnterpriseOptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspEnterpriseOptions.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspEnterpriseOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspEnterpriseOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspEnterpriseOptions.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cspEnterpriseOptions.Location = New System.Drawing.Point(0, 24)
        Me.cspEnterpriseOptions.Name = "cspEnterpriseOptions"
        Me.cspEnterpriseOptions.Panels.Add(Me.cspFilters)
        Me.cspEnterpriseOptions.Panels.Add(Me.cspTechOpts)
        Me.cspEnterpriseOptions.Size = New System.Drawing.Size(446, 720)
        Me.cspEnterpriseOptions.TabIndex = 1
        '
        'cspFilters
        '
        Me.cspFilters.Collapsible = True
        Me.cspFilters.Controls.Add(Me.btnClearFilters)
        Me.cspFilters.Controls.Add(Me.btnAddFilter)
        Me.cspFilters.Controls.Add(Me.txtFilterString)
        Me.cspFilters.Controls.Add(Me.comboContainment)
        Me.cspFilters.Controls.Add(Me.comboColumn)
        Me.cspFilters.Controls.Add(Me.labOpts)
        Me.cspFilters.Controls.Add(Me.gridOptionFilters)
        Me.cspFilters.Controls.Add(Me.comboShowOrHide)
        Me.cspFilters.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspFilters.Height = 281
        Me.cspFilters.Location = New System.Drawing.Point(0, 467)
        Me.cspFilters.Name = "cspFilters"
        Me.cspFilters.Size = New System.Drawing.Size(446, 253)
        Me.cspFilters.SizeRatio = 39.286R
        Me.cspFilters.TabIndex = 0
        Me.cspFilters.Text = "Filters"
        Me.cspFilters.Visible = False
        '
        'btnClearFilters
        '
        Me.btnClearFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearFilters.Location = New System.Drawing.Point(0, 230)
        Me.btnClearFilters.Name = "btnClearFilters"
        Me.btnClearFilters.Size = New System.Drawing.Size(446, 23)
        Me.btnClearFilters.TabIndex = 6
        Me.btnClearFilters.Text = "Clear All Filters"
        Me.btnClearFilters.UseVisualStyleBackColor = True
        '
        'btnAddFilter
        '
        Me.btnAddFilter.Location = New System.Drawing.Point(362, 53)
        Me.btnAddFilter.Name = "btnAddFilter"
        Me.btnAddFilter.Size = New System.Drawing.Size(81, 23)
        Me.btnAddFilter.TabIndex = 4
        Me.btnAddFilter.Text = "Add Filter"
        Me.btnAddFilter.UseVisualStyleBackColor = True
        '
        'txtFilterString
        '
        Me.txtFilterString.Location = New System.Drawing.Point(12, 56)
        Me.txtFilterString.Name = "txtFilterString"
        Me.txtFilterString.Size = New System.Drawing.Size(344, 20)
        Me.txtFilterString.TabIndex = 3
        '
        'comboContainment
        '
        Me.comboContainment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboContainment.FormattingEnabled = True
        Me.comboContainment.Items.AddRange(New Object() {"Starts With", "Contains", "Ends With"})
        Me.comboContainment.Location = New System.Drawing.Point(320, 14)
        Me.comboContainment.Name = "comboContainment"
        Me.comboContainment.Size = New System.Drawing.Size(123, 21)
        Me.comboContainment.TabIndex = 2
        '
        'comboColumn
        '
        Me.comboColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboColumn.FormattingEnabled = True
        Me.comboColumn.Items.AddRange(New Object() {"Option Name", "Owner"})
        Me.comboColumn.Location = New System.Drawing.Point(223, 14)
        Me.comboColumn.Name = "comboColumn"
        Me.comboColumn.Size = New System.Drawing.Size(91, 21)
        Me.comboColumn.TabIndex = 1
        '
        'labOpts
        '
        Me.labOpts.AutoSize = True
        Me.labOpts.Location = New System.Drawing.Point(110, 17)
        Me.labOpts.Name = "labOpts"
        Me.labOpts.Size = New System.Drawing.Size(107, 13)
        Me.labOpts.TabIndex = 0
        Me.labOpts.Text = "Options for which the"
        '
        'gridOptionFilters
        '
        Me.gridOptionFilters.AllowDelete = True
        Me.gridOptionFilters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridOptionFilters.AllowEditing = False
        Me.gridOptionFilters.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridOptionFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridOptionFilters.AutoClipboard = True
        Me.gridOptionFilters.AutoGenerateColumns = False
        Me.gridOptionFilters.ColumnInfo = "2,1,0,0,0,95,Columns:1{Name:""Description"";Caption:""Filter"";Style:""DataType:System.S" &
    "tring;TextAlign:LeftCenter;ImageAlign:CenterCenter;"";}" & vbTab
        Me.gridOptionFilters.ExtendLastCol = True
        Me.gridOptionFilters.Location = New System.Drawing.Point(0, 82)
        Me.gridOptionFilters.Name = "gridOptionFilters"
        Me.gridOptionFilters.Rows.Count = 1
        Me.gridOptionFilters.Rows.DefaultSize = 19
        Me.gridOptionFilters.Size = New System.Drawing.Size(446, 147)
        Me.gridOptionFilters.TabIndex = 5
        '
        'comboShowOrHide
        '
        Me.comboShowOrHide.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboShowOrHide.FormattingEnabled = True
        Me.comboShowOrHide.Items.AddRange(New Object() {"Hide", "Show Only"})
        Me.comboShowOrHide.Location = New System.Drawing.Point(12, 14)
        Me.comboShowOrHide.Name = "comboShowOrHide"
        Me.comboShowOrHide.Size = New System.Drawing.Size(92, 21)
        Me.comboShowOrHide.TabIndex = 0
        '
        'cspTechOpts
        '
        Me.cspTechOpts.Controls.Add(Me.gridOptions)
        Me.cspTechOpts.Controls.Add(Me.btnClearChecks)
        Me.cspTechOpts.Height = 435
        Me.cspTechOpts.Location = New System.Drawing.Point(0, 21)
        Me.cspTechOpts.Name = "cspTechOpts"
        Me.cspTechOpts.Size = New System.Drawing.Size(446, 414)
        Me.cspTechOpts.TabIndex = 1
        Me.cspTechOpts.Text = "Enterprise Technology Options"
        '
        'gridOptions
        '
        Me.gridOptions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridOptions.AutoClipboard = True
        Me.gridOptions.AutoGenerateColumns = False
        Me.gridOptions.ColumnInfo = resources.GetString("gridOptions.ColumnInfo")
        Me.gridOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridOptions.ExtendLastCol = True
        Me.gridOptions.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridOptions.Location = New System.Drawing.Point(0, 0)
        Me.gridOptions.Name = "gridOptions"
        Me.gridOptions.Rows.Count = 1
        Me.gridOptions.Rows.DefaultSize = 19
        Me.gridOptions.ShowCellLabels = True
        Me.gridOptions.Size = New System.Drawing.Size(446, 391)
        Me.gridOptions.TabIndex = 0
        '
        'btnClearChecks
        '
        Me.btnClearChecks.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClearChecks.Location = New System.Drawing.Point(0, 391)
        Me.btnClearChecks.Name = "btnClearChecks"
        Me.btnClearChecks.Size = New System.Drawing.Size(446, 23)
        Me.btnClearChecks.TabIndex = 1
        Me.btnClearChecks.Text = "Clear All Check Boxes"
        Me.btnClearChecks.UseVisualStyleBackColor = True
        '
        'ucEnterpriseTechOptControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ccdStructure)
        Me.Name = "ucEnterpriseTechOptControl"
        Me.Size = New System.Drawing.Size(1155, 745)
        CType(Me.ccdStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdStructure.ResumeLayout(False)
        CType(Me.cdtStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtStructure.ResumeLayout(False)
        Me.cdtpStructure.ResumeLayout(False)
        CType(Me.cspEnterpriseOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspEnterpriseOptions.ResumeLayout(False)
        Me.cspFilters.ResumeLayout(False)
        Me.cspFilters.PerformLayout()
        CType(Me.gridOptionFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspTechOpts.ResumeLayout(False)
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ccdStructure As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtStructure As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpStructure As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cspEnterpriseOptions As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspFilters As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents btnClearFilters As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddFilter As System.Windows.Forms.Button
    Protected Friend WithEvents txtFilterString As System.Windows.Forms.TextBox
    Protected Friend WithEvents comboContainment As System.Windows.Forms.ComboBox
    Protected Friend WithEvents comboColumn As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labOpts As System.Windows.Forms.Label
    Protected Friend WithEvents gridOptionFilters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents comboShowOrHide As System.Windows.Forms.ComboBox
    Protected Friend WithEvents cspTechOpts As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridOptions As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnClearChecks As System.Windows.Forms.Button

End Class
