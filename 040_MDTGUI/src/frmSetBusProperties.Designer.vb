<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetBusProperties
    Inherits MDT.GUI.MDTForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetBusProperties))
        Me.gridBusses = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 141)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 141)
        Me.tspBottom.Size = New System.Drawing.Size(1048, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1048, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 141)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1048, 49)
        '
        'gridBusses
        '
        Me.gridBusses.AllowAddNew = True
        Me.gridBusses.AllowDelete = True
        Me.gridBusses.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridBusses.AllowFiltering = True
        Me.gridBusses.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        Me.gridBusses.AutoClipboard = True
        Me.gridBusses.AutoGenerateColumns = False
        Me.gridBusses.ColumnInfo = resources.GetString("gridBusses.ColumnInfo")
        Me.gridBusses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBusses.ExtendLastCol = True
        Me.gridBusses.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridBusses.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBusses.Location = New System.Drawing.Point(0, 49)
        Me.gridBusses.Name = "gridBusses"
        Me.gridBusses.NewRowWatermark = "double-click or type to add new"
        Me.gridBusses.Rows.Count = 2
        Me.gridBusses.Rows.DefaultSize = 19
        Me.gridBusses.Rows.Fixed = 2
        Me.gridBusses.Size = New System.Drawing.Size(1048, 92)
        Me.gridBusses.StyleInfo = resources.GetString("gridBusses.StyleInfo")
        Me.gridBusses.TabIndex = 4
        '
        'frmSetBusProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1048, 163)
        Me.Controls.Add(Me.gridBusses)
        Me.Name = "frmSetBusProperties"
        Me.Text = "Set Bus Properties"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridBusses, 0)
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridBusses As C1.Win.C1FlexGrid.C1FlexGrid
End Class
