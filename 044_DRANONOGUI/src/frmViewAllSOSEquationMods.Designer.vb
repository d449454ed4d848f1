<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewAllSOSEquationMods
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewAllSOSEquationMods))
        Me.gridAllMods = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.EquationModificationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.gbSuboptsTree = New System.Windows.Forms.GroupBox()
        Me.tvSubopts = New System.Windows.Forms.TreeView()
        Me.ilTreeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.gbEqMods = New Common.Identified.GUI.StringIDBoundGroupBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridAllMods, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EquationModificationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.gbSuboptsTree.SuspendLayout()
        Me.gbEqMods.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 410)
        Me.panFormBtns.Size = New System.Drawing.Size(980, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 439)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 439)
        Me.tspBottom.Size = New System.Drawing.Size(980, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(980, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 439)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(980, 49)
        '
        'gridAllMods
        '
        Me.gridAllMods.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAllMods.AllowEditing = False
        Me.gridAllMods.AllowFiltering = True
        Me.gridAllMods.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridAllMods.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gridAllMods.AutoGenerateColumns = False
        Me.gridAllMods.ColumnInfo = resources.GetString("gridAllMods.ColumnInfo")
        Me.gridAllMods.DataSource = Me.EquationModificationBindingSource
        Me.gridAllMods.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridAllMods.ExtendLastCol = True
        Me.gridAllMods.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridAllMods.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridAllMods.Location = New System.Drawing.Point(6, 19)
        Me.gridAllMods.Name = "gridAllMods"
        Me.gridAllMods.Rows.Count = 1
        Me.gridAllMods.Rows.DefaultSize = 17
        Me.gridAllMods.ShowCellLabels = True
        Me.gridAllMods.Size = New System.Drawing.Size(698, 329)
        Me.gridAllMods.StyleInfo = resources.GetString("gridAllMods.StyleInfo")
        Me.gridAllMods.TabIndex = 11
        Me.gridAllMods.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'EquationModificationBindingSource
        '
        Me.EquationModificationBindingSource.DataSource = GetType(EquationModification)
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.gbSuboptsTree)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.gbEqMods)
        Me.splitMain.Size = New System.Drawing.Size(980, 361)
        Me.splitMain.SplitterDistance = 260
        Me.splitMain.TabIndex = 12
        '
        'gbSuboptsTree
        '
        Me.gbSuboptsTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbSuboptsTree.Controls.Add(Me.tvSubopts)
        Me.gbSuboptsTree.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSuboptsTree.ForeColor = System.Drawing.Color.Black
        Me.gbSuboptsTree.Location = New System.Drawing.Point(4, 4)
        Me.gbSuboptsTree.Name = "gbSuboptsTree"
        Me.gbSuboptsTree.Size = New System.Drawing.Size(253, 354)
        Me.gbSuboptsTree.TabIndex = 1
        Me.gbSuboptsTree.TabStop = False
        Me.gbSuboptsTree.Text = "Suboption Tree"
        '
        'tvSubopts
        '
        Me.tvSubopts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvSubopts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvSubopts.ImageIndex = 0
        Me.tvSubopts.ImageList = Me.ilTreeImages
        Me.tvSubopts.Location = New System.Drawing.Point(6, 19)
        Me.tvSubopts.Name = "tvSubopts"
        Me.tvSubopts.SelectedImageIndex = 0
        Me.tvSubopts.Size = New System.Drawing.Size(241, 329)
        Me.tvSubopts.TabIndex = 0
        '
        'ilTreeImages
        '
        Me.ilTreeImages.ImageStream = CType(resources.GetObject("ilTreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTreeImages.TransparentColor = System.Drawing.Color.Black
        Me.ilTreeImages.Images.SetKeyName(0, "delete_16x.ico")
        Me.ilTreeImages.Images.SetKeyName(1, "OK.bmp")
        '
        'gbEqMods
        '
        Me.gbEqMods.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbEqMods.Controls.Add(Me.gridAllMods)
        Me.gbEqMods.EmptyString = "Equation Modifications"
        Me.gbEqMods.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbEqMods.ForeColor = System.Drawing.Color.Black
        Me.gbEqMods.Location = New System.Drawing.Point(3, 4)
        Me.gbEqMods.Name = "gbEqMods"
        Me.gbEqMods.Size = New System.Drawing.Size(710, 354)
        Me.gbEqMods.StringIdentified = Nothing
        Me.gbEqMods.TabIndex = 12
        Me.gbEqMods.TabStop = False
        Me.gbEqMods.TemplateString = "Equation Modifications of ""%s"""
        Me.gbEqMods.Text = "Equation Modifications"
        '
        'frmViewAllSOSEquationMods
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(980, 461)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 350)
        Me.Name = "frmViewAllSOSEquationMods"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "View Equation Modifications"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridAllMods, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EquationModificationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.gbSuboptsTree.ResumeLayout(False)
        Me.gbEqMods.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridAllMods As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents EquationModificationBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents tvSubopts As System.Windows.Forms.TreeView
    Protected Friend WithEvents ilTreeImages As System.Windows.Forms.ImageList
    Protected Friend WithEvents gbSuboptsTree As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbEqMods As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents tsbExpandAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As System.Windows.Forms.ToolStripButton
End Class
