<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSuboptFreqCharts
    Inherits ucViewManaged

    'UserControl overrides dispose to clean up the component list.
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
        Dim CentralTabMinimumSize1 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize2 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.gbDispSols = New System.Windows.Forms.GroupBox()
        Me.rbAllData = New System.Windows.Forms.RadioButton()
        Me.rbSelOnly = New System.Windows.Forms.RadioButton()
        Me.rbVisOnly = New System.Windows.Forms.RadioButton()
        Me.ckbShowBaselineSubopts = New System.Windows.Forms.CheckBox()
        Me.ckbShowSuboptLabs = New System.Windows.Forms.CheckBox()
        Me.gbViews = New System.Windows.Forms.GroupBox()
        Me.rbTimeWeightedPct = New System.Windows.Forms.RadioButton()
        Me.rbUnweightedPct = New System.Windows.Forms.RadioButton()
        Me.rbTimeWeighted = New System.Windows.Forms.RadioButton()
        Me.rbUnweighted = New System.Windows.Forms.RadioButton()
        Me.ckbShowSingleSubopts = New System.Windows.Forms.CheckBox()
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.gbDispSols.SuspendLayout()
        Me.gbViews.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdControls
        '
        CentralTabMinimumSize1.Width = 20
        CentralTabMinimumSize1.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdControls.CentralTabMinimumSize = CentralTabMinimumSize1
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(753, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(333, 804)
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.AutoHiding = True
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(333, 804)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fit
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.gbDispSols)
        Me.cdtpControls.Controls.Add(Me.ckbShowBaselineSubopts)
        Me.cdtpControls.Controls.Add(Me.ckbShowSuboptLabs)
        Me.cdtpControls.Controls.Add(Me.gbViews)
        Me.cdtpControls.Controls.Add(Me.ckbShowSingleSubopts)
        Me.cdtpControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(330, 800)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'gbDispSols
        '
        Me.gbDispSols.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDispSols.Controls.Add(Me.rbAllData)
        Me.gbDispSols.Controls.Add(Me.rbSelOnly)
        Me.gbDispSols.Controls.Add(Me.rbVisOnly)
        Me.gbDispSols.Location = New System.Drawing.Point(0, 122)
        Me.gbDispSols.Name = "gbDispSols"
        Me.gbDispSols.Size = New System.Drawing.Size(321, 87)
        Me.gbDispSols.TabIndex = 6
        Me.gbDispSols.TabStop = False
        Me.gbDispSols.Text = "Displayed Solutions"
        '
        'rbAllData
        '
        Me.rbAllData.AutoSize = True
        Me.rbAllData.Location = New System.Drawing.Point(6, 19)
        Me.rbAllData.Name = "rbAllData"
        Me.rbAllData.Size = New System.Drawing.Size(184, 19)
        Me.rbAllData.TabIndex = 2
        Me.rbAllData.Text = "Display Data for All Solutions"
        Me.rbAllData.UseVisualStyleBackColor = True
        '
        'rbSelOnly
        '
        Me.rbSelOnly.AutoSize = True
        Me.rbSelOnly.Location = New System.Drawing.Point(6, 63)
        Me.rbSelOnly.Name = "rbSelOnly"
        Me.rbSelOnly.Size = New System.Drawing.Size(235, 19)
        Me.rbSelOnly.TabIndex = 1
        Me.rbSelOnly.Text = "Display Data for All Selected Solutions"
        Me.rbSelOnly.UseVisualStyleBackColor = True
        '
        'rbVisOnly
        '
        Me.rbVisOnly.AutoSize = True
        Me.rbVisOnly.Checked = True
        Me.rbVisOnly.Location = New System.Drawing.Point(6, 40)
        Me.rbVisOnly.Name = "rbVisOnly"
        Me.rbVisOnly.Size = New System.Drawing.Size(223, 19)
        Me.rbVisOnly.TabIndex = 0
        Me.rbVisOnly.TabStop = True
        Me.rbVisOnly.Text = "Display Data for All Visible Solutions"
        Me.rbVisOnly.UseVisualStyleBackColor = True
        '
        'ckbShowBaselineSubopts
        '
        Me.ckbShowBaselineSubopts.AutoSize = True
        Me.ckbShowBaselineSubopts.Checked = True
        Me.ckbShowBaselineSubopts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowBaselineSubopts.Location = New System.Drawing.Point(3, 89)
        Me.ckbShowBaselineSubopts.Name = "ckbShowBaselineSubopts"
        Me.ckbShowBaselineSubopts.Size = New System.Drawing.Size(185, 19)
        Me.ckbShowBaselineSubopts.TabIndex = 5
        Me.ckbShowBaselineSubopts.Text = "Include Baseline Suboptions"
        Me.ckbShowBaselineSubopts.UseVisualStyleBackColor = True
        '
        'ckbShowSuboptLabs
        '
        Me.ckbShowSuboptLabs.AutoSize = True
        Me.ckbShowSuboptLabs.Location = New System.Drawing.Point(3, 66)
        Me.ckbShowSuboptLabs.Name = "ckbShowSuboptLabs"
        Me.ckbShowSuboptLabs.Size = New System.Drawing.Size(159, 19)
        Me.ckbShowSuboptLabs.TabIndex = 4
        Me.ckbShowSuboptLabs.Text = "Show Suboption Labels"
        Me.ckbShowSuboptLabs.UseVisualStyleBackColor = True
        '
        'gbViews
        '
        Me.gbViews.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbViews.Controls.Add(Me.rbTimeWeightedPct)
        Me.gbViews.Controls.Add(Me.rbUnweightedPct)
        Me.gbViews.Controls.Add(Me.rbTimeWeighted)
        Me.gbViews.Controls.Add(Me.rbUnweighted)
        Me.gbViews.Location = New System.Drawing.Point(0, 225)
        Me.gbViews.Name = "gbViews"
        Me.gbViews.Size = New System.Drawing.Size(321, 114)
        Me.gbViews.TabIndex = 3
        Me.gbViews.TabStop = False
        Me.gbViews.Text = "Views"
        '
        'rbTimeWeightedPct
        '
        Me.rbTimeWeightedPct.AutoSize = True
        Me.rbTimeWeightedPct.Location = New System.Drawing.Point(6, 88)
        Me.rbTimeWeightedPct.Name = "rbTimeWeightedPct"
        Me.rbTimeWeightedPct.Size = New System.Drawing.Size(177, 19)
        Me.rbTimeWeightedPct.TabIndex = 0
        Me.rbTimeWeightedPct.TabStop = True
        Me.rbTimeWeightedPct.Text = "Time Weighted Percentage"
        Me.rbTimeWeightedPct.UseVisualStyleBackColor = True
        '
        'rbUnweightedPct
        '
        Me.rbUnweightedPct.AutoSize = True
        Me.rbUnweightedPct.Location = New System.Drawing.Point(6, 65)
        Me.rbUnweightedPct.Name = "rbUnweightedPct"
        Me.rbUnweightedPct.Size = New System.Drawing.Size(160, 19)
        Me.rbUnweightedPct.TabIndex = 0
        Me.rbUnweightedPct.TabStop = True
        Me.rbUnweightedPct.Text = "Unweighted Percentage"
        Me.rbUnweightedPct.UseVisualStyleBackColor = True
        '
        'rbTimeWeighted
        '
        Me.rbTimeWeighted.AutoSize = True
        Me.rbTimeWeighted.Location = New System.Drawing.Point(6, 42)
        Me.rbTimeWeighted.Name = "rbTimeWeighted"
        Me.rbTimeWeighted.Size = New System.Drawing.Size(111, 19)
        Me.rbTimeWeighted.TabIndex = 0
        Me.rbTimeWeighted.TabStop = True
        Me.rbTimeWeighted.Text = "Time Weighted"
        Me.rbTimeWeighted.UseVisualStyleBackColor = True
        '
        'rbUnweighted
        '
        Me.rbUnweighted.AutoSize = True
        Me.rbUnweighted.Location = New System.Drawing.Point(6, 19)
        Me.rbUnweighted.Name = "rbUnweighted"
        Me.rbUnweighted.Size = New System.Drawing.Size(94, 19)
        Me.rbUnweighted.TabIndex = 0
        Me.rbUnweighted.TabStop = True
        Me.rbUnweighted.Text = "Unweighted"
        Me.rbUnweighted.UseVisualStyleBackColor = True
        '
        'ckbShowSingleSubopts
        '
        Me.ckbShowSingleSubopts.AutoSize = True
        Me.ckbShowSingleSubopts.Location = New System.Drawing.Point(3, 43)
        Me.ckbShowSingleSubopts.Name = "ckbShowSingleSubopts"
        Me.ckbShowSingleSubopts.Size = New System.Drawing.Size(348, 19)
        Me.ckbShowSingleSubopts.TabIndex = 2
        Me.ckbShowSingleSubopts.Text = "Include Options with only 1 Possible Suboption (Constants)"
        Me.ckbShowSingleSubopts.UseVisualStyleBackColor = True
        '
        'ccdMain
        '
        CentralTabMinimumSize2.Width = 20
        CentralTabMinimumSize2.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdMain.CentralTabMinimumSize = CentralTabMinimumSize2
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.DockingStyle = CType(1, C1.Win.C1Command.DockingStyle)
        Me.ccdMain.Id = 2
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(753, 804)
        '
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtMain.CanMoveTabs = True
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.ShowCaption = True
        Me.cdtMain.ShowSingleTab = False
        Me.cdtMain.ShowTabList = True
        Me.cdtMain.Size = New System.Drawing.Size(753, 804)
        Me.cdtMain.TabIndex = 0
        Me.cdtMain.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fit
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.TabStyle = CType(0, C1.Win.C1Command.TabStyleEnum)
        Me.cdtMain.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'ucSuboptFreqCharts
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdMain)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucSuboptFreqCharts"
        Me.Size = New System.Drawing.Size(1086, 804)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.gbDispSols.ResumeLayout(False)
        Me.gbDispSols.PerformLayout()
        Me.gbViews.ResumeLayout(False)
        Me.gbViews.PerformLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ckbShowSingleSubopts As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gbViews As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rbTimeWeightedPct As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbUnweightedPct As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbTimeWeighted As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbUnweighted As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ckbShowSuboptLabs As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowBaselineSubopts As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gbDispSols As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rbAllData As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSelOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbVisOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab

End Class
