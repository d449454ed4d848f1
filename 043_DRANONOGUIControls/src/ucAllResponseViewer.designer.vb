<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAllResponseViewer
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
        Me.ccdMain = New C1.Win.C1Command.C1CommandDock()
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.rbDOF = New System.Windows.Forms.RadioButton()
        Me.rbRaw = New System.Windows.Forms.RadioButton()
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.ckbShowLimObj = New System.Windows.Forms.CheckBox()
        Me.ckbAllowMultiple = New System.Windows.Forms.CheckBox()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'ccdMain
        '
        Me.ccdMain.Controls.Add(Me.cdtMain)
        Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdMain.Id = 1
        Me.ccdMain.Location = New System.Drawing.Point(0, 0)
        Me.ccdMain.Name = "ccdMain"
        Me.ccdMain.Size = New System.Drawing.Size(590, 500)
        '
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtMain.CanAutoHide = True
        Me.cdtMain.CanMoveTabs = True
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.ShowCaption = True
        Me.cdtMain.ShowSingleTab = False
        Me.cdtMain.ShowTabList = True
        Me.cdtMain.Size = New System.Drawing.Size(590, 500)
        Me.cdtMain.TabIndex = 0
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.AutoHiding = True
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(167, 500)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.ckbAllowMultiple)
        Me.cdtpControls.Controls.Add(Me.ckbShowLimObj)
        Me.cdtpControls.Controls.Add(Me.rbDOF)
        Me.cdtpControls.Controls.Add(Me.rbRaw)
        Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(164, 499)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'rbDOF
        '
        Me.rbDOF.AutoSize = True
        Me.rbDOF.Location = New System.Drawing.Point(3, 55)
        Me.rbDOF.Name = "rbDOF"
        Me.rbDOF.Size = New System.Drawing.Size(109, 17)
        Me.rbDOF.TabIndex = 0
        Me.rbDOF.TabStop = True
        Me.rbDOF.Text = "Satisfaction Level"
        Me.rbDOF.UseVisualStyleBackColor = True
        '
        'rbRaw
        '
        Me.rbRaw.AutoSize = True
        Me.rbRaw.Location = New System.Drawing.Point(3, 32)
        Me.rbRaw.Name = "rbRaw"
        Me.rbRaw.Size = New System.Drawing.Size(82, 17)
        Me.rbRaw.TabIndex = 0
        Me.rbRaw.TabStop = True
        Me.rbRaw.Text = "Raw Values"
        Me.rbRaw.UseVisualStyleBackColor = True
        '
        'ccdControls
        '
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 2
        Me.ccdControls.Location = New System.Drawing.Point(590, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(167, 500)
        '
        'ckbShowLimObj
        '
        Me.ckbShowLimObj.AutoSize = True
        Me.ckbShowLimObj.Location = New System.Drawing.Point(3, 78)
        Me.ckbShowLimObj.Name = "ckbShowLimObj"
        Me.ckbShowLimObj.Size = New System.Drawing.Size(143, 17)
        Me.ckbShowLimObj.TabIndex = 1
        Me.ckbShowLimObj.TabStop = True
        Me.ckbShowLimObj.Text = "Show Limits && Objectives"
        Me.ckbShowLimObj.UseVisualStyleBackColor = True
        '
        'ckbAllowMultiple
        '
        Me.ckbAllowMultiple.AutoSize = True
        Me.ckbAllowMultiple.Location = New System.Drawing.Point(3, 101)
        Me.ckbAllowMultiple.Name = "ckbAllowMultiple"
        Me.ckbAllowMultiple.Size = New System.Drawing.Size(89, 17)
        Me.ckbAllowMultiple.TabIndex = 2
        Me.ckbAllowMultiple.TabStop = True
        Me.ckbAllowMultiple.Text = "Allow Multiple"
        Me.ckbAllowMultiple.UseVisualStyleBackColor = True
        '
        'ucAllResponseViewer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdMain)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucAllResponseViewer"
        Me.Size = New System.Drawing.Size(757, 500)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents rbDOF As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbRaw As System.Windows.Forms.RadioButton
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ckbShowLimObj As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbAllowMultiple As System.Windows.Forms.CheckBox

End Class
