<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHydroResources
    Inherits MDT.GUI.MDTSiteForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHydroResources))
        Me.HydroResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ucHydroResource = New MDT.GUI.ucSingleLoadContainer()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspResources = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridHydroResources = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspResources.SuspendLayout()
        CType(Me.gridHydroResources, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspData.SuspendLayout()
        Me.SuspendLayout()
        '
        'HydroResourceBindingSource
        '
        Me.HydroResourceBindingSource.DataSource = GetType(MDT.SiteDataResource)
        '
        'ucHydroResource
        '
        Me.ucHydroResource.DataFolder = ""
        Me.ucHydroResource.DataUnitsLabel = ""
        Me.ucHydroResource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucHydroResource.LoadContainer = Nothing
        Me.ucHydroResource.Location = New System.Drawing.Point(0, 0)
        Me.ucHydroResource.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucHydroResource.Name = "ucHydroResource"
        Me.ucHydroResource.NeedsErrorCheck = True
        Me.ucHydroResource.Size = New System.Drawing.Size(1436, 887)
        Me.ucHydroResource.TabIndex = 0
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderHeight = 31
        Me.cscMain.Location = New System.Drawing.Point(0, 66)
        Me.cscMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspResources)
        Me.cscMain.Panels.Add(Me.cspData)
        Me.cscMain.Size = New System.Drawing.Size(1436, 1100)
        Me.cscMain.SplitterWidth = 6
        Me.cscMain.TabIndex = 5
        '
        'cspResources
        '
        Me.cspResources.Collapsible = True
        Me.cspResources.Controls.Add(Me.gridHydroResources)
        Me.cspResources.Height = 207
        Me.cspResources.KeepRelativeSize = False
        Me.cspResources.Location = New System.Drawing.Point(0, 31)
        Me.cspResources.MinHeight = 61
        Me.cspResources.MinWidth = 61
        Me.cspResources.Name = "cspResources"
        Me.cspResources.Size = New System.Drawing.Size(1436, 166)
        Me.cspResources.SizeRatio = 18.921R
        Me.cspResources.TabIndex = 0
        Me.cspResources.Text = "Hydro Resources"
        Me.cspResources.Width = 1436
        '
        'gridHydroResources
        '
        Me.gridHydroResources.AllowAddNew = True
        Me.gridHydroResources.AllowDelete = True
        Me.gridHydroResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridHydroResources.AllowFiltering = True
        Me.gridHydroResources.AutoClipboard = True
        Me.gridHydroResources.AutoGenerateColumns = False
        Me.gridHydroResources.ColumnInfo = resources.GetString("gridHydroResources.ColumnInfo")
        Me.gridHydroResources.DataSource = Me.HydroResourceBindingSource
        Me.gridHydroResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHydroResources.ExtendLastCol = True
        Me.gridHydroResources.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridHydroResources.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridHydroResources.Location = New System.Drawing.Point(0, 0)
        Me.gridHydroResources.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridHydroResources.Name = "gridHydroResources"
        Me.gridHydroResources.NewRowWatermark = "double-click or type to add new"
        Me.gridHydroResources.Rows.Count = 1
        Me.gridHydroResources.Rows.DefaultSize = 19
        Me.gridHydroResources.Size = New System.Drawing.Size(1436, 166)
        Me.gridHydroResources.StyleInfo = resources.GetString("gridHydroResources.StyleInfo")
        Me.gridHydroResources.TabIndex = 6
        Me.gridHydroResources.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cspData
        '
        Me.cspData.Controls.Add(Me.ucHydroResource)
        Me.cspData.Height = 887
        Me.cspData.Location = New System.Drawing.Point(0, 213)
        Me.cspData.MinHeight = 61
        Me.cspData.MinWidth = 61
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(1436, 887)
        Me.cspData.TabIndex = 1
        Me.cspData.Width = 1436
        '
        'frmHydroResources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cscMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(21, 28, 21, 28)
        Me.Name = "frmHydroResources"
        Me.Text = "Edit Hydro Resource Data"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspResources.ResumeLayout(False)
        CType(Me.gridHydroResources, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspData.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents HydroResourceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ucHydroResource As MDT.GUI.ucSingleLoadContainer
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspResources As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridHydroResources As C1.Win.C1FlexGrid.C1FlexGrid
End Class
