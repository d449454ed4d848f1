<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucProgress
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
    Private Sub InitializeComponent()
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage
        Me.labLastShown = New System.Windows.Forms.Label
        Me.txtFirstShown = New System.Windows.Forms.TextBox
        Me.labFirstShown = New System.Windows.Forms.Label
        Me.txtLastShown = New System.Windows.Forms.TextBox
        DirectCast(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        DirectCast(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'ccdControls
        '
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(875, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(300, 501)
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.HotTrack = True
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.SelectedTabBold = True
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(300, 501)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fixed
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.labLastShown)
        Me.cdtpControls.Controls.Add(Me.txtFirstShown)
        Me.cdtpControls.Controls.Add(Me.labFirstShown)
        Me.cdtpControls.Controls.Add(Me.txtLastShown)
        Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(297, 500)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'labLastShown
        '
        Me.labLastShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labLastShown.AutoSize = True
        Me.labLastShown.BackColor = System.Drawing.Color.Transparent
        Me.labLastShown.Location = New System.Drawing.Point(3, 50)
        Me.labLastShown.Name = "labLastShown"
        Me.labLastShown.Size = New System.Drawing.Size(151, 13)
        Me.labLastShown.TabIndex = 6
        Me.labLastShown.Text = "Last Iteration Shown (-1 for All)"
        '
        'txtFirstShown
        '
        Me.txtFirstShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFirstShown.Location = New System.Drawing.Point(208, 23)
        Me.txtFirstShown.Name = "txtFirstShown"
        Me.txtFirstShown.Size = New System.Drawing.Size(86, 20)
        Me.txtFirstShown.TabIndex = 5
        '
        'labFirstShown
        '
        Me.labFirstShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labFirstShown.AutoSize = True
        Me.labFirstShown.BackColor = System.Drawing.Color.Transparent
        Me.labFirstShown.Location = New System.Drawing.Point(3, 26)
        Me.labFirstShown.Name = "labFirstShown"
        Me.labFirstShown.Size = New System.Drawing.Size(199, 13)
        Me.labFirstShown.TabIndex = 7
        Me.labFirstShown.Text = "First Iteration Shown (-1 for 1st Available)"
        '
        'txtLastShown
        '
        Me.txtLastShown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastShown.Location = New System.Drawing.Point(208, 47)
        Me.txtLastShown.Name = "txtLastShown"
        Me.txtLastShown.Size = New System.Drawing.Size(86, 20)
        Me.txtLastShown.TabIndex = 4
        '
        'ucProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucProgress"
        Me.Size = New System.Drawing.Size(1175, 501)
        DirectCast(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        DirectCast(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labLastShown As System.Windows.Forms.Label
    Protected Friend WithEvents txtFirstShown As System.Windows.Forms.TextBox
    Protected Friend WithEvents labFirstShown As System.Windows.Forms.Label
    Protected Friend WithEvents txtLastShown As System.Windows.Forms.TextBox
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
End Class
