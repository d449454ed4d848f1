<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSuboptTiming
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
        Me.ucSuboptTiming = New Global.DRANONO.GUI.Controls.ucSuboptTiming()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(988, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(907, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 586)
        Me.panFormBtns.Size = New System.Drawing.Size(795, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 615)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 615)
        Me.tspBottom.Size = New System.Drawing.Size(795, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(795, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 615)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(795, 49)
        '
        'ucSuboptTiming
        '
        Me.ucSuboptTiming.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSuboptTiming.Location = New System.Drawing.Point(0, 49)
        Me.ucSuboptTiming.Name = "ucSuboptTiming"
        Me.ucSuboptTiming.RefreshRate = 2000
        Me.ucSuboptTiming.Size = New System.Drawing.Size(795, 537)
        Me.ucSuboptTiming.TabIndex = 5
        Me.ucSuboptTiming.ViewManager = Nothing
        '
        'frmSuboptTiming
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(795, 637)
        Me.Controls.Add(Me.ucSuboptTiming)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmSuboptTiming"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucSuboptTiming, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ucSuboptTiming As Global.DRANONO.GUI.Controls.ucSuboptTiming
End Class
