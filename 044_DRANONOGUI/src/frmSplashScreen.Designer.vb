<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplashScreen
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplashScreen))
        Me.labVersion = New System.Windows.Forms.Label()
        Me.labAppTitle = New System.Windows.Forms.Label()
        Me.pbMainImage = New System.Windows.Forms.PictureBox()
        Me.txtDravotixDiscl = New System.Windows.Forms.TextBox()
        Me.pbDravotix = New System.Windows.Forms.PictureBox()
        CType(Me.pbMainImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDravotix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labVersion
        '
        Me.labVersion.BackColor = System.Drawing.Color.Transparent
        Me.labVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labVersion.Location = New System.Drawing.Point(277, 56)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(190, 24)
        Me.labVersion.TabIndex = 1
        Me.labVersion.Text = "Version {0}.{1}.{2}.{3}"
        '
        'labAppTitle
        '
        Me.labAppTitle.BackColor = System.Drawing.Color.Transparent
        Me.labAppTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labAppTitle.ForeColor = System.Drawing.SystemColors.MenuText
        Me.labAppTitle.Location = New System.Drawing.Point(260, 21)
        Me.labAppTitle.Name = "labAppTitle"
        Me.labAppTitle.Size = New System.Drawing.Size(207, 35)
        Me.labAppTitle.TabIndex = 0
        Me.labAppTitle.Text = "ApplicationTitle"
        '
        'pbMainImage
        '
        Me.pbMainImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbMainImage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbMainImage.Image = CType(resources.GetObject("pbMainImage.Image"), System.Drawing.Image)
        Me.pbMainImage.Location = New System.Drawing.Point(0, 0)
        Me.pbMainImage.Name = "pbMainImage"
        Me.pbMainImage.Size = New System.Drawing.Size(481, 299)
        Me.pbMainImage.TabIndex = 2
        Me.pbMainImage.TabStop = False
        '
        'txtDravotixDiscl
        '
        Me.txtDravotixDiscl.BackColor = System.Drawing.Color.White
        Me.txtDravotixDiscl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtDravotixDiscl.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.txtDravotixDiscl.Location = New System.Drawing.Point(0, 299)
        Me.txtDravotixDiscl.Multiline = True
        Me.txtDravotixDiscl.Name = "txtDravotixDiscl"
        Me.txtDravotixDiscl.ReadOnly = True
        Me.txtDravotixDiscl.Size = New System.Drawing.Size(481, 53)
        Me.txtDravotixDiscl.TabIndex = 0
        Me.txtDravotixDiscl.TabStop = False
        Me.txtDravotixDiscl.Text = resources.GetString("txtDravotixDiscl.Text")
        Me.txtDravotixDiscl.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'pbDravotix
        '
        Me.pbDravotix.BackColor = System.Drawing.Color.Transparent
        Me.pbDravotix.BackgroundImage = CType(resources.GetObject("pbDravotix.BackgroundImage"), System.Drawing.Image)
        Me.pbDravotix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbDravotix.ImageLocation = ""
        Me.pbDravotix.Location = New System.Drawing.Point(0, 229)
        Me.pbDravotix.Name = "pbDravotix"
        Me.pbDravotix.Size = New System.Drawing.Size(127, 70)
        Me.pbDravotix.TabIndex = 4
        Me.pbDravotix.TabStop = False
        '
        'frmSplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(481, 352)
        Me.Controls.Add(Me.pbDravotix)
        Me.Controls.Add(Me.labVersion)
        Me.Controls.Add(Me.labAppTitle)
        Me.Controls.Add(Me.pbMainImage)
        Me.Controls.Add(Me.txtDravotixDiscl)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSplashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Technology Management Optimization"
        Me.TransparencyKey = System.Drawing.Color.Magenta
        CType(Me.pbMainImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbDravotix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labAppTitle As System.Windows.Forms.Label
    Protected Friend WithEvents labVersion As System.Windows.Forms.Label
    Protected Friend WithEvents pbMainImage As System.Windows.Forms.PictureBox
    Friend WithEvents txtDravotixDiscl As System.Windows.Forms.TextBox
    Friend WithEvents pbDravotix As System.Windows.Forms.PictureBox

End Class
