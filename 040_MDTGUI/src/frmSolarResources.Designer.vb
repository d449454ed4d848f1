<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolarResources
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSolarResources))
        Me.SolarResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridSolarResources = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ucSolarResource = New MDT.GUI.ucSolarDataContainer()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspResources = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.SolarResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSolarResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspResources.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.SuspendLayout()
        '
        'SolarResourceBindingSource
        '
        Me.SolarResourceBindingSource.DataSource = GetType(MDT.SiteDataResource)
        '
        'gridSolarResources
        '
        Me.gridSolarResources.AllowAddNew = True
        Me.gridSolarResources.AllowDelete = True
        Me.gridSolarResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSolarResources.AllowFiltering = True
        Me.gridSolarResources.AutoClipboard = True
        Me.gridSolarResources.AutoGenerateColumns = False
        Me.gridSolarResources.ColumnInfo = resources.GetString("gridSolarResources.ColumnInfo")
        Me.gridSolarResources.DataSource = Me.SolarResourceBindingSource
        Me.gridSolarResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSolarResources.ExtendLastCol = True
        Me.gridSolarResources.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSolarResources.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSolarResources.Location = New System.Drawing.Point(0, 0)
        Me.gridSolarResources.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridSolarResources.Name = "gridSolarResources"
        Me.gridSolarResources.NewRowWatermark = "double-click or type to add new"
        Me.gridSolarResources.Rows.Count = 1
        Me.gridSolarResources.Rows.DefaultSize = 19
        Me.gridSolarResources.Size = New System.Drawing.Size(1436, 173)
        Me.gridSolarResources.StyleInfo = resources.GetString("gridSolarResources.StyleInfo")
        Me.gridSolarResources.TabIndex = 5
        Me.gridSolarResources.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ucSolarResource
        '
        Me.ucSolarResource.DataFolder = ""
        Me.ucSolarResource.DataUnitsLabel = ""
        Me.ucSolarResource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSolarResource.LoadContainer = Nothing
        Me.ucSolarResource.Location = New System.Drawing.Point(0, 0)
        Me.ucSolarResource.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucSolarResource.Name = "ucSolarResource"
        Me.ucSolarResource.NeedsErrorCheck = True
        Me.ucSolarResource.Size = New System.Drawing.Size(1436, 880)
        Me.ucSolarResource.TabIndex = 0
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
        Me.cspResources.Controls.Add(Me.gridSolarResources)
        Me.cspResources.Height = 214
        Me.cspResources.KeepRelativeSize = False
        Me.cspResources.Location = New System.Drawing.Point(0, 31)
        Me.cspResources.MinHeight = 61
        Me.cspResources.MinWidth = 61
        Me.cspResources.Name = "cspResources"
        Me.cspResources.Size = New System.Drawing.Size(1436, 173)
        Me.cspResources.SizeRatio = 19.561R
        Me.cspResources.TabIndex = 0
        Me.cspResources.Text = "Solar Resources"
        Me.cspResources.Width = 1436
        '
        'cspData
        '
        Me.cspData.Collapsible = True
        Me.cspData.Controls.Add(Me.ucSolarResource)
        Me.cspData.Height = 880
        Me.cspData.Location = New System.Drawing.Point(0, 220)
        Me.cspData.MinHeight = 61
        Me.cspData.MinWidth = 61
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(1436, 880)
        Me.cspData.TabIndex = 1
        Me.cspData.Width = 1436
        '
        'frmSolarResources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cscMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(21, 28, 21, 28)
        Me.Name = "frmSolarResources"
        Me.Text = "Edit Solar Resource Data"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.SolarResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSolarResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspResources.ResumeLayout(False)
        Me.cspData.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents SolarResourceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridSolarResources As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ucSolarResource As MDT.GUI.ucSolarDataContainer
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspResources As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
