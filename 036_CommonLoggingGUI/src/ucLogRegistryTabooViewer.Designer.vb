<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLogRegistryTabooViewer(Of IIDT, TagT)
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gridTaboos = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsTaboos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemoveTaboo = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gridTaboos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTaboos.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridTaboos
        '
        Me.gridTaboos.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTaboos.AllowEditing = False
        Me.gridTaboos.AllowFiltering = True
        Me.gridTaboos.AutoClipboard = True
        Me.gridTaboos.AutoGenerateColumns = False
        Me.gridTaboos.ColumnInfo = "6,1,0,0,0,95,Columns:0{Width:22;}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "1{Name:""Scope"";Caption:""Scope"";}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "2{Name:""Issuer"";Caption:""Issuer"";}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "3{Name:""Tag"";Caption:""Tag"";}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "4{Name:""Category"";Caption:""Category"";}" & Global.Microsoft.VisualBasic.ChrW(9) & _
            "5{Name:""Message"";Caption:""Message"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridTaboos.ContextMenuStrip = Me.cmsTaboos
        Me.gridTaboos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTaboos.ExtendLastCol = True
        Me.gridTaboos.Location = New System.Drawing.Point(0, 0)
        Me.gridTaboos.Name = "gridTaboos"
        Me.gridTaboos.Rows.Count = 1
        Me.gridTaboos.Rows.DefaultSize = 19
        Me.gridTaboos.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridTaboos.Size = New System.Drawing.Size(692, 629)
        Me.gridTaboos.TabIndex = 0
        '
        'cmsTaboos
        '
        Me.cmsTaboos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRemoveTaboo})
        Me.cmsTaboos.Name = "cmsTaboos"
        Me.cmsTaboos.Size = New System.Drawing.Size(160, 26)
        '
        'cmsItemRemoveTaboo
        '
        Me.cmsItemRemoveTaboo.Name = "cmsItemRemoveTaboo"
        Me.cmsItemRemoveTaboo.Size = New System.Drawing.Size(159, 22)
        Me.cmsItemRemoveTaboo.Text = "Remove Taboo"
        '
        'ucLogRegistryTabooViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridTaboos)
        Me.Name = "ucLogRegistryTabooViewer"
        Me.Size = New System.Drawing.Size(692, 629)
        CType(Me.gridTaboos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTaboos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridTaboos As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmsTaboos As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsItemRemoveTaboo As System.Windows.Forms.ToolStripMenuItem

End Class
