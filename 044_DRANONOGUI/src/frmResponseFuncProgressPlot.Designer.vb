<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResponseFuncProgressPlot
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
        Me.ucRespProgPlot = New DRANONO.GUI.Controls.ucResponseFuncProgressPlot()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 333)
        Me.panFormBtns.Size = New System.Drawing.Size(636, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 362)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 362)
        Me.tspBottom.Size = New System.Drawing.Size(636, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(636, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 362)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(636, 49)
        '
        'ucRespProgPlot
        '
        Me.ucRespProgPlot.DateRange = Nothing
        Me.ucRespProgPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRespProgPlot.FirstShownIteration = -1
        Me.ucRespProgPlot.LastShownIteration = -1
        Me.ucRespProgPlot.Location = New System.Drawing.Point(0, 49)
        Me.ucRespProgPlot.Name = "ucRespProgPlot"
        Me.ucRespProgPlot.RefreshRate = 2000
        Me.ucRespProgPlot.ResponseFunction = Nothing
        Me.ucRespProgPlot.ResponseSetExtractor = Nothing
        Me.ucRespProgPlot.Size = New System.Drawing.Size(636, 284)
        Me.ucRespProgPlot.TabIndex = 4
        Me.ucRespProgPlot.ViewManager = Nothing
        '
        'frmResponseFuncProgressPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(636, 384)
        Me.Controls.Add(Me.ucRespProgPlot)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmResponseFuncProgressPlot"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucRespProgPlot, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucRespProgPlot As DRANONO.GUI.Controls.ucResponseFuncProgressPlot

End Class
