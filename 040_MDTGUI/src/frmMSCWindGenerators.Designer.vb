<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSCWindGenerators
    Inherits MDT.GUI.MDTMSCForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSCWindGenerators))
        Me.WindGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridWindGenerators = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.UcWindGenerator = New MDT.GUI.ucWindGenerator()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspWindGeneratorGrid = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspWindGeneratorInfo = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.WindGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridWindGenerators, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspWindGeneratorGrid.SuspendLayout()
        Me.cspWindGeneratorInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'WindGeneratorBindingSource
        '
        Me.WindGeneratorBindingSource.DataSource = GetType(MSCWindGenerator)
        '
        'gridWindGenerators
        '
        Me.gridWindGenerators.AllowAddNew = True
        Me.gridWindGenerators.AllowDelete = True
        Me.gridWindGenerators.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridWindGenerators.AutoGenerateColumns = False
        Me.gridWindGenerators.ColumnInfo = resources.GetString("gridWindGenerators.ColumnInfo")
        Me.gridWindGenerators.DataSource = Me.WindGeneratorBindingSource
        Me.gridWindGenerators.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWindGenerators.ExtendLastCol = True
        Me.gridWindGenerators.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridWindGenerators.Location = New System.Drawing.Point(0, 0)
        Me.gridWindGenerators.Name = "gridWindGenerators"
        Me.gridWindGenerators.NewRowWatermark = "double-click or type to add new"
        Me.gridWindGenerators.Rows.Count = 1
        Me.gridWindGenerators.Rows.DefaultSize = 19
        Me.gridWindGenerators.Size = New System.Drawing.Size(957, 263)
        Me.gridWindGenerators.TabIndex = 0
        '
        'UcWindGenerator
        '
        Me.UcWindGenerator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcWindGenerator.Location = New System.Drawing.Point(0, 20)
        Me.UcWindGenerator.Name = "UcWindGenerator"
        Me.UcWindGenerator.NeedsErrorCheck = True
        Me.UcWindGenerator.NeedsSaveCheck = True
        Me.UcWindGenerator.NeedsTaskCheck = True
        Me.UcWindGenerator.Size = New System.Drawing.Size(957, 352)
        Me.UcWindGenerator.TabIndex = 0
        Me.UcWindGenerator.WindGenerator = Nothing
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspWindGeneratorGrid)
        Me.C1SplitContainer1.Panels.Add(Me.cspWindGeneratorInfo)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(957, 701)
        Me.C1SplitContainer1.TabIndex = 4
        '
        'cspWindGeneratorGrid
        '
        Me.cspWindGeneratorGrid.Controls.Add(Me.gridWindGenerators)
        Me.cspWindGeneratorGrid.Height = 304
        Me.cspWindGeneratorGrid.Location = New System.Drawing.Point(0, 21)
        Me.cspWindGeneratorGrid.Name = "cspWindGeneratorGrid"
        Me.cspWindGeneratorGrid.Padding = New System.Windows.Forms.Padding(0, 0, 0, 20)
        Me.cspWindGeneratorGrid.Size = New System.Drawing.Size(957, 283)
        Me.cspWindGeneratorGrid.SizeRatio = 43.56
        Me.cspWindGeneratorGrid.TabIndex = 0
        Me.cspWindGeneratorGrid.Text = "Wind Technologies"
        '
        'cspWindGeneratorInfo
        '
        Me.cspWindGeneratorInfo.AutoScroll = True
        Me.cspWindGeneratorInfo.Controls.Add(Me.UcWindGenerator)
        Me.cspWindGeneratorInfo.Height = 393
        Me.cspWindGeneratorInfo.Location = New System.Drawing.Point(0, 329)
        Me.cspWindGeneratorInfo.Name = "cspWindGeneratorInfo"
        Me.cspWindGeneratorInfo.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.cspWindGeneratorInfo.Size = New System.Drawing.Size(957, 372)
        Me.cspWindGeneratorInfo.TabIndex = 1
        Me.cspWindGeneratorInfo.Text = "Wind Information"
        '
        'frmMSCWindGenerators
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMSCWindGenerators"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        CType(Me.WindGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridWindGenerators, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspWindGeneratorGrid.ResumeLayout(False)
        Me.cspWindGeneratorInfo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents WindGeneratorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspWindGeneratorGrid As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspWindGeneratorInfo As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridWindGenerators As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents UcWindGenerator As ucWindGenerator
End Class
