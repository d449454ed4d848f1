<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucHydroResourceSelector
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucHydroResourceSelector))
		Me.gridHydroResources = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.HydroResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		CType(Me.gridHydroResources, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'gridHydroResources
		'
		Me.gridHydroResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridHydroResources.AllowEditing = False
		Me.gridHydroResources.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.gridHydroResources.AutoGenerateColumns = False
		Me.gridHydroResources.ColumnInfo = resources.GetString("gridHydroResources.ColumnInfo")
		Me.gridHydroResources.DataSource = Me.HydroResourceBindingSource
		Me.gridHydroResources.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridHydroResources.ExtendLastCol = True
		Me.gridHydroResources.Location = New System.Drawing.Point(0, 0)
		Me.gridHydroResources.Name = "gridHydroResources"
		Me.gridHydroResources.Rows.Count = 1
		Me.gridHydroResources.Rows.DefaultSize = 19
		Me.gridHydroResources.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
		Me.gridHydroResources.Size = New System.Drawing.Size(593, 317)
		Me.gridHydroResources.TabIndex = 0
		'
		'HydroResourceBindingSource
		'
		Me.HydroResourceBindingSource.DataSource = GetType(SiteDataResource)
		'
		'ucHydroResourceSelector
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(593, 317)
		Me.Controls.Add(Me.gridHydroResources)
		Me.Name = "ucHydroResourceSelector"
		CType(Me.gridHydroResources, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.HydroResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Protected Friend WithEvents gridHydroResources As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents HydroResourceBindingSource As System.Windows.Forms.BindingSource

#End Region ' Component Designer generated code

End Class
