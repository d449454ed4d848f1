<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoadmap
    Inherits TMOForm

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
    Me.panMain = New System.Windows.Forms.Panel
    Me.ucAllSchedGantts = New DRANONO.GUI.Controls.ucAllScheduleGantts
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.panFormBtns.SuspendLayout()
    Me.panMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'hpMain
    '
    Me.hpMain.HelpNamespace = ""
    '
    'panFormBtns
    '
    Me.panFormBtns.Location = New System.Drawing.Point(0, 520)
    Me.panFormBtns.Size = New System.Drawing.Size(834, 29)
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 549)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 549)
    Me.tspBottom.Size = New System.Drawing.Size(834, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(834, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 549)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(834, 49)
    '
    'panMain
    '
    Me.panMain.Controls.Add(Me.ucAllSchedGantts)
    Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.panMain.Location = New System.Drawing.Point(0, 49)
    Me.panMain.Name = "panMain"
    Me.panMain.Size = New System.Drawing.Size(834, 471)
    Me.panMain.TabIndex = 11
    '
    'ucAllSchedGantts
    '
    Me.ucAllSchedGantts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucAllSchedGantts.Location = New System.Drawing.Point(0, 0)
    Me.ucAllSchedGantts.Name = "ucAllSchedGantts"
    Me.ucAllSchedGantts.RefreshRate = 2000
    Me.ucAllSchedGantts.Size = New System.Drawing.Size(834, 471)
    Me.ucAllSchedGantts.TabIndex = 0
    Me.ucAllSchedGantts.ViewManager = Nothing
    '
    'frmRoadmap
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(834, 571)
    Me.Controls.Add(Me.panMain)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
    Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
    Me.MinimumSize = New System.Drawing.Size(100, 100)
    Me.Name = "frmRoadmap"
    Me.hpMain.SetShowHelp(Me, True)
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.panFormBtns, 0)
    Me.Controls.SetChildIndex(Me.panMain, 0)
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.panFormBtns.ResumeLayout(False)
    Me.panMain.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Protected Friend WithEvents panMain As System.Windows.Forms.Panel
  Protected Friend WithEvents ucAllSchedGantts As DRANONO.GUI.Controls.ucAllScheduleGantts
End Class
