<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSuboptTiming
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.ckbShowBaselineSubopts = New System.Windows.Forms.CheckBox()
        Me.ckbShowSuboptLabs = New System.Windows.Forms.CheckBox()
        Me.gbViews = New System.Windows.Forms.GroupBox()
        Me.rbDispAllDat = New System.Windows.Forms.RadioButton()
        Me.rbImplDtOnly = New System.Windows.Forms.RadioButton()
        Me.gbDispSols = New System.Windows.Forms.GroupBox()
        Me.rbAllData = New System.Windows.Forms.RadioButton()
        Me.rbSelOnly = New System.Windows.Forms.RadioButton()
        Me.rbVisOnly = New System.Windows.Forms.RadioButton()
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.gbViews.SuspendLayout()
        Me.gbDispSols.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdControls
        '
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(659, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(300, 618)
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
        Me.cdtControls.Size = New System.Drawing.Size(300, 618)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fit
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.ckbShowBaselineSubopts)
        Me.cdtpControls.Controls.Add(Me.ckbShowSuboptLabs)
        Me.cdtpControls.Controls.Add(Me.gbViews)
        Me.cdtpControls.Controls.Add(Me.gbDispSols)
        Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(297, 617)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'ckbShowBaselineSubopts
        '
        Me.ckbShowBaselineSubopts.AutoSize = True
        Me.ckbShowBaselineSubopts.Checked = True
        Me.ckbShowBaselineSubopts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowBaselineSubopts.Location = New System.Drawing.Point(3, 66)
        Me.ckbShowBaselineSubopts.Name = "ckbShowBaselineSubopts"
        Me.ckbShowBaselineSubopts.Size = New System.Drawing.Size(160, 17)
        Me.ckbShowBaselineSubopts.TabIndex = 9
        Me.ckbShowBaselineSubopts.Text = "Include Baseline Suboptions"
        Me.ckbShowBaselineSubopts.UseVisualStyleBackColor = True
        '
        'ckbShowSuboptLabs
        '
        Me.ckbShowSuboptLabs.AutoSize = True
        Me.ckbShowSuboptLabs.Checked = True
        Me.ckbShowSuboptLabs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowSuboptLabs.Location = New System.Drawing.Point(3, 43)
        Me.ckbShowSuboptLabs.Name = "ckbShowSuboptLabs"
        Me.ckbShowSuboptLabs.Size = New System.Drawing.Size(138, 17)
        Me.ckbShowSuboptLabs.TabIndex = 8
        Me.ckbShowSuboptLabs.Text = "Show Suboption Labels"
        Me.ckbShowSuboptLabs.UseVisualStyleBackColor = True
        '
        'gbViews
        '
        Me.gbViews.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbViews.Controls.Add(Me.rbDispAllDat)
        Me.gbViews.Controls.Add(Me.rbImplDtOnly)
        Me.gbViews.Location = New System.Drawing.Point(3, 183)
        Me.gbViews.Name = "gbViews"
        Me.gbViews.Size = New System.Drawing.Size(291, 66)
        Me.gbViews.TabIndex = 7
        Me.gbViews.TabStop = False
        Me.gbViews.Text = "Views"
        '
        'rbDispAllDat
        '
        Me.rbDispAllDat.AutoSize = True
        Me.rbDispAllDat.Checked = True
        Me.rbDispAllDat.Location = New System.Drawing.Point(6, 19)
        Me.rbDispAllDat.Name = "rbDispAllDat"
        Me.rbDispAllDat.Size = New System.Drawing.Size(159, 17)
        Me.rbDispAllDat.TabIndex = 2
        Me.rbDispAllDat.TabStop = True
        Me.rbDispAllDat.Text = "Display Usage Over All Time"
        Me.rbDispAllDat.UseVisualStyleBackColor = True
        '
        'rbImplDtOnly
        '
        Me.rbImplDtOnly.AutoSize = True
        Me.rbImplDtOnly.Location = New System.Drawing.Point(6, 40)
        Me.rbImplDtOnly.Name = "rbImplDtOnly"
        Me.rbImplDtOnly.Size = New System.Drawing.Size(209, 17)
        Me.rbImplDtOnly.TabIndex = 0
        Me.rbImplDtOnly.Text = "Display Only Implementation Date Data"
        Me.rbImplDtOnly.UseVisualStyleBackColor = True
        '
        'gbDispSols
        '
        Me.gbDispSols.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDispSols.Controls.Add(Me.rbAllData)
        Me.gbDispSols.Controls.Add(Me.rbSelOnly)
        Me.gbDispSols.Controls.Add(Me.rbVisOnly)
        Me.gbDispSols.Location = New System.Drawing.Point(3, 90)
        Me.gbDispSols.Name = "gbDispSols"
        Me.gbDispSols.Size = New System.Drawing.Size(291, 87)
        Me.gbDispSols.TabIndex = 7
        Me.gbDispSols.TabStop = False
        Me.gbDispSols.Text = "Displayed Solutions"
        '
        'rbAllData
        '
        Me.rbAllData.AutoSize = True
        Me.rbAllData.Location = New System.Drawing.Point(6, 19)
        Me.rbAllData.Name = "rbAllData"
        Me.rbAllData.Size = New System.Drawing.Size(160, 17)
        Me.rbAllData.TabIndex = 2
        Me.rbAllData.Text = "Display Data for All Solutions"
        Me.rbAllData.UseVisualStyleBackColor = True
        '
        'rbSelOnly
        '
        Me.rbSelOnly.AutoSize = True
        Me.rbSelOnly.Location = New System.Drawing.Point(6, 63)
        Me.rbSelOnly.Name = "rbSelOnly"
        Me.rbSelOnly.Size = New System.Drawing.Size(205, 17)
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
        Me.rbVisOnly.Size = New System.Drawing.Size(193, 17)
        Me.rbVisOnly.TabIndex = 0
        Me.rbVisOnly.TabStop = True
        Me.rbVisOnly.Text = "Display Data for All Visible Solutions"
        Me.rbVisOnly.UseVisualStyleBackColor = True
        '
        'ccdMain
        '
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.DockingStyle = C1.Win.C1Command.DockingStyle.SideDockedMDI
        Me.ccdMain.Id = 2
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(659, 618)
        '
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtMain.CanAutoHide = True
        Me.cdtMain.CanMoveTabs = True
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.ShowCaption = True
        Me.cdtMain.ShowSingleTab = False
        Me.cdtMain.ShowTabList = True
        Me.cdtMain.Size = New System.Drawing.Size(659, 618)
        Me.cdtMain.TabIndex = 0
        Me.cdtMain.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fit
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'ucSuboptTiming
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdMain)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucSuboptTiming"
        Me.Size = New System.Drawing.Size(959, 618)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.gbViews.ResumeLayout(False)
        Me.gbViews.PerformLayout()
        Me.gbDispSols.ResumeLayout(False)
        Me.gbDispSols.PerformLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gbDispSols As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rbAllData As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSelOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbVisOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ckbShowBaselineSubopts As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowSuboptLabs As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gbViews As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rbDispAllDat As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbImplDtOnly As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
End Class
