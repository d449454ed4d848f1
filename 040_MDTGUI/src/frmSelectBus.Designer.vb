<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectBus
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectBus))
        Me.gridBusses = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnCreateNew = New System.Windows.Forms.Button()
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridBusses
        '
        Me.gridBusses.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridBusses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridBusses.ColumnInfo = resources.GetString("gridBusses.ColumnInfo")
        Me.gridBusses.ExtendLastCol = True
        Me.gridBusses.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBusses.Location = New System.Drawing.Point(0, 0)
        Me.gridBusses.Name = "gridBusses"
        Me.gridBusses.Rows.DefaultSize = 19
        Me.gridBusses.Size = New System.Drawing.Size(746, 509)
        Me.gridBusses.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(208, 515)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(470, 515)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnCreateNew
        '
        Me.btnCreateNew.Location = New System.Drawing.Point(306, 515)
        Me.btnCreateNew.Name = "btnCreateNew"
        Me.btnCreateNew.Size = New System.Drawing.Size(141, 23)
        Me.btnCreateNew.TabIndex = 1
        Me.btnCreateNew.Text = "Create New and Close"
        Me.btnCreateNew.UseVisualStyleBackColor = True
        '
        'frmSelectBus
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(746, 546)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreateNew)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gridBusses)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSelectBus"
        Me.Text = "Select Busses"
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridBusses As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnOK As System.Windows.Forms.Button
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreateNew As System.Windows.Forms.Button
End Class
