Imports C1.Win.C1FlexGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFlowVsLossEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFlowVsLossEditor))
        Me.gridFlowVsLoss = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridFlowVsLoss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridFlowVsLoss
        '
        Me.gridFlowVsLoss.AllowAddNew = True
        Me.gridFlowVsLoss.AllowDelete = True
        Me.gridFlowVsLoss.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFlowVsLoss.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridFlowVsLoss.AutoClipboard = True
        Me.gridFlowVsLoss.AutoGenerateColumns = False
        Me.gridFlowVsLoss.ColumnInfo = resources.GetString("gridHeadVsLoss.ColumnInfo")
        Me.gridFlowVsLoss.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFlowVsLoss.ExtendLastCol = True
        Me.gridFlowVsLoss.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFlowVsLoss.Location = New System.Drawing.Point(0, 0)
        Me.gridFlowVsLoss.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.gridFlowVsLoss.Name = "gridHeadVsLoss"
        Me.gridFlowVsLoss.Rows.Count = 1
        Me.gridFlowVsLoss.Size = New System.Drawing.Size(339, 294)
        Me.gridFlowVsLoss.TabIndex = 0
        '
        'ucFlowVsLossEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(339, 294)
        Me.Controls.Add(Me.gridFlowVsLoss)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucFlowVsLossEditor"
        CType(Me.gridFlowVsLoss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridFlowVsLoss As C1.Win.C1FlexGrid.C1FlexGrid
End Class
