<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditModelSchedule
    Inherits TMOForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucSchedEditor = New Global.DRANONO.GUI.Controls.ucModelScheduleEditor()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(953, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(872, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 529)
        Me.panFormBtns.Size = New System.Drawing.Size(781, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 558)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 558)
        Me.tspBottom.Size = New System.Drawing.Size(781, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(781, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 558)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(781, 49)
        '
        'ucSchedEditor
        '
        Me.ucSchedEditor.DesignSpace = Nothing
        Me.ucSchedEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSchedEditor.Location = New System.Drawing.Point(0, 49)
        Me.ucSchedEditor.Model = Nothing
        Me.ucSchedEditor.Name = "ucSchedEditor"
        Me.ucSchedEditor.OriginalSolution = Nothing
        Me.ucSchedEditor.RefreshRate = 2000
        Me.ucSchedEditor.Size = New System.Drawing.Size(781, 480)
        Me.ucSchedEditor.TabIndex = 5
        Me.ucSchedEditor.ViewManager = Nothing
        '
        'frmEditModelSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(781, 580)
        Me.Controls.Add(Me.ucSchedEditor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmEditModelSchedule"
        Me.Text = "Edit Solution Manually"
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
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents ucSchedEditor As Global.DRANONO.GUI.Controls.ucModelScheduleEditor
End Class
