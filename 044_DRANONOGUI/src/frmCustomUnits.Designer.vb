<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomUnits
    Inherits TMOForm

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
        Me.gridCustomUnits = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbCustomUnits = New System.Windows.Forms.GroupBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridCustomUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCustomUnits.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Size = New System.Drawing.Size(883, 29)
        '
        'tspBottom
        '
        Me.tspBottom.Size = New System.Drawing.Size(883, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(883, 0)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(883, 49)
        '
        'gridCustomUnits
        '
        Me.gridCustomUnits.AllowDelete = True
        Me.gridCustomUnits.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCustomUnits.AllowEditing = False
        Me.gridCustomUnits.AllowFiltering = True
        Me.gridCustomUnits.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridCustomUnits.AutoClipboard = True
        Me.gridCustomUnits.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.gridCustomUnits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCustomUnits.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCustomUnits.Location = New System.Drawing.Point(3, 16)
        Me.gridCustomUnits.Name = "gridCustomUnits"
        Me.gridCustomUnits.Rows.DefaultSize = 17
        Me.gridCustomUnits.ShowCellLabels = True
        Me.gridCustomUnits.Size = New System.Drawing.Size(877, 281)
        Me.gridCustomUnits.TabIndex = 11
        '
        'gbCustomUnits
        '
        Me.gbCustomUnits.Controls.Add(Me.gridCustomUnits)
        Me.gbCustomUnits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbCustomUnits.Location = New System.Drawing.Point(0, 49)
        Me.gbCustomUnits.Name = "gbCustomUnits"
        Me.gbCustomUnits.Size = New System.Drawing.Size(883, 300)
        Me.gbCustomUnits.TabIndex = 12
        Me.gbCustomUnits.TabStop = False
        Me.gbCustomUnits.Text = "Custom Units"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(796, 372)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 13
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(715, 372)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 13
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'frmCustomUnits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(883, 400)
        Me.Controls.Add(Me.gbCustomUnits)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmCustomUnits"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.btnAdd, 0)
        Me.Controls.SetChildIndex(Me.btnDelete, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.gbCustomUnits, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridCustomUnits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCustomUnits.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridCustomUnits As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbCustomUnits As System.Windows.Forms.GroupBox
    Protected Friend WithEvents btnDelete As System.Windows.Forms.Button
    Protected Friend WithEvents btnAdd As System.Windows.Forms.Button
End Class
