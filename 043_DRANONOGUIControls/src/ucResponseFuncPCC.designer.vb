<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseFuncPCC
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
        Me.components = New System.ComponentModel.Container()
        Me.pccRespFuncs = New MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl()
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.ckbShowSingVal = New System.Windows.Forms.CheckBox()
        Me.ckbShowCumulative = New System.Windows.Forms.CheckBox()
        Me.ckbShowPerPeriod = New System.Windows.Forms.CheckBox()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'pccRespFuncs
        '
        Me.pccRespFuncs.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.pccRespFuncs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pccRespFuncs.ColorAxis = Nothing
        Me.pccRespFuncs.ColorScheme = MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl.ColorSchemes.None
        Me.pccRespFuncs.ConstantSchemeColor = System.Drawing.Color.Red
        Me.pccRespFuncs.DataMember = Nothing
        Me.pccRespFuncs.DataSource = Nothing
        Me.pccRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pccRespFuncs.GradientBackgroundColor = False
        Me.pccRespFuncs.Location = New System.Drawing.Point(0, 0)
        Me.pccRespFuncs.Name = "pccRespFuncs"
        Me.pccRespFuncs.ReadOnlyGrids = False
        Me.pccRespFuncs.RealTimeFilter = False
        Me.pccRespFuncs.ScrollPosition = New System.Drawing.Point(0, 0)
        Me.pccRespFuncs.SelectedLine = Nothing
        Me.pccRespFuncs.ShowGrids = False
        Me.pccRespFuncs.ShowMenu = True
        Me.pccRespFuncs.ShowStatusStrip = True
        Me.pccRespFuncs.ShowStems = True
        Me.pccRespFuncs.Size = New System.Drawing.Size(1051, 353)
        Me.pccRespFuncs.SlidersEnabled = True
        Me.pccRespFuncs.TabIndex = 0
        '
        'ccdControls
        '
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(1051, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(187, 353)
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.AutoHiding = True
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanCloseTabs = False
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(187, 353)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabSizeMode = CType(1, C1.Win.C1Command.TabSizeModeEnum)
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.ckbShowSingVal)
        Me.cdtpControls.Controls.Add(Me.ckbShowCumulative)
        Me.cdtpControls.Controls.Add(Me.ckbShowPerPeriod)
        Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(184, 352)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'ckbShowSingVal
        '
        Me.ckbShowSingVal.AutoSize = True
        Me.ckbShowSingVal.Checked = True
        Me.ckbShowSingVal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowSingVal.Location = New System.Drawing.Point(3, 79)
        Me.ckbShowSingVal.Name = "ckbShowSingVal"
        Me.ckbShowSingVal.Size = New System.Drawing.Size(171, 17)
        Me.ckbShowSingVal.TabIndex = 0
        Me.ckbShowSingVal.Text = "Show Single Value Responses"
        Me.ckbShowSingVal.UseVisualStyleBackColor = True
        '
        'ckbShowCumulative
        '
        Me.ckbShowCumulative.AutoSize = True
        Me.ckbShowCumulative.Checked = True
        Me.ckbShowCumulative.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowCumulative.Location = New System.Drawing.Point(3, 56)
        Me.ckbShowCumulative.Name = "ckbShowCumulative"
        Me.ckbShowCumulative.Size = New System.Drawing.Size(164, 17)
        Me.ckbShowCumulative.TabIndex = 0
        Me.ckbShowCumulative.Text = "Show Cumulative Responses"
        Me.ckbShowCumulative.UseVisualStyleBackColor = True
        '
        'ckbShowPerPeriod
        '
        Me.ckbShowPerPeriod.AutoSize = True
        Me.ckbShowPerPeriod.Checked = True
        Me.ckbShowPerPeriod.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowPerPeriod.Location = New System.Drawing.Point(3, 33)
        Me.ckbShowPerPeriod.Name = "ckbShowPerPeriod"
        Me.ckbShowPerPeriod.Size = New System.Drawing.Size(161, 17)
        Me.ckbShowPerPeriod.TabIndex = 0
        Me.ckbShowPerPeriod.Text = "Show Per Period Responses"
        Me.ckbShowPerPeriod.UseVisualStyleBackColor = True
        '
        'ucResponseFuncPCC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.pccRespFuncs)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucResponseFuncPCC"
        Me.Size = New System.Drawing.Size(1238, 353)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents pccRespFuncs As MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ckbShowSingVal As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowCumulative As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowPerPeriod As System.Windows.Forms.CheckBox

End Class
