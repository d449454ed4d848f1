Imports MDT.GUI
Namespace Global.MELVARIA.GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFlowrateVsHeadEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFlowrateVsHeadEditor))
        Me.gridHeadVsFlow = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridHeadVsFlow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridHeadVsFlow
        '
        Me.gridHeadVsFlow.AllowAddNew = True
        Me.gridHeadVsFlow.AllowDelete = True
        Me.gridHeadVsFlow.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridHeadVsFlow.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridHeadVsFlow.AutoClipboard = True
        Me.gridHeadVsFlow.AutoGenerateColumns = False
        Me.gridHeadVsFlow.ColumnInfo = resources.GetString("gridHeadVsFlow.ColumnInfo")
        Me.gridHeadVsFlow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHeadVsFlow.ExtendLastCol = True
        Me.gridHeadVsFlow.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridHeadVsFlow.Location = New System.Drawing.Point(0, 0)
        Me.gridHeadVsFlow.Margin = New System.Windows.Forms.Padding(2)
        Me.gridHeadVsFlow.Name = "gridHeadVsFlow"
        Me.gridHeadVsFlow.Rows.Count = 1
        Me.gridHeadVsFlow.Size = New System.Drawing.Size(339, 294)
        Me.gridHeadVsFlow.TabIndex = 0
        '
        'ucFlowrateVsHeadEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(339, 294)
        Me.Controls.Add(Me.gridHeadVsFlow)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ucFlowrateVsHeadEditor"
        CType(Me.gridHeadVsFlow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridHeadVsFlow As C1.Win.C1FlexGrid.C1FlexGrid

End Class
End Namespace
