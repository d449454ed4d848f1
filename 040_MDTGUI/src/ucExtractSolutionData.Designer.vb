Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucExtractSolutionData
    Inherits DRANONO.GUI.Controls.ucExtractSolutionData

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucExtractSolutionData))
        Me.tsSolConfig = New System.Windows.Forms.ToolStrip()
        Me.lblRowPanel = New System.Windows.Forms.Panel()
        Me.lblRow = New System.Windows.Forms.Label()
        Me.lblDisplay = New System.Windows.Forms.Label()
        Me.lblCols = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblVisibleSol = New System.Windows.Forms.Label()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridResps2Show, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspDatSelControls.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.panFixedChecks.SuspendLayout()
        Me.lblRowPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridData
        '
        Me.gridData.Rows.Count = 1
        Me.gridData.Rows.DefaultSize = 19
        Me.gridData.Tree.Column = 1
        '
        'ckbShowPerPeriod
        '
        Me.ckbShowPerPeriod.Location = New System.Drawing.Point(206, 120)
        '
        'ckbShowCumulative
        '
        Me.ckbShowCumulative.Location = New System.Drawing.Point(206, 97)
        '
        'ckbShowSVR
        '
        Me.ckbShowSVR.Location = New System.Drawing.Point(206, 74)
        '
        'ckbShowImpType
        '
        Me.ckbShowImpType.Location = New System.Drawing.Point(206, 51)
        '
        'ckbShowConfigNum
        '
        Me.ckbShowConfigNum.Location = New System.Drawing.Point(206, 28)
        '
        'gridResps2Show
        '
        Me.gridResps2Show.Location = New System.Drawing.Point(398, 45)
        Me.gridResps2Show.Size = New System.Drawing.Size(548, 239)
        '
        'btnCollapseAll
        '
        Me.btnCollapseAll.Location = New System.Drawing.Point(33, 194)
        Me.ToolTip1.SetToolTip(Me.btnCollapseAll, "Collapse All")
        '
        'btnExpandAll
        '
        Me.btnExpandAll.Location = New System.Drawing.Point(0, 194)
        Me.ToolTip1.SetToolTip(Me.btnExpandAll, "Expand All")
        '
        'ckbShowRoadmaps
        '
        Me.ckbShowRoadmaps.Location = New System.Drawing.Point(206, 143)
        '
        'rbSelOnly
        '
        Me.rbSelOnly.Location = New System.Drawing.Point(3, 50)
        '
        'rbVisOnly
        '
        Me.rbVisOnly.Location = New System.Drawing.Point(3, 73)
        '
        'rbShowAll
        '
        Me.rbShowAll.Location = New System.Drawing.Point(3, 27)
        '
        'cspDatSelControls
        '
        Me.cspDatSelControls.Controls.Add(Me.lblRowPanel)
        Me.cspDatSelControls.Controls.Add(Me.tsSolConfig)
        Me.cspDatSelControls.Controls.SetChildIndex(Me.tsSolConfig, 0)
        Me.cspDatSelControls.Controls.SetChildIndex(Me.panFixedChecks, 0)
        Me.cspDatSelControls.Controls.SetChildIndex(Me.splitDatSels, 0)
        Me.cspDatSelControls.Controls.SetChildIndex(Me.lblRowPanel, 0)
        Me.cspDatSelControls.Controls.SetChildIndex(Me.gridResps2Show, 0)
        '
        'txtNumSols
        '
        Me.txtNumSols.Location = New System.Drawing.Point(145, 118)
        '
        'panFixedChecks
        '
        Me.panFixedChecks.Controls.Add(Me.lblVisibleSol)
        Me.panFixedChecks.Controls.Add(Me.lblCols)
        Me.panFixedChecks.Controls.Add(Me.lblDisplay)
        Me.panFixedChecks.Location = New System.Drawing.Point(0, 25)
        Me.panFixedChecks.Size = New System.Drawing.Size(395, 259)
        Me.panFixedChecks.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.lblCols, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowImpType, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.btnCollapseAll, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.btnAutosizeCols, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowPerPeriod, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.rbShowAll, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.rbSelOnly, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.btnExpandAll, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowRoadmaps, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowStructures, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowCumulative, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowConfigNum, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.rbVisOnly, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.rbCurrOnly, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.txtNumSols, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.ckbShowSVR, 0)
        Me.panFixedChecks.Controls.SetChildIndex(Me.lblVisibleSol, 0)
        '
        'rbCurrOnly
        '
        Me.rbCurrOnly.Location = New System.Drawing.Point(3, 96)
        '
        'ckbShowStructures
        '
        Me.ckbShowStructures.Location = New System.Drawing.Point(206, 166)
        '
        'splitDatSels
        '
        Me.splitDatSels.Location = New System.Drawing.Point(395, 25)
        Me.splitDatSels.Size = New System.Drawing.Size(3, 259)
        '
        'btnAutosizeCols
        '
        Me.btnAutosizeCols.Location = New System.Drawing.Point(66, 194)
        Me.ToolTip1.SetToolTip(Me.btnAutosizeCols, "Autosize Columns")
        '
        'tsSolConfig
        '
        Me.tsSolConfig.Location = New System.Drawing.Point(0, 0)
        Me.tsSolConfig.Name = "tsSolConfig"
        Me.tsSolConfig.Size = New System.Drawing.Size(946, 25)
        Me.tsSolConfig.TabIndex = 3
        Me.tsSolConfig.Text = "Extract Solution Data ToolStrip"
        '
        'lblRowPanel
        '
        Me.lblRowPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lblRowPanel.Controls.Add(Me.lblRow)
        Me.lblRowPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRowPanel.ForeColor = System.Drawing.Color.Black
        Me.lblRowPanel.Location = New System.Drawing.Point(398, 25)
        Me.lblRowPanel.Name = "lblRowPanel"
        Me.lblRowPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRowPanel.Size = New System.Drawing.Size(548, 20)
        Me.lblRowPanel.TabIndex = 10
        '
        'lblRow
        '
        Me.lblRow.AutoSize = True
        Me.lblRow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRow.Location = New System.Drawing.Point(33, 4)
        Me.lblRow.Name = "lblRow"
        Me.lblRow.Size = New System.Drawing.Size(88, 13)
        Me.lblRow.TabIndex = 0
        Me.lblRow.Text = "Include Rows:"
        '
        'lblDisplay
        '
        Me.lblDisplay.AutoSize = True
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(21, 4)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(52, 13)
        Me.lblDisplay.TabIndex = 7
        Me.lblDisplay.Text = "Display:"
        '
        'lblCols
        '
        Me.lblCols.AutoSize = True
        Me.lblCols.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCols.Location = New System.Drawing.Point(223, 4)
        Me.lblCols.Name = "lblCols"
        Me.lblCols.Size = New System.Drawing.Size(104, 13)
        Me.lblCols.TabIndex = 8
        Me.lblCols.Text = "Include Columns:"
        '
        'lblVisibleSol
        '
        Me.lblVisibleSol.AutoSize = True
        Me.lblVisibleSol.Location = New System.Drawing.Point(4, 121)
        Me.lblVisibleSol.Name = "lblVisibleSol"
        Me.lblVisibleSol.Size = New System.Drawing.Size(135, 13)
        Me.lblVisibleSol.TabIndex = 9
        Me.lblVisibleSol.Text = "Number of Visible Solutions"
        '
        'ucExtractSolutionData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucExtractSolutionData"
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridResps2Show, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspDatSelControls.ResumeLayout(False)
        Me.cspDatSelControls.PerformLayout()
        Me.cspData.ResumeLayout(False)
        Me.panFixedChecks.ResumeLayout(False)
        Me.panFixedChecks.PerformLayout()
        Me.lblRowPanel.ResumeLayout(False)
        Me.lblRowPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents lblRowPanel As System.Windows.Forms.Panel
    Protected Friend WithEvents lblRow As System.Windows.Forms.Label
    Protected Friend WithEvents lblCols As System.Windows.Forms.Label
    Protected Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Protected Friend WithEvents tsSolConfig As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Protected Friend WithEvents lblVisibleSol As System.Windows.Forms.Label
End Class
