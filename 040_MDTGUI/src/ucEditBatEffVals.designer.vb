<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditBatEffVals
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditBatEffVals))
        Me.gridEffVals = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridEffVals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridEffVals
        '
        Me.gridEffVals.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridEffVals.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridEffVals.AutoClipboard = True
        Me.gridEffVals.AutoGenerateColumns = False
        Me.gridEffVals.ColumnInfo = resources.GetString("gridEffVals.ColumnInfo")
        Me.gridEffVals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEffVals.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridEffVals.Location = New System.Drawing.Point(0, 0)
        Me.gridEffVals.Name = "gridEffVals"
        Me.gridEffVals.Rows.Count = 3
        Me.gridEffVals.Rows.DefaultSize = 19
        Me.gridEffVals.Size = New System.Drawing.Size(658, 85)
        Me.gridEffVals.TabIndex = 0
        '
        'ucEditBatEffVals
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(658, 85)
        Me.Controls.Add(Me.gridEffVals)
        Me.Name = "ucEditBatEffVals"
        CType(Me.gridEffVals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridEffVals As C1.Win.C1FlexGrid.C1FlexGrid
End Class
