<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucWindResourceSelector
	Inherits C1.Win.C1Input.DropDownForm

#Region "Component Designer generated code"

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucWindResourceSelector))
		Me.gridWindResources = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.WindResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		CType(Me.gridWindResources, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.WindResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'gridWindResources
		'
		Me.gridWindResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridWindResources.AllowEditing = False
		Me.gridWindResources.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.gridWindResources.AutoGenerateColumns = False
		Me.gridWindResources.ColumnInfo = resources.GetString("gridWindResources.ColumnInfo")
		Me.gridWindResources.DataSource = Me.WindResourceBindingSource
		Me.gridWindResources.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridWindResources.ExtendLastCol = True
		Me.gridWindResources.Location = New System.Drawing.Point(0, 0)
		Me.gridWindResources.Name = "gridWindResources"
		Me.gridWindResources.Rows.Count = 1
		Me.gridWindResources.Rows.DefaultSize = 19
		Me.gridWindResources.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
		Me.gridWindResources.Size = New System.Drawing.Size(593, 317)
		Me.gridWindResources.TabIndex = 0
		'
		'WindResourceBindingSource
		'
		Me.WindResourceBindingSource.DataSource = GetType(SiteDataResource)
		'
		'ucWindResourceSelector
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(593, 317)
		Me.Controls.Add(Me.gridWindResources)
		Me.Name = "ucWindResourceSelector"
		CType(Me.gridWindResources, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.WindResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Protected Friend WithEvents gridWindResources As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents WindResourceBindingSource As System.Windows.Forms.BindingSource

#End Region ' Component Designer generated code

End Class
