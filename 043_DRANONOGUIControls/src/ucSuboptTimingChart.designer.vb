<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSuboptTimingChart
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSuboptTimingChart))
        Me.chrtData = New C1.Win.C1Chart.C1Chart
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtData
        '
        Me.chrtData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtData.Interaction.Enabled = True
        Me.chrtData.Location = New System.Drawing.Point(0, 0)
        Me.chrtData.Name = "chrtData"
        Me.chrtData.PropBag = resources.GetString("chrtData.PropBag")
        Me.chrtData.Size = New System.Drawing.Size(867, 446)
        Me.chrtData.TabIndex = 0
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucSuboptTimingChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chrtData)
        Me.Name = "ucSuboptTimingChart"
        Me.Size = New System.Drawing.Size(867, 446)
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents chrtData As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
