<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSuboptFreqPlot
    Inherits Global.DRANONO.GUI.TMOForm

    'Form overrides dispose to clean up the component list.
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
        Me.ucSuboptFreq = New Global.DRANONO.GUI.Controls.ucSuboptFreqCharts()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 469)
        Me.panFormBtns.Size = New System.Drawing.Size(961, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 498)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 498)
        Me.tspBottom.Size = New System.Drawing.Size(961, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(961, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 498)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(961, 49)
        '
        'ucSuboptFreq
        '
        Me.ucSuboptFreq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSuboptFreq.Location = New System.Drawing.Point(0, 49)
        Me.ucSuboptFreq.Name = "ucSuboptFreq"
        Me.ucSuboptFreq.RefreshRate = 2000
        Me.ucSuboptFreq.Size = New System.Drawing.Size(961, 420)
        Me.ucSuboptFreq.TabIndex = 4
        Me.ucSuboptFreq.ViewManager = Nothing
        Me.ucSuboptFreq.ViewType = Global.DRANONO.GUI.Controls.ucSuboptFreqCharts.ViewTypeEnum.Unweighted
        '
        'frmSuboptFreqPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(961, 520)
        Me.Controls.Add(Me.ucSuboptFreq)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmSuboptFreqPlot"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Usage Histograms"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucSuboptFreq, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ucSuboptFreq As Global.DRANONO.GUI.Controls.ucSuboptFreqCharts
End Class
