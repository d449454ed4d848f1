<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditThermalLoad
    Inherits MDTForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditThermalLoad))
        Me.cspThermLoads = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridThermLoad = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ucThermData = New ucSingleLoadContainer()
        Me.panDismissBtns = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        CType(Me.cspThermLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspThermLoads.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        CType(Me.gridThermLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitterPanel2.SuspendLayout()
        Me.panDismissBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'cspThermLoads
        '
        Me.cspThermLoads.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspThermLoads.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspThermLoads.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspThermLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspThermLoads.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspThermLoads.HeaderHeight = 0
        Me.cspThermLoads.Location = New System.Drawing.Point(0, 66)
        Me.cspThermLoads.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cspThermLoads.Name = "cspThermLoads"
        Me.cspThermLoads.Panels.Add(Me.C1SplitterPanel1)
        Me.cspThermLoads.Panels.Add(Me.C1SplitterPanel2)
        Me.cspThermLoads.Size = New System.Drawing.Size(1436, 1100)
        Me.cspThermLoads.SplitterWidth = 6
        Me.cspThermLoads.TabIndex = 6
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Collapsible = True
        Me.C1SplitterPanel1.Controls.Add(Me.gridThermLoad)
        Me.C1SplitterPanel1.Height = 181
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitterPanel1.MinHeight = 61
        Me.C1SplitterPanel1.MinWidth = 61
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(1436, 171)
        Me.C1SplitterPanel1.SizeRatio = 16.574R
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        Me.C1SplitterPanel1.Width = 1436
        '
        'gridThermLoad
        '
        Me.gridThermLoad.AllowAddNew = True
        Me.gridThermLoad.AllowDelete = True
        Me.gridThermLoad.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridThermLoad.AutoClipboard = True
        Me.gridThermLoad.AutoGenerateColumns = False
        Me.gridThermLoad.ColumnInfo = resources.GetString("gridThermLoad.ColumnInfo")
        Me.gridThermLoad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridThermLoad.ExtendLastCol = True
        Me.gridThermLoad.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridThermLoad.Location = New System.Drawing.Point(0, 0)
        Me.gridThermLoad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridThermLoad.Name = "gridThermLoad"
        Me.gridThermLoad.NewRowWatermark = "double-click or type to add new"
        Me.gridThermLoad.Rows.Count = 1
        Me.gridThermLoad.Rows.DefaultSize = 19
        Me.gridThermLoad.Size = New System.Drawing.Size(1436, 171)
        Me.gridThermLoad.TabIndex = 4
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.ucThermData)
        Me.C1SplitterPanel2.Controls.Add(Me.panDismissBtns)
        Me.C1SplitterPanel2.Height = 913
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 187)
        Me.C1SplitterPanel2.MinHeight = 61
        Me.C1SplitterPanel2.MinWidth = 61
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1436, 913)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Panel 2"
        Me.C1SplitterPanel2.Width = 1436
        '
        'ucThermData
        '
        Me.ucThermData.DataFolder = ""
        Me.ucThermData.DataUnitsLabel = ""
        Me.ucThermData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucThermData.LoadContainer = Nothing
        Me.ucThermData.Location = New System.Drawing.Point(0, 0)
        Me.ucThermData.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucThermData.Name = "ucThermData"
        Me.ucThermData.NeedsErrorCheck = True
        Me.ucThermData.Size = New System.Drawing.Size(1436, 868)
        Me.ucThermData.TabIndex = 0
        '
        'panDismissBtns
        '
        Me.panDismissBtns.Controls.Add(Me.btnCancel)
        Me.panDismissBtns.Controls.Add(Me.btnOk)
        Me.panDismissBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panDismissBtns.Location = New System.Drawing.Point(0, 868)
        Me.panDismissBtns.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.panDismissBtns.Name = "panDismissBtns"
        Me.panDismissBtns.Size = New System.Drawing.Size(1436, 45)
        Me.panDismissBtns.TabIndex = 7
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(730, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 35)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(590, 5)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(112, 35)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'frmEditThermalLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cspThermLoads)
        Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.Name = "frmEditThermalLoad"
        Me.Text = "Edit Thermal Loads"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cspThermLoads, 0)
        CType(Me.cspThermLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspThermLoads.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        CType(Me.gridThermLoad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitterPanel2.ResumeLayout(False)
        Me.panDismissBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cspThermLoads As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridThermLoad As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents ucThermData As ucSingleLoadContainer
    Protected Friend WithEvents panDismissBtns As System.Windows.Forms.Panel
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
End Class
