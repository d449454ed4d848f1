<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParetoPlot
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
        Me.ucParetoPlot = New DRANONO.GUI.Controls.ucParetoPlot3D()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 570)
        Me.panFormBtns.Size = New System.Drawing.Size(912, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 599)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 599)
        Me.tspBottom.Size = New System.Drawing.Size(912, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(912, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 599)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(912, 66)
        '
        'ucParetoPlot
        '
        Me.ucParetoPlot.CurrentView = DRANONO.GUI.Controls.ucParetoPlot3D.ViewEnum.NorthEast
        Me.ucParetoPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucParetoPlot.Location = New System.Drawing.Point(0, 66)
        Me.ucParetoPlot.Name = "ucParetoPlot"
        Me.ucParetoPlot.PointSize = 4
        Me.ucParetoPlot.RefreshRate = 2000
        Me.ucParetoPlot.ShowAxisValues = False
        Me.ucParetoPlot.ShowDropLines = False
        Me.ucParetoPlot.ShowGrids = True
        Me.ucParetoPlot.ShowOnlyFeasible = False
        Me.ucParetoPlot.ShowPointLabels = False
        Me.ucParetoPlot.Size = New System.Drawing.Size(912, 504)
        Me.ucParetoPlot.TabIndex = 11
        Me.ucParetoPlot.ViewManager = Nothing
        '
        'frmParetoPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 631)
        Me.Controls.Add(Me.ucParetoPlot)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmParetoPlot"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Pareto Solutions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucParetoPlot, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ucParetoPlot As DRANONO.GUI.Controls.ucParetoPlot3D

End Class
