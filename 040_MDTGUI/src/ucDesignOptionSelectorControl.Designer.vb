<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDesignOptionSelectorControl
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
        Me.comboRealizationSelector = New System.Windows.Forms.ComboBox()
        Me.gbMain = New MDT.GUI.ucDesignOptionSelectorControl.CDOGroupBox()
        Me.ckbSelected = New System.Windows.Forms.CheckBox()
        Me.btnChooseColor = New MDT.GUI.ucDesignOptionSelectorControl.ColorSelectorButton()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'comboRealizationSelector
        '
        Me.comboRealizationSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboRealizationSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboRealizationSelector.FormattingEnabled = True
        Me.comboRealizationSelector.Location = New System.Drawing.Point(6, 19)
        Me.comboRealizationSelector.Name = "comboRealizationSelector"
        Me.comboRealizationSelector.Size = New System.Drawing.Size(458, 21)
        Me.comboRealizationSelector.TabIndex = 0
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.ckbSelected)
        Me.gbMain.Controls.Add(Me.btnChooseColor)
        Me.gbMain.Controls.Add(Me.comboRealizationSelector)
        Me.gbMain.DesignOption = Nothing
        Me.gbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbMain.EmptyString = ""
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(523, 50)
        Me.gbMain.StringIdentified = Nothing
        Me.gbMain.TabIndex = 1
        Me.gbMain.TabStop = False
        Me.gbMain.TemplateString = "%s"
        Me.gbMain.Text = "GroupBox1"
        '
        'ckbSelected
        '
        Me.ckbSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbSelected.AutoSize = True
        Me.ckbSelected.Checked = True
        Me.ckbSelected.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbSelected.Location = New System.Drawing.Point(502, 22)
        Me.ckbSelected.Name = "ckbSelected"
        Me.ckbSelected.Size = New System.Drawing.Size(15, 14)
        Me.ckbSelected.TabIndex = 2
        Me.ckbSelected.UseVisualStyleBackColor = True
        '
        'btnChooseColor
        '
        Me.btnChooseColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChooseColor.DesignOption = Nothing
        Me.btnChooseColor.Location = New System.Drawing.Point(470, 17)
        Me.btnChooseColor.Name = "btnChooseColor"
        Me.btnChooseColor.Size = New System.Drawing.Size(26, 23)
        Me.btnChooseColor.TabIndex = 1
        Me.btnChooseColor.UseVisualStyleBackColor = True
        '
        'ucDesignOptionSelectorControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbMain)
        Me.Name = "ucDesignOptionSelectorControl"
        Me.Size = New System.Drawing.Size(523, 50)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents comboRealizationSelector As ComboBox
    Protected Friend WithEvents gbMain As CDOGroupBox
    Protected Friend WithEvents ckbSelected As CheckBox
    Protected Friend WithEvents btnChooseColor As ColorSelectorButton
End Class
