<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDERTechnologies
    Inherits MDTMSCForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDERTechnologies))
        Me.DERBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridDERs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.UcDERTechnology = New MDT.GUI.ucDERTechnology()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspDERGrid = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspDERInfo = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.DERBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDERs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspDERGrid.SuspendLayout()
        Me.cspDERInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'DERBindingSource
        '
        Me.DERBindingSource.DataSource = GetType(DER)
        '
        'gridDERs
        '
        Me.gridDERs.AllowAddNew = True
        Me.gridDERs.AllowDelete = True
        Me.gridDERs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDERs.AutoGenerateColumns = False
        Me.gridDERs.ColumnInfo = resources.GetString("gridDERs.ColumnInfo")
        Me.gridDERs.DataSource = Me.DERBindingSource
        Me.gridDERs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDERs.ExtendLastCol = True
        Me.gridDERs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDERs.Location = New System.Drawing.Point(0, 0)
        Me.gridDERs.Name = "gridDERs"
        Me.gridDERs.NewRowWatermark = "double-click or type to add new"
        Me.gridDERs.Rows.Count = 1
        Me.gridDERs.Rows.DefaultSize = 19
        Me.gridDERs.Size = New System.Drawing.Size(957, 263)
        Me.gridDERs.TabIndex = 0
        '
        'UcDERTechnology
        '
        Me.UcDERTechnology.DER = Nothing
        Me.UcDERTechnology.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcDERTechnology.Location = New System.Drawing.Point(0, 0)
        Me.UcDERTechnology.Name = "UcDERTechnology"
        Me.UcDERTechnology.NeedsErrorCheck = True
        Me.UcDERTechnology.NeedsSaveCheck = True
        Me.UcDERTechnology.NeedsTaskCheck = True
        Me.UcDERTechnology.Size = New System.Drawing.Size(960, 352)
        Me.UcDERTechnology.TabIndex = 0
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
        Me.C1SplitContainer1.Panels.Add(Me.cspDERGrid)
        Me.C1SplitContainer1.Panels.Add(Me.cspDERInfo)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(957, 701)
        Me.C1SplitContainer1.TabIndex = 4
        '
        'cspDERGrid
        '
        Me.cspDERGrid.Controls.Add(Me.gridDERs)
        Me.cspDERGrid.Height = 304
        Me.cspDERGrid.Location = New System.Drawing.Point(0, 21)
        Me.cspDERGrid.Name = "cspDERGrid"
        Me.cspDERGrid.Padding = New System.Windows.Forms.Padding(0, 0, 0, 20)
        Me.cspDERGrid.Size = New System.Drawing.Size(957, 283)
        Me.cspDERGrid.SizeRatio = 43.56R
        Me.cspDERGrid.TabIndex = 0
        Me.cspDERGrid.Text = "DER Technologies"
        '
        'cspDERInfo
        '
        Me.cspDERInfo.AutoScroll = True
        Me.cspDERInfo.Controls.Add(Me.UcDERTechnology)
        Me.cspDERInfo.Height = 393
        Me.cspDERInfo.Location = New System.Drawing.Point(0, 329)
        Me.cspDERInfo.Name = "cspDERInfo"
        Me.cspDERInfo.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.cspDERInfo.Size = New System.Drawing.Size(957, 372)
        Me.cspDERInfo.TabIndex = 1
        Me.cspDERInfo.Text = "DER Information"
        '
        'frmDERTechnologies
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDERTechnologies"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        CType(Me.DERBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDERs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspDERGrid.ResumeLayout(False)
        Me.cspDERInfo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents DERBindingSource As BindingSource
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspDERGrid As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspDERInfo As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridDERs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents UcDERTechnology As MDT.GUI.ucDERTechnology
End Class
