<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMicrogridWizardMain
    Inherits frmWizardBase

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMicrogridWizardMain))
        Me.btnPrevMG = New System.Windows.Forms.Button()
        Me.cmsMoveMG = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnNextMG = New System.Windows.Forms.Button()
        Me.splitInputPropGrid = New System.Windows.Forms.SplitContainer()
        Me.gbMGProps = New System.Windows.Forms.GroupBox()
        Me.ucPropGrid = New MDT.GUI.ucPropertiesGrid()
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
        CType(Me.splitInputPropGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitInputPropGrid.Panel1.SuspendLayout()
        Me.splitInputPropGrid.Panel2.SuspendLayout()
        Me.splitInputPropGrid.SuspendLayout()
        Me.gbMGProps.SuspendLayout()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.btnNextMG)
        Me.panControls.Controls.Add(Me.btnPrevMG)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnNextForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnFinish, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevMG, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnNextMG, 0)
        '
        'toolTip
        '
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        '
        'cdtpTasks
        '
        Me.cdtpTasks.Size = New System.Drawing.Size(687, 100)
        '
        'legTasks
        '
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.Location = New System.Drawing.Point(0, 61)
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Common.Logging.Log)
        Me.legTasks.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.Size = New System.Drawing.Size(687, 39)
        '
        'labTasks
        '
        Me.labTasks.Image = CType(resources.GetObject("labTasks.Image"), System.Drawing.Image)
        Me.labTasks.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.labTasks.Size = New System.Drawing.Size(687, 37)
        Me.labTasks.Text = "              Task Report"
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
        Me.nbpInput.Controls.Add(Me.splitInputPropGrid)
        Me.nbpInput.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.nbpInput.Size = New System.Drawing.Size(445, 502)
        Me.nbpInput.Controls.SetChildIndex(Me.splitInputPropGrid, 0)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.nbpProgMon.Size = New System.Drawing.Size(445, 502)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.nbpResults.Size = New System.Drawing.Size(445, 502)
        '
        'legMain
        '
        Me.legMain.Location = New System.Drawing.Point(0, 48)
        Me.legMain.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(687, 52)
        '
        'labErrRep
        '
        Me.labErrRep.Margin = New System.Windows.Forms.Padding(9, 0, 9, 0)
        Me.labErrRep.Size = New System.Drawing.Size(687, 24)
        '
        'wgInput
        '
        Me.wgInput.Location = New System.Drawing.Point(0, 0)
        Me.wgInput.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Size = New System.Drawing.Size(445, 271)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType((C1.Win.C1FlexGrid.TreeStyleFlags.Complete Or C1.Win.C1FlexGrid.TreeStyleFlags.Leaf), C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'nbMain
        '
        Me.nbMain.ShowOptionsMenu = False
        Me.nbMain.Size = New System.Drawing.Size(447, 641)
        Me.nbMain.Style.Panel.Header.Background = System.Drawing.SystemColors.ControlLight
        Me.nbMain.Style.Panel.Header.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Panel.Header.Height = 1
        Me.nbMain.Style.Section.Header.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Section.Header.Height = 24
        Me.nbMain.Style.Separator.LightColor = System.Drawing.SystemColors.InactiveBorder
        Me.nbMain.Style.Separator.NormalColor = System.Drawing.SystemColors.ActiveBorder
        '
        'ccdMain
        '
        Me.ccdMain.Margin = New System.Windows.Forms.Padding(1, 1, 1, 1)
        Me.ccdMain.Size = New System.Drawing.Size(450, 666)
        '
        'cdtMain
        '
        Me.cdtMain.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.cdtMain.Size = New System.Drawing.Size(450, 666)
        '
        'cdtpMain
        '
        Me.cdtpMain.Size = New System.Drawing.Size(447, 665)
        Me.cdtpMain.Text = "Input"
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(450, 515)
        Me.ccdBottom.Size = New System.Drawing.Size(687, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cdtBottom.SelectedIndex = 1
        Me.cdtBottom.Size = New System.Drawing.Size(687, 130)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(687, 100)
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 500000
        '
        'btnPrevMG
        '
        Me.btnPrevMG.AutoSize = True
        Me.btnPrevMG.ContextMenuStrip = Me.cmsMoveMG
        Me.btnPrevMG.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPrevMG.Location = New System.Drawing.Point(0, 0)
        Me.btnPrevMG.MaximumSize = New System.Drawing.Size(0, 23)
        Me.btnPrevMG.Name = "btnPrevMG"
        Me.btnPrevMG.Size = New System.Drawing.Size(104, 23)
        Me.btnPrevMG.TabIndex = 5
        Me.btnPrevMG.Text = "Previous Microgrid"
        Me.btnPrevMG.UseVisualStyleBackColor = True
        '
        'cmsMoveMG
        '
        Me.cmsMoveMG.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsMoveMG.Name = "cmsMoveMG"
        Me.cmsMoveMG.Size = New System.Drawing.Size(61, 4)
        '
        'btnNextMG
        '
        Me.btnNextMG.AutoSize = True
        Me.btnNextMG.ContextMenuStrip = Me.cmsMoveMG
        Me.btnNextMG.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnNextMG.Location = New System.Drawing.Point(104, 0)
        Me.btnNextMG.MaximumSize = New System.Drawing.Size(0, 23)
        Me.btnNextMG.Name = "btnNextMG"
        Me.btnNextMG.Size = New System.Drawing.Size(85, 23)
        Me.btnNextMG.TabIndex = 6
        Me.btnNextMG.Text = "Next Microgrid"
        Me.btnNextMG.UseVisualStyleBackColor = True
        '
        'splitInputPropGrid
        '
        Me.splitInputPropGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitInputPropGrid.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitInputPropGrid.Location = New System.Drawing.Point(0, 25)
        Me.splitInputPropGrid.Name = "splitInputPropGrid"
        Me.splitInputPropGrid.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitInputPropGrid.Panel1
        '
        Me.splitInputPropGrid.Panel1.Controls.Add(Me.wgInput)
        '
        'splitInputPropGrid.Panel2
        '
        Me.splitInputPropGrid.Panel2.Controls.Add(Me.gbMGProps)
        Me.splitInputPropGrid.Size = New System.Drawing.Size(445, 477)
        Me.splitInputPropGrid.SplitterDistance = 271
        Me.splitInputPropGrid.TabIndex = 3
        '
        'gbMGProps
        '
        Me.gbMGProps.Controls.Add(Me.ucPropGrid)
        Me.gbMGProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbMGProps.Location = New System.Drawing.Point(0, 0)
        Me.gbMGProps.Name = "gbMGProps"
        Me.gbMGProps.Size = New System.Drawing.Size(445, 202)
        Me.gbMGProps.TabIndex = 1
        Me.gbMGProps.TabStop = False
        Me.gbMGProps.Text = "Microgrid Properties"
        '
        'ucPropGrid
        '
        Me.ucPropGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucPropGrid.EventsSuspended = False
        Me.ucPropGrid.Location = New System.Drawing.Point(3, 16)
        Me.ucPropGrid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucPropGrid.Name = "ucPropGrid"
        Me.ucPropGrid.SelectedObject = Nothing
        Me.ucPropGrid.ShowUnitsColumn = True
        Me.ucPropGrid.Size = New System.Drawing.Size(439, 183)
        Me.ucPropGrid.StoredExpansionStates = Nothing
        Me.ucPropGrid.TabIndex = 0
        Me.ucPropGrid.ViewManager = Nothing
        '
        'frmMicrogridWizardMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmMicrogridWizardMain"
        Me.Text = "Edit {0}"
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.panControls.ResumeLayout(False)
        Me.panControls.PerformLayout()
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
        Me.splitInputPropGrid.Panel1.ResumeLayout(False)
        Me.splitInputPropGrid.Panel2.ResumeLayout(False)
        CType(Me.splitInputPropGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitInputPropGrid.ResumeLayout(False)
        Me.gbMGProps.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents btnPrevMG As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextMG As System.Windows.Forms.Button
    Protected Friend WithEvents cmsMoveMG As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents splitInputPropGrid As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents ucPropGrid As ucPropertiesGrid
    Protected Friend WithEvents gbMGProps As GroupBox
End Class
