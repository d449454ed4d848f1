<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucRealizationSelector
    Inherits C1.Win.C1Input.DropDownForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucRealizationSelector))
        Me.gridRealizations = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridRealizations
        '
        Me.gridRealizations.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRealizations.AllowEditing = False
        Me.gridRealizations.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridRealizations.AutoGenerateColumns = False
        Me.gridRealizations.ColumnInfo = resources.GetString("gridRealizations.ColumnInfo")
        Me.gridRealizations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRealizations.ExtendLastCol = True
        Me.gridRealizations.Location = New System.Drawing.Point(0, 0)
        Me.gridRealizations.Name = "gridRealizations"
        Me.gridRealizations.Rows.Count = 1
        Me.gridRealizations.Rows.DefaultSize = 19
        Me.gridRealizations.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridRealizations.Size = New System.Drawing.Size(480, 260)
        Me.gridRealizations.TabIndex = 0
        '
        'ucRealizationSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 260)
        Me.Controls.Add(Me.gridRealizations)
        Me.Name = "ucRealizationSelector"
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridRealizations As C1.Win.C1FlexGrid.C1FlexGrid
End Class
