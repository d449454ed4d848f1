<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditFragilityCurves
    Inherits C1.Win.C1Input.DropDownForm

    'DropDownForm overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditFragilityCurves))
        Me.gridFragCurves = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FragilityCurveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.cddcHazardSel = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FragilityCurveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcHazardSel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridFragCurves
        '
        Me.gridFragCurves.AllowAddNew = True
        Me.gridFragCurves.AllowDelete = True
        Me.gridFragCurves.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFragCurves.AllowFiltering = True
        Me.gridFragCurves.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridFragCurves.AutoClipboard = True
        Me.gridFragCurves.AutoGenerateColumns = False
        Me.gridFragCurves.ColumnInfo = resources.GetString("gridFragCurves.ColumnInfo")
        Me.gridFragCurves.DataSource = Me.FragilityCurveBindingSource
        Me.gridFragCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFragCurves.ExtendLastCol = True
        Me.gridFragCurves.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFragCurves.Location = New System.Drawing.Point(0, 0)
        Me.gridFragCurves.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.gridFragCurves.Name = "gridFragCurves"
        Me.gridFragCurves.NewRowWatermark = "double-click or type to add new"
        Me.gridFragCurves.Rows.Count = 1
        Me.gridFragCurves.Size = New System.Drawing.Size(599, 239)
        Me.gridFragCurves.TabIndex = 0
        '
        'FragilityCurveBindingSource
        '
        Me.FragilityCurveBindingSource.DataSource = GetType(FragilityCurve)
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDistEdit.Location = New System.Drawing.Point(286, 26)
        Me.cddcDistEdit.Name = "cddcDistEdit"
        Me.cddcDistEdit.Size = New System.Drawing.Size(136, 18)
        Me.cddcDistEdit.TabIndex = 6
        Me.cddcDistEdit.Tag = Nothing
        Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 500000
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'cddcHazardSel
        '
        Me.cddcHazardSel.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHazardSel.Location = New System.Drawing.Point(185, 26)
        Me.cddcHazardSel.Name = "cddcHazardSel"
        Me.cddcHazardSel.Size = New System.Drawing.Size(86, 18)
        Me.cddcHazardSel.TabIndex = 6
        Me.cddcHazardSel.Tag = Nothing
        Me.cddcHazardSel.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'ucEditFragilityCurves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(599, 239)
        Me.Controls.Add(Me.cddcHazardSel)
        Me.Controls.Add(Me.cddcDistEdit)
        Me.Controls.Add(Me.gridFragCurves)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucEditFragilityCurves"
        CType(Me.gridFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FragilityCurveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcHazardSel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridFragCurves As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents FragilityCurveBindingSource As BindingSource
    Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents cddcHazardSel As C1.Win.C1Input.C1DropDownControl
End Class
