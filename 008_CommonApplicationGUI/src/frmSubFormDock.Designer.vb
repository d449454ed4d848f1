<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSubFormDock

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
        Me.ccdTop = New C1.Win.C1Command.C1CommandDock()
        Me.ccdBottom = New C1.Win.C1Command.C1CommandDock()
        Me.ccdRight = New C1.Win.C1Command.C1CommandDock()
        Me.ccdLeft = New C1.Win.C1Command.C1CommandDock()
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspTop
        '
        Me.tspTop.BackColor = System.Drawing.SystemColors.Control
        '
        'ccdTop
        '
        Me.ccdTop.AutoDockBottom = False
        Me.ccdTop.AutoDockLeft = False
        Me.ccdTop.AutoDockRight = False
        Me.ccdTop.AutoDockTop = False
        Me.ccdTop.BackColor = System.Drawing.SystemColors.Control
        Me.ccdTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdTop.Id = 16
        Me.ccdTop.Location = New System.Drawing.Point(304, 49)
        Me.ccdTop.Name = "ccdTop"
        Me.ccdTop.Size = New System.Drawing.Size(349, 119)
        '
        'ccdBottom
        '
        Me.ccdBottom.AutoDockBottom = False
        Me.ccdBottom.AutoDockLeft = False
        Me.ccdBottom.AutoDockRight = False
        Me.ccdBottom.AutoDockTop = False
        Me.ccdBottom.BackColor = System.Drawing.SystemColors.Control
        Me.ccdBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdBottom.Id = 10
        Me.ccdBottom.Location = New System.Drawing.Point(304, 546)
        Me.ccdBottom.Name = "ccdBottom"
        Me.ccdBottom.Size = New System.Drawing.Size(349, 204)
        '
        'ccdRight
        '
        Me.ccdRight.AutoDockBottom = False
        Me.ccdRight.AutoDockLeft = False
        Me.ccdRight.AutoDockRight = False
        Me.ccdRight.AutoDockTop = False
        Me.ccdRight.BackColor = System.Drawing.SystemColors.Control
        Me.ccdRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdRight.Id = 6
        Me.ccdRight.Location = New System.Drawing.Point(653, 49)
        Me.ccdRight.Name = "ccdRight"
        Me.ccdRight.Size = New System.Drawing.Size(304, 701)
        '
        'ccdLeft
        '
        Me.ccdLeft.AutoDockBottom = False
        Me.ccdLeft.AutoDockLeft = False
        Me.ccdLeft.AutoDockRight = False
        Me.ccdLeft.AutoDockTop = False
        Me.ccdLeft.BackColor = System.Drawing.SystemColors.Control
        Me.ccdLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdLeft.Id = 3
        Me.ccdLeft.Location = New System.Drawing.Point(0, 49)
        Me.ccdLeft.Name = "ccdLeft"
        Me.ccdLeft.Size = New System.Drawing.Size(304, 701)
        '
        'frmSubFormDock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.ccdTop)
        Me.Controls.Add(Me.ccdBottom)
        Me.Controls.Add(Me.ccdRight)
        Me.Controls.Add(Me.ccdLeft)
        Me.Name = "frmSubFormDock"
        Me.ShowMainMenu = True
        Me.ShowStatusBar = True
        Me.ShowToolBar = True
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ccdLeft, 0)
        Me.Controls.SetChildIndex(Me.ccdRight, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.ccdTop, 0)
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ccdTop As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ccdBottom As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ccdRight As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ccdLeft As C1.Win.C1Command.C1CommandDock
End Class
