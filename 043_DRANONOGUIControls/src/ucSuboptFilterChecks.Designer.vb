<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSuboptFilterChecks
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
        Me.components = New System.ComponentModel.Container()
        Me.ckbItemShowUnusedAlternatives = New System.Windows.Forms.CheckBox()
        Me.ckbItemShowSingAltPSFilters = New System.Windows.Forms.CheckBox()
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.ckbHiliteOnHover = New System.Windows.Forms.CheckBox()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ckbItemShowUnusedAlternatives
        '
        Me.ckbItemShowUnusedAlternatives.AutoSize = True
        Me.ckbItemShowUnusedAlternatives.Checked = True
        Me.ckbItemShowUnusedAlternatives.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbItemShowUnusedAlternatives.Location = New System.Drawing.Point(3, 46)
        Me.ckbItemShowUnusedAlternatives.Name = "ckbItemShowUnusedAlternatives"
        Me.ckbItemShowUnusedAlternatives.Size = New System.Drawing.Size(194, 17)
        Me.ckbItemShowUnusedAlternatives.TabIndex = 1
        Me.ckbItemShowUnusedAlternatives.Text = "Show Filters for Unused Suboptions"
        Me.ckbItemShowUnusedAlternatives.UseVisualStyleBackColor = True
        '
        'ckbItemShowSingAltPSFilters
        '
        Me.ckbItemShowSingAltPSFilters.AutoSize = True
        Me.ckbItemShowSingAltPSFilters.Checked = True
        Me.ckbItemShowSingAltPSFilters.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbItemShowSingAltPSFilters.Location = New System.Drawing.Point(3, 23)
        Me.ckbItemShowSingAltPSFilters.Name = "ckbItemShowSingAltPSFilters"
        Me.ckbItemShowSingAltPSFilters.Size = New System.Drawing.Size(269, 17)
        Me.ckbItemShowSingAltPSFilters.TabIndex = 0
        Me.ckbItemShowSingAltPSFilters.Text = "Show Filters for Options with only 1 Used Suboption"
        Me.ckbItemShowSingAltPSFilters.UseVisualStyleBackColor = True
        '
        'ccdControls
        '
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(510, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(277, 330)
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.AutoHiding = True
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.HotTrack = True
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.SelectedIndex = 1
        Me.cdtControls.SelectedTabBold = True
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(277, 330)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabsSpacing = 0
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.ckbHiliteOnHover)
        Me.cdtpControls.Controls.Add(Me.ckbItemShowUnusedAlternatives)
        Me.cdtpControls.Controls.Add(Me.ckbItemShowSingAltPSFilters)
        Me.cdtpControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(274, 326)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'ckbHiliteOnHover
        '
        Me.ckbHiliteOnHover.AutoSize = True
        Me.ckbHiliteOnHover.Checked = True
        Me.ckbHiliteOnHover.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbHiliteOnHover.Location = New System.Drawing.Point(3, 69)
        Me.ckbHiliteOnHover.Name = "ckbHiliteOnHover"
        Me.ckbHiliteOnHover.Size = New System.Drawing.Size(149, 17)
        Me.ckbHiliteOnHover.TabIndex = 2
        Me.ckbHiliteOnHover.Text = "Highlight on Mouse Hover"
        Me.ckbHiliteOnHover.UseVisualStyleBackColor = True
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
        Me.cdtMain.Size = New System.Drawing.Size(510, 330)
        Me.cdtMain.TabIndex = 3
        Me.cdtMain.TabsSpacing = 0
        '
        'ccdMain
        '
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.DockingStyle = C1.Win.C1Command.DockingStyle.Document
        Me.ccdMain.Id = 3
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(510, 330)
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucSuboptFilterChecks
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdMain)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucSuboptFilterChecks"
        Me.Size = New System.Drawing.Size(787, 330)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ckbItemShowSingAltPSFilters As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbItemShowUnusedAlternatives As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ckbHiliteOnHover As System.Windows.Forms.CheckBox
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
