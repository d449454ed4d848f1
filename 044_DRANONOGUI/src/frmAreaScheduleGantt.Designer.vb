<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAreaScheduleGantt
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
        Me.ucAreaGantt = New DRANONO.GUI.Controls.ucAreaScheduleGantt
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(266, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(185, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 370)
        Me.panFormBtns.Size = New System.Drawing.Size(526, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 399)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 399)
        Me.tspBottom.Size = New System.Drawing.Size(526, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(526, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 399)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(526, 49)
        '
        'ucAreaGantt
        '
        Me.ucAreaGantt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucAreaGantt.Location = New System.Drawing.Point(0, 49)
        Me.ucAreaGantt.Name = "ucAreaGantt"
        Me.ucAreaGantt.RefreshRate = 2000
        Me.ucAreaGantt.Size = New System.Drawing.Size(526, 321)
        Me.ucAreaGantt.TabIndex = 4
        Me.ucAreaGantt.ViewManager = Nothing
        '
        'frmAreaScheduleGantt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 421)
        Me.Controls.Add(Me.ucAreaGantt)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmAreaScheduleGantt"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucAreaGantt, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucAreaGantt As DRANONO.GUI.Controls.ucAreaScheduleGantt

End Class
