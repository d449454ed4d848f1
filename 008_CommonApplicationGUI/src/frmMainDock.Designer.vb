Imports C1.Win.C1Command
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainDock
    Inherits Common.Application.GUI.frmMain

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
        Me.ccdLeft = New C1.Win.C1Command.C1CommandDock()
        Me.ccdRight = New C1.Win.C1Command.C1CommandDock()
        Me.ccdBottom = New C1.Win.C1Command.C1CommandDock()
        Me.ccdTop = New C1.Win.C1Command.C1CommandDock()
        Me.cdtRight = New C1.Win.C1Command.C1DockingTab()
        Me.cdtPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtBottom = New C1.Win.C1Command.C1DockingTab()
        Me.cdtPage2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtLeft = New C1.Win.C1Command.C1DockingTab()
        Me.cdtPage3 = New C1.Win.C1Command.C1DockingTabPage()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdLeft.SuspendLayout()
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdRight.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cdtRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtRight.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        CType(Me.cdtLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(304, 79)
        Me.tspLeft.Size = New System.Drawing.Size(0, 467)
        '
        'ccdLeft
        '
        Me.ccdLeft.AutoDockBottom = False
        Me.ccdLeft.AutoDockLeft = False
        Me.ccdLeft.AutoDockRight = False
        Me.ccdLeft.AutoDockTop = False
        Me.ccdLeft.BackColor = System.Drawing.SystemColors.Control
        Me.ccdLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdLeft.Controls.Add(Me.cdtLeft)
        Me.ccdLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdLeft.Id = 3
        Me.ccdLeft.Location = New System.Drawing.Point(0, 49)
        Me.ccdLeft.Name = "ccdLeft"
        Me.ccdLeft.Size = New System.Drawing.Size(304, 701)
        '
        'ccdRight
        '
        Me.ccdRight.AutoDockBottom = False
        Me.ccdRight.AutoDockLeft = False
        Me.ccdRight.AutoDockRight = False
        Me.ccdRight.AutoDockTop = False
        Me.ccdRight.BackColor = System.Drawing.SystemColors.Control
        Me.ccdRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdRight.Controls.Add(Me.cdtRight)
        Me.ccdRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdRight.Id = 6
        Me.ccdRight.Location = New System.Drawing.Point(653, 49)
        Me.ccdRight.Name = "ccdRight"
        Me.ccdRight.Size = New System.Drawing.Size(304, 701)
        '
        'ccdBottom
        '
        Me.ccdBottom.AutoDockBottom = False
        Me.ccdBottom.AutoDockLeft = False
        Me.ccdBottom.AutoDockRight = False
        Me.ccdBottom.AutoDockTop = False
        Me.ccdBottom.BackColor = System.Drawing.SystemColors.Control
        Me.ccdBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ccdBottom.Controls.Add(Me.cdtBottom)
        Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdBottom.Id = 10
        Me.ccdBottom.Location = New System.Drawing.Point(304, 546)
        Me.ccdBottom.Name = "ccdBottom"
        Me.ccdBottom.Size = New System.Drawing.Size(349, 204)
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
        Me.ccdTop.Size = New System.Drawing.Size(349, 30)
        '
        'cdtRight
        '
        Me.cdtRight.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtRight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtRight.CanAutoHide = True
        Me.cdtRight.CanCloseTabs = True
        Me.cdtRight.CanMoveTabs = True
        Me.cdtRight.Controls.Add(Me.cdtPage1)
        Me.cdtRight.DockPreventModifierKey = System.Windows.Forms.Keys.Control
        Me.cdtRight.Location = New System.Drawing.Point(0, 0)
        Me.cdtRight.Name = "cdtRight"
        Me.cdtRight.ShowCaption = True
        Me.cdtRight.Size = New System.Drawing.Size(300, 697)
        Me.cdtRight.TabIndex = 0
        Me.cdtRight.TabSizeMode = CType(2, C1.Win.C1Command.TabSizeModeEnum)
        Me.cdtRight.TabsSpacing = 0
        Me.cdtRight.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'cdtPage1
        '
        Me.cdtPage1.Location = New System.Drawing.Point(3, 0)
        Me.cdtPage1.Name = "cdtPage1"
        Me.cdtPage1.Size = New System.Drawing.Size(297, 673)
        Me.cdtPage1.TabIndex = 0
        Me.cdtPage1.Text = "Page1"
        '
        'cdtBottom
        '
        Me.cdtBottom.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtBottom.CanAutoHide = True
        Me.cdtBottom.CanCloseTabs = True
        Me.cdtBottom.CanMoveTabs = True
        Me.cdtBottom.Controls.Add(Me.cdtPage2)
        Me.cdtBottom.DockPreventModifierKey = System.Windows.Forms.Keys.Control
        Me.cdtBottom.Location = New System.Drawing.Point(0, 0)
        Me.cdtBottom.Name = "cdtBottom"
        Me.cdtBottom.ShowCaption = True
        Me.cdtBottom.Size = New System.Drawing.Size(345, 200)
        Me.cdtBottom.TabIndex = 0
        Me.cdtBottom.TabSizeMode = CType(2, C1.Win.C1Command.TabSizeModeEnum)
        Me.cdtBottom.TabsSpacing = 0
        Me.cdtBottom.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'cdtPage2
        '
        Me.cdtPage2.Location = New System.Drawing.Point(0, 3)
        Me.cdtPage2.Name = "cdtPage2"
        Me.cdtPage2.Size = New System.Drawing.Size(345, 173)
        Me.cdtPage2.TabIndex = 0
        Me.cdtPage2.Text = "Page2"
        '
        'cdtLeft
        '
        Me.cdtLeft.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtLeft.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtLeft.CanAutoHide = True
        Me.cdtLeft.CanCloseTabs = True
        Me.cdtLeft.CanMoveTabs = True
        Me.cdtLeft.Controls.Add(Me.cdtPage3)
        Me.cdtLeft.DockPreventModifierKey = System.Windows.Forms.Keys.Control
        Me.cdtLeft.Location = New System.Drawing.Point(0, 0)
        Me.cdtLeft.Name = "cdtLeft"
        Me.cdtLeft.ShowCaption = True
        Me.cdtLeft.Size = New System.Drawing.Size(300, 697)
        Me.cdtLeft.TabIndex = 0
        Me.cdtLeft.TabSizeMode = CType(2, C1.Win.C1Command.TabSizeModeEnum)
        Me.cdtLeft.TabsSpacing = 0
        Me.cdtLeft.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'cdtPage3
        '
        Me.cdtPage3.Location = New System.Drawing.Point(0, 0)
        Me.cdtPage3.Name = "cdtPage3"
        Me.cdtPage3.Size = New System.Drawing.Size(297, 673)
        Me.cdtPage3.TabIndex = 0
        Me.cdtPage3.Text = "Page3"
        '
        'frmMainDock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.ccdTop)
        Me.Controls.Add(Me.ccdBottom)
        Me.Controls.Add(Me.ccdRight)
        Me.Controls.Add(Me.ccdLeft)
        Me.IsMdiContainer = True
        Me.Name = "frmMainDock"
        Me.ShowMainMenu = True
        Me.ShowStatusBar = True
        Me.ShowToolBar = True
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ccdLeft, 0)
        Me.Controls.SetChildIndex(Me.ccdRight, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.ccdTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdLeft.ResumeLayout(False)
        CType(Me.ccdRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdRight.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cdtRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtRight.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        CType(Me.cdtLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtLeft.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ccdBottom As C1CommandDock
    Protected Friend WithEvents ccdRight As C1CommandDock
    Protected Friend WithEvents ccdLeft As C1CommandDock
    Protected Friend WithEvents ccdTop As C1CommandDock
    Protected Friend WithEvents cdtLeft As C1DockingTab
    Protected Friend WithEvents cdtPage3 As C1DockingTabPage
    Protected Friend WithEvents cdtRight As C1DockingTab
    Protected Friend WithEvents cdtPage1 As C1DockingTabPage
    Protected Friend WithEvents cdtBottom As C1DockingTab
    Protected Friend WithEvents cdtPage2 As C1DockingTabPage
End Class
