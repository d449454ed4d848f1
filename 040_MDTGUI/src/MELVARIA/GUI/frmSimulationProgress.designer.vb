Imports MDT.GUI
Namespace Global.MELVARIA.GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSimulationProgress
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
        Me.components = New System.ComponentModel.Container()
        Me.tmrContMaker = New System.Windows.Forms.Timer(Me.components)
        Me.panMain = New System.Windows.Forms.Panel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2199, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2118, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 609)
        Me.panFormBtns.Size = New System.Drawing.Size(1056, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 638)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 638)
        Me.tspBottom.Size = New System.Drawing.Size(1056, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1056, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 638)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1056, 49)
        '
        'tmrContMaker
        '
        Me.tmrContMaker.Interval = 1500
        '
        'panMain
        '
        Me.panMain.AutoScroll = True
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1056, 560)
        Me.panMain.TabIndex = 5
        '
        'frmSimulationProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1056, 660)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "frmSimulationProgress"
        Me.ShowStatusBar = True
        Me.Text = "Evaluation Simulation Progress"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Protected Friend WithEvents tmrContMaker As System.Windows.Forms.Timer
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
End Class
End Namespace
