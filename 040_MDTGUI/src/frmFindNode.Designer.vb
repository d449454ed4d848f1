<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFindNode
    Inherits System.Windows.Forms.Form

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
        Me.ucNodeFinder = New MDT.GUI.ucFindNode()
        Me.ckbRTScroll = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'UcFindNode1
        '
        Me.ucNodeFinder.Location = New System.Drawing.Point(12, 12)
        Me.ucNodeFinder.Name = "UcFindNode1"
        Me.ucNodeFinder.Size = New System.Drawing.Size(547, 34)
        Me.ucNodeFinder.TabIndex = 0
        '
        'ckbRTScroll
        '
        Me.ckbRTScroll.AutoSize = True
        Me.ckbRTScroll.Checked = True
        Me.ckbRTScroll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbRTScroll.Location = New System.Drawing.Point(21, 52)
        Me.ckbRTScroll.Name = "ckbRTScroll"
        Me.ckbRTScroll.Size = New System.Drawing.Size(103, 17)
        Me.ckbRTScroll.TabIndex = 1
        Me.ckbRTScroll.Text = "Scroll Real Time"
        Me.ckbRTScroll.UseVisualStyleBackColor = True
        '
        'frmFindNode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 83)
        Me.Controls.Add(Me.ckbRTScroll)
        Me.Controls.Add(Me.ucNodeFinder)
        Me.KeyPreview = True
        Me.Name = "frmFindNode"
        Me.Text = "Find Node(s)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ucNodeFinder As ucFindNode
    Friend WithEvents ckbRTScroll As CheckBox
End Class
