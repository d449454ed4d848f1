<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLogEntryPrototypeViewer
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
        Me.txtTag = New System.Windows.Forms.TextBox()
        Me.LogEntryPrototypeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.comboCat = New System.Windows.Forms.ComboBox()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.gbDesc = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbTemplate = New System.Windows.Forms.GroupBox()
        Me.txtTmplTxt = New System.Windows.Forms.TextBox()
        Me.labTag = New System.Windows.Forms.Label()
        Me.labCat = New System.Windows.Forms.Label()
        Me.txtIssuer = New System.Windows.Forms.TextBox()
        Me.labIssuer = New System.Windows.Forms.Label()
        Me.splitTagCat = New System.Windows.Forms.SplitContainer()
        CType(Me.LogEntryPrototypeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDesc.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbTemplate.SuspendLayout()
        Me.splitTagCat.Panel1.SuspendLayout()
        Me.splitTagCat.Panel2.SuspendLayout()
        Me.splitTagCat.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTag
        '
        Me.txtTag.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTag.BackColor = System.Drawing.SystemColors.Info
        Me.txtTag.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LogEntryPrototypeBindingSource, "Tag", True))
        Me.txtTag.Location = New System.Drawing.Point(58, 10)
        Me.txtTag.Name = "txtTag"
        Me.txtTag.ReadOnly = True
        Me.txtTag.Size = New System.Drawing.Size(208, 20)
        Me.txtTag.TabIndex = 0
        '
        'LogEntryPrototypeBindingSource
        '
        Me.LogEntryPrototypeBindingSource.DataSource = GetType(Common.Logging.LogEntryPrototype)
        '
        'comboCat
        '
        Me.comboCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboCat.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.LogEntryPrototypeBindingSource, "Category", True))
        Me.comboCat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCat.FormattingEnabled = True
        Me.comboCat.Location = New System.Drawing.Point(66, 7)
        Me.comboCat.Name = "comboCat"
        Me.comboCat.Size = New System.Drawing.Size(209, 21)
        Me.comboCat.TabIndex = 1
        '
        'txtDesc
        '
        Me.txtDesc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LogEntryPrototypeBindingSource, "Description", True))
        Me.txtDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDesc.Location = New System.Drawing.Point(3, 16)
        Me.txtDesc.Multiline = True
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc.Size = New System.Drawing.Size(549, 141)
        Me.txtDesc.TabIndex = 2
        '
        'gbDesc
        '
        Me.gbDesc.Controls.Add(Me.txtDesc)
        Me.gbDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDesc.Location = New System.Drawing.Point(0, 0)
        Me.gbDesc.Name = "gbDesc"
        Me.gbDesc.Size = New System.Drawing.Size(555, 160)
        Me.gbDesc.TabIndex = 3
        Me.gbDesc.TabStop = False
        Me.gbDesc.Text = "Description"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(9, 77)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbTemplate)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbDesc)
        Me.SplitContainer1.Size = New System.Drawing.Size(555, 236)
        Me.SplitContainer1.SplitterDistance = 72
        Me.SplitContainer1.TabIndex = 4
        '
        'gbTemplate
        '
        Me.gbTemplate.Controls.Add(Me.txtTmplTxt)
        Me.gbTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbTemplate.Location = New System.Drawing.Point(0, 0)
        Me.gbTemplate.Name = "gbTemplate"
        Me.gbTemplate.Size = New System.Drawing.Size(555, 72)
        Me.gbTemplate.TabIndex = 0
        Me.gbTemplate.TabStop = False
        Me.gbTemplate.Text = "Template Text"
        '
        'txtTmplTxt
        '
        Me.txtTmplTxt.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LogEntryPrototypeBindingSource, "TemplateText", True))
        Me.txtTmplTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTmplTxt.Location = New System.Drawing.Point(3, 16)
        Me.txtTmplTxt.Multiline = True
        Me.txtTmplTxt.Name = "txtTmplTxt"
        Me.txtTmplTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTmplTxt.Size = New System.Drawing.Size(549, 53)
        Me.txtTmplTxt.TabIndex = 0
        '
        'labTag
        '
        Me.labTag.AutoSize = True
        Me.labTag.Location = New System.Drawing.Point(6, 13)
        Me.labTag.Name = "labTag"
        Me.labTag.Size = New System.Drawing.Size(26, 13)
        Me.labTag.TabIndex = 5
        Me.labTag.Text = "Tag"
        '
        'labCat
        '
        Me.labCat.AutoSize = True
        Me.labCat.Location = New System.Drawing.Point(2, 10)
        Me.labCat.Name = "labCat"
        Me.labCat.Size = New System.Drawing.Size(49, 13)
        Me.labCat.TabIndex = 6
        Me.labCat.Text = "Category"
        '
        'txtIssuer
        '
        Me.txtIssuer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIssuer.BackColor = System.Drawing.SystemColors.Info
        Me.txtIssuer.Location = New System.Drawing.Point(61, 48)
        Me.txtIssuer.Name = "txtIssuer"
        Me.txtIssuer.ReadOnly = True
        Me.txtIssuer.Size = New System.Drawing.Size(500, 20)
        Me.txtIssuer.TabIndex = 7
        '
        'labIssuer
        '
        Me.labIssuer.AutoSize = True
        Me.labIssuer.Location = New System.Drawing.Point(9, 51)
        Me.labIssuer.Name = "labIssuer"
        Me.labIssuer.Size = New System.Drawing.Size(35, 13)
        Me.labIssuer.TabIndex = 8
        Me.labIssuer.Text = "Issuer"
        '
        'splitTagCat
        '
        Me.splitTagCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitTagCat.IsSplitterFixed = True
        Me.splitTagCat.Location = New System.Drawing.Point(3, 3)
        Me.splitTagCat.Name = "splitTagCat"
        '
        'splitTagCat.Panel1
        '
        Me.splitTagCat.Panel1.Controls.Add(Me.txtTag)
        Me.splitTagCat.Panel1.Controls.Add(Me.labTag)
        '
        'splitTagCat.Panel2
        '
        Me.splitTagCat.Panel2.Controls.Add(Me.comboCat)
        Me.splitTagCat.Panel2.Controls.Add(Me.labCat)
        Me.splitTagCat.Size = New System.Drawing.Size(565, 39)
        Me.splitTagCat.SplitterDistance = 279
        Me.splitTagCat.TabIndex = 9
        '
        'ucLogEntryPrototypeViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splitTagCat)
        Me.Controls.Add(Me.labIssuer)
        Me.Controls.Add(Me.txtIssuer)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "ucLogEntryPrototypeViewer"
        Me.Size = New System.Drawing.Size(571, 316)
        CType(Me.LogEntryPrototypeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDesc.ResumeLayout(False)
        Me.gbDesc.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbTemplate.ResumeLayout(False)
        Me.gbTemplate.PerformLayout()
        Me.splitTagCat.Panel1.ResumeLayout(False)
        Me.splitTagCat.Panel1.PerformLayout()
        Me.splitTagCat.Panel2.ResumeLayout(False)
        Me.splitTagCat.Panel2.PerformLayout()
        Me.splitTagCat.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTag As System.Windows.Forms.TextBox
    Friend WithEvents comboCat As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents gbDesc As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents gbTemplate As System.Windows.Forms.GroupBox
    Friend WithEvents txtTmplTxt As System.Windows.Forms.TextBox
    Friend WithEvents labTag As System.Windows.Forms.Label
    Friend WithEvents labCat As System.Windows.Forms.Label
    Friend WithEvents txtIssuer As System.Windows.Forms.TextBox
    Friend WithEvents labIssuer As System.Windows.Forms.Label
    Friend WithEvents LogEntryPrototypeBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents splitTagCat As System.Windows.Forms.SplitContainer

End Class
