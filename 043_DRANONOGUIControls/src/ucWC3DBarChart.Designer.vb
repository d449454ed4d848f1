<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucWC3DBarChart
    Inherits ucViewManaged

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucWC3DBarChart))
        Me.chrtWCData = New C1.Win.C1Chart3D.C1Chart3D()
        CType(Me.chrtWCData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtWCData
        '
        Me.chrtWCData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtWCData.Location = New System.Drawing.Point(0, 0)
        Me.chrtWCData.Name = "chrtWCData"
        Me.chrtWCData.PropBag = resources.GetString("chrtWCData.PropBag")
        Me.chrtWCData.Size = New System.Drawing.Size(923, 536)
        Me.chrtWCData.TabIndex = 1
        '
        'ucWC3DBarChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chrtWCData)
        Me.Name = "ucWC3DBarChart"
        Me.Size = New System.Drawing.Size(923, 536)
        CType(Me.chrtWCData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chrtWCData As C1.Win.C1Chart3D.C1Chart3D
End Class
