<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLogRegistyContentViewer(Of IIDT, TagT)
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpContent = New System.Windows.Forms.TabPage()
        Me.gridContent = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LogEntryPrototypeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpTaboo = New System.Windows.Forms.TabPage()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.tcMain.SuspendLayout()
        Me.tpContent.SuspendLayout()
        CType(Me.gridContent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogEntryPrototypeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpContent)
        Me.tcMain.Controls.Add(Me.tpTaboo)
        Me.tcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcMain.Location = New System.Drawing.Point(0, 0)
        Me.tcMain.Multiline = True
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(706, 661)
        Me.tcMain.TabIndex = 0
        '
        'tpContent
        '
        Me.tpContent.Controls.Add(Me.gridContent)
        Me.tpContent.Location = New System.Drawing.Point(4, 22)
        Me.tpContent.Name = "tpContent"
        Me.tpContent.Padding = New System.Windows.Forms.Padding(3)
        Me.tpContent.Size = New System.Drawing.Size(698, 635)
        Me.tpContent.TabIndex = 0
        Me.tpContent.Text = "Contents"
        Me.tpContent.UseVisualStyleBackColor = True
        '
        'gridContent
        '
        Me.gridContent.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridContent.AllowFiltering = True
        Me.gridContent.AutoClipboard = True
        Me.gridContent.AutoGenerateColumns = False
        Me.gridContent.ColumnInfo = "6,1,2,0,0,95,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridContent.DataSource = Me.LogEntryPrototypeBindingSource
        Me.gridContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridContent.ExtendLastCol = True
        Me.gridContent.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridContent.Location = New System.Drawing.Point(3, 3)
        Me.gridContent.Name = "gridContent"
        Me.gridContent.Rows.Count = 1
        Me.gridContent.Rows.DefaultSize = 19
        Me.gridContent.Size = New System.Drawing.Size(692, 629)
        Me.gridContent.TabIndex = 0
        '
        'LogEntryPrototypeBindingSource
        '
        Me.LogEntryPrototypeBindingSource.DataSource = GetType(Common.Logging.LogEntryPrototype)
        '
        'tpTaboo
        '
        Me.tpTaboo.Location = New System.Drawing.Point(4, 22)
        Me.tpTaboo.Name = "tpTaboo"
        Me.tpTaboo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTaboo.Size = New System.Drawing.Size(698, 635)
        Me.tpTaboo.TabIndex = 1
        Me.tpTaboo.Text = "Taboo Lists"
        Me.tpTaboo.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.BackColor = System.Drawing.SystemColors.Menu
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.MaximumWidth = 500
        Me.toolTip.Opacity = 1.0R
        Me.toolTip.RoundedCorners = True
        '
        'ucLogRegistyContentViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tcMain)
        Me.Name = "ucLogRegistyContentViewer"
        Me.Size = New System.Drawing.Size(706, 661)
        Me.tcMain.ResumeLayout(False)
        Me.tpContent.ResumeLayout(False)
        CType(Me.gridContent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogEntryPrototypeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpContent As System.Windows.Forms.TabPage
    Friend WithEvents tpTaboo As System.Windows.Forms.TabPage
    Friend WithEvents LogEntryPrototypeBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents gridContent As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents ucTaboo As ucLogRegistryTabooViewer(Of IIDT, TagT)

End Class
