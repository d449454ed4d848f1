<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetDesiredBridges
    Inherits TMOBridgeBuyForm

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
        Me.panMain = New System.Windows.Forms.Panel()
        Me.gbChoices = New Common.CustomControls.ImageGroupBox()
        Me.btnUncheckAll = New System.Windows.Forms.Button()
        Me.flpBuys = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnCheckAll = New System.Windows.Forms.Button()
        Me.labInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.gbChoices.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 544)
        Me.panFormBtns.Size = New System.Drawing.Size(1101, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 573)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 573)
        Me.tspBottom.Size = New System.Drawing.Size(1101, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1101, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 573)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1101, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.gbChoices)
        Me.panMain.Controls.Add(Me.labInstructions)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1101, 495)
        Me.panMain.TabIndex = 11
        '
        'gbChoices
        '
        Me.gbChoices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbChoices.Controls.Add(Me.btnUncheckAll)
        Me.gbChoices.Controls.Add(Me.flpBuys)
        Me.gbChoices.Controls.Add(Me.btnCheckAll)
        Me.gbChoices.Image = Nothing
        Me.gbChoices.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.BottomCenter
        Me.gbChoices.ImageIndex = -1
        Me.gbChoices.ImageList = Nothing
        Me.gbChoices.Location = New System.Drawing.Point(3, 117)
        Me.gbChoices.Name = "gbChoices"
        Me.gbChoices.Size = New System.Drawing.Size(1095, 378)
        Me.gbChoices.TabIndex = 5
        Me.gbChoices.TabStop = False
        Me.gbChoices.Text = "Choose Bridge Buys"
        '
        'btnUncheckAll
        '
        Me.btnUncheckAll.Location = New System.Drawing.Point(90, 19)
        Me.btnUncheckAll.Name = "btnUncheckAll"
        Me.btnUncheckAll.Size = New System.Drawing.Size(75, 23)
        Me.btnUncheckAll.TabIndex = 4
        Me.btnUncheckAll.Text = "Uncheck All"
        Me.btnUncheckAll.UseVisualStyleBackColor = True
        '
        'flpBuys
        '
        Me.flpBuys.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.flpBuys.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.flpBuys.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpBuys.Location = New System.Drawing.Point(9, 48)
        Me.flpBuys.Name = "flpBuys"
        Me.flpBuys.Size = New System.Drawing.Size(1080, 324)
        Me.flpBuys.TabIndex = 1
        '
        'btnCheckAll
        '
        Me.btnCheckAll.Location = New System.Drawing.Point(9, 19)
        Me.btnCheckAll.Name = "btnCheckAll"
        Me.btnCheckAll.Size = New System.Drawing.Size(75, 23)
        Me.btnCheckAll.TabIndex = 3
        Me.btnCheckAll.Text = "Check All"
        Me.btnCheckAll.UseVisualStyleBackColor = True
        '
        'labInstructions
        '
        Me.labInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labInstructions.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstructions.Location = New System.Drawing.Point(3, 3)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(1095, 108)
        Me.labInstructions.TabIndex = 0
        Me.labInstructions.Text = "C1SuperLabel1"
        Me.labInstructions.UseMnemonic = True
        '
        'frmGetDesiredBridges
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1101, 595)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmGetDesiredBridges"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Choose Desired Bridge-Buy Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.gbChoices.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents labInstructions As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents flpBuys As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents btnUncheckAll As System.Windows.Forms.Button
    Protected Friend WithEvents btnCheckAll As System.Windows.Forms.Button
    Protected Friend WithEvents gbChoices As Common.CustomControls.ImageGroupBox
End Class
