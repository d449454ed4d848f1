<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLineSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLineSelector))
        Me.gridLines = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LineBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridLines
        '
        Me.gridLines.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridLines.AllowEditing = False
        Me.gridLines.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridLines.AutoGenerateColumns = False
        Me.gridLines.ColumnInfo = resources.GetString("gridLines.ColumnInfo")
        Me.gridLines.DataSource = Me.LineBindingSource
        Me.gridLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLines.ExtendLastCol = True
        Me.gridLines.Location = New System.Drawing.Point(0, 0)
        Me.gridLines.Name = "gridLines"
        Me.gridLines.Rows.Count = 1
        Me.gridLines.Rows.DefaultSize = 19
        Me.gridLines.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridLines.Size = New System.Drawing.Size(610, 314)
        Me.gridLines.TabIndex = 0
        '
        'LineBindingSource
        '
        Me.LineBindingSource.DataSource = GetType(MDT.Line)
        '
        'ucLineSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(610, 314)
        Me.Controls.Add(Me.gridLines)
        Me.Name = "ucLineSelector"
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridLines As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LineBindingSource As BindingSource
End Class
