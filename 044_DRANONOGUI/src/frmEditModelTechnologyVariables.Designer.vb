<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditModelTechnologyVariables
    Inherits DRANONO.GUI.TMOModelForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelTechnologyVariables))
        Me.txtNumVar2Add = New System.Windows.Forms.TextBox()
        Me.gridTecVars = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddVar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelVar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyVar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVarCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemVarCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVarCopyClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemVarPasteClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVarShowAllMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologyVariableBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelTecVars = New System.Windows.Forms.Button()
        Me.btnAddTecVar = New System.Windows.Forms.Button()
        Me.gridRanges = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsVarRngs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRngsCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemRngsCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemRngsShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.DateRangeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspVarRanges = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspVariables = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsVars.SuspendLayout()
        CType(Me.ModelTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsVarRngs.SuspendLayout()
        CType(Me.DateRangeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspVarRanges.SuspendLayout()
        Me.cspVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 487)
        Me.panFormBtns.Size = New System.Drawing.Size(760, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 516)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 516)
        Me.tspBottom.Size = New System.Drawing.Size(760, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(760, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 516)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(760, 49)
        '
        'txtNumVar2Add
        '
        Me.txtNumVar2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumVar2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumVar2Add.Location = New System.Drawing.Point(668, 172)
        Me.txtNumVar2Add.Name = "txtNumVar2Add"
        Me.txtNumVar2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNumVar2Add.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtNumVar2Add, "Enter the number of options to add")
        '
        'gridTecVars
        '
        Me.gridTecVars.AllowDelete = True
        Me.gridTecVars.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTecVars.AllowFiltering = True
        Me.gridTecVars.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridTecVars.AutoClipboard = True
        Me.gridTecVars.AutoGenerateColumns = False
        Me.gridTecVars.ColumnInfo = resources.GetString("gridTecVars.ColumnInfo")
        Me.gridTecVars.ContextMenuStrip = Me.cmsVars
        Me.gridTecVars.DataSource = Me.ModelTechnologyVariableBindingSource
        Me.gridTecVars.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecVars.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridTecVars.ExtendLastCol = True
        Me.gridTecVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridTecVars.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecVars.Location = New System.Drawing.Point(3, 3)
        Me.gridTecVars.Name = "gridTecVars"
        Me.gridTecVars.Rows.Count = 1
        Me.gridTecVars.Rows.DefaultSize = 17
        Me.gridTecVars.ShowCellLabels = True
        Me.gridTecVars.Size = New System.Drawing.Size(754, 163)
        Me.gridTecVars.StyleInfo = resources.GetString("gridTecVars.StyleInfo")
        Me.gridTecVars.TabIndex = 1
        Me.gridTecVars.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsVars
        '
        Me.cmsVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddVar, Me.cmsItemDelVar, Me.cmsItemCopyVar, Me.ToolStripSeparator3, Me.cmsItemVarCopyWithHead, Me.cmsItemVarCopyWithoutHead, Me.ToolStripSeparator5, Me.cmsItemVarCopyClip, Me.cmsItemVarPasteClip, Me.ToolStripMenuItem2, Me.cmsItemVarShowAllMessages})
        Me.cmsVars.Name = "cmsFuncs"
        Me.cmsVars.Size = New System.Drawing.Size(264, 198)
        '
        'cmsItemAddVar
        '
        Me.cmsItemAddVar.Name = "cmsItemAddVar"
        Me.cmsItemAddVar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddVar.Text = "Add Variable"
        '
        'cmsItemDelVar
        '
        Me.cmsItemDelVar.Image = CType(resources.GetObject("cmsItemDelVar.Image"), System.Drawing.Image)
        Me.cmsItemDelVar.Name = "cmsItemDelVar"
        Me.cmsItemDelVar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelVar.Text = "Delete Variable"
        '
        'cmsItemCopyVar
        '
        Me.cmsItemCopyVar.Name = "cmsItemCopyVar"
        Me.cmsItemCopyVar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyVar.Text = "Copy Variable"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarCopyWithHead
        '
        Me.cmsItemVarCopyWithHead.Name = "cmsItemVarCopyWithHead"
        Me.cmsItemVarCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemVarCopyWithoutHead
        '
        Me.cmsItemVarCopyWithoutHead.Name = "cmsItemVarCopyWithoutHead"
        Me.cmsItemVarCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemVarCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarCopyClip
        '
        Me.cmsItemVarCopyClip.Name = "cmsItemVarCopyClip"
        Me.cmsItemVarCopyClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarCopyClip.Text = "Copy Variable to Clipboard"
        '
        'cmsItemVarPasteClip
        '
        Me.cmsItemVarPasteClip.Name = "cmsItemVarPasteClip"
        Me.cmsItemVarPasteClip.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarPasteClip.Text = "Paste Variable from Clipboard"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarShowAllMessages
        '
        Me.cmsItemVarShowAllMessages.Name = "cmsItemVarShowAllMessages"
        Me.cmsItemVarShowAllMessages.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarShowAllMessages.Text = "Show All Messages"
        '
        'ModelTechnologyVariableBindingSource
        '
        Me.ModelTechnologyVariableBindingSource.DataSource = GetType(ModelTechnologyVariable)
        '
        'btnDelTecVars
        '
        Me.btnDelTecVars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTecVars.Location = New System.Drawing.Point(606, 170)
        Me.btnDelTecVars.Name = "btnDelTecVars"
        Me.btnDelTecVars.Size = New System.Drawing.Size(56, 23)
        Me.btnDelTecVars.TabIndex = 2
        Me.btnDelTecVars.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelTecVars, "Delete currently selected option(s)")
        Me.btnDelTecVars.UseVisualStyleBackColor = True
        '
        'btnAddTecVar
        '
        Me.btnAddTecVar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddTecVar.Location = New System.Drawing.Point(714, 170)
        Me.btnAddTecVar.Name = "btnAddTecVar"
        Me.btnAddTecVar.Size = New System.Drawing.Size(43, 23)
        Me.btnAddTecVar.TabIndex = 4
        Me.btnAddTecVar.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddTecVar, "Add new options to the list")
        Me.btnAddTecVar.UseVisualStyleBackColor = True
        '
        'gridRanges
        '
        Me.gridRanges.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRanges.AllowFiltering = True
        Me.gridRanges.AutoClipboard = True
        Me.gridRanges.AutoGenerateColumns = False
        Me.gridRanges.ColumnInfo = resources.GetString("gridRanges.ColumnInfo")
        Me.gridRanges.ContextMenuStrip = Me.cmsVarRngs
        Me.gridRanges.DataSource = Me.DateRangeBindingSource
        Me.gridRanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRanges.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridRanges.ExtendLastCol = True
        Me.gridRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridRanges.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRanges.Location = New System.Drawing.Point(0, 0)
        Me.gridRanges.Name = "gridRanges"
        Me.gridRanges.Rows.Count = 1
        Me.gridRanges.Rows.DefaultSize = 17
        Me.gridRanges.ShowCellLabels = True
        Me.gridRanges.Size = New System.Drawing.Size(760, 189)
        Me.gridRanges.TabIndex = 0
        Me.gridRanges.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsVarRngs
        '
        Me.cmsVarRngs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRngsCopyWithHead, Me.cmsItemRngsCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemRngsShowAllMsgs})
        Me.cmsVarRngs.Name = "cmsVarRngs"
        Me.cmsVarRngs.Size = New System.Drawing.Size(264, 76)
        '
        'cmsItemRngsCopyWithHead
        '
        Me.cmsItemRngsCopyWithHead.Name = "cmsItemRngsCopyWithHead"
        Me.cmsItemRngsCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRngsCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemRngsCopyWithoutHead
        '
        Me.cmsItemRngsCopyWithoutHead.Name = "cmsItemRngsCopyWithoutHead"
        Me.cmsItemRngsCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemRngsCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRngsCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemRngsShowAllMsgs
        '
        Me.cmsItemRngsShowAllMsgs.Name = "cmsItemRngsShowAllMsgs"
        Me.cmsItemRngsShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemRngsShowAllMsgs.Text = "Show All Messages"
        '
        'DateRangeBindingSource
        '
        Me.DateRangeBindingSource.DataSource = GetType(DateRange)
        '
        'cscMain
        '
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspVarRanges)
        Me.cscMain.Panels.Add(Me.cspVariables)
        Me.cscMain.Size = New System.Drawing.Size(760, 438)
        Me.cscMain.TabIndex = 6
        '
        'cspVarRanges
        '
        Me.cspVarRanges.Collapsible = True
        Me.cspVarRanges.Controls.Add(Me.gridRanges)
        Me.cspVarRanges.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspVarRanges.Height = 217
        Me.cspVarRanges.Location = New System.Drawing.Point(0, 249)
        Me.cspVarRanges.Name = "cspVarRanges"
        Me.cspVarRanges.Size = New System.Drawing.Size(760, 189)
        Me.cspVarRanges.TabIndex = 0
        Me.cspVarRanges.Text = "Variable Ranges"
        '
        'cspVariables
        '
        Me.cspVariables.Collapsible = True
        Me.cspVariables.Controls.Add(Me.gridTecVars)
        Me.cspVariables.Controls.Add(Me.txtNumVar2Add)
        Me.cspVariables.Controls.Add(Me.btnAddTecVar)
        Me.cspVariables.Controls.Add(Me.btnDelTecVars)
        Me.cspVariables.Height = 100
        Me.cspVariables.Location = New System.Drawing.Point(0, 21)
        Me.cspVariables.Name = "cspVariables"
        Me.cspVariables.Size = New System.Drawing.Size(760, 196)
        Me.cspVariables.TabIndex = 1
        Me.cspVariables.Text = "Variables"
        '
        'frmEditModelTechnologyVariables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 538)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(200, 200)
        Me.Name = "frmEditModelTechnologyVariables"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Technology Variables"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsVars.ResumeLayout(False)
        CType(Me.ModelTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsVarRngs.ResumeLayout(False)
        CType(Me.DateRangeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspVarRanges.ResumeLayout(False)
        Me.cspVariables.ResumeLayout(False)
        Me.cspVariables.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnAddTecVar As System.Windows.Forms.Button
    Protected Friend WithEvents gridTecVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNumVar2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents cmsVars As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnDelTecVars As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemAddVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ModelTechnologyVariableBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridRanges As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DateRangeBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsVarRngs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemRngsCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRngsCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemRngsShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarShowAllMessages As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarCopyClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspVarRanges As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspVariables As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
