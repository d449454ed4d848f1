<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucVariableSummaryPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucVariableSummaryPanel))
        Me.tsVarSummary = New System.Windows.Forms.ToolStrip()
        Me.tsbResetVarSummary = New System.Windows.Forms.ToolStripButton()
        Me.panItems = New System.Windows.Forms.Panel()
        Me.tsVarSummary.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsVarSummary
        '
        Me.tsVarSummary.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbResetVarSummary})
        Me.tsVarSummary.Location = New System.Drawing.Point(0, 0)
        Me.tsVarSummary.Name = "tsVarSummary"
        Me.tsVarSummary.Size = New System.Drawing.Size(257, 25)
        Me.tsVarSummary.TabIndex = 2
        '
        'tsbResetVarSummary
        '
        Me.tsbResetVarSummary.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbResetVarSummary.Image = CType(resources.GetObject("tsbResetVarSummary.Image"), System.Drawing.Image)
        Me.tsbResetVarSummary.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetVarSummary.Name = "tsbResetVarSummary"
        Me.tsbResetVarSummary.Size = New System.Drawing.Size(23, 22)
        Me.tsbResetVarSummary.ToolTipText = "Reset the List"
        '
        'panItems
        '
        Me.panItems.AutoScroll = True
        Me.panItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panItems.Location = New System.Drawing.Point(0, 25)
        Me.panItems.Name = "panItems"
        Me.panItems.Size = New System.Drawing.Size(257, 465)
        Me.panItems.TabIndex = 3
        '
        'ucVariableSummaryPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.panItems)
        Me.Controls.Add(Me.tsVarSummary)
        Me.Name = "ucVariableSummaryPanel"
        Me.Size = New System.Drawing.Size(257, 490)
        Me.tsVarSummary.ResumeLayout(False)
        Me.tsVarSummary.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents tsVarSummary As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbResetVarSummary As System.Windows.Forms.ToolStripButton
    Friend WithEvents panItems As System.Windows.Forms.Panel
End Class
