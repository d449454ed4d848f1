<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAllScheduleGantts
    Inherits ucViewManaged

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents ccdSchedules As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtSchedules As C1.Win.C1Command.C1DockingTab
    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.ccdSchedules = New C1.Win.C1Command.C1CommandDock
        Me.cdtSchedules = New C1.Win.C1Command.C1DockingTab
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdSchedules.SuspendLayout()
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdSchedules
        '
        Me.ccdSchedules.Controls.Add(Me.cdtSchedules)
        Me.ccdSchedules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdSchedules.DockingStyle = C1.Win.C1Command.DockingStyle.Tabbed
        Me.ccdSchedules.Id = 1
        Me.ccdSchedules.Location = New System.Drawing.Point(0, 0)
        Me.ccdSchedules.Name = "ccdSchedules"
        Me.ccdSchedules.Size = New System.Drawing.Size(880, 631)
        '
        'cdtSchedules
        '
        Me.cdtSchedules.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtSchedules.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtSchedules.CanAutoHide = True
        Me.cdtSchedules.CanCloseTabs = True
        Me.cdtSchedules.CanMoveTabs = True
        Me.cdtSchedules.Location = New System.Drawing.Point(0, 0)
        Me.cdtSchedules.Name = "cdtSchedules"
        Me.cdtSchedules.ShowCaption = True
        Me.cdtSchedules.Size = New System.Drawing.Size(880, 631)
        Me.cdtSchedules.TabIndex = 0
        Me.cdtSchedules.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FillToRight
        Me.cdtSchedules.TabsSpacing = 0
        Me.cdtSchedules.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'ucAllScheduleGantts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdSchedules)
        Me.Name = "ucAllScheduleGantts"
        Me.Size = New System.Drawing.Size(880, 631)
        CType(Me.ccdSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdSchedules.ResumeLayout(False)
        CType(Me.cdtSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
