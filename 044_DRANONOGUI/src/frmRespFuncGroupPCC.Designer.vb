<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRespFuncGroupPCC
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
        Me.ucRFGroupPCC = New DRANONO.GUI.Controls.ucResponseGroupPCC()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 336)
        Me.panFormBtns.Size = New System.Drawing.Size(995, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 365)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 365)
        Me.tspBottom.Size = New System.Drawing.Size(995, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(995, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 365)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(995, 49)
        '
        'ucRFGroupPCC
        '
        Me.ucRFGroupPCC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRFGroupPCC.Location = New System.Drawing.Point(0, 49)
        Me.ucRFGroupPCC.Name = "ucRFGroupPCC"
        Me.ucRFGroupPCC.RefreshRate = 2000
        Me.ucRFGroupPCC.Size = New System.Drawing.Size(995, 287)
        Me.ucRFGroupPCC.TabIndex = 0
        Me.ucRFGroupPCC.ViewManager = Nothing
        '
        'frmRespFuncGroupPCC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(995, 387)
        Me.Controls.Add(Me.ucRFGroupPCC)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmRespFuncGroupPCC"
        Me.Text = "Response Function Group Filters"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucRFGroupPCC, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucRFGroupPCC As DRANONO.GUI.Controls.ucResponseGroupPCC

End Class
