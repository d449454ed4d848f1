<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucSolutionComparePanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSolutionComparePanel))
        Me.tsComparePanelControls = New System.Windows.Forms.ToolStrip()
        Me.tsLabConfigNum = New System.Windows.Forms.ToolStripLabel()
        Me.tsComboConfigNum = New System.Windows.Forms.ToolStripComboBox()
        Me.tsBtnChooseConfig = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomFull = New System.Windows.Forms.ToolStripButton()
        Me.pgSolution = New MDT.GUI.ucPropertiesGrid()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cscpDiagram = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucDg = New MDT.GUI.ucDiagram()
        Me.cscpProperties = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.tsComparePanelControls.SuspendLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cscpDiagram.SuspendLayout()
        Me.cscpProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsComparePanelControls
        '
        Me.tsComparePanelControls.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsComparePanelControls.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLabConfigNum, Me.tsComboConfigNum, Me.tsBtnChooseConfig, Me.tsbZoomFull})
        Me.tsComparePanelControls.Location = New System.Drawing.Point(0, 0)
        Me.tsComparePanelControls.Name = "tsComparePanelControls"
        Me.tsComparePanelControls.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.tsComparePanelControls.Size = New System.Drawing.Size(406, 31)
        Me.tsComparePanelControls.TabIndex = 0
        '
        'tsLabConfigNum
        '
        Me.tsLabConfigNum.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsLabConfigNum.Name = "tsLabConfigNum"
        Me.tsLabConfigNum.Size = New System.Drawing.Size(53, 28)
        Me.tsLabConfigNum.Text = "Config #"
        '
        'tsComboConfigNum
        '
        Me.tsComboConfigNum.Name = "tsComboConfigNum"
        Me.tsComboConfigNum.Size = New System.Drawing.Size(101, 31)
        '
        'tsBtnChooseConfig
        '
        Me.tsBtnChooseConfig.CheckOnClick = True
        Me.tsBtnChooseConfig.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsBtnChooseConfig.Image = CType(resources.GetObject("tsBtnChooseConfig.Image"), System.Drawing.Image)
        Me.tsBtnChooseConfig.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnChooseConfig.Name = "tsBtnChooseConfig"
        Me.tsBtnChooseConfig.Size = New System.Drawing.Size(28, 28)
        Me.tsBtnChooseConfig.ToolTipText = "Choose a Configuration from Another View"
        '
        'tsbZoomFull
        '
        Me.tsbZoomFull.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomFull.Image = CType(resources.GetObject("tsbZoomFull.Image"), System.Drawing.Image)
        Me.tsbZoomFull.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomFull.Name = "tsbZoomFull"
        Me.tsbZoomFull.Size = New System.Drawing.Size(28, 28)
        '
        'pgSolution
        '
        Me.pgSolution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgSolution.EventsSuspended = False
        Me.pgSolution.Location = New System.Drawing.Point(0, 0)
        Me.pgSolution.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pgSolution.Name = "pgSolution"
        Me.pgSolution.SelectedObject = Nothing
        Me.pgSolution.ShowUnitsColumn = True
        Me.pgSolution.Size = New System.Drawing.Size(406, 363)
        Me.pgSolution.StoredExpansionStates = Nothing
        Me.pgSolution.TabIndex = 1
        Me.pgSolution.ViewManager = Nothing
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderHeight = 0
        Me.cscMain.Location = New System.Drawing.Point(0, 31)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cscpDiagram)
        Me.cscMain.Panels.Add(Me.cscpProperties)
        Me.cscMain.Size = New System.Drawing.Size(406, 453)
        Me.cscMain.TabIndex = 2
        '
        'cscpDiagram
        '
        Me.cscpDiagram.Collapsible = True
        Me.cscpDiagram.Controls.Add(Me.ucDg)
        Me.cscpDiagram.Height = 86
        Me.cscpDiagram.Location = New System.Drawing.Point(0, 0)
        Me.cscpDiagram.Name = "cscpDiagram"
        Me.cscpDiagram.Size = New System.Drawing.Size(406, 79)
        Me.cscpDiagram.SizeRatio = 19.256R
        Me.cscpDiagram.TabIndex = 0
        Me.cscpDiagram.Text = "Diagram"
        Me.cscpDiagram.Width = 406
        '
        'ucDg
        '
        Me.ucDg.CurrentViewManager = Nothing
        Me.ucDg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucDg.Location = New System.Drawing.Point(0, 0)
        Me.ucDg.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucDg.Name = "ucDg"
        Me.ucDg.NeedsErrorCheck = True
        Me.ucDg.NeedsPathErrorChecks = True
        Me.ucDg.NeedsPathReload = True
        Me.ucDg.NeedsRebuild = True
        Me.ucDg.NeedsTaskCheck = True
        Me.ucDg.NeedsVariableSummaryReload = True
        Me.ucDg.NeedsVoltageAreaErrorChecks = True
        Me.ucDg.NeedsVoltAreaReload = True
        Me.ucDg.ShowControls = False
        Me.ucDg.ShowDependencyPanel = False
        Me.ucDg.ShowDiagramGrid = False
        Me.ucDg.ShowDieselTanks = True
        Me.ucDg.ShowHighlightToolstrip = False
        Me.ucDg.ShowMainToolstrip = False
        Me.ucDg.ShowOverview = False
        Me.ucDg.ShowPropaneTanks = True
        Me.ucDg.ShowProperties = False
        Me.ucDg.Size = New System.Drawing.Size(406, 79)
        Me.ucDg.TabIndex = 0
        '
        'cscpProperties
        '
        Me.cscpProperties.Controls.Add(Me.pgSolution)
        Me.cscpProperties.Height = 363
        Me.cscpProperties.Location = New System.Drawing.Point(0, 90)
        Me.cscpProperties.Name = "cscpProperties"
        Me.cscpProperties.Size = New System.Drawing.Size(406, 363)
        Me.cscpProperties.TabIndex = 1
        Me.cscpProperties.Text = "Properties"
        Me.cscpProperties.Width = 406
        '
        'ucSolutionComparePanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscMain)
        Me.Controls.Add(Me.tsComparePanelControls)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucSolutionComparePanel"
        Me.Size = New System.Drawing.Size(406, 484)
        Me.tsComparePanelControls.ResumeLayout(False)
        Me.tsComparePanelControls.PerformLayout()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cscpDiagram.ResumeLayout(False)
        Me.cscpProperties.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tsComparePanelControls As System.Windows.Forms.ToolStrip
    Friend WithEvents tsComboConfigNum As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsBtnChooseConfig As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsLabConfigNum As System.Windows.Forms.ToolStripLabel
    Friend WithEvents pgSolution As ucPropertiesGrid
    Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents cscpDiagram As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cscpProperties As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents ucDg As ucDiagram
    Friend WithEvents tsbZoomFull As System.Windows.Forms.ToolStripButton
End Class
