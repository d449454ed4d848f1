<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWindResources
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWindResources))
        Me.WindResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridWindResources = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ucWindResource = New MDT.GUI.ucSingleLoadContainer()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspResources = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspData = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.WindResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridWindResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspResources.SuspendLayout()
        Me.cspData.SuspendLayout()
        Me.SuspendLayout()
        '
        'WindResourceBindingSource
        '
        Me.WindResourceBindingSource.DataSource = GetType(MDT.SiteDataResource)
        '
        'gridWindResources
        '
        Me.gridWindResources.AllowAddNew = True
        Me.gridWindResources.AllowDelete = True
        Me.gridWindResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridWindResources.AllowFiltering = True
        Me.gridWindResources.AutoClipboard = True
        Me.gridWindResources.AutoGenerateColumns = False
        Me.gridWindResources.ColumnInfo = resources.GetString("gridWindResources.ColumnInfo")
        Me.gridWindResources.DataSource = Me.WindResourceBindingSource
        Me.gridWindResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWindResources.ExtendLastCol = True
        Me.gridWindResources.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridWindResources.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridWindResources.Location = New System.Drawing.Point(0, 0)
        Me.gridWindResources.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridWindResources.Name = "gridWindResources"
        Me.gridWindResources.NewRowWatermark = "double-click or type to add new"
        Me.gridWindResources.Rows.Count = 1
        Me.gridWindResources.Rows.DefaultSize = 19
        Me.gridWindResources.Size = New System.Drawing.Size(1436, 162)
        Me.gridWindResources.StyleInfo = resources.GetString("gridWindResources.StyleInfo")
        Me.gridWindResources.TabIndex = 5
        Me.gridWindResources.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ucWindResource
        '
        Me.ucWindResource.DataFolder = ""
        Me.ucWindResource.DataUnitsLabel = ""
        Me.ucWindResource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucWindResource.LoadContainer = Nothing
        Me.ucWindResource.Location = New System.Drawing.Point(0, 0)
        Me.ucWindResource.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucWindResource.Name = "ucWindResource"
        Me.ucWindResource.NeedsErrorCheck = True
        Me.ucWindResource.Size = New System.Drawing.Size(1436, 891)
        Me.ucWindResource.TabIndex = 0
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
        Me.cspResources.Controls.Add(Me.gridWindResources)
        Me.cspResources.Height = 203
        Me.cspResources.KeepRelativeSize = False
        Me.cspResources.Location = New System.Drawing.Point(0, 31)
        Me.cspResources.MinHeight = 61
        Me.cspResources.MinWidth = 61
        Me.cspResources.Name = "cspResources"
        Me.cspResources.Size = New System.Drawing.Size(1436, 162)
        Me.cspResources.SizeRatio = 18.556R
        Me.cspResources.TabIndex = 0
        Me.cspResources.Text = "Wind Resources"
        Me.cspResources.Width = 1436
        '
        'cspData
        '
        Me.cspData.Controls.Add(Me.ucWindResource)
        Me.cspData.Height = 891
        Me.cspData.Location = New System.Drawing.Point(0, 209)
        Me.cspData.MinHeight = 61
        Me.cspData.MinWidth = 61
        Me.cspData.Name = "cspData"
        Me.cspData.Size = New System.Drawing.Size(1436, 891)
        Me.cspData.TabIndex = 1
        Me.cspData.Width = 1436
        '
        'frmWindResources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cscMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(21, 28, 21, 28)
        Me.Name = "frmWindResources"
        Me.Text = "Edit Wind Resource Data"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.WindResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridWindResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspResources.ResumeLayout(False)
        Me.cspData.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents WindResourceBindingSource As BindingSource
    Protected Friend WithEvents gridWindResources As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ucWindResource As ucSingleLoadContainer
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspResources As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspData As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
