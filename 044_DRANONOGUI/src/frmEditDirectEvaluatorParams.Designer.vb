<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditDirectEvaluatorParams
    Inherits DRANONO.GUI.TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditDirectEvaluatorParams))
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbAssms = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.lbAssms = New System.Windows.Forms.ListBox()
        Me.gbEvalers = New System.Windows.Forms.GroupBox()
        Me.lbEvalers = New System.Windows.Forms.ListBox()
        Me.gbParams = New System.Windows.Forms.GroupBox()
        Me.btnAddParam = New System.Windows.Forms.Button()
        Me.gridParams = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbAssms.SuspendLayout()
        Me.gbEvalers.SuspendLayout()
        Me.gbParams.SuspendLayout()
        CType(Me.gridParams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 473)
        Me.panFormBtns.Size = New System.Drawing.Size(800, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 502)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 502)
        Me.tspBottom.Size = New System.Drawing.Size(800, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(800, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 502)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(800, 49)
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
        Me.splitMain.Panel2.Controls.Add(Me.gbParams)
        Me.splitMain.Size = New System.Drawing.Size(800, 424)
        Me.splitMain.SplitterDistance = 421
        Me.splitMain.TabIndex = 11
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbAssms)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbEvalers)
        Me.SplitContainer1.Size = New System.Drawing.Size(421, 424)
        Me.SplitContainer1.SplitterDistance = 171
        Me.SplitContainer1.TabIndex = 1
        '
        'gbAssms
        '
        Me.gbAssms.Controls.Add(Me.lbAssms)
        Me.gbAssms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAssms.EmptyString = "Assemblies"
        Me.gbAssms.Location = New System.Drawing.Point(0, 0)
        Me.gbAssms.Name = "gbAssms"
        Me.gbAssms.Size = New System.Drawing.Size(421, 171)
        Me.gbAssms.StringIdentified = Nothing
        Me.gbAssms.TabIndex = 2
        Me.gbAssms.TabStop = False
        Me.gbAssms.TemplateString = "Assemblies of Evaluator ""%s"""
        Me.gbAssms.Text = "Assemblies"
        '
        'lbAssms
        '
        Me.lbAssms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbAssms.FormattingEnabled = True
        Me.lbAssms.HorizontalScrollbar = True
        Me.lbAssms.IntegralHeight = False
        Me.lbAssms.Location = New System.Drawing.Point(3, 16)
        Me.lbAssms.Name = "lbAssms"
        Me.lbAssms.Size = New System.Drawing.Size(415, 152)
        Me.lbAssms.TabIndex = 0
        '
        'gbEvalers
        '
        Me.gbEvalers.Controls.Add(Me.lbEvalers)
        Me.gbEvalers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbEvalers.Location = New System.Drawing.Point(0, 0)
        Me.gbEvalers.Name = "gbEvalers"
        Me.gbEvalers.Size = New System.Drawing.Size(421, 249)
        Me.gbEvalers.TabIndex = 1
        Me.gbEvalers.TabStop = False
        Me.gbEvalers.Text = "Evaluators"
        '
        'lbEvalers
        '
        Me.lbEvalers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbEvalers.FormattingEnabled = True
        Me.lbEvalers.HorizontalScrollbar = True
        Me.lbEvalers.IntegralHeight = False
        Me.lbEvalers.Location = New System.Drawing.Point(3, 16)
        Me.lbEvalers.Name = "lbEvalers"
        Me.lbEvalers.Size = New System.Drawing.Size(415, 230)
        Me.lbEvalers.TabIndex = 0
        '
        'gbParams
        '
        Me.gbParams.Controls.Add(Me.btnAddParam)
        Me.gbParams.Controls.Add(Me.gridParams)
        Me.gbParams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbParams.Location = New System.Drawing.Point(0, 0)
        Me.gbParams.Name = "gbParams"
        Me.gbParams.Size = New System.Drawing.Size(375, 424)
        Me.gbParams.TabIndex = 2
        Me.gbParams.TabStop = False
        Me.gbParams.Text = "Parameters"
        '
        'btnAddParam
        '
        Me.btnAddParam.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddParam.Location = New System.Drawing.Point(317, 395)
        Me.btnAddParam.Name = "btnAddParam"
        Me.btnAddParam.Size = New System.Drawing.Size(52, 23)
        Me.btnAddParam.TabIndex = 1
        Me.btnAddParam.Text = "Add"
        Me.btnAddParam.UseVisualStyleBackColor = True
        '
        'gridParams
        '
        Me.gridParams.AllowDelete = True
        Me.gridParams.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridParams.AllowFiltering = True
        Me.gridParams.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridParams.AutoClipboard = True
        Me.gridParams.AutoGenerateColumns = False
        Me.gridParams.ColumnInfo = resources.GetString("gridParams.ColumnInfo")
        Me.gridParams.ExtendLastCol = True
        Me.gridParams.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridParams.Location = New System.Drawing.Point(6, 16)
        Me.gridParams.Name = "gridParams"
        Me.gridParams.Rows.Count = 1
        Me.gridParams.Rows.DefaultSize = 17
        Me.gridParams.ShowCellLabels = True
        Me.gridParams.Size = New System.Drawing.Size(363, 373)
        Me.gridParams.TabIndex = 0
        '
        'frmEditDirectEvaluatorParams
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 524)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditDirectEvaluatorParams"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Evaluator Parameters"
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
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbAssms.ResumeLayout(False)
        Me.gbEvalers.ResumeLayout(False)
        Me.gbParams.ResumeLayout(False)
        CType(Me.gridParams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents lbEvalers As System.Windows.Forms.ListBox
    Protected Friend WithEvents gridParams As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents lbAssms As System.Windows.Forms.ListBox
    Protected Friend WithEvents btnAddParam As System.Windows.Forms.Button
    Protected Friend WithEvents gbAssms As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gbEvalers As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbParams As System.Windows.Forms.GroupBox
End Class
