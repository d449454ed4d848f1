<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMGConstraints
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
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMGConstraints))
    Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
    Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.gridMicrogrids = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.MicrogridBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.ucEditMGCons = New MDT.GUI.ucEditMGConstraints()
    CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit
    Me.C1SplitContainer1.SuspendLayout
    Me.C1SplitterPanel1.SuspendLayout
    CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).BeginInit
    CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).BeginInit
    Me.C1SplitterPanel2.SuspendLayout
    Me.SuspendLayout
    '
    'C1SplitContainer1
    '
    Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
    Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240,Byte),Integer), CType(CType(240,Byte),Integer), CType(CType(240,Byte),Integer))
    Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133,Byte),Integer), CType(CType(133,Byte),Integer), CType(CType(150,Byte),Integer))
    Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
    Me.C1SplitContainer1.HeaderHeight = 0
    Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 66)
    Me.C1SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.C1SplitContainer1.Name = "C1SplitContainer1"
    Me.C1SplitContainer1.Panels.Add(Me.C1SplitterPanel1)
    Me.C1SplitContainer1.Panels.Add(Me.C1SplitterPanel2)
    Me.C1SplitContainer1.Size = New System.Drawing.Size(1436, 1100)
    Me.C1SplitContainer1.SplitterWidth = 6
    Me.C1SplitContainer1.TabIndex = 4
    '
    'C1SplitterPanel1
    '
    Me.C1SplitterPanel1.Controls.Add(Me.gridMicrogrids)
    Me.C1SplitterPanel1.Height = 94
    Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
    Me.C1SplitterPanel1.MinHeight = 61
    Me.C1SplitterPanel1.MinWidth = 61
    Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
    Me.C1SplitterPanel1.Size = New System.Drawing.Size(1436, 94)
    Me.C1SplitterPanel1.SizeRatio = 8.592R
    Me.C1SplitterPanel1.TabIndex = 0
    Me.C1SplitterPanel1.Text = "Panel 1"
    Me.C1SplitterPanel1.Width = 1436
    '
    'gridMicrogrids
    '
    Me.gridMicrogrids.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.gridMicrogrids.AllowEditing = false
    Me.gridMicrogrids.AllowFiltering = true
    Me.gridMicrogrids.AutoClipboard = true
    Me.gridMicrogrids.AutoGenerateColumns = false
    Me.gridMicrogrids.ColumnInfo = resources.GetString("gridMicrogrids.ColumnInfo")
    Me.gridMicrogrids.DataSource = Me.MicrogridBindingSource
    Me.gridMicrogrids.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridMicrogrids.ExtendLastCol = true
    Me.gridMicrogrids.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
    Me.gridMicrogrids.Location = New System.Drawing.Point(0, 0)
    Me.gridMicrogrids.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.gridMicrogrids.Name = "gridMicrogrids"
    Me.gridMicrogrids.Rows.Count = 1
    Me.gridMicrogrids.Rows.DefaultSize = 19
    Me.gridMicrogrids.Size = New System.Drawing.Size(1436, 94)
    Me.gridMicrogrids.TabIndex = 0
    '
    'MicrogridBindingSource
    '
    Me.MicrogridBindingSource.DataSource = GetType(Microgrid)
    '
    'C1SplitterPanel2
    '
    Me.C1SplitterPanel2.Controls.Add(Me.ucEditMGCons)
    Me.C1SplitterPanel2.Height = 1000
    Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 100)
    Me.C1SplitterPanel2.MinHeight = 61
    Me.C1SplitterPanel2.MinWidth = 61
    Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
    Me.C1SplitterPanel2.Size = New System.Drawing.Size(1436, 1000)
    Me.C1SplitterPanel2.TabIndex = 1
    Me.C1SplitterPanel2.Text = "Panel 2"
    Me.C1SplitterPanel2.Width = 1436
    '
    'ucEditMGCons
    '
    Me.ucEditMGCons.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucEditMGCons.Location = New System.Drawing.Point(0, 0)
    Me.ucEditMGCons.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
    Me.ucEditMGCons.Microgrid = Nothing
    Me.ucEditMGCons.Name = "ucEditMGCons"
    Me.ucEditMGCons.NeedsErrorCheck = true
    Me.ucEditMGCons.Size = New System.Drawing.Size(1436, 1000)
    Me.ucEditMGCons.TabIndex = 0
    '
    'frmMGConstraints
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 20!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1436, 1188)
    Me.Controls.Add(Me.C1SplitContainer1)
    Me.Margin = New System.Windows.Forms.Padding(21, 28, 21, 28)
    Me.Name = "frmMGConstraints"
    Me.Text = "Microgrid Metrics"
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
    CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit
    Me.C1SplitContainer1.ResumeLayout(false)
    Me.C1SplitterPanel1.ResumeLayout(false)
    CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).EndInit
    CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).EndInit
    Me.C1SplitterPanel2.ResumeLayout(false)
    Me.ResumeLayout(false)
    Me.PerformLayout

End Sub
  Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
  Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
  Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
  Friend WithEvents gridMicrogrids As C1.Win.C1FlexGrid.C1FlexGrid
  Friend WithEvents MicrogridBindingSource As System.Windows.Forms.BindingSource
  Friend WithEvents ucEditMGCons As ucEditMGConstraints
End Class
