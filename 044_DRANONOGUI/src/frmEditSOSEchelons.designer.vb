<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSEchelons
    Inherits DRANONO.GUI.TMOSOSForm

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSEchelons))
    Me.gridEchelons = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.cmsEchelons = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cmsItemAddEchelon = New System.Windows.Forms.ToolStripMenuItem()
    Me.cmsItemDelEchelon = New System.Windows.Forms.ToolStripMenuItem()
    Me.cmsItemCopyEchelon = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmsItemEchelonCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
    Me.cmsItemEchelonCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmsItemEditEchelon = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmsItemEchelonShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
    Me.btnAddChildEchelon = New System.Windows.Forms.Button()
    Me.txtNum2Add = New System.Windows.Forms.TextBox()
    Me.panMain = New System.Windows.Forms.Panel()
    Me.btnDelChildEchelons = New System.Windows.Forms.Button()
    Me.btnEditEchelon = New System.Windows.Forms.Button()
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.panFormBtns.SuspendLayout()
    CType(Me.gridEchelons, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cmsEchelons.SuspendLayout()
    Me.panMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'btnCancel
    '
    Me.btnCancel.Location = New System.Drawing.Point(1511, 3)
    '
    'btnFinish
    '
    Me.btnFinish.Location = New System.Drawing.Point(1430, 3)
    '
    'panFormBtns
    '
    Me.panFormBtns.Location = New System.Drawing.Point(0, 632)
    Me.panFormBtns.Size = New System.Drawing.Size(1006, 29)
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 661)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 661)
    Me.tspBottom.Size = New System.Drawing.Size(1006, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(1006, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 661)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(1006, 49)
    '
    'gridEchelons
    '
    Me.gridEchelons.AllowDelete = True
    Me.gridEchelons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.gridEchelons.AllowFiltering = True
    Me.gridEchelons.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.gridEchelons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.gridEchelons.AutoClipboard = True
    Me.gridEchelons.AutoGenerateColumns = False
    Me.gridEchelons.ColumnInfo = resources.GetString("gridEchelons.ColumnInfo")
    Me.gridEchelons.ContextMenuStrip = Me.cmsEchelons
    Me.gridEchelons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
    Me.gridEchelons.ExtendLastCol = True
    Me.gridEchelons.Location = New System.Drawing.Point(0, 0)
    Me.gridEchelons.Name = "gridEchelons"
    Me.gridEchelons.Rows.Count = 1
    Me.gridEchelons.Rows.DefaultSize = 17
    Me.gridEchelons.ShowCellLabels = True
    Me.gridEchelons.Size = New System.Drawing.Size(1006, 551)
    Me.gridEchelons.StyleInfo = resources.GetString("gridEchelons.StyleInfo")
    Me.gridEchelons.TabIndex = 11
    Me.gridEchelons.Tree.Column = 1
    Me.gridEchelons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
    '
    'cmsEchelons
    '
    Me.cmsEchelons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddEchelon, Me.cmsItemDelEchelon, Me.cmsItemCopyEchelon, Me.ToolStripSeparator4, Me.cmsItemEchelonCopyWithHead, Me.cmsItemEchelonCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemEditEchelon, Me.ToolStripMenuItem1, Me.cmsItemEchelonShowAllMsgs})
    Me.cmsEchelons.Name = "cmsFuncs"
    Me.cmsEchelons.Size = New System.Drawing.Size(264, 176)
    '
    'cmsItemAddEchelon
    '
    Me.cmsItemAddEchelon.Name = "cmsItemAddEchelon"
    Me.cmsItemAddEchelon.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemAddEchelon.Text = "Add Echelon"
    '
    'cmsItemDelEchelon
    '
    Me.cmsItemDelEchelon.Image = CType(resources.GetObject("cmsItemDelEchelon.Image"), System.Drawing.Image)
    Me.cmsItemDelEchelon.Name = "cmsItemDelEchelon"
    Me.cmsItemDelEchelon.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemDelEchelon.Text = "Delete Echelon"
    '
    'cmsItemCopyEchelon
    '
    Me.cmsItemCopyEchelon.Name = "cmsItemCopyEchelon"
    Me.cmsItemCopyEchelon.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemCopyEchelon.Text = "Copy Echelon"
    '
    'ToolStripSeparator4
    '
    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
    '
    'cmsItemEchelonCopyWithHead
    '
    Me.cmsItemEchelonCopyWithHead.Name = "cmsItemEchelonCopyWithHead"
    Me.cmsItemEchelonCopyWithHead.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemEchelonCopyWithHead.Text = "Copy Data With Headers"
    '
    'cmsItemEchelonCopyWithoutHead
    '
    Me.cmsItemEchelonCopyWithoutHead.Name = "cmsItemEchelonCopyWithoutHead"
    Me.cmsItemEchelonCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
    Me.cmsItemEchelonCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemEchelonCopyWithoutHead.Text = "Copy Data Without Headers"
    '
    'ToolStripMenuItem2
    '
    Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
    Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
    '
    'cmsItemEditEchelon
    '
    Me.cmsItemEditEchelon.Image = CType(resources.GetObject("cmsItemEditEchelon.Image"), System.Drawing.Image)
    Me.cmsItemEditEchelon.Name = "cmsItemEditEchelon"
    Me.cmsItemEditEchelon.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemEditEchelon.Text = "Edit Echelon"
    '
    'ToolStripMenuItem1
    '
    Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
    Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
    '
    'cmsItemEchelonShowAllMsgs
    '
    Me.cmsItemEchelonShowAllMsgs.Name = "cmsItemEchelonShowAllMsgs"
    Me.cmsItemEchelonShowAllMsgs.Size = New System.Drawing.Size(263, 22)
    Me.cmsItemEchelonShowAllMsgs.Text = "Show All Messages"
    '
    'btnAddChildEchelon
    '
    Me.btnAddChildEchelon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnAddChildEchelon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnAddChildEchelon.Location = New System.Drawing.Point(871, 557)
    Me.btnAddChildEchelon.Name = "btnAddChildEchelon"
    Me.btnAddChildEchelon.Size = New System.Drawing.Size(132, 23)
    Me.btnAddChildEchelon.TabIndex = 13
    Me.btnAddChildEchelon.Text = "Add Sub-Echelon(s)"
    Me.btnAddChildEchelon.UseVisualStyleBackColor = True
    '
    'txtNum2Add
    '
    Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtNum2Add.Location = New System.Drawing.Point(818, 559)
    Me.txtNum2Add.Name = "txtNum2Add"
    Me.txtNum2Add.Size = New System.Drawing.Size(47, 20)
    Me.txtNum2Add.TabIndex = 14
    '
    'panMain
    '
    Me.panMain.Controls.Add(Me.btnDelChildEchelons)
    Me.panMain.Controls.Add(Me.btnEditEchelon)
    Me.panMain.Controls.Add(Me.gridEchelons)
    Me.panMain.Controls.Add(Me.txtNum2Add)
    Me.panMain.Controls.Add(Me.btnAddChildEchelon)
    Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.panMain.Location = New System.Drawing.Point(0, 49)
    Me.panMain.Name = "panMain"
    Me.panMain.Size = New System.Drawing.Size(1006, 583)
    Me.panMain.TabIndex = 24
    '
    'btnDelChildEchelons
    '
    Me.btnDelChildEchelons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnDelChildEchelons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnDelChildEchelons.Location = New System.Drawing.Point(756, 557)
    Me.btnDelChildEchelons.Name = "btnDelChildEchelons"
    Me.btnDelChildEchelons.Size = New System.Drawing.Size(56, 23)
    Me.btnDelChildEchelons.TabIndex = 18
    Me.btnDelChildEchelons.Text = "Delete"
    Me.btnDelChildEchelons.UseVisualStyleBackColor = True
    '
    'btnEditEchelon
    '
    Me.btnEditEchelon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnEditEchelon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnEditEchelon.Location = New System.Drawing.Point(675, 557)
    Me.btnEditEchelon.Name = "btnEditEchelon"
    Me.btnEditEchelon.Size = New System.Drawing.Size(75, 23)
    Me.btnEditEchelon.TabIndex = 15
    Me.btnEditEchelon.Text = "Edit Echelon"
    Me.btnEditEchelon.UseVisualStyleBackColor = True
    '
    'frmEditSOSEchelons
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1006, 683)
    Me.Controls.Add(Me.panMain)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
    Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
    Me.MinimumSize = New System.Drawing.Size(500, 350)
    Me.Name = "frmEditSOSEchelons"
    Me.hpMain.SetShowHelp(Me, True)
    Me.Text = "Edit Echelons"
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.panFormBtns, 0)
    Me.Controls.SetChildIndex(Me.panMain, 0)
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.panFormBtns.ResumeLayout(False)
    CType(Me.gridEchelons, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cmsEchelons.ResumeLayout(False)
    Me.panMain.ResumeLayout(False)
    Me.panMain.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
    Protected Friend WithEvents gridEchelons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnAddChildEchelon As System.Windows.Forms.Button
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents btnEditEchelon As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelChildEchelons As System.Windows.Forms.Button
    Protected Friend WithEvents cmsEchelons As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddEchelon As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelEchelon As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyEchelon As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEchelonCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEchelonCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditEchelon As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEchelonShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
End Class
