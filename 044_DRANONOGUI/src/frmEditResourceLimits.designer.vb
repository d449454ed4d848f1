<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditResourceLimits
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditResourceLimits))
        Me.txtResName = New System.Windows.Forms.TextBox()
        Me.ResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnNotes = New System.Windows.Forms.Button()
        Me.labResName = New System.Windows.Forms.Label()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.gntLimits = New C1Common.Chart.ExtendedGanttChart()
        Me.cmsGanttOps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddRange = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemEditRange = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDeleteRange = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemResFillRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemResFillLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemResFillBoth = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.labCurrRngEnd = New System.Windows.Forms.Label()
        Me.labCurrRngBegin = New System.Windows.Forms.Label()
        Me.dtpCurrRngEnd = New System.Windows.Forms.DateTimePicker()
        Me.dtpCurrRngBegin = New System.Windows.Forms.DateTimePicker()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnEditRng = New System.Windows.Forms.Button()
        Me.btnRemRange = New System.Windows.Forms.Button()
        Me.btnAddDateRange = New System.Windows.Forms.Button()
        Me.labUnits = New System.Windows.Forms.Label()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        CType(Me.gntLimits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsGanttOps.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 387)
        Me.panFormBtns.Size = New System.Drawing.Size(990, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 416)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 416)
        Me.tspBottom.Size = New System.Drawing.Size(990, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(990, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 416)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(990, 49)
        '
        'txtResName
        '
        Me.txtResName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ResourceBindingSource, "StringID", True))
        Me.txtResName.Location = New System.Drawing.Point(102, 5)
        Me.txtResName.Name = "txtResName"
        Me.txtResName.Size = New System.Drawing.Size(397, 20)
        Me.txtResName.TabIndex = 11
        '
        'ResourceBindingSource
        '
        Me.ResourceBindingSource.DataSource = GetType(Resource)
        '
        'btnNotes
        '
        Me.btnNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotes.Location = New System.Drawing.Point(903, 3)
        Me.btnNotes.Name = "btnNotes"
        Me.btnNotes.Size = New System.Drawing.Size(75, 23)
        Me.btnNotes.TabIndex = 12
        Me.btnNotes.Text = "Notes"
        Me.btnNotes.UseVisualStyleBackColor = True
        '
        'labResName
        '
        Me.labResName.AutoSize = True
        Me.labResName.Location = New System.Drawing.Point(12, 8)
        Me.labResName.Name = "labResName"
        Me.labResName.Size = New System.Drawing.Size(84, 13)
        Me.labResName.TabIndex = 13
        Me.labResName.Text = "Resource Name"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.gntLimits)
        Me.panMain.Controls.Add(Me.labCurrRngEnd)
        Me.panMain.Controls.Add(Me.labCurrRngBegin)
        Me.panMain.Controls.Add(Me.dtpCurrRngEnd)
        Me.panMain.Controls.Add(Me.dtpCurrRngBegin)
        Me.panMain.Controls.Add(Me.btnClear)
        Me.panMain.Controls.Add(Me.btnEditRng)
        Me.panMain.Controls.Add(Me.btnRemRange)
        Me.panMain.Controls.Add(Me.btnAddDateRange)
        Me.panMain.Controls.Add(Me.btnNotes)
        Me.panMain.Controls.Add(Me.labUnits)
        Me.panMain.Controls.Add(Me.txtUnits)
        Me.panMain.Controls.Add(Me.labResName)
        Me.panMain.Controls.Add(Me.txtResName)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(990, 338)
        Me.panMain.TabIndex = 14
        '
        'gntLimits
        '
        Me.gntLimits.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gntLimits.BackColor = System.Drawing.SystemColors.Control
        Me.gntLimits.ContextMenuStrip = Me.cmsGanttOps
        Me.gntLimits.Interaction.Enabled = True
        Me.gntLimits.Location = New System.Drawing.Point(3, 31)
        Me.gntLimits.Name = "gntLimits"
        Me.gntLimits.Size = New System.Drawing.Size(984, 276)
        Me.gntLimits.TabIndex = 19
        Me.gntLimits.ToolTip.Enabled = True
        '
        'cmsGanttOps
        '
        Me.cmsGanttOps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddRange, Me.cmsItemEditRange, Me.cmsItemDeleteRange, Me.ToolStripMenuItem2, Me.cmsItemResFillRight, Me.cmsItemResFillLeft, Me.cmsItemResFillBoth, Me.ToolStripMenuItem1, Me.cmsItemClear})
        Me.cmsGanttOps.Name = "cmsGanttOps"
        Me.cmsGanttOps.Size = New System.Drawing.Size(160, 170)
        '
        'cmsItemAddRange
        '
        Me.cmsItemAddRange.Name = "cmsItemAddRange"
        Me.cmsItemAddRange.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemAddRange.Text = "Add Range"
        '
        'cmsItemEditRange
        '
        Me.cmsItemEditRange.Name = "cmsItemEditRange"
        Me.cmsItemEditRange.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemEditRange.Text = "Edit Range"
        '
        'cmsItemDeleteRange
        '
        Me.cmsItemDeleteRange.Image = CType(resources.GetObject("cmsItemDeleteRange.Image"), System.Drawing.Image)
        Me.cmsItemDeleteRange.Name = "cmsItemDeleteRange"
        Me.cmsItemDeleteRange.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemDeleteRange.Text = "Delete Range"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(156, 6)
        '
        'cmsItemResFillRight
        '
        Me.cmsItemResFillRight.Image = CType(resources.GetObject("cmsItemFillRight.Image"), System.Drawing.Image)
        Me.cmsItemResFillRight.Name = "cmsItemFillRight"
        Me.cmsItemResFillRight.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemResFillRight.Text = "Fill Right"
        '
        'cmsItemResFillLeft
        '
        Me.cmsItemResFillLeft.Image = CType(resources.GetObject("cmsItemFillLeft.Image"), System.Drawing.Image)
        Me.cmsItemResFillLeft.Name = "cmsItemFillLeft"
        Me.cmsItemResFillLeft.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemResFillLeft.Text = "Fill Left"
        '
        'cmsItemResFillBoth
        '
        Me.cmsItemResFillBoth.Image = CType(resources.GetObject("cmsItemFillBoth.Image"), System.Drawing.Image)
        Me.cmsItemResFillBoth.ImageTransparentColor = System.Drawing.Color.White
        Me.cmsItemResFillBoth.Name = "cmsItemFillBoth"
        Me.cmsItemResFillBoth.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemResFillBoth.Text = "Fill Both"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(156, 6)
        '
        'cmsItemClear
        '
        Me.cmsItemClear.Name = "cmsItemClear"
        Me.cmsItemClear.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemClear.Text = "Clear All Ranges"
        '
        'labCurrRngEnd
        '
        Me.labCurrRngEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labCurrRngEnd.AutoSize = True
        Me.labCurrRngEnd.Location = New System.Drawing.Point(281, 317)
        Me.labCurrRngEnd.Name = "labCurrRngEnd"
        Me.labCurrRngEnd.Size = New System.Drawing.Size(98, 13)
        Me.labCurrRngEnd.TabIndex = 18
        Me.labCurrRngEnd.Text = "Current Range End"
        '
        'labCurrRngBegin
        '
        Me.labCurrRngBegin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labCurrRngBegin.AutoSize = True
        Me.labCurrRngBegin.Location = New System.Drawing.Point(3, 317)
        Me.labCurrRngBegin.Name = "labCurrRngBegin"
        Me.labCurrRngBegin.Size = New System.Drawing.Size(101, 13)
        Me.labCurrRngBegin.TabIndex = 17
        Me.labCurrRngBegin.Text = "Current Range Start"
        '
        'dtpCurrRngEnd
        '
        Me.dtpCurrRngEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dtpCurrRngEnd.CustomFormat = ""
        Me.dtpCurrRngEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpCurrRngEnd.Location = New System.Drawing.Point(385, 313)
        Me.dtpCurrRngEnd.Name = "dtpCurrRngEnd"
        Me.dtpCurrRngEnd.Size = New System.Drawing.Size(165, 20)
        Me.dtpCurrRngEnd.TabIndex = 16
        '
        'dtpCurrRngBegin
        '
        Me.dtpCurrRngBegin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dtpCurrRngBegin.CustomFormat = ""
        Me.dtpCurrRngBegin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpCurrRngBegin.Location = New System.Drawing.Point(110, 313)
        Me.dtpCurrRngBegin.Name = "dtpCurrRngBegin"
        Me.dtpCurrRngBegin.Size = New System.Drawing.Size(165, 20)
        Me.dtpCurrRngBegin.TabIndex = 16
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(670, 312)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(55, 23)
        Me.btnClear.TabIndex = 15
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnEditRng
        '
        Me.btnEditRng.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRng.Location = New System.Drawing.Point(731, 312)
        Me.btnEditRng.Name = "btnEditRng"
        Me.btnEditRng.Size = New System.Drawing.Size(72, 23)
        Me.btnEditRng.TabIndex = 15
        Me.btnEditRng.Text = "Edit Range"
        Me.btnEditRng.UseVisualStyleBackColor = True
        '
        'btnRemRange
        '
        Me.btnRemRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemRange.Location = New System.Drawing.Point(809, 312)
        Me.btnRemRange.Name = "btnRemRange"
        Me.btnRemRange.Size = New System.Drawing.Size(97, 23)
        Me.btnRemRange.TabIndex = 15
        Me.btnRemRange.Text = "Remove Range"
        Me.btnRemRange.UseVisualStyleBackColor = True
        '
        'btnAddDateRange
        '
        Me.btnAddDateRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddDateRange.Location = New System.Drawing.Point(912, 312)
        Me.btnAddDateRange.Name = "btnAddDateRange"
        Me.btnAddDateRange.Size = New System.Drawing.Size(75, 23)
        Me.btnAddDateRange.TabIndex = 15
        Me.btnAddDateRange.Text = "Add Range"
        Me.btnAddDateRange.UseVisualStyleBackColor = True
        '
        'labUnits
        '
        Me.labUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labUnits.AutoSize = True
        Me.labUnits.Location = New System.Drawing.Point(513, 8)
        Me.labUnits.Name = "labUnits"
        Me.labUnits.Size = New System.Drawing.Size(31, 13)
        Me.labUnits.TabIndex = 13
        Me.labUnits.Text = "Units"
        '
        'txtUnits
        '
        Me.txtUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUnits.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ResourceBindingSource, "Units", True))
        Me.txtUnits.Location = New System.Drawing.Point(550, 5)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.Size = New System.Drawing.Size(341, 20)
        Me.txtUnits.TabIndex = 11
        '
        'frmEditResourceLimits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(990, 438)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditResourceLimits"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Resource Limits"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        CType(Me.gntLimits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsGanttOps.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents txtResName As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents labResName As System.Windows.Forms.Label
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents btnAddDateRange As System.Windows.Forms.Button
    Protected Friend WithEvents btnRemRange As System.Windows.Forms.Button
    Protected Friend WithEvents dtpCurrRngBegin As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents labCurrRngEnd As System.Windows.Forms.Label
    Protected Friend WithEvents labCurrRngBegin As System.Windows.Forms.Label
    Protected Friend WithEvents dtpCurrRngEnd As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents cmsGanttOps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemResFillRight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResFillLeft As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemDeleteRange As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnClear As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemClear As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ResourceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents labUnits As System.Windows.Forms.Label
    Protected Friend WithEvents txtUnits As System.Windows.Forms.TextBox
    Protected Friend WithEvents cmsItemResFillBoth As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemAddRange As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditRange As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents btnEditRng As System.Windows.Forms.Button
    Protected Friend WithEvents gntLimits As C1Common.Chart.ExtendedGanttChart
End Class
