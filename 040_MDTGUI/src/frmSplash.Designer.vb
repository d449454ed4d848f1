<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
    Inherits System.Windows.Forms.Form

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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.labDisclaimer = New System.Windows.Forms.Label()
        Me.ilLogos = New System.Windows.Forms.ImageList(Me.components)
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpMDT = New System.Windows.Forms.TabPage()
        Me.pbMain = New System.Windows.Forms.PictureBox()
        Me.labVersion = New System.Windows.Forms.Label()
        Me.tpWELRINIX = New System.Windows.Forms.TabPage()
        Me.tcDescriptions = New System.Windows.Forms.TabControl()
        Me.tpTMODesc = New System.Windows.Forms.TabPage()
        Me.txtTMODesc = New System.Windows.Forms.TextBox()
        Me.labTMO = New System.Windows.Forms.Label()
        Me.tpPRMDesc = New System.Windows.Forms.TabPage()
        Me.txtPRMDesc = New System.Windows.Forms.TextBox()
        Me.labPRM = New System.Windows.Forms.Label()
        Me.tpMSCDesc = New System.Windows.Forms.TabPage()
        Me.txtMSCDesc = New System.Windows.Forms.TextBox()
        Me.labMSC = New System.Windows.Forms.Label()
        Me.tpWNTRDesc = New System.Windows.Forms.TabPage()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tpLicenses = New System.Windows.Forms.TabPage()
        Me.tcLicenses = New System.Windows.Forms.TabControl()
        Me.tpMDTLicense = New System.Windows.Forms.TabPage()
        Me.txtMDTLicense = New System.Windows.Forms.TextBox()
        Me.tpPRMLicense = New System.Windows.Forms.TabPage()
        Me.txtPRMLicense = New System.Windows.Forms.TextBox()
        Me.tpMSCLicense = New System.Windows.Forms.TabPage()
        Me.txtMSCLicense = New System.Windows.Forms.TextBox()
        Me.tpTMOLicense = New System.Windows.Forms.TabPage()
        Me.txtTMOLicense = New System.Windows.Forms.TextBox()
        Me.tpSOLLENIXLicense = New System.Windows.Forms.TabPage()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.tpWNTRLicense = New System.Windows.Forms.TabPage()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.tpSSRTLicense = New System.Windows.Forms.TabPage()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.tpLibraries = New System.Windows.Forms.TabPage()
        Me.panLibraries = New System.Windows.Forms.Panel()
        Me.labLibraries = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.tpContacts = New System.Windows.Forms.TabPage()
        Me.cslContacts = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.tpCredits = New System.Windows.Forms.TabPage()
        Me.tbCredits = New System.Windows.Forms.TextBox()
        Me.tcMain.SuspendLayout()
        Me.tpMDT.SuspendLayout()
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbMain.SuspendLayout()
        Me.tpWELRINIX.SuspendLayout()
        Me.tcDescriptions.SuspendLayout()
        Me.tpTMODesc.SuspendLayout()
        Me.tpPRMDesc.SuspendLayout()
        Me.tpMSCDesc.SuspendLayout()
        Me.tpWNTRDesc.SuspendLayout()
        Me.tpLicenses.SuspendLayout()
        Me.tcLicenses.SuspendLayout()
        Me.tpMDTLicense.SuspendLayout()
        Me.tpPRMLicense.SuspendLayout()
        Me.tpMSCLicense.SuspendLayout()
        Me.tpTMOLicense.SuspendLayout()
        Me.tpSOLLENIXLicense.SuspendLayout()
        Me.tpWNTRLicense.SuspendLayout()
        Me.tpSSRTLicense.SuspendLayout()
        Me.tpLibraries.SuspendLayout()
        Me.panLibraries.SuspendLayout()
        Me.tpContacts.SuspendLayout()
        Me.tpCredits.SuspendLayout()
        Me.SuspendLayout()
        '
        'labDisclaimer
        '
        Me.labDisclaimer.BackColor = System.Drawing.Color.White
        Me.labDisclaimer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labDisclaimer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labDisclaimer.ForeColor = System.Drawing.Color.DimGray
        Me.labDisclaimer.Location = New System.Drawing.Point(0, 477)
        Me.labDisclaimer.Name = "labDisclaimer"
        Me.labDisclaimer.Size = New System.Drawing.Size(928, 64)
        Me.labDisclaimer.TabIndex = 3
        Me.labDisclaimer.Text = resources.GetString("labDisclaimer.Text")
        Me.labDisclaimer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ilLogos
        '
        Me.ilLogos.ImageStream = CType(resources.GetObject("ilLogos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilLogos.TransparentColor = System.Drawing.Color.Transparent
        Me.ilLogos.Images.SetKeyName(0, "MDTColorSeal.png")
        Me.ilLogos.Images.SetKeyName(1, "sandialogo_200x200.png")
        Me.ilLogos.Images.SetKeyName(2, "LANRILIN_small.png")
        Me.ilLogos.Images.SetKeyName(3, "GARTEZA_Logo_small.png")
        '
        'tcMain
        '
        Me.tcMain.Alignment = System.Windows.Forms.TabAlignment.Right
        Me.tcMain.Controls.Add(Me.tpMDT)
        Me.tcMain.Controls.Add(Me.tpWELRINIX)
        Me.tcMain.Controls.Add(Me.tpLicenses)
        Me.tcMain.Controls.Add(Me.tpContacts)
        Me.tcMain.Controls.Add(Me.tpCredits)
        Me.tcMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tcMain.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tcMain.ImageList = Me.ilLogos
        Me.tcMain.ItemSize = New System.Drawing.Size(100, 110)
        Me.tcMain.Location = New System.Drawing.Point(0, 0)
        Me.tcMain.Multiline = True
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(928, 477)
        Me.tcMain.TabIndex = 1
        Me.tcMain.Tag = "Licenses"
        '
        'tpMDT
        '
        Me.tpMDT.Controls.Add(Me.pbMain)
        Me.tpMDT.ImageIndex = 0
        Me.tpMDT.Location = New System.Drawing.Point(4, 4)
        Me.tpMDT.Name = "tpMDT"
        Me.tpMDT.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMDT.Size = New System.Drawing.Size(810, 469)
        Me.tpMDT.TabIndex = 0
        Me.tpMDT.UseVisualStyleBackColor = True
        '
        'pbMain
        '
        Me.pbMain.Controls.Add(Me.labVersion)
        Me.pbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbMain.Image = CType(resources.GetObject("pbMain.Image"), System.Drawing.Image)
        Me.pbMain.Location = New System.Drawing.Point(3, 3)
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(804, 463)
        Me.pbMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbMain.TabIndex = 1
        Me.pbMain.TabStop = False
        '
        'labVersion
        '
        Me.labVersion.AutoSize = True
        Me.labVersion.BackColor = System.Drawing.Color.Transparent
        Me.labVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labVersion.ForeColor = System.Drawing.SystemColors.Window
        Me.labVersion.Location = New System.Drawing.Point(538, 412)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(73, 20)
        Me.labVersion.TabIndex = 3
        Me.labVersion.Text = "Version"
        '
        'tpWELRINIX
        '
        Me.tpWELRINIX.Controls.Add(Me.tcDescriptions)
        Me.tpWELRINIX.ImageIndex = 1
        Me.tpWELRINIX.Location = New System.Drawing.Point(4, 4)
        Me.tpWELRINIX.Name = "tpWELRINIX"
        Me.tpWELRINIX.Padding = New System.Windows.Forms.Padding(3)
        Me.tpWELRINIX.Size = New System.Drawing.Size(810, 469)
        Me.tpWELRINIX.TabIndex = 1
        Me.tpWELRINIX.UseVisualStyleBackColor = True
        '
        'tcDescriptions
        '
        Me.tcDescriptions.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tcDescriptions.Controls.Add(Me.tpTMODesc)
        Me.tcDescriptions.Controls.Add(Me.tpPRMDesc)
        Me.tcDescriptions.Controls.Add(Me.tpMSCDesc)
        Me.tcDescriptions.Controls.Add(Me.tpWNTRDesc)
        Me.tcDescriptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcDescriptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tcDescriptions.Location = New System.Drawing.Point(3, 3)
        Me.tcDescriptions.Name = "tcDescriptions"
        Me.tcDescriptions.SelectedIndex = 0
        Me.tcDescriptions.Size = New System.Drawing.Size(804, 463)
        Me.tcDescriptions.TabIndex = 2
        '
        'tpTMODesc
        '
        Me.tpTMODesc.Controls.Add(Me.txtTMODesc)
        Me.tpTMODesc.Controls.Add(Me.labTMO)
        Me.tpTMODesc.Location = New System.Drawing.Point(4, 4)
        Me.tpTMODesc.Name = "tpTMODesc"
        Me.tpTMODesc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTMODesc.Size = New System.Drawing.Size(796, 425)
        Me.tpTMODesc.TabIndex = 0
        Me.tpTMODesc.Text = "TMO"
        Me.tpTMODesc.UseVisualStyleBackColor = True
        '
        'txtTMODesc
        '
        Me.txtTMODesc.BackColor = System.Drawing.SystemColors.Control
        Me.txtTMODesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTMODesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTMODesc.Location = New System.Drawing.Point(3, 36)
        Me.txtTMODesc.Multiline = True
        Me.txtTMODesc.Name = "txtTMODesc"
        Me.txtTMODesc.ReadOnly = True
        Me.txtTMODesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTMODesc.Size = New System.Drawing.Size(790, 386)
        Me.txtTMODesc.TabIndex = 2
        Me.txtTMODesc.Text = resources.GetString("txtTMODesc.Text")
        '
        'labTMO
        '
        Me.labTMO.Dock = System.Windows.Forms.DockStyle.Top
        Me.labTMO.Font = New System.Drawing.Font("Cooper Black", 20.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTMO.Location = New System.Drawing.Point(3, 3)
        Me.labTMO.Name = "labTMO"
        Me.labTMO.Size = New System.Drawing.Size(790, 33)
        Me.labTMO.TabIndex = 3
        Me.labTMO.Text = "Technology Management Optimization (TMO)"
        Me.labTMO.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tpPRMDesc
        '
        Me.tpPRMDesc.Controls.Add(Me.txtPRMDesc)
        Me.tpPRMDesc.Controls.Add(Me.labPRM)
        Me.tpPRMDesc.Location = New System.Drawing.Point(4, 4)
        Me.tpPRMDesc.Name = "tpPRMDesc"
        Me.tpPRMDesc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPRMDesc.Size = New System.Drawing.Size(796, 425)
        Me.tpPRMDesc.TabIndex = 1
        Me.tpPRMDesc.Text = "PRM"
        Me.tpPRMDesc.UseVisualStyleBackColor = True
        '
        'txtPRMDesc
        '
        Me.txtPRMDesc.BackColor = System.Drawing.SystemColors.Control
        Me.txtPRMDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPRMDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPRMDesc.Location = New System.Drawing.Point(3, 36)
        Me.txtPRMDesc.Multiline = True
        Me.txtPRMDesc.Name = "txtPRMDesc"
        Me.txtPRMDesc.ReadOnly = True
        Me.txtPRMDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPRMDesc.Size = New System.Drawing.Size(790, 386)
        Me.txtPRMDesc.TabIndex = 3
        Me.txtPRMDesc.Text = resources.GetString("txtPRMDesc.Text")
        '
        'labPRM
        '
        Me.labPRM.Dock = System.Windows.Forms.DockStyle.Top
        Me.labPRM.Font = New System.Drawing.Font("Cooper Black", 20.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPRM.Location = New System.Drawing.Point(3, 3)
        Me.labPRM.Name = "labPRM"
        Me.labPRM.Size = New System.Drawing.Size(790, 33)
        Me.labPRM.TabIndex = 4
        Me.labPRM.Text = "The Performance and Reliability Model (PRM)"
        Me.labPRM.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tpMSCDesc
        '
        Me.tpMSCDesc.Controls.Add(Me.txtMSCDesc)
        Me.tpMSCDesc.Controls.Add(Me.labMSC)
        Me.tpMSCDesc.Location = New System.Drawing.Point(4, 4)
        Me.tpMSCDesc.Name = "tpMSCDesc"
        Me.tpMSCDesc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMSCDesc.Size = New System.Drawing.Size(796, 425)
        Me.tpMSCDesc.TabIndex = 2
        Me.tpMSCDesc.Text = "MSC"
        Me.tpMSCDesc.UseVisualStyleBackColor = True
        '
        'txtMSCDesc
        '
        Me.txtMSCDesc.BackColor = System.Drawing.SystemColors.Control
        Me.txtMSCDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMSCDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMSCDesc.Location = New System.Drawing.Point(3, 36)
        Me.txtMSCDesc.Multiline = True
        Me.txtMSCDesc.Name = "txtMSCDesc"
        Me.txtMSCDesc.ReadOnly = True
        Me.txtMSCDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMSCDesc.Size = New System.Drawing.Size(790, 386)
        Me.txtMSCDesc.TabIndex = 4
        Me.txtMSCDesc.Text = resources.GetString("txtMSCDesc.Text")
        '
        'labMSC
        '
        Me.labMSC.Dock = System.Windows.Forms.DockStyle.Top
        Me.labMSC.Font = New System.Drawing.Font("Cooper Black", 20.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMSC.Location = New System.Drawing.Point(3, 3)
        Me.labMSC.Name = "labMSC"
        Me.labMSC.Size = New System.Drawing.Size(790, 33)
        Me.labMSC.TabIndex = 5
        Me.labMSC.Text = "The Microgrid Sizing Capability (MSC)"
        Me.labMSC.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tpWNTRDesc
        '
        Me.tpWNTRDesc.Controls.Add(Me.TextBox2)
        Me.tpWNTRDesc.Controls.Add(Me.Label1)
        Me.tpWNTRDesc.Location = New System.Drawing.Point(4, 4)
        Me.tpWNTRDesc.Name = "tpWNTRDesc"
        Me.tpWNTRDesc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpWNTRDesc.Size = New System.Drawing.Size(796, 425)
        Me.tpWNTRDesc.TabIndex = 3
        Me.tpWNTRDesc.Text = "WNTR"
        Me.tpWNTRDesc.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(3, 36)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox2.Size = New System.Drawing.Size(790, 386)
        Me.TextBox2.TabIndex = 6
        Me.TextBox2.Text = resources.GetString("TextBox2.Text")
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Cooper Black", 20.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(790, 33)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Water Network Tool for Resilience (WNTR)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tpLicenses
        '
        Me.tpLicenses.Controls.Add(Me.tcLicenses)
        Me.tpLicenses.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpLicenses.Location = New System.Drawing.Point(4, 4)
        Me.tpLicenses.Name = "tpLicenses"
        Me.tpLicenses.Padding = New System.Windows.Forms.Padding(3)
        Me.tpLicenses.Size = New System.Drawing.Size(810, 469)
        Me.tpLicenses.TabIndex = 4
        Me.tpLicenses.Tag = "Licenses"
        Me.tpLicenses.Text = "AAAAA"
        Me.tpLicenses.UseVisualStyleBackColor = True
        '
        'tcLicenses
        '
        Me.tcLicenses.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tcLicenses.Controls.Add(Me.tpMDTLicense)
        Me.tcLicenses.Controls.Add(Me.tpPRMLicense)
        Me.tcLicenses.Controls.Add(Me.tpMSCLicense)
        Me.tcLicenses.Controls.Add(Me.tpTMOLicense)
        Me.tcLicenses.Controls.Add(Me.tpSOLLENIXLicense)
        Me.tcLicenses.Controls.Add(Me.tpWNTRLicense)
        Me.tcLicenses.Controls.Add(Me.tpSSRTLicense)
        Me.tcLicenses.Controls.Add(Me.tpLibraries)
        Me.tcLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcLicenses.Location = New System.Drawing.Point(3, 3)
        Me.tcLicenses.Name = "tcLicenses"
        Me.tcLicenses.SelectedIndex = 0
        Me.tcLicenses.Size = New System.Drawing.Size(804, 463)
        Me.tcLicenses.TabIndex = 1
        '
        'tpMDTLicense
        '
        Me.tpMDTLicense.Controls.Add(Me.txtMDTLicense)
        Me.tpMDTLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpMDTLicense.Name = "tpMDTLicense"
        Me.tpMDTLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMDTLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpMDTLicense.TabIndex = 0
        Me.tpMDTLicense.Text = "MDT"
        Me.tpMDTLicense.UseVisualStyleBackColor = True
        '
        'txtMDTLicense
        '
        Me.txtMDTLicense.BackColor = System.Drawing.SystemColors.Info
        Me.txtMDTLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMDTLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMDTLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMDTLicense.Location = New System.Drawing.Point(3, 3)
        Me.txtMDTLicense.Multiline = True
        Me.txtMDTLicense.Name = "txtMDTLicense"
        Me.txtMDTLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMDTLicense.Size = New System.Drawing.Size(790, 419)
        Me.txtMDTLicense.TabIndex = 4
        Me.txtMDTLicense.Text = resources.GetString("txtMDTLicense.Text")
        '
        'tpPRMLicense
        '
        Me.tpPRMLicense.Controls.Add(Me.txtPRMLicense)
        Me.tpPRMLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpPRMLicense.Name = "tpPRMLicense"
        Me.tpPRMLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPRMLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpPRMLicense.TabIndex = 1
        Me.tpPRMLicense.Text = "PRM"
        Me.tpPRMLicense.UseVisualStyleBackColor = True
        '
        'txtPRMLicense
        '
        Me.txtPRMLicense.BackColor = System.Drawing.SystemColors.Info
        Me.txtPRMLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPRMLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPRMLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPRMLicense.Location = New System.Drawing.Point(3, 3)
        Me.txtPRMLicense.Multiline = True
        Me.txtPRMLicense.Name = "txtPRMLicense"
        Me.txtPRMLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPRMLicense.Size = New System.Drawing.Size(790, 419)
        Me.txtPRMLicense.TabIndex = 3
        Me.txtPRMLicense.Text = resources.GetString("txtPRMLicense.Text")
        '
        'tpMSCLicense
        '
        Me.tpMSCLicense.Controls.Add(Me.txtMSCLicense)
        Me.tpMSCLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpMSCLicense.Name = "tpMSCLicense"
        Me.tpMSCLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMSCLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpMSCLicense.TabIndex = 2
        Me.tpMSCLicense.Text = "MSC"
        Me.tpMSCLicense.UseVisualStyleBackColor = True
        '
        'txtMSCLicense
        '
        Me.txtMSCLicense.BackColor = System.Drawing.SystemColors.Info
        Me.txtMSCLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMSCLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMSCLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMSCLicense.Location = New System.Drawing.Point(3, 3)
        Me.txtMSCLicense.Multiline = True
        Me.txtMSCLicense.Name = "txtMSCLicense"
        Me.txtMSCLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMSCLicense.Size = New System.Drawing.Size(790, 419)
        Me.txtMSCLicense.TabIndex = 5
        Me.txtMSCLicense.Text = resources.GetString("txtMSCLicense.Text")
        '
        'tpTMOLicense
        '
        Me.tpTMOLicense.Controls.Add(Me.txtTMOLicense)
        Me.tpTMOLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpTMOLicense.Name = "tpTMOLicense"
        Me.tpTMOLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTMOLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpTMOLicense.TabIndex = 5
        Me.tpTMOLicense.Text = "TMO"
        Me.tpTMOLicense.UseVisualStyleBackColor = True
        '
        'txtTMOLicense
        '
        Me.txtTMOLicense.BackColor = System.Drawing.SystemColors.Info
        Me.txtTMOLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTMOLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTMOLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTMOLicense.Location = New System.Drawing.Point(3, 3)
        Me.txtTMOLicense.Multiline = True
        Me.txtTMOLicense.Name = "txtTMOLicense"
        Me.txtTMOLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTMOLicense.Size = New System.Drawing.Size(790, 419)
        Me.txtTMOLicense.TabIndex = 4
        Me.txtTMOLicense.Text = resources.GetString("txtTMOLicense.Text")
        '
        'tpSOLLENIXLicense
        '
        Me.tpSOLLENIXLicense.Controls.Add(Me.TextBox3)
        Me.tpSOLLENIXLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpSOLLENIXLicense.Name = "tpSOLLENIXLicense"
        Me.tpSOLLENIXLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSOLLENIXLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpSOLLENIXLicense.TabIndex = 7
        Me.tpSOLLENIXLicense.Text = "SOLLENIX"
        Me.tpSOLLENIXLicense.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(3, 3)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox3.Size = New System.Drawing.Size(790, 419)
        Me.TextBox3.TabIndex = 5
        Me.TextBox3.Text = resources.GetString("TextBox3.Text")
        '
        'tpWNTRLicense
        '
        Me.tpWNTRLicense.Controls.Add(Me.TextBox1)
        Me.tpWNTRLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpWNTRLicense.Margin = New System.Windows.Forms.Padding(2)
        Me.tpWNTRLicense.Name = "tpWNTRLicense"
        Me.tpWNTRLicense.Padding = New System.Windows.Forms.Padding(2)
        Me.tpWNTRLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpWNTRLicense.TabIndex = 4
        Me.tpWNTRLicense.Text = "WNTR"
        Me.tpWNTRLicense.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(2, 2)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(792, 421)
        Me.TextBox1.TabIndex = 6
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'tpSSRTLicense
        '
        Me.tpSSRTLicense.Controls.Add(Me.TextBox4)
        Me.tpSSRTLicense.Location = New System.Drawing.Point(4, 4)
        Me.tpSSRTLicense.Name = "tpSSRTLicense"
        Me.tpSSRTLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSSRTLicense.Size = New System.Drawing.Size(796, 425)
        Me.tpSSRTLicense.TabIndex = 6
        Me.tpSSRTLicense.Text = "SSRT Libraries"
        Me.tpSSRTLicense.UseVisualStyleBackColor = True
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(3, 3)
        Me.TextBox4.Multiline = True
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox4.Size = New System.Drawing.Size(790, 419)
        Me.TextBox4.TabIndex = 5
        Me.TextBox4.Text = resources.GetString("TextBox4.Text")
        '
        'tpLibraries
        '
        Me.tpLibraries.Controls.Add(Me.panLibraries)
        Me.tpLibraries.Location = New System.Drawing.Point(4, 4)
        Me.tpLibraries.Margin = New System.Windows.Forms.Padding(2)
        Me.tpLibraries.Name = "tpLibraries"
        Me.tpLibraries.Padding = New System.Windows.Forms.Padding(2)
        Me.tpLibraries.Size = New System.Drawing.Size(796, 425)
        Me.tpLibraries.TabIndex = 3
        Me.tpLibraries.Text = "3rd Party Libraries"
        Me.tpLibraries.UseVisualStyleBackColor = True
        '
        'panLibraries
        '
        Me.panLibraries.AutoScroll = True
        Me.panLibraries.Controls.Add(Me.labLibraries)
        Me.panLibraries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panLibraries.Location = New System.Drawing.Point(2, 2)
        Me.panLibraries.Margin = New System.Windows.Forms.Padding(2)
        Me.panLibraries.Name = "panLibraries"
        Me.panLibraries.Size = New System.Drawing.Size(792, 421)
        Me.panLibraries.TabIndex = 1
        '
        'labLibraries
        '
        Me.labLibraries.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labLibraries.Location = New System.Drawing.Point(0, 0)
        Me.labLibraries.Margin = New System.Windows.Forms.Padding(2)
        Me.labLibraries.Name = "labLibraries"
        Me.labLibraries.Size = New System.Drawing.Size(690, 997)
        Me.labLibraries.TabIndex = 0
        Me.labLibraries.Text = resources.GetString("labLibraries.Text")
        Me.labLibraries.UseMnemonic = True
        '
        'tpContacts
        '
        Me.tpContacts.Controls.Add(Me.cslContacts)
        Me.tpContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpContacts.Location = New System.Drawing.Point(4, 4)
        Me.tpContacts.Name = "tpContacts"
        Me.tpContacts.Size = New System.Drawing.Size(810, 469)
        Me.tpContacts.TabIndex = 5
        Me.tpContacts.Tag = "Contacts"
        Me.tpContacts.Text = "AAAAA"
        Me.tpContacts.UseVisualStyleBackColor = True
        '
        'cslContacts
        '
        Me.cslContacts.BackColor = System.Drawing.Color.White
        Me.cslContacts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cslContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cslContacts.Location = New System.Drawing.Point(0, 0)
        Me.cslContacts.Name = "cslContacts"
        Me.cslContacts.Size = New System.Drawing.Size(810, 469)
        Me.cslContacts.TabIndex = 0
        Me.cslContacts.Text = resources.GetString("cslContacts.Text")
        Me.cslContacts.UseMnemonic = True
        '
        'tpCredits
        '
        Me.tpCredits.Controls.Add(Me.tbCredits)
        Me.tpCredits.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpCredits.Location = New System.Drawing.Point(4, 4)
        Me.tpCredits.Name = "tpCredits"
        Me.tpCredits.Size = New System.Drawing.Size(810, 469)
        Me.tpCredits.TabIndex = 6
        Me.tpCredits.Tag = "Credits"
        Me.tpCredits.Text = "AAAAA"
        Me.tpCredits.UseVisualStyleBackColor = True
        '
        'tbCredits
        '
        Me.tbCredits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCredits.Location = New System.Drawing.Point(0, 0)
        Me.tbCredits.Multiline = True
        Me.tbCredits.Name = "tbCredits"
        Me.tbCredits.Size = New System.Drawing.Size(810, 469)
        Me.tbCredits.TabIndex = 0
        Me.tbCredits.Text = resources.GetString("tbCredits.Text")
        '
        'frmSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(928, 541)
        Me.Controls.Add(Me.labDisclaimer)
        Me.Controls.Add(Me.tcMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSplash"
        Me.tcMain.ResumeLayout(False)
        Me.tpMDT.ResumeLayout(False)
        CType(Me.pbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pbMain.ResumeLayout(False)
        Me.pbMain.PerformLayout()
        Me.tpWELRINIX.ResumeLayout(False)
        Me.tcDescriptions.ResumeLayout(False)
        Me.tpTMODesc.ResumeLayout(False)
        Me.tpTMODesc.PerformLayout()
        Me.tpPRMDesc.ResumeLayout(False)
        Me.tpPRMDesc.PerformLayout()
        Me.tpMSCDesc.ResumeLayout(False)
        Me.tpMSCDesc.PerformLayout()
        Me.tpWNTRDesc.ResumeLayout(False)
        Me.tpWNTRDesc.PerformLayout()
        Me.tpLicenses.ResumeLayout(False)
        Me.tcLicenses.ResumeLayout(False)
        Me.tpMDTLicense.ResumeLayout(False)
        Me.tpMDTLicense.PerformLayout()
        Me.tpPRMLicense.ResumeLayout(False)
        Me.tpPRMLicense.PerformLayout()
        Me.tpMSCLicense.ResumeLayout(False)
        Me.tpMSCLicense.PerformLayout()
        Me.tpTMOLicense.ResumeLayout(False)
        Me.tpTMOLicense.PerformLayout()
        Me.tpSOLLENIXLicense.ResumeLayout(False)
        Me.tpSOLLENIXLicense.PerformLayout()
        Me.tpWNTRLicense.ResumeLayout(False)
        Me.tpWNTRLicense.PerformLayout()
        Me.tpSSRTLicense.ResumeLayout(False)
        Me.tpSSRTLicense.PerformLayout()
        Me.tpLibraries.ResumeLayout(False)
        Me.panLibraries.ResumeLayout(False)
        Me.tpContacts.ResumeLayout(False)
        Me.tpCredits.ResumeLayout(False)
        Me.tpCredits.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents labDisclaimer As System.Windows.Forms.Label
    Protected Friend WithEvents ilLogos As System.Windows.Forms.ImageList
    Protected Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpMDT As System.Windows.Forms.TabPage
    Protected Friend WithEvents pbMain As System.Windows.Forms.PictureBox
    Protected Friend WithEvents tpWELRINIX As System.Windows.Forms.TabPage
    Protected Friend WithEvents txtPRMDesc As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtTMODesc As System.Windows.Forms.TextBox
    Protected Friend WithEvents labVersion As System.Windows.Forms.Label
    Protected Friend WithEvents tpLicenses As System.Windows.Forms.TabPage
    Protected Friend WithEvents tcLicenses As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpMDTLicense As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpPRMLicense As System.Windows.Forms.TabPage
    Protected Friend WithEvents tcDescriptions As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpTMODesc As System.Windows.Forms.TabPage
    Protected Friend WithEvents labTMO As System.Windows.Forms.Label
    Protected Friend WithEvents tpPRMDesc As System.Windows.Forms.TabPage
    Protected Friend WithEvents labPRM As System.Windows.Forms.Label
    Protected Friend WithEvents tpMSCDesc As System.Windows.Forms.TabPage
    Protected Friend WithEvents txtMSCDesc As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMSC As System.Windows.Forms.Label
    Protected Friend WithEvents tpMSCLicense As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpContacts As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpCredits As System.Windows.Forms.TabPage
    Protected Friend WithEvents cslContacts As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents tbCredits As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPRMLicense As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMDTLicense As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMSCLicense As System.Windows.Forms.TextBox
    Protected Friend WithEvents tpLibraries As System.Windows.Forms.TabPage
    Protected Friend WithEvents panLibraries As System.Windows.Forms.Panel
    Protected Friend WithEvents labLibraries As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents tpWNTRLicense As System.Windows.Forms.TabPage
    Protected Friend WithEvents TextBox1 As TextBox
    Friend WithEvents tpWNTRDesc As TabPage
    Protected Friend WithEvents TextBox2 As TextBox
    Protected Friend WithEvents Label1 As Label
    Friend WithEvents tpTMOLicense As TabPage
    Protected Friend WithEvents txtTMOLicense As TextBox
    Friend WithEvents tpSSRTLicense As TabPage
    Friend WithEvents tpSOLLENIXLicense As TabPage
    Protected Friend WithEvents TextBox3 As TextBox
    Protected Friend WithEvents TextBox4 As TextBox
End Class
