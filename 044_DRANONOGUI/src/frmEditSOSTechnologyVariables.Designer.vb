Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports DRANONO.Time

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSTechnologyVariables
    Inherits TMOSOSForm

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSTechnologyVariables))
        Me.splitMain = New System.Windows.Forms.SplitContainer
        Me.gbVariables = New System.Windows.Forms.GroupBox
        Me.txtNumVar2Add = New System.Windows.Forms.TextBox
        Me.gridTecVars = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddVar = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemDelVar = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemCopyVar = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemVarCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemVarCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemVarCopyClip = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemVarPasteClip = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemVarShowAllMessages = New System.Windows.Forms.ToolStripMenuItem
        Me.SOSTechnologyVariableBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelTecVars = New System.Windows.Forms.Button
        Me.btnAddTecVar = New System.Windows.Forms.Button
        Me.gbRanges = New Common.Identified.GUI.StringIDBoundGroupBox
        Me.gridRanges = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsVarRngs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRngsCopyWithHead = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemRngsCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsItemRngsShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem
        Me.DateRangeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.gbVariables.SuspendLayout()
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsVars.SuspendLayout()
        CType(Me.SOSTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRanges.SuspendLayout()
        CType(Me.gridRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsVarRngs.SuspendLayout()
        CType(Me.DateRangeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 487)
        Me.panFormBtns.Size = New System.Drawing.Size(760, 29)
        Me.tspLeft.Size = New System.Drawing.Size(0, 516)
        Me.tspBottom.Location = New System.Drawing.Point(0, 516)
        Me.tspBottom.Size = New System.Drawing.Size(760, 0)
        Me.tspRight.Location = New System.Drawing.Point(760, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 516)
        Me.tspTop.Size = New System.Drawing.Size(760, 49)
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.gbVariables)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.AutoScroll = True
        Me.splitMain.Panel2.Controls.Add(Me.gbRanges)
        Me.splitMain.Size = New System.Drawing.Size(760, 438)
        Me.splitMain.SplitterDistance = 212
        Me.splitMain.TabIndex = 4
        '
        'gbVariables
        '
        Me.gbVariables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbVariables.Controls.Add(Me.txtNumVar2Add)
        Me.gbVariables.Controls.Add(Me.gridTecVars)
        Me.gbVariables.Controls.Add(Me.btnDelTecVars)
        Me.gbVariables.Controls.Add(Me.btnAddTecVar)
        Me.gbVariables.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbVariables.ForeColor = System.Drawing.Color.Black
        Me.gbVariables.Location = New System.Drawing.Point(3, 3)
        Me.gbVariables.Name = "gbVariables"
        Me.gbVariables.Size = New System.Drawing.Size(754, 206)
        Me.gbVariables.TabIndex = 8
        Me.gbVariables.TabStop = False
        Me.gbVariables.Text = "Variables"
        '
        'txtNumVar2Add
        '
        Me.txtNumVar2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumVar2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumVar2Add.Location = New System.Drawing.Point(659, 179)
        Me.txtNumVar2Add.Name = "txtNumVar2Add"
        Me.txtNumVar2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNumVar2Add.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtNumVar2Add, "Enter the number of options to add")
        '
        'gridTecVars
        '
        Me.gridTecVars.AllowDelete = True
        Me.gridTecVars.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTecVars.AllowFiltering = True
        Me.gridTecVars.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTecVars.AutoClipboard = True
        Me.gridTecVars.AutoGenerateColumns = False
        Me.gridTecVars.ColumnInfo = resources.GetString("gridTecVars.ColumnInfo")
        Me.gridTecVars.ContextMenuStrip = Me.cmsVars
        Me.gridTecVars.DataSource = Me.SOSTechnologyVariableBindingSource
        Me.gridTecVars.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecVars.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridTecVars.ExtendLastCol = True
        Me.gridTecVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridTecVars.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecVars.Location = New System.Drawing.Point(6, 19)
        Me.gridTecVars.Name = "gridTecVars"
        Me.gridTecVars.Rows.Count = 1
        Me.gridTecVars.Rows.DefaultSize = 17
        Me.gridTecVars.ShowCellLabels = True
        Me.gridTecVars.Size = New System.Drawing.Size(742, 154)
        Me.gridTecVars.StyleInfo = resources.GetString("gridTecVars.StyleInfo")
        Me.gridTecVars.TabIndex = 1
        '
        'cmsVars
        '
        Me.cmsVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddVar, Me.cmsItemDelVar, Me.cmsItemCopyVar, Me.ToolStripSeparator3, Me.cmsItemVarCopyWithHead, Me.cmsItemVarCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemVarCopyClip, Me.cmsItemVarPasteClip, Me.ToolStripSeparator5, Me.cmsItemVarShowAllMessages})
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
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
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
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVarShowAllMessages
        '
        Me.cmsItemVarShowAllMessages.Name = "cmsItemVarShowAllMessages"
        Me.cmsItemVarShowAllMessages.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVarShowAllMessages.Text = "Show All Messages"
        '
        'SOSTechnologyVariableBindingSource
        '
        Me.SOSTechnologyVariableBindingSource.DataSource = GetType(SOSTechnologyVariable)
        '
        'btnDelTecVars
        '
        Me.btnDelTecVars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTecVars.Location = New System.Drawing.Point(597, 177)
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
        Me.btnAddTecVar.Location = New System.Drawing.Point(705, 177)
        Me.btnAddTecVar.Name = "btnAddTecVar"
        Me.btnAddTecVar.Size = New System.Drawing.Size(43, 23)
        Me.btnAddTecVar.TabIndex = 4
        Me.btnAddTecVar.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddTecVar, "Add new options to the list")
        Me.btnAddTecVar.UseVisualStyleBackColor = True
        '
        'gbRanges
        '
        Me.gbRanges.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbRanges.Controls.Add(Me.gridRanges)
        Me.gbRanges.EmptyString = "Variable Ranges"
        Me.gbRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRanges.ForeColor = System.Drawing.Color.Black
        Me.gbRanges.Location = New System.Drawing.Point(3, 3)
        Me.gbRanges.Name = "gbRanges"
        Me.gbRanges.Size = New System.Drawing.Size(754, 216)
        Me.gbRanges.StringIdentified = Nothing
        Me.gbRanges.TabIndex = 1
        Me.gbRanges.TabStop = False
        Me.gbRanges.TemplateString = "Variable ""%s"" Ranges"
        Me.gbRanges.Text = "Variable Ranges"
        '
        'gridRanges
        '
        Me.gridRanges.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRanges.AllowFiltering = True
        Me.gridRanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRanges.AutoClipboard = True
        Me.gridRanges.AutoGenerateColumns = False
        Me.gridRanges.ColumnInfo = resources.GetString("gridRanges.ColumnInfo")
        Me.gridRanges.ContextMenuStrip = Me.cmsVarRngs
        Me.gridRanges.DataSource = Me.DateRangeBindingSource
        Me.gridRanges.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridRanges.ExtendLastCol = True
        Me.gridRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridRanges.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRanges.Location = New System.Drawing.Point(6, 16)
        Me.gridRanges.Name = "gridRanges"
        Me.gridRanges.Rows.Count = 1
        Me.gridRanges.Rows.DefaultSize = 17
        Me.gridRanges.ShowCellLabels = True
        Me.gridRanges.Size = New System.Drawing.Size(742, 194)
        Me.gridRanges.TabIndex = 0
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
        'frmEditSOSTechnologyVariables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 538)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(600, 500)
        Me.Name = "frmEditSOSTechnologyVariables"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit System of Systems Technology Variables"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.gbVariables.ResumeLayout(False)
        Me.gbVariables.PerformLayout()
        CType(Me.gridTecVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsVars.ResumeLayout(False)
        CType(Me.SOSTechnologyVariableBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRanges.ResumeLayout(False)
        CType(Me.gridRanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsVarRngs.ResumeLayout(False)
        CType(Me.DateRangeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnAddTecVar As System.Windows.Forms.Button
    Protected Friend WithEvents gridTecVars As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNumVar2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbVariables As System.Windows.Forms.GroupBox
    Protected Friend WithEvents cmsVars As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnDelTecVars As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemAddVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyVar As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents SOSTechnologyVariableBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gbRanges As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gridRanges As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DateRangeBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsVarRngs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemRngsCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRngsCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemRngsShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemVarShowAllMessages As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarCopyClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemVarPasteClip As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
