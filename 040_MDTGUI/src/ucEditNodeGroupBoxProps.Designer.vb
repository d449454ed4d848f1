<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditNodeGroupBoxProps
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
        Me.gbNodeBox = New MDT.GUI.ucEditNodeGroupBoxProps.MouseInvisibleStringIDGroupBox()
        Me.btnModifyFont = New System.Windows.Forms.Button()
        Me.txtFont = New System.Windows.Forms.TextBox()
        Me.labTxtAlign = New System.Windows.Forms.Label()
        Me.comboTxtAlign = New System.Windows.Forms.ComboBox()
        Me.MicrogridNodeGroupBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.c1cpBkgColor = New C1.Win.C1Input.C1ColorPicker()
        Me.gbNodeBox.SuspendLayout()
        CType(Me.MicrogridNodeGroupBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1cpBkgColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbNodeBox
        '
        Me.gbNodeBox.Controls.Add(Me.btnModifyFont)
        Me.gbNodeBox.Controls.Add(Me.txtFont)
        Me.gbNodeBox.Controls.Add(Me.labTxtAlign)
        Me.gbNodeBox.Controls.Add(Me.comboTxtAlign)
        Me.gbNodeBox.Controls.Add(Me.c1cpBkgColor)
        Me.gbNodeBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbNodeBox.EmptyString = ""
        Me.gbNodeBox.Location = New System.Drawing.Point(0, 0)
        Me.gbNodeBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbNodeBox.Name = "gbNodeBox"
        Me.gbNodeBox.NodeGroup = Nothing
        Me.gbNodeBox.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbNodeBox.Size = New System.Drawing.Size(558, 118)
        Me.gbNodeBox.StringIdentified = Nothing
        Me.gbNodeBox.TabIndex = 0
        Me.gbNodeBox.TabStop = False
        Me.gbNodeBox.TemplateString = "%s"
        Me.gbNodeBox.Text = "GroupBox1"
        '
        'btnModifyFont
        '
        Me.btnModifyFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModifyFont.Location = New System.Drawing.Point(515, 77)
        Me.btnModifyFont.Name = "btnModifyFont"
        Me.btnModifyFont.Size = New System.Drawing.Size(40, 33)
        Me.btnModifyFont.TabIndex = 4
        Me.btnModifyFont.Text = "..."
        Me.btnModifyFont.UseVisualStyleBackColor = True
        '
        'txtFont
        '
        Me.txtFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFont.Location = New System.Drawing.Point(304, 79)
        Me.txtFont.Name = "txtFont"
        Me.txtFont.ReadOnly = True
        Me.txtFont.Size = New System.Drawing.Size(205, 26)
        Me.txtFont.TabIndex = 3
        '
        'labTxtAlign
        '
        Me.labTxtAlign.AutoSize = True
        Me.labTxtAlign.BackColor = System.Drawing.Color.Transparent
        Me.labTxtAlign.Location = New System.Drawing.Point(9, 82)
        Me.labTxtAlign.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labTxtAlign.Name = "labTxtAlign"
        Me.labTxtAlign.Size = New System.Drawing.Size(114, 20)
        Me.labTxtAlign.TabIndex = 2
        Me.labTxtAlign.Text = "Text Alignment"
        '
        'comboTxtAlign
        '
        Me.comboTxtAlign.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.MicrogridNodeGroupBindingSource, "TextAlignment", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.comboTxtAlign.FormattingEnabled = True
        Me.comboTxtAlign.Location = New System.Drawing.Point(134, 77)
        Me.comboTxtAlign.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboTxtAlign.Name = "comboTxtAlign"
        Me.comboTxtAlign.Size = New System.Drawing.Size(142, 28)
        Me.comboTxtAlign.TabIndex = 1
        '
        'MicrogridNodeGroupBindingSource
        '
        Me.MicrogridNodeGroupBindingSource.DataSource = GetType(MicrogridNodeGroup)
        '
        'c1cpBkgColor
        '
        Me.c1cpBkgColor.AllowEmpty = False
        Me.c1cpBkgColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.c1cpBkgColor.Color = System.Drawing.Color.Transparent
        Me.c1cpBkgColor.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.c1cpBkgColor.Location = New System.Drawing.Point(9, 29)
        Me.c1cpBkgColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.c1cpBkgColor.Name = "c1cpBkgColor"
        Me.c1cpBkgColor.Size = New System.Drawing.Size(540, 24)
        Me.c1cpBkgColor.TabIndex = 0
        Me.c1cpBkgColor.Tag = Nothing
        '
        'ucEditNodeGroupBoxProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbNodeBox)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucEditNodeGroupBoxProps"
        Me.Size = New System.Drawing.Size(558, 118)
        Me.gbNodeBox.ResumeLayout(False)
        Me.gbNodeBox.PerformLayout()
        CType(Me.MicrogridNodeGroupBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1cpBkgColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents gbNodeBox As MDT.GUI.ucEditNodeGroupBoxProps.MouseInvisibleStringIDGroupBox
    Protected Friend WithEvents c1cpBkgColor As C1.Win.C1Input.C1ColorPicker
    Protected Friend WithEvents labTxtAlign As Label
    Protected Friend WithEvents comboTxtAlign As ComboBox
    Protected Friend WithEvents MicrogridNodeGroupBindingSource As BindingSource
    Friend WithEvents btnModifyFont As Button
    Friend WithEvents txtFont As TextBox
End Class
