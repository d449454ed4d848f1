<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSharedTechnologyOptions
    Inherits TMOModelForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSharedTechnologyOptions))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbOptions = New System.Windows.Forms.GroupBox()
        Me.gridTecOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SharedModelTechnologyOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbSubopts = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.gridSubopts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SharedModelTechnologySuboptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnEditSubopt = New System.Windows.Forms.Button()
        Me.lvSOSOpts = New System.Windows.Forms.ListView()
        Me.btnMoveOpts = New System.Windows.Forms.Button()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.gbSharedOpts = New System.Windows.Forms.GroupBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbOptions.SuspendLayout()
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SharedModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSubopts.SuspendLayout()
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SharedModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.gbSharedOpts.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 598)
        Me.panFormBtns.Size = New System.Drawing.Size(949, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 627)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 627)
        Me.tspBottom.Size = New System.Drawing.Size(949, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(949, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 627)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(949, 49)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbOptions)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbSubopts)
        Me.SplitContainer1.Size = New System.Drawing.Size(697, 546)
        Me.SplitContainer1.SplitterDistance = 265
        Me.SplitContainer1.TabIndex = 11
        '
        'gbOptions
        '
        Me.gbOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOptions.Controls.Add(Me.gridTecOpts)
        Me.gbOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbOptions.ForeColor = System.Drawing.Color.Black
        Me.gbOptions.Location = New System.Drawing.Point(3, 3)
        Me.gbOptions.Name = "gbOptions"
        Me.gbOptions.Size = New System.Drawing.Size(691, 258)
        Me.gbOptions.TabIndex = 2
        Me.gbOptions.TabStop = False
        Me.gbOptions.Text = "Options"
        '
        'gridTecOpts
        '
        Me.gridTecOpts.AllowDelete = True
        Me.gridTecOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTecOpts.AllowFiltering = True
        Me.gridTecOpts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTecOpts.AutoClipboard = True
        Me.gridTecOpts.AutoGenerateColumns = False
        Me.gridTecOpts.ColumnInfo = resources.GetString("gridTecOpts.ColumnInfo")
        Me.gridTecOpts.DataSource = Me.SharedModelTechnologyOptionBindingSource
        Me.gridTecOpts.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecOpts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridTecOpts.ExtendLastCol = True
        Me.gridTecOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTecOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecOpts.Location = New System.Drawing.Point(3, 19)
        Me.gridTecOpts.Name = "gridTecOpts"
        Me.gridTecOpts.Rows.Count = 1
        Me.gridTecOpts.Rows.DefaultSize = 17
        Me.gridTecOpts.ShowCellLabels = True
        Me.gridTecOpts.Size = New System.Drawing.Size(682, 238)
        Me.gridTecOpts.StyleInfo = resources.GetString("gridTecOpts.StyleInfo")
        Me.gridTecOpts.TabIndex = 0
        '
        'SharedModelTechnologyOptionBindingSource
        '
        Me.SharedModelTechnologyOptionBindingSource.DataSource = GetType(SharedModelTechnologyOption)
        '
        'gbSubopts
        '
        Me.gbSubopts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSubopts.Controls.Add(Me.gridSubopts)
        Me.gbSubopts.Controls.Add(Me.btnEditSubopt)
        Me.gbSubopts.EmptyString = "Suboptions"
        Me.gbSubopts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSubopts.ForeColor = System.Drawing.Color.Black
        Me.gbSubopts.Location = New System.Drawing.Point(3, 3)
        Me.gbSubopts.Name = "gbSubopts"
        Me.gbSubopts.Size = New System.Drawing.Size(691, 267)
        Me.gbSubopts.StringIdentified = Nothing
        Me.gbSubopts.TabIndex = 2
        Me.gbSubopts.TabStop = False
        Me.gbSubopts.TemplateString = "Suboptions of ""%s"""
        Me.gbSubopts.Text = "Suboptions"
        '
        'gridSubopts
        '
        Me.gridSubopts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSubopts.AutoClipboard = True
        Me.gridSubopts.AutoGenerateColumns = False
        Me.gridSubopts.ColumnInfo = resources.GetString("gridSubopts.ColumnInfo")
        Me.gridSubopts.DataSource = Me.SharedModelTechnologySuboptionBindingSource
        Me.gridSubopts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSubopts.ExtendLastCol = True
        Me.gridSubopts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSubopts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubopts.Location = New System.Drawing.Point(6, 19)
        Me.gridSubopts.Name = "gridSubopts"
        Me.gridSubopts.Rows.Count = 1
        Me.gridSubopts.Rows.DefaultSize = 17
        Me.gridSubopts.ShowCellLabels = True
        Me.gridSubopts.Size = New System.Drawing.Size(679, 213)
        Me.gridSubopts.StyleInfo = resources.GetString("gridSubopts.StyleInfo")
        Me.gridSubopts.TabIndex = 0
        '
        'SharedModelTechnologySuboptionBindingSource
        '
        Me.SharedModelTechnologySuboptionBindingSource.DataSource = GetType(SharedModelTechnologySuboption)
        '
        'btnEditSubopt
        '
        Me.btnEditSubopt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditSubopt.Location = New System.Drawing.Point(579, 238)
        Me.btnEditSubopt.Name = "btnEditSubopt"
        Me.btnEditSubopt.Size = New System.Drawing.Size(106, 23)
        Me.btnEditSubopt.TabIndex = 15
        Me.btnEditSubopt.Text = "Edit Suboption"
        Me.toolTip.SetToolTip(Me.btnEditSubopt, "Edit the currently selected suboption")
        Me.btnEditSubopt.UseVisualStyleBackColor = True
        '
        'lvSOSOpts
        '
        Me.lvSOSOpts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvSOSOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSOSOpts.Location = New System.Drawing.Point(6, 19)
        Me.lvSOSOpts.Name = "lvSOSOpts"
        Me.lvSOSOpts.Size = New System.Drawing.Size(230, 477)
        Me.lvSOSOpts.TabIndex = 12
        Me.lvSOSOpts.UseCompatibleStateImageBehavior = False
        Me.lvSOSOpts.View = System.Windows.Forms.View.List
        '
        'btnMoveOpts
        '
        Me.btnMoveOpts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMoveOpts.Location = New System.Drawing.Point(6, 507)
        Me.btnMoveOpts.Name = "btnMoveOpts"
        Me.btnMoveOpts.Size = New System.Drawing.Size(230, 23)
        Me.btnMoveOpts.TabIndex = 13
        Me.btnMoveOpts.Text = "Move Chosen"
        Me.toolTip.SetToolTip(Me.btnMoveOpts, "Add the currently selected shared options to this models option list")
        Me.btnMoveOpts.UseVisualStyleBackColor = True
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.SplitContainer1)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.gbSharedOpts)
        Me.splitMain.Size = New System.Drawing.Size(949, 549)
        Me.splitMain.SplitterDistance = 700
        Me.splitMain.TabIndex = 16
        '
        'gbSharedOpts
        '
        Me.gbSharedOpts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSharedOpts.Controls.Add(Me.lvSOSOpts)
        Me.gbSharedOpts.Controls.Add(Me.btnMoveOpts)
        Me.gbSharedOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSharedOpts.ForeColor = System.Drawing.Color.Black
        Me.gbSharedOpts.Location = New System.Drawing.Point(3, 6)
        Me.gbSharedOpts.Name = "gbSharedOpts"
        Me.gbSharedOpts.Size = New System.Drawing.Size(241, 535)
        Me.gbSharedOpts.TabIndex = 0
        Me.gbSharedOpts.TabStop = False
        Me.gbSharedOpts.Text = "Candidate Shared Options"
        '
        'frmEditSharedTechnologyOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(949, 649)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "frmEditSharedTechnologyOptions"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Shared Model Technology Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbOptions.ResumeLayout(False)
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SharedModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSubopts.ResumeLayout(False)
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SharedModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.gbSharedOpts.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridTecOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridSubopts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents lvSOSOpts As System.Windows.Forms.ListView
    Protected Friend WithEvents btnMoveOpts As System.Windows.Forms.Button
    Protected Friend WithEvents SharedModelTechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SharedModelTechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnEditSubopt As System.Windows.Forms.Button
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbSharedOpts As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbOptions As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbSubopts As Common.Identified.GUI.StringIDBoundGroupBox

End Class
