Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports Common.Logging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLogEntryViewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLogEntryViewer))
        Me.txtHeader = New System.Windows.Forms.TextBox()
        Me.txtFooter = New System.Windows.Forms.TextBox()
        Me.gridEntries = New Common.Logging.GUI.LogEntryGrid()
        Me.cmsLogGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemShowHideTags = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gridEntries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tssBeforeDetails = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowEntryDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsLogGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtHeader
        '
        Me.txtHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHeader.BackColor = System.Drawing.SystemColors.Control
        Me.txtHeader.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHeader.Location = New System.Drawing.Point(4, 0)
        Me.txtHeader.Multiline = True
        Me.txtHeader.Name = "txtHeader"
        Me.txtHeader.ReadOnly = True
        Me.txtHeader.Size = New System.Drawing.Size(466, 25)
        Me.txtHeader.TabIndex = 1
        Me.txtHeader.TabStop = False
        Me.txtHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtFooter
        '
        Me.txtFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFooter.BackColor = System.Drawing.SystemColors.Control
        Me.txtFooter.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFooter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFooter.Location = New System.Drawing.Point(3, 380)
        Me.txtFooter.Multiline = True
        Me.txtFooter.Name = "txtFooter"
        Me.txtFooter.ReadOnly = True
        Me.txtFooter.Size = New System.Drawing.Size(466, 21)
        Me.txtFooter.TabIndex = 2
        Me.txtFooter.TabStop = False
        Me.txtFooter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'gridEntries
        '
        Me.gridEntries.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEntries.AllowEditing = False
        Me.gridEntries.AllowFiltering = True
        Me.gridEntries.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridEntries.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridEntries.AutoClipboard = True
        Me.gridEntries.AutoGenerateColumns = False
        Me.gridEntries.ColumnInfo = resources.GetString("gridEntries.ColumnInfo")
        Me.gridEntries.ContextMenuStrip = Me.cmsLogGrid
        Me.gridEntries.ExtendLastCol = True
        Me.gridEntries.Location = New System.Drawing.Point(0, 31)
        Me.gridEntries.Log = Nothing
        Me.gridEntries.MaxEntries = -1
        Me.gridEntries.Name = "gridEntries"
        Me.gridEntries.Rows.Count = 1
        Me.gridEntries.Rows.DefaultSize = 17
        Me.gridEntries.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridEntries.ShowTagColumn = False
        Me.gridEntries.Size = New System.Drawing.Size(473, 343)
        Me.gridEntries.StyleInfo = resources.GetString("gridEntries.StyleInfo")
        Me.gridEntries.TabIndex = 0
        '
        'cmsLogGrid
        '
        Me.cmsLogGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemShowHideTags, Me.tssBeforeDetails, Me.cmsItemShowEntryDetails})
        Me.cmsLogGrid.Name = "cmsLogGrid"
        Me.cmsLogGrid.Size = New System.Drawing.Size(172, 76)
        '
        'cmsItemShowHideTags
        '
        Me.cmsItemShowHideTags.Name = "cmsItemShowHideTags"
        Me.cmsItemShowHideTags.Size = New System.Drawing.Size(171, 22)
        Me.cmsItemShowHideTags.Text = "Show Tags"
        '
        'tssBeforeDetails
        '
        Me.tssBeforeDetails.Name = "tssBeforeDetails"
        Me.tssBeforeDetails.Size = New System.Drawing.Size(168, 6)
        '
        'cmsItemShowEntryDetails
        '
        Me.cmsItemShowEntryDetails.Name = "cmsItemShowEntryDetails"
        Me.cmsItemShowEntryDetails.Size = New System.Drawing.Size(171, 22)
        Me.cmsItemShowEntryDetails.Text = "Show Entry Details"
        '
        'ucLogEntryViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridEntries)
        Me.Controls.Add(Me.txtFooter)
        Me.Controls.Add(Me.txtHeader)
        Me.Name = "ucLogEntryViewer"
        Me.Size = New System.Drawing.Size(473, 404)
        CType(Me.gridEntries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLogGrid.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtHeader As System.Windows.Forms.TextBox
    Friend WithEvents txtFooter As System.Windows.Forms.TextBox
    Friend WithEvents gridEntries As Logging.GUI.LogEntryGrid
    Friend WithEvents cmsItemShowHideTags As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsLogGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tssBeforeDetails As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsItemShowEntryDetails As System.Windows.Forms.ToolStripMenuItem

End Class
