<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucTierLoads
    Inherits MDTUserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.gridConfig = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.lblConfigs = New System.Windows.Forms.Label()
        Me.gridData = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panDataControls = New System.Windows.Forms.Panel()
        Me.btnSaveProfile = New System.Windows.Forms.Button()
        Me.btnImportCSV = New System.Windows.Forms.Button()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.gridConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panDataControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.Location = New System.Drawing.Point(0, 0)
        Me.splMain.Name = "splMain"
        Me.splMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splMain.Panel1.Controls.Add(Me.gridConfig)
        Me.splMain.Panel1.Controls.Add(Me.lblConfigs)
        Me.splMain.Panel2.Controls.Add(Me.gridData)
        Me.splMain.Panel2.Controls.Add(Me.panDataControls)
        Me.splMain.Size = New System.Drawing.Size(791, 481)
        Me.splMain.SplitterDistance = 160
        Me.splMain.TabIndex = 0
        '
        'lblConfigs
        '
        Me.lblConfigs.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblConfigs.Location = New System.Drawing.Point(0, 0)
        Me.lblConfigs.Name = "lblConfigs"
        Me.lblConfigs.Size = New System.Drawing.Size(791, 18)
        Me.lblConfigs.TabIndex = 0
        Me.lblConfigs.Text = "Load Configurations"
        '
        'gridConfig
        '
        Me.gridConfig.AllowAddNew = True
        Me.gridConfig.AllowDelete = True
        Me.gridConfig.AutoGenerateColumns = False
        Me.gridConfig.ColumnInfo = "6,1,0,0,0,95,Columns:0{Width:22;}" & Global.Microsoft.VisualBasic.ChrW(9) &
            "1{Name:""StringID"";Caption:""Name"";Width:160;}" & Global.Microsoft.VisualBasic.ChrW(9) &
            "2{Name:""TierTypeCol"";Caption:""Load Tier"";Width:120;DataType:System.String;}" & Global.Microsoft.VisualBasic.ChrW(9) &
            "3{Name:""StoredConfigCol"";Caption:""Stored Profile"";Width:140;DataType:System.String;}" & Global.Microsoft.VisualBasic.ChrW(9) &
            "4{Name:""AvgLoadCol"";Caption:""Average"";Width:80;AllowEditing:False;DataType:System.Double;Format:""N2"";}" & Global.Microsoft.VisualBasic.ChrW(9) &
            "5{Name:""Notes"";Caption:""Notes"";Width:200;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridConfig.Location = New System.Drawing.Point(0, 18)
        Me.gridConfig.Name = "gridConfig"
        Me.gridConfig.Rows.DefaultSize = 19
        Me.gridConfig.Size = New System.Drawing.Size(791, 142)
        Me.gridConfig.TabIndex = 1
        '
        'panDataControls
        '
        Me.panDataControls.Controls.Add(Me.btnSaveProfile)
        Me.panDataControls.Controls.Add(Me.btnImportCSV)
        Me.panDataControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.panDataControls.Location = New System.Drawing.Point(0, 0)
        Me.panDataControls.Name = "panDataControls"
        Me.panDataControls.Size = New System.Drawing.Size(791, 36)
        Me.panDataControls.TabIndex = 0
        '
        'btnImportCSV
        '
        Me.btnImportCSV.Location = New System.Drawing.Point(5, 6)
        Me.btnImportCSV.Name = "btnImportCSV"
        Me.btnImportCSV.Size = New System.Drawing.Size(110, 23)
        Me.btnImportCSV.TabIndex = 0
        Me.btnImportCSV.Text = "Import CSV File..."
        Me.btnImportCSV.UseVisualStyleBackColor = True
        '
        'btnSaveProfile
        '
        Me.btnSaveProfile.Enabled = False
        Me.btnSaveProfile.Location = New System.Drawing.Point(121, 6)
        Me.btnSaveProfile.Name = "btnSaveProfile"
        Me.btnSaveProfile.Size = New System.Drawing.Size(117, 23)
        Me.btnSaveProfile.TabIndex = 1
        Me.btnSaveProfile.Text = "Save Data Profile"
        Me.btnSaveProfile.UseVisualStyleBackColor = True
        '
        'gridData
        '
        Me.gridData.AllowAddNew = False
        Me.gridData.AllowDelete = False
        Me.gridData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridData.AutoClipboard = True
        Me.gridData.AutoGenerateColumns = False
        Me.gridData.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""TimePeriod"";Caption:""Time Period"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridData.Location = New System.Drawing.Point(0, 36)
        Me.gridData.Name = "gridData"
        Me.gridData.Rows.DefaultSize = 19
        Me.gridData.Size = New System.Drawing.Size(791, 281)
        Me.gridData.TabIndex = 1
        '
        'ucTierLoads
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splMain)
        Me.Name = "ucTierLoads"
        Me.Size = New System.Drawing.Size(791, 481)
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel2.ResumeLayout(False)
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        CType(Me.gridConfig, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panDataControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents lblConfigs As System.Windows.Forms.Label
    Protected Friend WithEvents gridConfig As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridData As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents panDataControls As System.Windows.Forms.Panel
    Protected Friend WithEvents btnSaveProfile As System.Windows.Forms.Button
    Protected Friend WithEvents btnImportCSV As System.Windows.Forms.Button
End Class
