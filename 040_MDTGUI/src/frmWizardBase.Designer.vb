<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardBase
    Inherits MDT.GUI.frmNavBaseWithTasks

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizardBase))
        Me.panControls = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.btnNextForm = New System.Windows.Forms.Button()
        Me.btnPrevForm = New System.Windows.Forms.Button()
        Me.cdtpTasks.SuspendLayout()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbpInput.SuspendLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbMain.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.cdtpMain.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpErrors.SuspendLayout()
        Me.panControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'legTasks
        '
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.DataSource = CType(resources.GetObject("legTasks.DataSource"), Object)
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Common.Logging.Log)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.Size = New System.Drawing.Size(837, 129)
        '
        'labTasks
        '
        Me.labTasks.Image = CType(resources.GetObject("labTasks.Image"), System.Drawing.Image)
        Me.labTasks.Size = New System.Drawing.Size(837, 24)
        Me.labTasks.Text = "       Task Report"
        Me.toolTip.SetToolTip(Me.labTasks, "To create Tasks, add ""TODO"" messages to the notes of any item (ex. ""TODO: Comple" &
        "te this entry."").")
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input"
        Me.nbpInput.Size = New System.Drawing.Size(295, 507)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Size = New System.Drawing.Size(295, 507)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Size = New System.Drawing.Size(295, 507)
        '
        'legMain
        '
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(837, 129)
        '
        'labErrRep
        '
        Me.labErrRep.Size = New System.Drawing.Size(837, 24)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Size = New System.Drawing.Size(295, 482)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType(15, C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'nbMain
        '
        Me.nbMain.Size = New System.Drawing.Size(297, 645)
        '
        'ccdMain
        '
        Me.ccdMain.Size = New System.Drawing.Size(300, 666)
        '
        'cdtMain
        '
        Me.cdtMain.Size = New System.Drawing.Size(300, 666)
        '
        'cdtpMain
        '
        Me.cdtpMain.Size = New System.Drawing.Size(297, 665)
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(300, 515)
        Me.ccdBottom.Size = New System.Drawing.Size(837, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.SelectedIndex = 1
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(837, 173)
        '
        'panControls
        '
        Me.panControls.BackColor = System.Drawing.SystemColors.Control
        Me.panControls.Controls.Add(Me.btnCancel)
        Me.panControls.Controls.Add(Me.btnFinish)
        Me.panControls.Controls.Add(Me.btnNextForm)
        Me.panControls.Controls.Add(Me.btnPrevForm)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 715)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(1137, 35)
        Me.panControls.TabIndex = 15
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(538, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnFinish.Location = New System.Drawing.Point(457, 7)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(75, 23)
        Me.btnFinish.TabIndex = 2
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'btnNextForm
        '
        Me.btnNextForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNextForm.Location = New System.Drawing.Point(1051, 7)
        Me.btnNextForm.Name = "btnNextForm"
        Me.btnNextForm.Size = New System.Drawing.Size(75, 23)
        Me.btnNextForm.TabIndex = 1
        Me.btnNextForm.Text = "Next Form"
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        Me.btnNextForm.UseVisualStyleBackColor = True
        '
        'btnPrevForm
        '
        Me.btnPrevForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrevForm.Location = New System.Drawing.Point(954, 7)
        Me.btnPrevForm.Name = "btnPrevForm"
        Me.btnPrevForm.Size = New System.Drawing.Size(91, 23)
        Me.btnPrevForm.TabIndex = 0
        Me.btnPrevForm.Text = "Previous Form"
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        Me.btnPrevForm.UseVisualStyleBackColor = True
        '
        'frmWizardBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        Me.CloseFormsOnChange = False
        Me.Controls.Add(Me.panControls)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWizardBase"
        Me.NeedsTaskCheck = True
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.cdtpTasks.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbpInput.ResumeLayout(False)
        Me.nbpInput.PerformLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbMain.ResumeLayout(False)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.cdtpMain.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpErrors.ResumeLayout(False)
        Me.panControls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents panControls As System.Windows.Forms.Panel
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnFinish As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextForm As System.Windows.Forms.Button
    Protected Friend WithEvents btnPrevForm As System.Windows.Forms.Button

End Class
