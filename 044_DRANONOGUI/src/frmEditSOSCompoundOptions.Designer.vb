<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSCompoundOptions
    Inherits TMOSOSForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSCompoundOptions))
        Me.gbCompOptTerms = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.gridCompTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbCompOpts = New System.Windows.Forms.GroupBox()
        Me.gridCompOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.CompoundOptionTermBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.gbCompOptTerms.SuspendLayout()
        CType(Me.gridCompTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCompOpts.SuspendLayout()
        CType(Me.gridCompOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompoundOptionTermBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(922, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(841, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 697)
        Me.panFormBtns.Size = New System.Drawing.Size(946, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 726)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 726)
        Me.tspBottom.Size = New System.Drawing.Size(946, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(946, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 726)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(946, 66)
        '
        'gbCompOptTerms
        '
        Me.gbCompOptTerms.Controls.Add(Me.gridCompTerms)
        Me.gbCompOptTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbCompOptTerms.EmptyString = "Terms"
        Me.gbCompOptTerms.ForeColor = System.Drawing.Color.Black
        Me.gbCompOptTerms.Location = New System.Drawing.Point(0, 295)
        Me.gbCompOptTerms.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbCompOptTerms.Name = "gbCompOptTerms"
        Me.gbCompOptTerms.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbCompOptTerms.Size = New System.Drawing.Size(946, 402)
        Me.gbCompOptTerms.StringIdentified = Nothing
        Me.gbCompOptTerms.TabIndex = 13
        Me.gbCompOptTerms.TabStop = False
        Me.gbCompOptTerms.TemplateString = "Terms of ""%s"""
        Me.gbCompOptTerms.Text = "Terms"
        '
        'gridCompTerms
        '
        Me.gridCompTerms.AllowAddNew = True
        Me.gridCompTerms.AllowDelete = True
        Me.gridCompTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridCompTerms.AllowFiltering = True
        Me.gridCompTerms.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        Me.gridCompTerms.AutoGenerateColumns = False
        Me.gridCompTerms.ColumnInfo = resources.GetString("gridCompTerms.ColumnInfo")
        Me.gridCompTerms.DataSource = Me.CompoundOptionTermBindingSource
        Me.gridCompTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCompTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridCompTerms.EditOptions = C1.Win.C1FlexGrid.EditFlags.Default
        Me.gridCompTerms.ExtendLastCol = True
        Me.gridCompTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridCompTerms.Location = New System.Drawing.Point(4, 24)
        Me.gridCompTerms.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridCompTerms.Name = "gridCompTerms"
        Me.gridCompTerms.NewRowWatermark = "double-click or type to add new"
        Me.gridCompTerms.Rows.Count = 1
        Me.gridCompTerms.Rows.DefaultSize = 19
        Me.gridCompTerms.ShowCellLabels = True
        Me.gridCompTerms.Size = New System.Drawing.Size(938, 373)
        Me.gridCompTerms.StyleInfo = resources.GetString("gridCompTerms.StyleInfo")
        Me.gridCompTerms.TabIndex = 0
        Me.gridCompTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'gbCompOpts
        '
        Me.gbCompOpts.Controls.Add(Me.gridCompOpts)
        Me.gbCompOpts.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbCompOpts.ForeColor = System.Drawing.Color.Black
        Me.gbCompOpts.Location = New System.Drawing.Point(0, 66)
        Me.gbCompOpts.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbCompOpts.Name = "gbCompOpts"
        Me.gbCompOpts.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbCompOpts.Size = New System.Drawing.Size(946, 229)
        Me.gbCompOpts.TabIndex = 12
        Me.gbCompOpts.TabStop = False
        Me.gbCompOpts.Text = "Compound Options"
        '
        'gridCompOpts
        '
        Me.gridCompOpts.AllowAddNew = True
        Me.gridCompOpts.AllowDelete = True
        Me.gridCompOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridCompOpts.AllowFiltering = True
        Me.gridCompOpts.AutoClipboard = True
        Me.gridCompOpts.AutoGenerateColumns = False
        Me.gridCompOpts.ColumnInfo = resources.GetString("gridCompOpts.ColumnInfo")
        Me.gridCompOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCompOpts.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridCompOpts.EditOptions = C1.Win.C1FlexGrid.EditFlags.Default
        Me.gridCompOpts.ExtendLastCol = True
        Me.gridCompOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridCompOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCompOpts.Location = New System.Drawing.Point(4, 24)
        Me.gridCompOpts.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridCompOpts.Name = "gridCompOpts"
        Me.gridCompOpts.NewRowWatermark = "double-click or type to add new"
        Me.gridCompOpts.Rows.Count = 1
        Me.gridCompOpts.Rows.DefaultSize = 19
        Me.gridCompOpts.ShowCellLabels = True
        Me.gridCompOpts.Size = New System.Drawing.Size(938, 200)
        Me.gridCompOpts.StyleInfo = resources.GetString("gridCompOpts.StyleInfo")
        Me.gridCompOpts.TabIndex = 0
        Me.gridCompOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'CompoundOptionTermBindingSource
        '
        Me.CompoundOptionTermBindingSource.DataSource = GetType(Global.DRANONO.CompoundOptionTerm)
        '
        'frmEditSOSCompoundOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(946, 758)
        Me.Controls.Add(Me.gbCompOptTerms)
        Me.Controls.Add(Me.gbCompOpts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSCompoundOptions"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit SOS Compound Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.gbCompOpts, 0)
        Me.Controls.SetChildIndex(Me.gbCompOptTerms, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.gbCompOptTerms.ResumeLayout(False)
        CType(Me.gridCompTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCompOpts.ResumeLayout(False)
        CType(Me.gridCompOpts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompoundOptionTermBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gbCompOptTerms As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gridCompTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbCompOpts As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridCompOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents CompoundOptionTermBindingSource As System.Windows.Forms.BindingSource

End Class
