Partial Class ucOverlaidSchedules
    Inherits ucViewManaged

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
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdMain
        '
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.DockingStyle = C1.Win.C1Command.DockingStyle.Standard
        Me.ccdMain.Id = 1
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(959, 589)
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
        Me.cdtMain.Size = New System.Drawing.Size(959, 589)
        Me.cdtMain.TabIndex = 0
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'ucOverlaidSchedules
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdMain)
        Me.Name = "ucOverlaidSchedules"
        Me.Size = New System.Drawing.Size(959, 589)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock

    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
End Class
