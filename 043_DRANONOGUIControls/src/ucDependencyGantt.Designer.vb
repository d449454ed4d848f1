<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDependencyGantt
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDependencyGantt))
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspDeps = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridDeps = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuboptionDependencyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspGanttView = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.chartDepGantt = New C1Common.Chart.ExtendedGanttChart
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspDeps.SuspendLayout()
        CType(Me.gridDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspGanttView.SuspendLayout()
        CType(Me.chartDepGantt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cspMain
        '
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspDeps)
        Me.cspMain.Panels.Add(Me.cspGanttView)
        Me.cspMain.Size = New System.Drawing.Size(862, 684)
        Me.cspMain.TabIndex = 0
        '
        'cspDeps
        '
        Me.cspDeps.Collapsible = True
        Me.cspDeps.Controls.Add(Me.gridDeps)
        Me.cspDeps.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspDeps.Height = 239
        Me.cspDeps.Location = New System.Drawing.Point(0, 473)
        Me.cspDeps.Name = "cspDeps"
        Me.cspDeps.Size = New System.Drawing.Size(862, 211)
        Me.cspDeps.SizeRatio = 35.147
        Me.cspDeps.TabIndex = 2
        Me.cspDeps.Text = "Dependencies"
        '
        'gridDeps
        '
        Me.gridDeps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDeps.AllowEditing = False
        Me.gridDeps.AutoClipboard = True
        Me.gridDeps.AutoGenerateColumns = False
        Me.gridDeps.ColumnInfo = resources.GetString("gridDeps.ColumnInfo")
        Me.gridDeps.DataSource = Me.SuboptionDependencyBindingSource
        Me.gridDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDeps.ExtendLastCol = True
        Me.gridDeps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDeps.Location = New System.Drawing.Point(0, 0)
        Me.gridDeps.Name = "gridDeps"
        Me.gridDeps.Rows.Count = 1
        Me.gridDeps.Rows.DefaultSize = 19
        Me.gridDeps.Size = New System.Drawing.Size(862, 211)
        Me.gridDeps.StyleInfo = resources.GetString("gridDeps.StyleInfo")
        Me.gridDeps.TabIndex = 0
        '
        'SuboptionDependencyBindingSource
        '
        Me.SuboptionDependencyBindingSource.DataSource = GetType(DRANONO.SuboptionDependency)
        '
        'cspGanttView
        '
        Me.cspGanttView.Controls.Add(Me.chartDepGantt)
        Me.cspGanttView.Height = 458
        Me.cspGanttView.Location = New System.Drawing.Point(0, 21)
        Me.cspGanttView.Name = "cspGanttView"
        Me.cspGanttView.Size = New System.Drawing.Size(862, 420)
        Me.cspGanttView.SizeRatio = 67.285
        Me.cspGanttView.TabIndex = 0
        Me.cspGanttView.Text = "Dependency Analysis Gantt View"
        '
        'chartDepGantt
        '
        Me.chartDepGantt.BackColor = System.Drawing.Color.LightBlue
        Me.chartDepGantt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartDepGantt.ForeColor = System.Drawing.Color.Black
        Me.chartDepGantt.Location = New System.Drawing.Point(0, 0)
        Me.chartDepGantt.Name = "chartDepGantt"
        Me.chartDepGantt.Size = New System.Drawing.Size(862, 420)
        Me.chartDepGantt.TabIndex = 0
        Me.chartDepGantt.ToolTip.Enabled = True
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'ucDependencyGantt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cspMain)
        Me.Name = "ucDependencyGantt"
        Me.Size = New System.Drawing.Size(862, 684)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspDeps.ResumeLayout(False)
        CType(Me.gridDeps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspGanttView.ResumeLayout(False)
        CType(Me.chartDepGantt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspGanttView As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspDeps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents chartDepGantt As C1Common.Chart.ExtendedGanttChart
    Protected Friend WithEvents gridDeps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SuboptionDependencyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
