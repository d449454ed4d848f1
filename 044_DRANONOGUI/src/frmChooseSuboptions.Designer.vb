<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChooseSuboptions
  Inherits TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChooseSuboptions))
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.cscAvailable = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspAvailCompOpts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridCompOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspAvailSubopts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridSubopts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ckbShowUnselected = New System.Windows.Forms.CheckBox()
        Me.cscSelectedItems = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspChosenCompOpts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridChosenCompounds = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.TechnologySuboptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspChosenSubopts = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridChosenSubopts = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.cscAvailable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscAvailable.SuspendLayout()
        Me.cspAvailCompOpts.SuspendLayout()
        CType(Me.gridCompOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspAvailSubopts.SuspendLayout()
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscSelectedItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscSelectedItems.SuspendLayout()
        Me.cspChosenCompOpts.SuspendLayout()
        CType(Me.gridChosenCompounds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspChosenSubopts.SuspendLayout()
        CType(Me.gridChosenSubopts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'splitMain
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 621)
        Me.panFormBtns.Size = New System.Drawing.Size(821, 29)
        Me.tspLeft.Size = New System.Drawing.Size(0, 650)
        Me.tspBottom.Location = New System.Drawing.Point(0, 650)
        Me.tspBottom.Size = New System.Drawing.Size(821, 0)
        Me.tspRight.Location = New System.Drawing.Point(821, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 650)
        Me.tspTop.Size = New System.Drawing.Size(821, 66)
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 66)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.cscAvailable)
        Me.splitMain.Panel1.Controls.Add(Me.ckbShowUnselected)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.cscSelectedItems)
        Me.splitMain.Size = New System.Drawing.Size(821, 555)
        Me.splitMain.SplitterDistance = 409
        Me.splitMain.TabIndex = 11
        '
        'cscAvailable
        '
        Me.cscAvailable.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscAvailable.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscAvailable.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscAvailable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscAvailable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscAvailable.Location = New System.Drawing.Point(0, 0)
        Me.cscAvailable.Name = "cscAvailable"
        Me.cscAvailable.Panels.Add(Me.cspAvailCompOpts)
        Me.cscAvailable.Panels.Add(Me.cspAvailSubopts)
        Me.cscAvailable.Size = New System.Drawing.Size(409, 531)
        Me.cscAvailable.TabIndex = 3
        '
        'cspAvailCompOpts
        '
        Me.cspAvailCompOpts.Collapsible = True
        Me.cspAvailCompOpts.Controls.Add(Me.gridCompOpts)
        Me.cspAvailCompOpts.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspAvailCompOpts.Height = 252
        Me.cspAvailCompOpts.Location = New System.Drawing.Point(0, 310)
        Me.cspAvailCompOpts.Name = "cspAvailCompOpts"
        Me.cspAvailCompOpts.Size = New System.Drawing.Size(409, 221)
        Me.cspAvailCompOpts.SizeRatio = 47.818R
        Me.cspAvailCompOpts.TabIndex = 0
        Me.cspAvailCompOpts.Text = "Compound Options"
        '
        'gridCompOpts
        '
        Me.gridCompOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCompOpts.AllowFiltering = True
        Me.gridCompOpts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridCompOpts.AutoClipboard = True
        Me.gridCompOpts.AutoGenerateColumns = False
        Me.gridCompOpts.ColumnInfo = "1,0,0,0,0,85,Columns:"
        Me.gridCompOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCompOpts.ExtendLastCol = True
        Me.gridCompOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridCompOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridCompOpts.Name = "gridCompOpts"
        Me.gridCompOpts.Rows.Count = 0
        Me.gridCompOpts.Rows.DefaultSize = 19
        Me.gridCompOpts.Rows.Fixed = 0
        Me.gridCompOpts.ShowCellLabels = True
        Me.gridCompOpts.Size = New System.Drawing.Size(409, 221)
        Me.gridCompOpts.StyleInfo = resources.GetString("gridCompOpts.StyleInfo")
        Me.gridCompOpts.TabIndex = 2
        Me.gridCompOpts.Tree.Column = 0
        Me.gridCompOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cspAvailSubopts
        '
        Me.cspAvailSubopts.Controls.Add(Me.gridSubopts)
        Me.cspAvailSubopts.Height = 275
        Me.cspAvailSubopts.Location = New System.Drawing.Point(0, 21)
        Me.cspAvailSubopts.Name = "cspAvailSubopts"
        Me.cspAvailSubopts.Size = New System.Drawing.Size(409, 254)
        Me.cspAvailSubopts.TabIndex = 1
        Me.cspAvailSubopts.Text = "Suboptions"
        '
        'gridSubopts
        '
        Me.gridSubopts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSubopts.AllowFiltering = True
        Me.gridSubopts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridSubopts.AutoClipboard = True
        Me.gridSubopts.AutoGenerateColumns = False
        Me.gridSubopts.ColumnInfo = "1,0,0,0,0,85,Columns:"
        Me.gridSubopts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSubopts.ExtendLastCol = True
        Me.gridSubopts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSubopts.Location = New System.Drawing.Point(0, 0)
        Me.gridSubopts.Name = "gridSubopts"
        Me.gridSubopts.Rows.Count = 0
        Me.gridSubopts.Rows.DefaultSize = 19
        Me.gridSubopts.Rows.Fixed = 0
        Me.gridSubopts.ShowCellLabels = True
        Me.gridSubopts.Size = New System.Drawing.Size(409, 254)
        Me.gridSubopts.StyleInfo = resources.GetString("gridSubopts.StyleInfo")
        Me.gridSubopts.TabIndex = 1
        Me.gridSubopts.Tree.Column = 0
        Me.gridSubopts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ckbShowUnselected
        '
        Me.ckbShowUnselected.AutoSize = True
        Me.ckbShowUnselected.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ckbShowUnselected.Location = New System.Drawing.Point(0, 531)
        Me.ckbShowUnselected.Name = "ckbShowUnselected"
        Me.ckbShowUnselected.Size = New System.Drawing.Size(409, 24)
        Me.ckbShowUnselected.TabIndex = 2
        Me.ckbShowUnselected.Text = "Show Deselected Items"
        Me.ckbShowUnselected.UseVisualStyleBackColor = True
        '
        'cscSelectedItems
        '
        Me.cscSelectedItems.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscSelectedItems.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscSelectedItems.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscSelectedItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscSelectedItems.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscSelectedItems.Location = New System.Drawing.Point(0, 0)
        Me.cscSelectedItems.Name = "cscSelectedItems"
        Me.cscSelectedItems.Panels.Add(Me.cspChosenCompOpts)
        Me.cscSelectedItems.Panels.Add(Me.cspChosenSubopts)
        Me.cscSelectedItems.Size = New System.Drawing.Size(408, 555)
        Me.cscSelectedItems.TabIndex = 3
        '
        'cspChosenCompOpts
        '
        Me.cspChosenCompOpts.Collapsible = True
        Me.cspChosenCompOpts.Controls.Add(Me.gridChosenCompounds)
        Me.cspChosenCompOpts.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspChosenCompOpts.Height = 276
        Me.cspChosenCompOpts.Location = New System.Drawing.Point(0, 310)
        Me.cspChosenCompOpts.Name = "cspChosenCompOpts"
        Me.cspChosenCompOpts.Size = New System.Drawing.Size(408, 245)
        Me.cspChosenCompOpts.TabIndex = 0
        Me.cspChosenCompOpts.Text = "Chosen Compound Options"
        '
        'gridChosenCompounds
        '
        Me.gridChosenCompounds.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridChosenCompounds.AllowFiltering = True
        Me.gridChosenCompounds.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridChosenCompounds.AutoGenerateColumns = False
        Me.gridChosenCompounds.ColumnInfo = "0,0,0,0,0,85,Columns:"
        Me.gridChosenCompounds.DataSource = Me.TechnologySuboptionBindingSource
        Me.gridChosenCompounds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridChosenCompounds.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridChosenCompounds.ExtendLastCol = True
        Me.gridChosenCompounds.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridChosenCompounds.Location = New System.Drawing.Point(0, 0)
        Me.gridChosenCompounds.Name = "gridChosenCompounds"
        Me.gridChosenCompounds.Rows.Count = 1
        Me.gridChosenCompounds.Rows.DefaultSize = 17
        Me.gridChosenCompounds.ShowCellLabels = True
        Me.gridChosenCompounds.Size = New System.Drawing.Size(408, 245)
        Me.gridChosenCompounds.TabIndex = 3
        '
        'TechnologySuboptionBindingSource
        '
        Me.TechnologySuboptionBindingSource.DataSource = GetType(TechnologySuboption)
        '
        'cspChosenSubopts
        '
        Me.cspChosenSubopts.Collapsible = True
        Me.cspChosenSubopts.Controls.Add(Me.gridChosenSubopts)
        Me.cspChosenSubopts.Height = 275
        Me.cspChosenSubopts.Location = New System.Drawing.Point(0, 21)
        Me.cspChosenSubopts.Name = "cspChosenSubopts"
        Me.cspChosenSubopts.Size = New System.Drawing.Size(408, 254)
        Me.cspChosenSubopts.TabIndex = 1
        Me.cspChosenSubopts.Text = "Chosen Suboptions"
        '
        'gridChosenSubopts
        '
        Me.gridChosenSubopts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridChosenSubopts.AllowFiltering = True
        Me.gridChosenSubopts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridChosenSubopts.AutoGenerateColumns = False
        Me.gridChosenSubopts.ColumnInfo = "0,0,0,0,0,85,Columns:"
        Me.gridChosenSubopts.DataSource = Me.TechnologySuboptionBindingSource
        Me.gridChosenSubopts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridChosenSubopts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridChosenSubopts.ExtendLastCol = True
        Me.gridChosenSubopts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridChosenSubopts.Location = New System.Drawing.Point(0, 0)
        Me.gridChosenSubopts.Name = "gridChosenSubopts"
        Me.gridChosenSubopts.Rows.Count = 1
        Me.gridChosenSubopts.Rows.DefaultSize = 17
        Me.gridChosenSubopts.ShowCellLabels = True
        Me.gridChosenSubopts.Size = New System.Drawing.Size(408, 254)
        Me.gridChosenSubopts.TabIndex = 2
        '
        'frmChooseSuboptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(821, 682)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmChooseSuboptions"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Choose Suboptions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.cscAvailable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscAvailable.ResumeLayout(False)
        Me.cspAvailCompOpts.ResumeLayout(False)
        CType(Me.gridCompOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspAvailSubopts.ResumeLayout(False)
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscSelectedItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscSelectedItems.ResumeLayout(False)
        Me.cspChosenCompOpts.ResumeLayout(False)
        CType(Me.gridChosenCompounds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspChosenSubopts.ResumeLayout(False)
        CType(Me.gridChosenSubopts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents TechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridChosenSubopts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridSubopts As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents ckbShowUnselected As System.Windows.Forms.CheckBox
  Friend WithEvents cscSelectedItems As C1.Win.C1SplitContainer.C1SplitContainer
  Friend WithEvents cspChosenCompOpts As C1.Win.C1SplitContainer.C1SplitterPanel
  Friend WithEvents cspChosenSubopts As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents gridChosenCompounds As C1.Win.C1FlexGrid.C1FlexGrid
  Friend WithEvents cscAvailable As C1.Win.C1SplitContainer.C1SplitContainer
  Friend WithEvents cspAvailCompOpts As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents gridCompOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cspAvailSubopts As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
