<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChooseStoredResourceData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChooseStoredResourceData))
        Me.gridFiles = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.StoredTierLoadConfigurationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panBtns = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSelect = New System.Windows.Forms.Button()
        CType(Me.gridFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoredTierLoadConfigurationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridFiles
        '
        Me.gridFiles.AutoGenerateColumns = False
        Me.gridFiles.ColumnInfo = resources.GetString("gridFiles.ColumnInfo")
        Me.gridFiles.DataSource = Me.StoredTierLoadConfigurationBindingSource
        Me.gridFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFiles.ExtendLastCol = True
        Me.gridFiles.Location = New System.Drawing.Point(0, 0)
        Me.gridFiles.Name = "gridFiles"
        Me.gridFiles.Rows.Count = 1
        Me.gridFiles.Rows.DefaultSize = 19
        Me.gridFiles.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridFiles.Size = New System.Drawing.Size(361, 236)
        Me.gridFiles.TabIndex = 0
        '
        'StoredTierLoadConfigurationBindingSource
        '
        Me.StoredTierLoadConfigurationBindingSource.DataSource = GetType(Global.MDT.StoredTierLoadConfiguration)
        '
        'panBtns
        '
        Me.panBtns.Controls.Add(Me.btnCancel)
        Me.panBtns.Controls.Add(Me.btnSelect)
        Me.panBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panBtns.Location = New System.Drawing.Point(0, 236)
        Me.panBtns.Name = "panBtns"
        Me.panBtns.Size = New System.Drawing.Size(361, 30)
        Me.panBtns.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(183, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(102, 4)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(75, 23)
        Me.btnSelect.TabIndex = 0
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'ucChooseStoredResourceData
        '
        Me.AcceptButton = Me.btnSelect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(361, 266)
        Me.Controls.Add(Me.gridFiles)
        Me.Controls.Add(Me.panBtns)
        Me.Name = "ucChooseStoredResourceData"
        CType(Me.gridFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoredTierLoadConfigurationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panBtns.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridFiles As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents panBtns As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnSelect As Button
    Friend WithEvents StoredTierLoadConfigurationBindingSource As BindingSource
End Class
