<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMGDesignOptions
    Inherits MDTSiteForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMGDesignOptions))
        Me.ucEditDesOpts = New MDT.GUI.ucEditMGDesignOptions()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridMicrogrids = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitterPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 636)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 636)
        Me.tspBottom.Size = New System.Drawing.Size(1141, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1141, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 636)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1141, 49)
        '
        'ucEditDesOpts
        '
        Me.ucEditDesOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucEditDesOpts.Location = New System.Drawing.Point(0, 0)
        Me.ucEditDesOpts.Microgrid = Nothing
        Me.ucEditDesOpts.Name = "ucEditDesOpts"
        Me.ucEditDesOpts.NeedsErrorCheck = True
        Me.ucEditDesOpts.Size = New System.Drawing.Size(1141, 508)
        Me.ucEditDesOpts.SubformUtilities = Nothing
        Me.ucEditDesOpts.TabIndex = 4
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.HeaderHeight = 0
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.C1SplitterPanel1)
        Me.C1SplitContainer1.Panels.Add(Me.C1SplitterPanel2)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(1141, 587)
        Me.C1SplitContainer1.TabIndex = 5
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Controls.Add(Me.gridMicrogrids)
        Me.C1SplitterPanel1.Height = 75
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(1141, 75)
        Me.C1SplitterPanel1.SizeRatio = 12.912R
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        '
        'gridMicrogrids
        '
        Me.gridMicrogrids.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridMicrogrids.AllowEditing = False
        Me.gridMicrogrids.AllowFiltering = True
        Me.gridMicrogrids.AutoClipboard = True
        Me.gridMicrogrids.AutoGenerateColumns = False
        Me.gridMicrogrids.ColumnInfo = resources.GetString("gridMicrogrids.ColumnInfo")
        Me.gridMicrogrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMicrogrids.ExtendLastCol = True
        Me.gridMicrogrids.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridMicrogrids.Location = New System.Drawing.Point(0, 0)
        Me.gridMicrogrids.Name = "gridMicrogrids"
        Me.gridMicrogrids.Rows.Count = 1
        Me.gridMicrogrids.Rows.DefaultSize = 19
        Me.gridMicrogrids.Size = New System.Drawing.Size(1141, 75)
        Me.gridMicrogrids.TabIndex = 0
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.ucEditDesOpts)
        Me.C1SplitterPanel2.Height = 508
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 79)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1141, 508)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Panel 2"
        '
        'frmMGDesignOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1141, 658)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMGDesignOptions"
        Me.Text = "Edit Microgrid Design Options"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ucEditDesOpts As ucEditMGDesignOptions
    Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents gridMicrogrids As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
