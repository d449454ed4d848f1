<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLevelVsVolumeEditor
    Inherits C1.Win.C1Input.DropDownForm

    'DropDownForm overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLevelVsVolumeEditor))
        Me.gridVolVsLevel = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridVolVsLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridVolVsLevel
        '
        Me.gridVolVsLevel.AllowAddNew = True
        Me.gridVolVsLevel.AllowDelete = True
        Me.gridVolVsLevel.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridVolVsLevel.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridVolVsLevel.AutoClipboard = True
        Me.gridVolVsLevel.AutoGenerateColumns = False
        Me.gridVolVsLevel.ColumnInfo = resources.GetString("gridVolVsLevel.ColumnInfo")
        Me.gridVolVsLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridVolVsLevel.ExtendLastCol = True
        Me.gridVolVsLevel.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridVolVsLevel.Location = New System.Drawing.Point(0, 0)
        Me.gridVolVsLevel.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.gridVolVsLevel.Name = "gridVolVsLevel"
        Me.gridVolVsLevel.Rows.Count = 1
        Me.gridVolVsLevel.Size = New System.Drawing.Size(340, 291)
        Me.gridVolVsLevel.TabIndex = 1
        '
        'ucLevelVsVolumeEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 291)
        Me.Controls.Add(Me.gridVolVsLevel)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucLevelVsVolumeEditor"
        CType(Me.gridVolVsLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridVolVsLevel As C1.Win.C1FlexGrid.C1FlexGrid
End Class
