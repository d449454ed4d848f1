<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucResponseValueSelector
    Inherits C1.Win.C1Input.DropDownForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucResponseValueSelector))
        Me.gridRespVals = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.c1ToolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.gridRespVals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridRespVals
        '
        Me.gridRespVals.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRespVals.AutoGenerateColumns = False
        Me.gridRespVals.ColumnInfo = resources.GetString("gridRespVals.ColumnInfo")
        Me.gridRespVals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRespVals.ExtendLastCol = True
        Me.gridRespVals.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridRespVals.Location = New System.Drawing.Point(0, 0)
        Me.gridRespVals.Name = "gridRespVals"
        Me.gridRespVals.Rows.Count = 1
        Me.gridRespVals.Rows.DefaultSize = 19
        Me.gridRespVals.ShowCellLabels = True
        Me.gridRespVals.Size = New System.Drawing.Size(550, 250)
        Me.gridRespVals.TabIndex = 1
        Me.gridRespVals.Tree.Column = 2
        '
        'c1ToolTip
        '
        Me.c1ToolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'ucResponseValueSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(550, 250)
        Me.Controls.Add(Me.gridRespVals)
        Me.Name = "ucResponseValueSelector"
        CType(Me.gridRespVals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridRespVals As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents c1ToolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
