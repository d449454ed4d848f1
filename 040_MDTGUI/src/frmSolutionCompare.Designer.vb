<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolutionCompare
    Inherits DRANONO.GUI.TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSolutionCompare))
        Me.cscConfigs = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspConfig2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucCompPanel2 = New MDT.GUI.ucSolutionComparePanel()
        Me.cspConfig1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucCompPanel1 = New MDT.GUI.ucSolutionComparePanel()
        Me.tsFilter = New System.Windows.Forms.ToolStrip()
        Me.tsbFilter = New System.Windows.Forms.ToolStripButton()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tspTop.SuspendLayout()
        CType(Me.cscConfigs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscConfigs.SuspendLayout()
        Me.cspConfig2.SuspendLayout()
        Me.cspConfig1.SuspendLayout()
        Me.tsFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(1093, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(1012, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 639)
        Me.panFormBtns.Size = New System.Drawing.Size(782, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 668)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 668)
        Me.tspBottom.Size = New System.Drawing.Size(782, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(782, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 668)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsFilter)
        Me.tspTop.Size = New System.Drawing.Size(782, 74)
        Me.tspTop.Controls.SetChildIndex(Me.tsFilter, 0)
        '
        'cscConfigs
        '
        Me.cscConfigs.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscConfigs.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscConfigs.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscConfigs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscConfigs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscConfigs.HeaderHeight = 0
        Me.cscConfigs.Location = New System.Drawing.Point(0, 74)
        Me.cscConfigs.Name = "cscConfigs"
        Me.cscConfigs.Panels.Add(Me.cspConfig2)
        Me.cscConfigs.Panels.Add(Me.cspConfig1)
        Me.cscConfigs.Size = New System.Drawing.Size(782, 565)
        Me.cscConfigs.TabIndex = 5
        '
        'cspConfig2
        '
        Me.cspConfig2.Controls.Add(Me.ucCompPanel2)
        Me.cspConfig2.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Fill
        Me.cspConfig2.Height = 565
        Me.cspConfig2.Location = New System.Drawing.Point(393, 0)
        Me.cspConfig2.Name = "cspConfig2"
        Me.cspConfig2.Size = New System.Drawing.Size(389, 565)
        Me.cspConfig2.TabIndex = 0
        Me.cspConfig2.Text = "Configuration 2"
        Me.cspConfig2.Width = 389
        '
        'ucCompPanel2
        '
        Me.ucCompPanel2.CurrentSolution = Nothing
        Me.ucCompPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucCompPanel2.EventsSuspended = False
        Me.ucCompPanel2.Location = New System.Drawing.Point(0, 0)
        Me.ucCompPanel2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ucCompPanel2.Name = "ucCompPanel2"
        Me.ucCompPanel2.SelectedObject = Nothing
        Me.ucCompPanel2.ShowUnitsColumn = True
        Me.ucCompPanel2.Size = New System.Drawing.Size(389, 565)
        Me.ucCompPanel2.TabIndex = 0
        Me.ucCompPanel2.ViewManager = Nothing
        '
        'cspConfig1
        '
        Me.cspConfig1.Controls.Add(Me.ucCompPanel1)
        Me.cspConfig1.Height = 565
        Me.cspConfig1.Location = New System.Drawing.Point(0, 0)
        Me.cspConfig1.Name = "cspConfig1"
        Me.cspConfig1.Size = New System.Drawing.Size(389, 565)
        Me.cspConfig1.TabIndex = 1
        Me.cspConfig1.Text = "Configuration 1"
        '
        'ucCompPanel1
        '
        Me.ucCompPanel1.CurrentSolution = Nothing
        Me.ucCompPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucCompPanel1.EventsSuspended = False
        Me.ucCompPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ucCompPanel1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ucCompPanel1.Name = "ucCompPanel1"
        Me.ucCompPanel1.SelectedObject = Nothing
        Me.ucCompPanel1.ShowUnitsColumn = True
        Me.ucCompPanel1.Size = New System.Drawing.Size(389, 565)
        Me.ucCompPanel1.TabIndex = 0
        Me.ucCompPanel1.ViewManager = Nothing
        '
        'tsFilter
        '
        Me.tsFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.tsFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFilter})
        Me.tsFilter.Location = New System.Drawing.Point(3, 49)
        Me.tsFilter.Name = "tsFilter"
        Me.tsFilter.Size = New System.Drawing.Size(35, 25)
        Me.tsFilter.TabIndex = 2
        '
        'tsbFilter
        '
        Me.tsbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilter.Image = CType(resources.GetObject("tsbFilter.Image"), System.Drawing.Image)
        Me.tsbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilter.Name = "tsbFilter"
        Me.tsbFilter.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilter.ToolTipText = "Advanced Property Filtering"
        '
        'frmSolutionCompare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(782, 690)
        Me.Controls.Add(Me.cscConfigs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "frmSolutionCompare"
        Me.Text = "Compare Solutions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cscConfigs, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        CType(Me.cscConfigs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscConfigs.ResumeLayout(False)
        Me.cspConfig2.ResumeLayout(False)
        Me.cspConfig1.ResumeLayout(False)
        Me.tsFilter.ResumeLayout(False)
        Me.tsFilter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cscConfigs As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents cspConfig2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cspConfig1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents ucCompPanel2 As MDT.GUI.ucSolutionComparePanel
    Friend WithEvents ucCompPanel1 As MDT.GUI.ucSolutionComparePanel
    Friend WithEvents tsFilter As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbFilter As System.Windows.Forms.ToolStripButton

End Class
