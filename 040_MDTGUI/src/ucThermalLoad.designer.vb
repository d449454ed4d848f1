<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucThermalLoad
    Inherits MDT.GUI.MDTUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.panDataControls = New System.Windows.Forms.Panel()
        Me.btnSaveProfile = New System.Windows.Forms.Button()
        Me.cddcGenData = New C1.Win.C1Input.C1DropDownControl()
        Me.btnImportCSV = New System.Windows.Forms.Button()
        Me.gridData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panDataControls.SuspendLayout()
        CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panDataControls
        '
        Me.panDataControls.Controls.Add(Me.btnSaveProfile)
        Me.panDataControls.Controls.Add(Me.cddcGenData)
        Me.panDataControls.Controls.Add(Me.btnImportCSV)
        Me.panDataControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.panDataControls.Location = New System.Drawing.Point(0, 0)
        Me.panDataControls.Name = "panDataControls"
        Me.panDataControls.Size = New System.Drawing.Size(791, 36)
        Me.panDataControls.TabIndex = 1
        '
        'btnSaveProfile
        '
        Me.btnSaveProfile.Enabled = False
        Me.btnSaveProfile.Location = New System.Drawing.Point(236, 6)
        Me.btnSaveProfile.Name = "btnSaveProfile"
        Me.btnSaveProfile.Size = New System.Drawing.Size(117, 23)
        Me.btnSaveProfile.TabIndex = 6
        Me.btnSaveProfile.Text = "Save Data Profile"
        Me.btnSaveProfile.UseVisualStyleBackColor = True
        '
        'cddcGenData
        '
        Me.cddcGenData.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcGenData.Location = New System.Drawing.Point(107, 8)
        Me.cddcGenData.Name = "cddcGenData"
        Me.cddcGenData.Size = New System.Drawing.Size(113, 18)
        Me.cddcGenData.TabIndex = 5
        Me.cddcGenData.Tag = Nothing
        Me.cddcGenData.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'btnImportCSV
        '
        Me.btnImportCSV.Location = New System.Drawing.Point(5, 6)
        Me.btnImportCSV.Name = "btnImportCSV"
        Me.btnImportCSV.Size = New System.Drawing.Size(96, 23)
        Me.btnImportCSV.TabIndex = 4
        Me.btnImportCSV.Text = "Import CSV File..."
        Me.btnImportCSV.UseVisualStyleBackColor = True
        '
        'gridData
        '
        Me.gridData.AutoClipboard = True
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.ColumnInfo = "2,1,1,0,0,95,Columns:0{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""TimePeriod"";Capt" &
    "ion:""Time Period"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridData.Location = New System.Drawing.Point(0, 36)
        Me.gridData.Name = "gridData"
        Me.gridData.Rows.DefaultSize = 19
        Me.gridData.Size = New System.Drawing.Size(791, 445)
        Me.gridData.TabIndex = 2
        '
        'ucThermalLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridData)
        Me.Controls.Add(Me.panDataControls)
        Me.Name = "ucThermalLoad"
        Me.Size = New System.Drawing.Size(791, 481)
        Me.panDataControls.ResumeLayout(False)
        CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents panDataControls As Panel
    Protected Friend WithEvents btnSaveProfile As Button
    Protected Friend WithEvents cddcGenData As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents btnImportCSV As Button
    Protected Friend WithEvents gridData As C1.Win.C1FlexGrid.C1FlexGrid
End Class
