<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsgBoardData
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
        Me.chrtData = New ChartFX.WinForms.Chart()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 460)
        Me.panFormBtns.Size = New System.Drawing.Size(709, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 489)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 489)
        Me.tspBottom.Size = New System.Drawing.Size(709, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(709, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 489)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(709, 49)
        '
        'chrtData
        '
        Me.chrtData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtData.Location = New System.Drawing.Point(0, 49)
        Me.chrtData.Name = "chrtData"
        Me.chrtData.Size = New System.Drawing.Size(709, 411)
        Me.chrtData.TabIndex = 4
        '
        'frmMsgBoardData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(709, 511)
        Me.Controls.Add(Me.chrtData)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmMsgBoardData"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Message Board Data"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.chrtData, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents chrtData As ChartFX.WinForms.Chart
End Class
