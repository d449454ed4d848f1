<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEchelon
    Inherits DRANONO.GUI.TMOEchelonForm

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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtModelDesc = New System.Windows.Forms.RichTextBox()
        Me.EchelonBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labEchelonName = New System.Windows.Forms.Label()
        Me.txtEchelonName = New System.Windows.Forms.TextBox()
        Me.txtSOSName = New System.Windows.Forms.TextBox()
        Me.SystemOfSystemsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labSOSName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtParentEchelon = New System.Windows.Forms.TextBox()
        Me.labPath = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.gbFeatures = New System.Windows.Forms.GroupBox()
        Me.flpFeatures = New System.Windows.Forms.FlowLayoutPanel()
        Me.ckbFunctions = New System.Windows.Forms.CheckBox()
        Me.ckbReliability = New System.Windows.Forms.CheckBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.EchelonBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SystemOfSystemsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.gbFeatures.SuspendLayout()
        Me.flpFeatures.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 377)
        Me.panFormBtns.Size = New System.Drawing.Size(704, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 406)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 406)
        Me.tspBottom.Size = New System.Drawing.Size(704, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(704, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 406)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(704, 49)
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtModelDesc)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Black
        Me.GroupBox1.Location = New System.Drawing.Point(3, 172)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(698, 153)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Description"
        '
        'txtModelDesc
        '
        Me.txtModelDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtModelDesc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EchelonBindingSource, "Notes", True))
        Me.txtModelDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtModelDesc.Location = New System.Drawing.Point(6, 19)
        Me.txtModelDesc.Name = "txtModelDesc"
        Me.txtModelDesc.Size = New System.Drawing.Size(686, 128)
        Me.txtModelDesc.TabIndex = 0
        Me.txtModelDesc.Text = ""
        '
        'EchelonBindingSource
        '
        Me.EchelonBindingSource.DataSource = GetType(Echelon)
        '
        'labEchelonName
        '
        Me.labEchelonName.AutoSize = True
        Me.labEchelonName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labEchelonName.Location = New System.Drawing.Point(10, 10)
        Me.labEchelonName.Name = "labEchelonName"
        Me.labEchelonName.Size = New System.Drawing.Size(89, 13)
        Me.labEchelonName.TabIndex = 19
        Me.labEchelonName.Text = "Echelon Name"
        '
        'txtEchelonName
        '
        Me.txtEchelonName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EchelonBindingSource, "StringID", True))
        Me.txtEchelonName.Location = New System.Drawing.Point(127, 7)
        Me.txtEchelonName.Name = "txtEchelonName"
        Me.txtEchelonName.Size = New System.Drawing.Size(162, 20)
        Me.txtEchelonName.TabIndex = 18
        '
        'txtSOSName
        '
        Me.txtSOSName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SystemOfSystemsBindingSource, "StringID", True))
        Me.txtSOSName.Location = New System.Drawing.Point(127, 45)
        Me.txtSOSName.Name = "txtSOSName"
        Me.txtSOSName.ReadOnly = True
        Me.txtSOSName.Size = New System.Drawing.Size(162, 20)
        Me.txtSOSName.TabIndex = 21
        Me.txtSOSName.TabStop = False
        '
        'SystemOfSystemsBindingSource
        '
        Me.SystemOfSystemsBindingSource.DataSource = GetType(SystemOfSystems)
        '
        'labSOSName
        '
        Me.labSOSName.AutoSize = True
        Me.labSOSName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSOSName.Location = New System.Drawing.Point(9, 48)
        Me.labSOSName.Name = "labSOSName"
        Me.labSOSName.Size = New System.Drawing.Size(112, 13)
        Me.labSOSName.TabIndex = 20
        Me.labSOSName.Text = "System of Systems"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(314, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Parent Echelon"
        '
        'txtParentEchelon
        '
        Me.txtParentEchelon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParentEchelon.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EchelonBindingSource, "ParentNode", True))
        Me.txtParentEchelon.Location = New System.Drawing.Point(414, 7)
        Me.txtParentEchelon.Name = "txtParentEchelon"
        Me.txtParentEchelon.ReadOnly = True
        Me.txtParentEchelon.Size = New System.Drawing.Size(273, 20)
        Me.txtParentEchelon.TabIndex = 21
        Me.txtParentEchelon.TabStop = False
        '
        'labPath
        '
        Me.labPath.AutoSize = True
        Me.labPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPath.Location = New System.Drawing.Point(314, 48)
        Me.labPath.Name = "labPath"
        Me.labPath.Size = New System.Drawing.Size(57, 13)
        Me.labPath.TabIndex = 22
        Me.labPath.Text = "Full Path"
        '
        'txtPath
        '
        Me.txtPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPath.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EchelonBindingSource, "FullPath", True))
        Me.txtPath.Location = New System.Drawing.Point(414, 45)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(273, 20)
        Me.txtPath.TabIndex = 21
        Me.txtPath.TabStop = False
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.gbFeatures)
        Me.panMain.Controls.Add(Me.GroupBox1)
        Me.panMain.Controls.Add(Me.labPath)
        Me.panMain.Controls.Add(Me.txtSOSName)
        Me.panMain.Controls.Add(Me.txtPath)
        Me.panMain.Controls.Add(Me.txtEchelonName)
        Me.panMain.Controls.Add(Me.txtParentEchelon)
        Me.panMain.Controls.Add(Me.labEchelonName)
        Me.panMain.Controls.Add(Me.Label1)
        Me.panMain.Controls.Add(Me.labSOSName)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(704, 328)
        Me.panMain.TabIndex = 23
        '
        'gbFeatures
        '
        Me.gbFeatures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFeatures.Controls.Add(Me.flpFeatures)
        Me.gbFeatures.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbFeatures.ForeColor = System.Drawing.Color.Black
        Me.gbFeatures.Location = New System.Drawing.Point(3, 81)
        Me.gbFeatures.Name = "gbFeatures"
        Me.gbFeatures.Size = New System.Drawing.Size(698, 85)
        Me.gbFeatures.TabIndex = 23
        Me.gbFeatures.TabStop = False
        Me.gbFeatures.Text = "Features"
        '
        'flpFeatures
        '
        Me.flpFeatures.Controls.Add(Me.ckbFunctions)
        Me.flpFeatures.Controls.Add(Me.ckbReliability)
        Me.flpFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpFeatures.Location = New System.Drawing.Point(3, 16)
        Me.flpFeatures.Name = "flpFeatures"
        Me.flpFeatures.Size = New System.Drawing.Size(692, 66)
        Me.flpFeatures.TabIndex = 0
        '
        'ckbFunctions
        '
        Me.ckbFunctions.AutoSize = True
        Me.ckbFunctions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbFunctions.Location = New System.Drawing.Point(3, 3)
        Me.ckbFunctions.Name = "ckbFunctions"
        Me.ckbFunctions.Size = New System.Drawing.Size(72, 17)
        Me.ckbFunctions.TabIndex = 0
        Me.ckbFunctions.Text = "Functions"
        Me.toolTip.SetToolTip(Me.ckbFunctions, "Whether or not to include functions in this model.  This will automatically turn " &
        "off reliability calculations as well.")
        Me.ckbFunctions.UseVisualStyleBackColor = True
        '
        'ckbReliability
        '
        Me.ckbReliability.AutoSize = True
        Me.ckbReliability.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbReliability.Location = New System.Drawing.Point(81, 3)
        Me.ckbReliability.Name = "ckbReliability"
        Me.ckbReliability.Size = New System.Drawing.Size(70, 17)
        Me.ckbReliability.TabIndex = 0
        Me.ckbReliability.Text = "Reliability"
        Me.toolTip.SetToolTip(Me.ckbReliability, "Whether or not to include reliability calculations in the model.  This will cause" &
        " certain input forms to become invisible including the components form.")
        Me.ckbReliability.UseVisualStyleBackColor = True
        '
        'frmEditEchelon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 428)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(650, 430)
        Me.Name = "frmEditEchelon"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Echelon Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.EchelonBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SystemOfSystemsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.gbFeatures.ResumeLayout(False)
        Me.flpFeatures.ResumeLayout(False)
        Me.flpFeatures.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents GroupBox1 As GroupBox
    Protected Friend WithEvents txtModelDesc As RichTextBox
    Protected Friend WithEvents labEchelonName As Label
    Protected Friend WithEvents txtEchelonName As TextBox
    Protected Friend WithEvents txtSOSName As TextBox
    Protected Friend WithEvents labSOSName As Label
    Protected Friend WithEvents Label1 As Label
    Protected Friend WithEvents txtParentEchelon As TextBox
    Protected Friend WithEvents EchelonBindingSource As BindingSource
    Protected Friend WithEvents SystemOfSystemsBindingSource As BindingSource
    Protected Friend WithEvents labPath As Label
    Protected Friend WithEvents txtPath As TextBox
    Protected Friend WithEvents panMain As Panel
    Protected Friend WithEvents gbFeatures As GroupBox
    Protected Friend WithEvents flpFeatures As FlowLayoutPanel
    Protected Friend WithEvents ckbFunctions As CheckBox
    Protected Friend WithEvents ckbReliability As CheckBox
End Class
