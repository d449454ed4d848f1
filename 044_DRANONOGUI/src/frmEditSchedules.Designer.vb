<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSchedules
    Inherits TMOForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents ucSchedEditor As Global.DRANONO.GUI.Controls.ucAllScheduleEditor
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucSchedEditor = New Global.DRANONO.GUI.Controls.ucAllScheduleEditor()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(391, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(310, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 530)
        Me.panFormBtns.Size = New System.Drawing.Size(777, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 559)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 559)
        Me.tspBottom.Size = New System.Drawing.Size(777, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(777, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 559)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(777, 49)
        '
        'ucSchedEditor
        '
        Me.ucSchedEditor.DesignSpace = Nothing
        Me.ucSchedEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSchedEditor.Location = New System.Drawing.Point(0, 49)
        Me.ucSchedEditor.Name = "ucSchedEditor"
        Me.ucSchedEditor.RefreshRate = 2000
        Me.ucSchedEditor.Size = New System.Drawing.Size(777, 481)
        Me.ucSchedEditor.TabIndex = 0
        Me.ucSchedEditor.ViewManager = Nothing
        '
        'frmEditSchedules
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(777, 581)
        Me.Controls.Add(Me.ucSchedEditor)
        Me.Name = "frmEditSchedules"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucSchedEditor, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
