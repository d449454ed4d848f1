<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResultsMain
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
        Me.ccdRight = New C1.Win.C1Command.C1CommandDock()
        Me.cdtRight = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpProperties = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpPareto = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtpReponseValues = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtpDiagram = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtpMissionDiagram = New C1.Win.C1Command.C1DockingTabPage()
        Me.ccdBottom = New C1.Win.C1Command.C1CommandDock()
        Me.cdtBottom = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpSuboptFreq = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtpMetricFilter = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtpSuboptFilters = New C1.Win.C1Command.C1DockingTabPage()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.ucPareto = New DRANONO.GUI.Controls.ucParetoPlot3D()
        Me.ucResponseValues = New MDT.GUI.ucResponseValuesChart()
        Me.ucSolDiagram = New MDT.GUI.ucSolutionDiagram()
        Me.ucMissDiagram = New MDT.GUI.ucSolutionMissionDiagram()
        Me.ucSuboptFreqs = New MDT.GUI.ucSuboptFreqCharts()
        Me.ucRespFuncPCC = New DRANONO.GUI.Controls.ucResponseFuncPCC()
        Me.ucFilterChecks = New MDT.GUI.ucSuboptFilterChecks()
        Me.ucRespFuncGpPCC = New DRANONO.GUI.Controls.ucResponseGroupPCC()
        Me.ucProperties = New MDT.GUI.ucPropertiesGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdRight.SuspendLayout()
        CType(Me.cdtRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtRight.SuspendLayout()
        Me.cdtpProperties.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.cdtpPareto.SuspendLayout()
        Me.cdtpReponseValues.SuspendLayout()
        Me.cdtpDiagram.SuspendLayout()
        Me.cdtpMissionDiagram.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpSuboptFreq.SuspendLayout()
        Me.cdtpMetricFilter.SuspendLayout()
        Me.cdtpSuboptFilters.SuspendLayout()
        Me.C1DockingTabPage1.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2137, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2056, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 742)
        Me.panFormBtns.Size = New System.Drawing.Size(605, 29)
        Me.panFormBtns.Visible = False
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 30000
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 771)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 771)
        Me.tspBottom.Size = New System.Drawing.Size(605, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(605, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 771)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(500, 0)
        Me.tspTop.Visible = False
        '
        'ccdRight
        '
        Me.ccdRight.Controls.Add(Me.cdtRight)
        Me.ccdRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdRight.Id = 1
        Me.ccdRight.Location = New System.Drawing.Point(605, 0)
        Me.ccdRight.Name = "ccdRight"
        Me.ccdRight.Size = New System.Drawing.Size(339, 771)
        '
        'cdtRight
        '
        Me.cdtRight.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtRight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtRight.CanAutoHide = True
        Me.cdtRight.CanMoveTabs = True
        Me.cdtRight.Controls.Add(Me.cdtpProperties)
        Me.cdtRight.Location = New System.Drawing.Point(0, 0)
        Me.cdtRight.Name = "cdtRight"
        Me.cdtRight.ShowCaption = True
        Me.cdtRight.Size = New System.Drawing.Size(339, 771)
        Me.cdtRight.TabIndex = 0
        Me.cdtRight.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FitToText
        Me.cdtRight.TabsSpacing = 0
        '
        'cdtpProperties
        '
        Me.cdtpProperties.CaptionVisible = True
        Me.cdtpProperties.Controls.Add(Me.ucProperties)
        Me.cdtpProperties.Location = New System.Drawing.Point(3, 0)
        Me.cdtpProperties.Name = "cdtpProperties"
        Me.cdtpProperties.Size = New System.Drawing.Size(336, 747)
        Me.cdtpProperties.TabIndex = 0
        Me.cdtpProperties.Text = "Solution Properties"
        '
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtMain.CanAutoHide = True
        Me.cdtMain.CanMoveTabs = True
        Me.cdtMain.Controls.Add(Me.cdtpPareto)
        Me.cdtMain.Controls.Add(Me.cdtpReponseValues)
        Me.cdtMain.Controls.Add(Me.cdtpDiagram)
        Me.cdtMain.Controls.Add(Me.cdtpMissionDiagram)
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.Size = New System.Drawing.Size(605, 464)
        Me.cdtMain.TabIndex = 8
        Me.cdtMain.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FitToText
        Me.cdtMain.TabsSpacing = 0
        '
        'cdtpPareto
        '
        Me.cdtpPareto.Controls.Add(Me.ucPareto)
        Me.cdtpPareto.Location = New System.Drawing.Point(0, 0)
        Me.cdtpPareto.Name = "cdtpPareto"
        Me.cdtpPareto.Size = New System.Drawing.Size(605, 440)
        Me.cdtpPareto.TabIndex = 0
        Me.cdtpPareto.Text = "Pareto"
        '
        'cdtpReponseValues
        '
        Me.cdtpReponseValues.Controls.Add(Me.ucResponseValues)
        Me.cdtpReponseValues.Location = New System.Drawing.Point(0, 0)
        Me.cdtpReponseValues.Name = "cdtpReponseValues"
        Me.cdtpReponseValues.Size = New System.Drawing.Size(605, 440)
        Me.cdtpReponseValues.TabIndex = 2
        Me.cdtpReponseValues.Text = "Response Values"
        '
        'cdtpDiagram
        '
        Me.cdtpDiagram.Controls.Add(Me.ucSolDiagram)
        Me.cdtpDiagram.Location = New System.Drawing.Point(0, 0)
        Me.cdtpDiagram.Name = "cdtpDiagram"
        Me.cdtpDiagram.Size = New System.Drawing.Size(605, 440)
        Me.cdtpDiagram.TabIndex = 1
        Me.cdtpDiagram.Text = "Diagram"
        '
        'cdtpMissionDiagram
        '
        Me.cdtpMissionDiagram.Controls.Add(Me.ucMissDiagram)
        Me.cdtpMissionDiagram.Location = New System.Drawing.Point(0, 0)
        Me.cdtpMissionDiagram.Name = "cdtpMissionDiagram"
        Me.cdtpMissionDiagram.Size = New System.Drawing.Size(605, 440)
        Me.cdtpMissionDiagram.TabIndex = 1
        Me.cdtpMissionDiagram.Text = "Mission Diagram"
        '
        'ccdBottom
        '
        Me.ccdBottom.Controls.Add(Me.cdtBottom)
        Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdBottom.Id = 6
        Me.ccdBottom.Location = New System.Drawing.Point(0, 464)
        Me.ccdBottom.Name = "ccdBottom"
        Me.ccdBottom.Size = New System.Drawing.Size(605, 278)
        '
        'cdtBottom
        '
        Me.cdtBottom.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtBottom.CanAutoHide = True
        Me.cdtBottom.CanMoveTabs = True
        Me.cdtBottom.Controls.Add(Me.cdtpSuboptFreq)
        Me.cdtBottom.Controls.Add(Me.cdtpMetricFilter)
        Me.cdtBottom.Controls.Add(Me.cdtpSuboptFilters)
        Me.cdtBottom.Controls.Add(Me.C1DockingTabPage1)
        Me.cdtBottom.Location = New System.Drawing.Point(0, 0)
        Me.cdtBottom.Name = "cdtBottom"
        Me.cdtBottom.ShowCaption = True
        Me.cdtBottom.Size = New System.Drawing.Size(605, 278)
        Me.cdtBottom.TabIndex = 0
        Me.cdtBottom.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FitToText
        Me.cdtBottom.TabsSpacing = 0
        '
        'cdtpSuboptFreq
        '
        Me.cdtpSuboptFreq.CaptionVisible = True
        Me.cdtpSuboptFreq.Controls.Add(Me.ucSuboptFreqs)
        Me.cdtpSuboptFreq.Location = New System.Drawing.Point(0, 3)
        Me.cdtpSuboptFreq.Name = "cdtpSuboptFreq"
        Me.cdtpSuboptFreq.Size = New System.Drawing.Size(605, 251)
        Me.cdtpSuboptFreq.TabIndex = 0
        Me.cdtpSuboptFreq.Text = "Technology Frequency"
        '
        'cdtpMetricFilter
        '
        Me.cdtpMetricFilter.CaptionVisible = True
        Me.cdtpMetricFilter.Controls.Add(Me.ucRespFuncPCC)
        Me.cdtpMetricFilter.Location = New System.Drawing.Point(0, 3)
        Me.cdtpMetricFilter.Name = "cdtpMetricFilter"
        Me.cdtpMetricFilter.Size = New System.Drawing.Size(605, 251)
        Me.cdtpMetricFilter.TabIndex = 1
        Me.cdtpMetricFilter.Text = "Metric Filters"
        '
        'cdtpSuboptFilters
        '
        Me.cdtpSuboptFilters.CaptionVisible = True
        Me.cdtpSuboptFilters.Controls.Add(Me.ucFilterChecks)
        Me.cdtpSuboptFilters.Location = New System.Drawing.Point(0, 3)
        Me.cdtpSuboptFilters.Name = "cdtpSuboptFilters"
        Me.cdtpSuboptFilters.Size = New System.Drawing.Size(605, 251)
        Me.cdtpSuboptFilters.TabIndex = 2
        Me.cdtpSuboptFilters.Text = "Technology Filters"
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.CaptionVisible = True
        Me.C1DockingTabPage1.Controls.Add(Me.ucRespFuncGpPCC)
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(0, 3)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(605, 251)
        Me.C1DockingTabPage1.TabIndex = 3
        Me.C1DockingTabPage1.Text = "Response Group Filters"
        '
        'ccdMain
        '
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.Id = 7
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(605, 464)
        '
        'ucPareto
        '
        Me.ucPareto.CurrentView = DRANONO.GUI.Controls.ucParetoPlot3D.ViewEnum.NorthEast
        Me.ucPareto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucPareto.Location = New System.Drawing.Point(0, 0)
        Me.ucPareto.Name = "ucPareto"
        Me.ucPareto.PointSize = 4
        Me.ucPareto.RefreshRate = 2000
        Me.ucPareto.ShowAxisValues = False
        Me.ucPareto.ShowDropLines = False
        Me.ucPareto.ShowGrids = True
        Me.ucPareto.ShowOnlyFeasible = False
        Me.ucPareto.ShowPointLabels = False
        Me.ucPareto.Size = New System.Drawing.Size(605, 440)
        Me.ucPareto.TabIndex = 0
        Me.ucPareto.ViewManager = Nothing
        '
        'ucResponseValues
        '
        Me.ucResponseValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucResponseValues.Location = New System.Drawing.Point(0, 0)
        Me.ucResponseValues.Name = "ucResponseValues"
        Me.ucResponseValues.RefreshRate = 2000
        Me.ucResponseValues.Size = New System.Drawing.Size(605, 440)
        Me.ucResponseValues.TabIndex = 0
        Me.ucResponseValues.ViewManager = Nothing
        '
        'ucSolDiagram
        '
        Me.ucSolDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSolDiagram.Location = New System.Drawing.Point(0, 0)
        Me.ucSolDiagram.Name = "ucSolDiagram"
        Me.ucSolDiagram.RefreshRate = 2000
        Me.ucSolDiagram.Size = New System.Drawing.Size(605, 440)
        Me.ucSolDiagram.SolConfigToolStripItems = Nothing
        Me.ucSolDiagram.TabIndex = 0
        Me.ucSolDiagram.ViewManager = Nothing
        '
        'ucMissDiagram
        '
        Me.ucMissDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucMissDiagram.Location = New System.Drawing.Point(0, 0)
        Me.ucMissDiagram.Name = "ucMissDiagram"
        Me.ucMissDiagram.Size = New System.Drawing.Size(605, 440)
        Me.ucMissDiagram.TabIndex = 0
        '
        'ucSuboptFreqs
        '
        Me.ucSuboptFreqs.BackColor = System.Drawing.Color.White
        Me.ucSuboptFreqs.DataType = MDT.GUI.ucSuboptFreqCharts.DataTypeEnum.All
        Me.ucSuboptFreqs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSuboptFreqs.Location = New System.Drawing.Point(0, 24)
        Me.ucSuboptFreqs.Name = "ucSuboptFreqs"
        Me.ucSuboptFreqs.RefreshRate = 2000
        Me.ucSuboptFreqs.Size = New System.Drawing.Size(605, 227)
        Me.ucSuboptFreqs.TabIndex = 0
        Me.ucSuboptFreqs.ViewManager = Nothing
        Me.ucSuboptFreqs.ViewType = MDT.GUI.ucSuboptFreqCharts.ViewTypeEnum.Unweighted
        '
        'ucRespFuncPCC
        '
        Me.ucRespFuncPCC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRespFuncPCC.Location = New System.Drawing.Point(0, 24)
        Me.ucRespFuncPCC.Name = "ucRespFuncPCC"
        Me.ucRespFuncPCC.RefreshRate = 2000
        Me.ucRespFuncPCC.ResponseSetExtractor = Nothing
        Me.ucRespFuncPCC.Size = New System.Drawing.Size(605, 227)
        Me.ucRespFuncPCC.TabIndex = 0
        Me.ucRespFuncPCC.ViewManager = Nothing
        '
        'ucFilterChecks
        '
        Me.ucFilterChecks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucFilterChecks.Location = New System.Drawing.Point(0, 24)
        Me.ucFilterChecks.Name = "ucFilterChecks"
        Me.ucFilterChecks.RefreshRate = 2000
        Me.ucFilterChecks.Size = New System.Drawing.Size(605, 227)
        Me.ucFilterChecks.TabIndex = 0
        Me.ucFilterChecks.ViewManager = Nothing
        '
        'ucRespFuncGpPCC
        '
        Me.ucRespFuncGpPCC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRespFuncGpPCC.Location = New System.Drawing.Point(0, 24)
        Me.ucRespFuncGpPCC.Name = "ucRespFuncGpPCC"
        Me.ucRespFuncGpPCC.RefreshRate = 2000
        Me.ucRespFuncGpPCC.Size = New System.Drawing.Size(605, 227)
        Me.ucRespFuncGpPCC.TabIndex = 0
        Me.ucRespFuncGpPCC.ViewManager = Nothing
        '
        'ucProperties
        '
        Me.ucProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucProperties.EventsSuspended = False
        Me.ucProperties.Location = New System.Drawing.Point(0, 24)
        Me.ucProperties.Name = "ucProperties"
        Me.ucProperties.SelectedObject = Nothing
        Me.ucProperties.ShowUnitsColumn = True
        Me.ucProperties.Size = New System.Drawing.Size(336, 723)
        Me.ucProperties.StoredExpansionStates = Nothing
        Me.ucProperties.TabIndex = 0
        Me.ucProperties.ViewManager = Nothing
        '
        'frmResultsMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(944, 793)
        Me.Controls.Add(Me.ccdMain)
        Me.Controls.Add(Me.ccdBottom)
        Me.Controls.Add(Me.ccdRight)
        Me.Name = "frmResultsMain"
        Me.Text = "Results"
        Me.Controls.SetChildIndex(Me.ccdRight, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdRight.ResumeLayout(False)
        CType(Me.cdtRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtRight.ResumeLayout(False)
        Me.cdtpProperties.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.cdtpPareto.ResumeLayout(False)
        Me.cdtpReponseValues.ResumeLayout(False)
        Me.cdtpDiagram.ResumeLayout(False)
        Me.cdtpMissionDiagram.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpSuboptFreq.ResumeLayout(False)
        Me.cdtpMetricFilter.ResumeLayout(False)
        Me.cdtpSuboptFilters.ResumeLayout(False)
        Me.C1DockingTabPage1.ResumeLayout(False)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ccdRight As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtRight As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpPareto As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucPareto As DRANONO.GUI.Controls.ucParetoPlot3D
    Protected Friend WithEvents cdtpProperties As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucProperties As MDT.GUI.ucPropertiesGrid
    Protected Friend WithEvents ccdBottom As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtBottom As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpSuboptFreq As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucSuboptFreqs As MDT.GUI.ucSuboptFreqCharts
    Protected Friend WithEvents cdtpMetricFilter As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucRespFuncPCC As DRANONO.GUI.Controls.ucResponseFuncPCC
    Protected Friend WithEvents cdtpDiagram As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpMissionDiagram As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucSolDiagram As MDT.GUI.ucSolutionDiagram
    Protected Friend WithEvents ucMissDiagram As MDT.GUI.ucSolutionMissionDiagram
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtpSuboptFilters As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucFilterChecks As MDT.GUI.ucSuboptFilterChecks
    Protected Friend WithEvents C1DockingTabPage1 As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucRespFuncGpPCC As DRANONO.GUI.Controls.ucResponseGroupPCC
    Protected Friend WithEvents cdtpReponseValues As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucResponseValues As MDT.GUI.ucResponseValuesChart
End Class
