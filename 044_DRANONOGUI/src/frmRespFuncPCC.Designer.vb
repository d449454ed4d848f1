<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRespFuncPCC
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
        Me.ucRespFuncPCC = New DRANONO.GUI.Controls.ucResponseFuncPCC()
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
        Me.panFormBtns.Location = New System.Drawing.Point(0, 422)
        Me.panFormBtns.Size = New System.Drawing.Size(1147, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 451)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 451)
        Me.tspBottom.Size = New System.Drawing.Size(1147, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1147, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 451)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1147, 49)
        '
        'ucRespFuncPCC
        '
        Me.ucRespFuncPCC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRespFuncPCC.Location = New System.Drawing.Point(0, 49)
        Me.ucRespFuncPCC.Name = "ucRespFuncPCC"
        Me.ucRespFuncPCC.RefreshRate = 2000
        Me.ucRespFuncPCC.ResponseSetExtractor = Nothing
        Me.ucRespFuncPCC.Size = New System.Drawing.Size(1147, 373)
        Me.ucRespFuncPCC.TabIndex = 0
        Me.ucRespFuncPCC.ViewManager = Nothing
        '
        'frmRespFuncPCC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1147, 473)
        Me.Controls.Add(Me.ucRespFuncPCC)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmRespFuncPCC"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucRespFuncPCC, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucRespFuncPCC As DRANONO.GUI.Controls.ucResponseFuncPCC

End Class
