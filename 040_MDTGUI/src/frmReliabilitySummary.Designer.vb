<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReliabilitySummary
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
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ucRelGrid = New MDT.GUI.ucReliabilitySummary()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(343, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(262, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 481)
        Me.panFormBtns.Size = New System.Drawing.Size(680, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 510)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 510)
        Me.tspBottom.Size = New System.Drawing.Size(680, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(680, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 510)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(680, 49)
        '
        'ucRelGrid
        '
        Me.ucRelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRelGrid.Location = New System.Drawing.Point(0, 0)
        Me.ucRelGrid.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ucRelGrid.Name = "ucRelGrid"
        Me.ucRelGrid.Size = New System.Drawing.Size(389, 565)
        Me.ucRelGrid.TabIndex = 0
        Me.ucRelGrid.ViewManager = Nothing
        '
        'frmReliabilitySummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 532)
        Me.Controls.Add(Me.ucRelGrid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "frmReliabilitySummary"
        Me.Text = "Reliability Summary"
        Me.Controls.SetChildIndex(Me.ucRelGrid, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ucRelGrid As ucReliabilitySummary
End Class
