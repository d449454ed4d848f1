<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetBridgeCostEffects
    Inherits DRANONO.GUI.TMOBridgeBuyForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGetBridgeCostEffects))
        Me.panMain = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gridSubopts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.TechnologySuboptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridConSustEffs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.labInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridConSustEffs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 678)
        Me.panFormBtns.Size = New System.Drawing.Size(1043, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 707)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 707)
        Me.tspBottom.Size = New System.Drawing.Size(1043, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1043, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 707)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1043, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.SplitContainer1)
        Me.panMain.Controls.Add(Me.labInstructions)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1043, 629)
        Me.panMain.TabIndex = 11
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 150)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gridSubopts)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gridConSustEffs)
        Me.SplitContainer1.Size = New System.Drawing.Size(1037, 476)
        Me.SplitContainer1.SplitterDistance = 345
        Me.SplitContainer1.TabIndex = 4
        '
        'gridSubopts
        '
        Me.gridSubopts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSubopts.AllowEditing = False
        Me.gridSubopts.AllowFiltering = True
        Me.gridSubopts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridSubopts.AutoClipboard = True
        Me.gridSubopts.AutoGenerateColumns = False
        Me.gridSubopts.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:63;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridSubopts.DataSource = Me.TechnologySuboptionBindingSource
        Me.gridSubopts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSubopts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSubopts.ExtendLastCol = True
        Me.gridSubopts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubopts.Location = New System.Drawing.Point(0, 0)
        Me.gridSubopts.Name = "gridSubopts"
        Me.gridSubopts.Rows.Count = 1
        Me.gridSubopts.Rows.DefaultSize = 17
        Me.gridSubopts.ShowCellLabels = True
        Me.gridSubopts.Size = New System.Drawing.Size(345, 476)
        Me.gridSubopts.TabIndex = 0
        '
        'TechnologySuboptionBindingSource
        '
        Me.TechnologySuboptionBindingSource.DataSource = GetType(TechnologySuboption)
        '
        'gridConSustEffs
        '
        Me.gridConSustEffs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridConSustEffs.AllowFiltering = True
        Me.gridConSustEffs.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        Me.gridConSustEffs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridConSustEffs.AutoClipboard = True
        Me.gridConSustEffs.AutoGenerateColumns = False
        Me.gridConSustEffs.ColumnInfo = resources.GetString("gridConSustEffs.ColumnInfo")
        Me.gridConSustEffs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridConSustEffs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridConSustEffs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridConSustEffs.Location = New System.Drawing.Point(0, 0)
        Me.gridConSustEffs.Name = "gridConSustEffs"
        Me.gridConSustEffs.Rows.Count = 2
        Me.gridConSustEffs.Rows.DefaultSize = 17
        Me.gridConSustEffs.ShowCellLabels = True
        Me.gridConSustEffs.Rows.Fixed = 2
        Me.gridConSustEffs.Size = New System.Drawing.Size(688, 476)
        Me.gridConSustEffs.TabIndex = 3
        '
        'labInstructions
        '
        Me.labInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labInstructions.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstructions.Location = New System.Drawing.Point(3, 3)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(1037, 141)
        Me.labInstructions.TabIndex = 2
        Me.labInstructions.Text = "C1SuperLabel1"
        Me.labInstructions.UseMnemonic = True
        '
        'frmGetBridgeCostEffects
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1043, 729)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmGetBridgeCostEffects"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Enter Bridge-Buy Cost Effects"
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
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridConSustEffs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents labInstructions As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents gridConSustEffs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridSubopts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents TechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
End Class
