<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucProgressChart
    Inherits DRANONO.GUI.Controls.ucProgress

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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucProgressChart))
        Me.chrtProgress = New C1.Win.C1Chart.C1Chart
        DirectCast(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        DirectCast(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        DirectCast(Me.chrtProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtProgress
        '
        Me.chrtProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtProgress.Location = New System.Drawing.Point(0, 0)
        Me.chrtProgress.Name = "chrtProgress"
        Me.chrtProgress.PropBag = resources.GetString("chrtProgress.PropBag")
        Me.chrtProgress.Size = New System.Drawing.Size(875, 501)
        Me.chrtProgress.TabIndex = 3
        '
        'ucProgressChart
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.chrtProgress)
        Me.Name = "ucProgressChart"
        Me.Controls.SetChildIndex(Me.ccdControls, 0)
        Me.Controls.SetChildIndex(Me.chrtProgress, 0)
        DirectCast(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        DirectCast(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        DirectCast(Me.chrtProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents chrtProgress As C1.Win.C1Chart.C1Chart
End Class
