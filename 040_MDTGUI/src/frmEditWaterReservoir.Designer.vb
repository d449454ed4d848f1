<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditWaterReservoir
  Inherits MDT.GUI.MDTWaterNetForm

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditWaterReservoir))
    Me.gridReservoirs = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.WaterReservoirBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.cspReservoir = New C1.Win.C1SplitContainer.C1SplitContainer()
    Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
    Me.ucReservoirData = New MDT.GUI.ucSingleLoadContainer()
    CType(Me.gridReservoirs, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cspReservoir, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cspReservoir.SuspendLayout()
    Me.C1SplitterPanel1.SuspendLayout()
    Me.C1SplitterPanel2.SuspendLayout()
    Me.SuspendLayout()
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 664)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 664)
    '
    'tspRight
    '
    Me.tspRight.Size = New System.Drawing.Size(0, 664)
    '
    'gridReservoirs
    '
    Me.gridReservoirs.AllowAddNew = True
    Me.gridReservoirs.AutoGenerateColumns = False
    Me.gridReservoirs.ColumnInfo = resources.GetString("gridReservoirs.ColumnInfo")
    Me.gridReservoirs.DataSource = Me.WaterReservoirBindingSource
    Me.gridReservoirs.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridReservoirs.ExtendLastCol = True
    Me.gridReservoirs.Location = New System.Drawing.Point(0, 0)
    Me.gridReservoirs.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
    Me.gridReservoirs.Name = "gridReservoirs"
    Me.gridReservoirs.NewRowWatermark = "double-click or type to add new"
    Me.gridReservoirs.Rows.Count = 1
    Me.gridReservoirs.Size = New System.Drawing.Size(957, 58)
    Me.gridReservoirs.TabIndex = 4
    '
    'WaterReservoirBindingSource
    '
    Me.WaterReservoirBindingSource.DataSource = GetType(MDT.WaterReservoir)
    '
    'cspReservoir
    '
    Me.cspReservoir.AutoSizeElement = C1.Framework.AutoSizeElement.Both
    Me.cspReservoir.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.cspReservoir.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
    Me.cspReservoir.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cspReservoir.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.cspReservoir.HeaderButtonBackColor = System.Drawing.Color.Transparent
    Me.cspReservoir.HeaderHeight = 0
    Me.cspReservoir.Location = New System.Drawing.Point(0, 55)
    Me.cspReservoir.Name = "cspReservoir"
    Me.cspReservoir.Panels.Add(Me.C1SplitterPanel1)
    Me.cspReservoir.Panels.Add(Me.C1SplitterPanel2)
    Me.cspReservoir.Size = New System.Drawing.Size(957, 609)
    Me.cspReservoir.TabIndex = 6
    '
    'C1SplitterPanel1
    '
    Me.C1SplitterPanel1.Collapsible = True
    Me.C1SplitterPanel1.Controls.Add(Me.gridReservoirs)
    Me.C1SplitterPanel1.Height = 67
    Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
    Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
    Me.C1SplitterPanel1.Size = New System.Drawing.Size(957, 58)
    Me.C1SplitterPanel1.SizeRatio = 11.142R
    Me.C1SplitterPanel1.TabIndex = 0
    Me.C1SplitterPanel1.Text = "Panel 1"
    Me.C1SplitterPanel1.Width = 957
    '
    'C1SplitterPanel2
    '
    Me.C1SplitterPanel2.Controls.Add(Me.ucReservoirData)
    Me.C1SplitterPanel2.Height = 538
    Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 71)
    Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
    Me.C1SplitterPanel2.Size = New System.Drawing.Size(957, 538)
    Me.C1SplitterPanel2.TabIndex = 1
    Me.C1SplitterPanel2.Text = "Panel 2"
    Me.C1SplitterPanel2.Width = 957
    '
    'ucReservoirData
    '
    Me.ucReservoirData.DataFolder = ""
    Me.ucReservoirData.DataUnitsLabel = ""
    Me.ucReservoirData.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucReservoirData.LoadContainer = Nothing
    Me.ucReservoirData.Location = New System.Drawing.Point(0, 0)
    Me.ucReservoirData.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
    Me.ucReservoirData.Name = "ucReservoirData"
    Me.ucReservoirData.NeedsErrorCheck = True
    Me.ucReservoirData.NeedsSaveCheck = True
    Me.ucReservoirData.NeedsTaskCheck = True
    Me.ucReservoirData.Size = New System.Drawing.Size(957, 538)
    Me.ucReservoirData.TabIndex = 0
    '
    'frmEditWaterReservoir
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(957, 686)
    Me.Controls.Add(Me.cspReservoir)
    Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
    Me.Name = "frmEditWaterReservoir"
    Me.Text = "Edit Water Reservoirs"
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.cspReservoir, 0)
    CType(Me.gridReservoirs, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cspReservoir, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cspReservoir.ResumeLayout(False)
    Me.C1SplitterPanel1.ResumeLayout(False)
    Me.C1SplitterPanel2.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents gridReservoirs As C1.Win.C1FlexGrid.C1FlexGrid
  Friend WithEvents WaterReservoirBindingSource As System.Windows.Forms.BindingSource
  Protected Friend WithEvents cspReservoir As C1.Win.C1SplitContainer.C1SplitContainer
  Protected Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
  Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
  Friend WithEvents ucReservoirData As MDT.GUI.ucSingleLoadContainer
End Class
