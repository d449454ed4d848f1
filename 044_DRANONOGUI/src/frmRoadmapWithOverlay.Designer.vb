<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoadmapWithOverlay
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
    Me.ucSchedGantt = New DRANONO.GUI.Controls.ucOverlaidSchedules
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.panFormBtns.SuspendLayout()
    Me.SuspendLayout()
    '
    'hpMain
    '
    Me.hpMain.HelpNamespace = ""
    '
    'panFormBtns
    '
    Me.panFormBtns.Location = New System.Drawing.Point(0, 513)
    Me.panFormBtns.Size = New System.Drawing.Size(1165, 29)
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 542)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 542)
    Me.tspBottom.Size = New System.Drawing.Size(1165, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(1165, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 542)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(1165, 49)
    '
    'ucSchedGantt
    '
    Me.ucSchedGantt.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucSchedGantt.Location = New System.Drawing.Point(0, 49)
    Me.ucSchedGantt.Name = "ucSchedGantt"
    Me.ucSchedGantt.RefreshRate = 2000
    Me.ucSchedGantt.Size = New System.Drawing.Size(1165, 464)
    Me.ucSchedGantt.TabIndex = 4
    Me.ucSchedGantt.ViewManager = Nothing
    '
    'frmRoadmapWithOverlay
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1165, 564)
    Me.Controls.Add(Me.ucSchedGantt)
    Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
    Me.MinimumSize = New System.Drawing.Size(100, 100)
    Me.Name = "frmRoadmapWithOverlay"
    Me.hpMain.SetShowHelp(Me, True)
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.panFormBtns, 0)
    Me.Controls.SetChildIndex(Me.ucSchedGantt, 0)
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.panFormBtns.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Protected Friend WithEvents ucSchedGantt As DRANONO.GUI.Controls.ucOverlaidSchedules
End Class
