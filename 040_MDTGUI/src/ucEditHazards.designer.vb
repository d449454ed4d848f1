<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditHazards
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditHazards))
        Me.gridHazards = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.HazardBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.gridHazards, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HazardBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridHazards
        '
        Me.gridHazards.AllowAddNew = True
        Me.gridHazards.AllowDelete = True
        Me.gridHazards.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridHazards.AutoClipboard = True
        Me.gridHazards.AutoGenerateColumns = False
        Me.gridHazards.ColumnInfo = resources.GetString("gridHazards.ColumnInfo")
        Me.gridHazards.DataSource = Me.HazardBindingSource
        Me.gridHazards.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHazards.ExtendLastCol = True
        Me.gridHazards.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridHazards.Location = New System.Drawing.Point(0, 0)
        Me.gridHazards.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridHazards.Name = "gridHazards"
        Me.gridHazards.NewRowWatermark = "double-click or type to add new"
        Me.gridHazards.Rows.Count = 1
        Me.gridHazards.Size = New System.Drawing.Size(1094, 505)
        Me.gridHazards.TabIndex = 0
        '
        'HazardBindingSource
        '
        Me.HazardBindingSource.DataSource = GetType(Hazard)
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDistEdit.Location = New System.Drawing.Point(350, 38)
        Me.cddcDistEdit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcDistEdit.Name = "cddcDistEdit"
        Me.cddcDistEdit.Size = New System.Drawing.Size(334, 24)
        Me.cddcDistEdit.TabIndex = 7
        Me.cddcDistEdit.Tag = Nothing
        Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 500000
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucEditHazards
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1094, 505)
        Me.Controls.Add(Me.cddcDistEdit)
        Me.Controls.Add(Me.gridHazards)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucEditHazards"
        CType(Me.gridHazards, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HazardBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridHazards As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents HazardBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
    Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip

End Class
