<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWNConstraints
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWNConstraints))
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridWaterNets = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ucEditWNCons = New MDT.GUI.ucEditWNConstraints()
        Me.WaterNetworkBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        Me.C1SplitterPanel2.SuspendLayout()
        CType(Me.gridWaterNets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterNetworkBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1436, 74)
        '
        'cspMain
        '
        Me.cspMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.HeaderHeight = 0
        Me.cspMain.Location = New System.Drawing.Point(0, 74)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.C1SplitterPanel1)
        Me.cspMain.Panels.Add(Me.C1SplitterPanel2)
        Me.cspMain.Size = New System.Drawing.Size(1436, 1092)
        Me.cspMain.TabIndex = 4
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Controls.Add(Me.gridWaterNets)
        Me.C1SplitterPanel1.Height = 105
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(1436, 105)
        Me.C1SplitterPanel1.SizeRatio = 9.651!
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.ucEditWNCons)
        Me.C1SplitterPanel2.Height = 983
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 109)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1436, 983)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Panel 2"
        '
        'gridWaterNets
        '
        Me.gridWaterNets.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridWaterNets.AllowEditing = False
        Me.gridWaterNets.AllowFiltering = True
        Me.gridWaterNets.AutoClipboard = True
        Me.gridWaterNets.AutoGenerateColumns = False
        Me.gridWaterNets.ColumnInfo = resources.GetString("gridWaterNets.ColumnInfo")
        Me.gridWaterNets.DataSource = Me.WaterNetworkBindingSource
        Me.gridWaterNets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWaterNets.ExtendLastCol = True
        Me.gridWaterNets.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridWaterNets.Location = New System.Drawing.Point(0, 0)
        Me.gridWaterNets.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridWaterNets.Name = "gridWaterNets"
        Me.gridWaterNets.Rows.Count = 1
        Me.gridWaterNets.Rows.DefaultSize = 19
        Me.gridWaterNets.Size = New System.Drawing.Size(1436, 105)
        Me.gridWaterNets.TabIndex = 1
        '
        'ucEditWNCons
        '
        Me.ucEditWNCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucEditWNCons.Location = New System.Drawing.Point(0, 0)
        Me.ucEditWNCons.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ucEditWNCons.Name = "UcEditWNConstraints1"
        Me.ucEditWNCons.NeedsErrorCheck = True
        Me.ucEditWNCons.Size = New System.Drawing.Size(1436, 983)
        Me.ucEditWNCons.TabIndex = 0
        Me.ucEditWNCons.WaterNetwork = Nothing
        '
        'WaterNetworkBindingSource
        '
        Me.WaterNetworkBindingSource.DataSource = GetType(WaterNetwork)
        '
        'frmWNConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cspMain)
        Me.Name = "frmWNConstraints"
        Me.Text = "Edit Water Constraints"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cspMain, 0)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        Me.C1SplitterPanel2.ResumeLayout(False)
        CType(Me.gridWaterNets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterNetworkBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents gridWaterNets As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ucEditWNCons As MDT.GUI.ucEditWNConstraints
    Friend WithEvents WaterNetworkBindingSource As System.Windows.Forms.BindingSource
End Class
