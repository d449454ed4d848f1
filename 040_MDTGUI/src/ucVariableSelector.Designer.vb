<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucVariableSelector
    Inherits C1.Win.C1Input.DropDownForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucVariableSelector))
        Me.gridVarEnts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.EntityBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridVarEnts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EntityBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridVarEnts
        '
        Me.gridVarEnts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridVarEnts.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridVarEnts.AutoClipboard = True
        Me.gridVarEnts.AutoGenerateColumns = False
        Me.gridVarEnts.ColumnInfo = resources.GetString("gridVarEnts.ColumnInfo")
        Me.gridVarEnts.DataSource = Me.EntityBindingSource
        Me.gridVarEnts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridVarEnts.ExtendLastCol = True
        Me.gridVarEnts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridVarEnts.Location = New System.Drawing.Point(0, 0)
        Me.gridVarEnts.Name = "gridVarEnts"
        Me.gridVarEnts.Rows.Count = 1
        Me.gridVarEnts.Rows.DefaultSize = 19
        Me.gridVarEnts.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridVarEnts.Size = New System.Drawing.Size(485, 219)
        Me.gridVarEnts.TabIndex = 0
        '
        'EntityBindingSource
        '
        Me.EntityBindingSource.DataSource = GetType(Common.Entities.Entity)
        '
        'ucVariableSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 219)
        Me.Controls.Add(Me.gridVarEnts)
        Me.Name = "ucVariableSelector"
        CType(Me.gridVarEnts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EntityBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridVarEnts As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents EntityBindingSource As System.Windows.Forms.BindingSource
End Class
