Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMSCBaselineOutput
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Me.rtbMain = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'rtbMain
        '
        Me.rtbMain.BackColor = System.Drawing.SystemColors.Info
        Me.rtbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbMain.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbMain.Location = New System.Drawing.Point(0, 0)
        Me.rtbMain.Name = "rtbMain"
        Me.rtbMain.ReadOnly = True
        Me.rtbMain.Size = New System.Drawing.Size(896, 881)
        Me.rtbMain.TabIndex = 0
        Me.rtbMain.Text = ""
        Me.rtbMain.WordWrap = False
        '
        'ucMSCBaselineOutput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.rtbMain)
        Me.Name = "ucMSCBaselineOutput"
        Me.Size = New System.Drawing.Size(896, 881)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents rtbMain As System.Windows.Forms.RichTextBox

End Class
