<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSpecWizardMain
    Inherits MDT.GUI.frmWizardBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSpecWizardMain))
        Me.panControls.SuspendLayout()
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
        Me.SuspendLayout()
        '
        'toolTip
        '
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        '
        'legTasks
        '
        Me.legTasks.Location = New System.Drawing.Point(0, 44)
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Common.Logging.Log)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.Size = New System.Drawing.Size(837, 129)
        '
        'labTasks
        '
        Me.labTasks.Image = CType(resources.GetObject("labTasks.Image"), System.Drawing.Image)
        Me.labTasks.Location = New System.Drawing.Point(0, 20)
        Me.labTasks.Size = New System.Drawing.Size(837, 24)
        Me.labTasks.Text = "              Task Report"
        Me.toolTip.SetToolTip(Me.labTasks, "To create Tasks, add ""TODO"" messages to the notes of any item (ex. ""TODO: Complete" &
        " this entry."").")
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input"
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        '
        'legMain
        '
        Me.legMain.Location = New System.Drawing.Point(0, 44)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(837, 129)
        '
        'labErrRep
        '
        Me.labErrRep.Location = New System.Drawing.Point(0, 20)
        Me.labErrRep.Size = New System.Drawing.Size(837, 24)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf
        '
        'nbMain
        '
        Me.nbMain.ShowOptionsMenu = False
        '
        'ccdMain
        '
        Me.ccdMain.Size = New System.Drawing.Size(300, 666)
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(300, 515)
        Me.ccdBottom.Size = New System.Drawing.Size(837, 200)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(837, 173)
        '
        'frmSpecWizardMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        Me.Name = "frmSpecWizardMain"
        Me.Text = "Edit Specification Database"
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.panControls.ResumeLayout(False)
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
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
