<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFeasibilityProgress
    Inherits DRANONO.GUI.TMOForm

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
        Me.ucFeasProgPlot = New DRANONO.GUI.Controls.ucFeasibilityProgressPlot()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 476)
        Me.panFormBtns.Size = New System.Drawing.Size(979, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 505)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 505)
        Me.tspBottom.Size = New System.Drawing.Size(979, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(979, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 505)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(979, 49)
        '
        'ucFeasProgPlot
        '
        Me.ucFeasProgPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucFeasProgPlot.FirstShownIteration = -1
        Me.ucFeasProgPlot.LastShownIteration = -1
        Me.ucFeasProgPlot.Location = New System.Drawing.Point(0, 49)
        Me.ucFeasProgPlot.Name = "ucFeasProgPlot"
        Me.ucFeasProgPlot.RefreshRate = 2000
        Me.ucFeasProgPlot.ResponseSetExtractor = Nothing
        Me.ucFeasProgPlot.Size = New System.Drawing.Size(979, 427)
        Me.ucFeasProgPlot.TabIndex = 4
        Me.ucFeasProgPlot.ViewManager = Nothing
        '
        'frmFeasibilityProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(979, 527)
        Me.Controls.Add(Me.ucFeasProgPlot)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmFeasibilityProgress"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Feasibility Progress"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucFeasProgPlot, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucFeasProgPlot As DRANONO.GUI.Controls.ucFeasibilityProgressPlot
End Class
