Imports MDT.MicrogridSizingCapability

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMSCSolarGenerators
    Inherits MDTMSCForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspBoolInvestments = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ckbRequireInvest = New System.Windows.Forms.CheckBox()
        Me.MSCSolarGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbSolar = New System.Windows.Forms.GroupBox()
        Me.cddcSolarInsolation = New C1.Win.C1Input.C1DropDownControl()
        Me.labSolarRec = New System.Windows.Forms.Label()
        Me.txtCapMin = New System.Windows.Forms.TextBox()
        Me.txtCapMax = New System.Windows.Forms.TextBox()
        Me.txtLifetime = New System.Windows.Forms.TextBox()
        Me.txtMaintCost = New System.Windows.Forms.TextBox()
        Me.txtVariableCost = New System.Windows.Forms.TextBox()
        Me.labMinCap = New System.Windows.Forms.Label()
        Me.txtFixedCost = New System.Windows.Forms.TextBox()
        Me.labMaxCap = New System.Windows.Forms.Label()
        Me.labLifetime = New System.Windows.Forms.Label()
        Me.labMaintCost = New System.Windows.Forms.Label()
        Me.labVarCost = New System.Windows.Forms.Label()
        Me.labFixedCost = New System.Windows.Forms.Label()
        Me.cbUseInvestments = New System.Windows.Forms.CheckBox()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspBoolInvestments.SuspendLayout()
        CType(Me.MSCSolarGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSolar.SuspendLayout()
        CType(Me.cddcSolarInsolation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(0, 49)
        Me.tspLeft.Size = New System.Drawing.Size(0, 404)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 453)
        Me.tspBottom.Size = New System.Drawing.Size(676, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(676, 49)
        Me.tspRight.Size = New System.Drawing.Size(0, 404)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(676, 49)
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspBoolInvestments)
        Me.cscMain.Size = New System.Drawing.Size(676, 404)
        Me.cscMain.TabIndex = 4
        '
        'cspBoolInvestments
        '
        Me.cspBoolInvestments.AutoScroll = True
        Me.cspBoolInvestments.Controls.Add(Me.ckbRequireInvest)
        Me.cspBoolInvestments.Controls.Add(Me.gbSolar)
        Me.cspBoolInvestments.Controls.Add(Me.cbUseInvestments)
        Me.cspBoolInvestments.Height = 404
        Me.cspBoolInvestments.Location = New System.Drawing.Point(0, 0)
        Me.cspBoolInvestments.Name = "cspBoolInvestments"
        Me.cspBoolInvestments.Size = New System.Drawing.Size(676, 404)
        Me.cspBoolInvestments.SizeRatio = 5.789R
        Me.cspBoolInvestments.TabIndex = 1
        '
        'ckbRequireInvest
        '
        Me.ckbRequireInvest.AutoSize = True
        Me.ckbRequireInvest.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.MSCSolarGeneratorBindingSource, "MustPurchase", True))
        Me.ckbRequireInvest.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.MSCSolarGeneratorBindingSource, "AllowPurchase", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbRequireInvest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbRequireInvest.Location = New System.Drawing.Point(37, 37)
        Me.ckbRequireInvest.Name = "ckbRequireInvest"
        Me.ckbRequireInvest.Size = New System.Drawing.Size(327, 17)
        Me.ckbRequireInvest.TabIndex = 5
        Me.ckbRequireInvest.Text = "Check this box to require investment in photovoltaics"
        Me.ckbRequireInvest.UseVisualStyleBackColor = True
        '
        'MSCSolarGeneratorBindingSource
        '
        Me.MSCSolarGeneratorBindingSource.DataSource = GetType(MSCSolarGenerator)
        '
        'gbSolar
        '
        Me.gbSolar.Controls.Add(Me.cddcSolarInsolation)
        Me.gbSolar.Controls.Add(Me.labSolarRec)
        Me.gbSolar.Controls.Add(Me.txtCapMin)
        Me.gbSolar.Controls.Add(Me.txtCapMax)
        Me.gbSolar.Controls.Add(Me.txtLifetime)
        Me.gbSolar.Controls.Add(Me.txtMaintCost)
        Me.gbSolar.Controls.Add(Me.txtVariableCost)
        Me.gbSolar.Controls.Add(Me.labMinCap)
        Me.gbSolar.Controls.Add(Me.txtFixedCost)
        Me.gbSolar.Controls.Add(Me.labMaxCap)
        Me.gbSolar.Controls.Add(Me.labLifetime)
        Me.gbSolar.Controls.Add(Me.labMaintCost)
        Me.gbSolar.Controls.Add(Me.labVarCost)
        Me.gbSolar.Controls.Add(Me.labFixedCost)
        Me.gbSolar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSolar.Location = New System.Drawing.Point(12, 60)
        Me.gbSolar.Name = "gbSolar"
        Me.gbSolar.Size = New System.Drawing.Size(439, 334)
        Me.gbSolar.TabIndex = 1
        Me.gbSolar.TabStop = False
        Me.gbSolar.Text = "Solar"
        '
        'cddcSolarInsolation
        '
        Me.cddcSolarInsolation.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.cddcSolarInsolation.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.MSCSolarGeneratorBindingSource, "SolarResource", True))
        Me.cddcSolarInsolation.DataType = GetType(SiteDataResource)
        Me.cddcSolarInsolation.DropDownStyle = C1.Win.C1Input.DropDownStyle.DropDownList
        Me.cddcSolarInsolation.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSolarInsolation.Location = New System.Drawing.Point(256, 290)
        Me.cddcSolarInsolation.Name = "cddcSolarInsolation"
        Me.cddcSolarInsolation.Size = New System.Drawing.Size(137, 18)
        Me.cddcSolarInsolation.TabIndex = 11
        Me.cddcSolarInsolation.Tag = Nothing
        Me.cddcSolarInsolation.TextDetached = True
        Me.cddcSolarInsolation.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'labSolarRec
        '
        Me.labSolarRec.AutoSize = True
        Me.labSolarRec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSolarRec.Location = New System.Drawing.Point(9, 293)
        Me.labSolarRec.Name = "labSolarRec"
        Me.labSolarRec.Size = New System.Drawing.Size(112, 13)
        Me.labSolarRec.TabIndex = 10
        Me.labSolarRec.Text = "Solar Resource Profile"
        Me.toolTip.SetToolTip(Me.labSolarRec, "Solar resource profile for this solar technology." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Solar resource profiles are" &
        " specified in the ""Solar Resources"" section under ""Photovoltaics"". ")
        '
        'txtCapMin
        '
        Me.txtCapMin.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "MinCapacity", True))
        Me.txtCapMin.Location = New System.Drawing.Point(256, 206)
        Me.txtCapMin.Name = "txtCapMin"
        Me.txtCapMin.Size = New System.Drawing.Size(137, 20)
        Me.txtCapMin.TabIndex = 9
        '
        'txtCapMax
        '
        Me.txtCapMax.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "MaxCapacity", True))
        Me.txtCapMax.Location = New System.Drawing.Point(256, 248)
        Me.txtCapMax.Name = "txtCapMax"
        Me.txtCapMax.Size = New System.Drawing.Size(137, 20)
        Me.txtCapMax.TabIndex = 9
        '
        'txtLifetime
        '
        Me.txtLifetime.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "Lifetime", True))
        Me.txtLifetime.Location = New System.Drawing.Point(256, 164)
        Me.txtLifetime.Name = "txtLifetime"
        Me.txtLifetime.Size = New System.Drawing.Size(137, 20)
        Me.txtLifetime.TabIndex = 8
        '
        'txtMaintCost
        '
        Me.txtMaintCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "FixedMaintenance", True))
        Me.txtMaintCost.Location = New System.Drawing.Point(256, 122)
        Me.txtMaintCost.Name = "txtMaintCost"
        Me.txtMaintCost.Size = New System.Drawing.Size(137, 20)
        Me.txtMaintCost.TabIndex = 7
        '
        'txtVariableCost
        '
        Me.txtVariableCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "VariableCost", True))
        Me.txtVariableCost.Location = New System.Drawing.Point(256, 80)
        Me.txtVariableCost.Name = "txtVariableCost"
        Me.txtVariableCost.Size = New System.Drawing.Size(137, 20)
        Me.txtVariableCost.TabIndex = 6
        '
        'labMinCap
        '
        Me.labMinCap.AutoSize = True
        Me.labMinCap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMinCap.Location = New System.Drawing.Point(9, 209)
        Me.labMinCap.Name = "labMinCap"
        Me.labMinCap.Size = New System.Drawing.Size(164, 13)
        Me.labMinCap.TabIndex = 4
        Me.labMinCap.Text = "Minimum Capacity Allowed (kW) :"
        '
        'txtFixedCost
        '
        Me.txtFixedCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCSolarGeneratorBindingSource, "FixedCost", True))
        Me.txtFixedCost.Location = New System.Drawing.Point(256, 38)
        Me.txtFixedCost.Name = "txtFixedCost"
        Me.txtFixedCost.Size = New System.Drawing.Size(137, 20)
        Me.txtFixedCost.TabIndex = 5
        '
        'labMaxCap
        '
        Me.labMaxCap.AutoSize = True
        Me.labMaxCap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMaxCap.Location = New System.Drawing.Point(9, 251)
        Me.labMaxCap.Name = "labMaxCap"
        Me.labMaxCap.Size = New System.Drawing.Size(167, 13)
        Me.labMaxCap.TabIndex = 4
        Me.labMaxCap.Text = "Maximum Capacity Allowed (kW) :"
        Me.toolTip.SetToolTip(Me.labMaxCap, "Maximum capacity allowed for this solar technology.")
        '
        'labLifetime
        '
        Me.labLifetime.AutoSize = True
        Me.labLifetime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labLifetime.Location = New System.Drawing.Point(9, 167)
        Me.labLifetime.Name = "labLifetime"
        Me.labLifetime.Size = New System.Drawing.Size(136, 13)
        Me.labLifetime.TabIndex = 3
        Me.labLifetime.Text = "Equipment Lifetime (years) :"
        Me.toolTip.SetToolTip(Me.labLifetime, "Expected equipment lifetime of this solar technology.")
        '
        'labMaintCost
        '
        Me.labMaintCost.AutoSize = True
        Me.labMaintCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMaintCost.Location = New System.Drawing.Point(9, 125)
        Me.labMaintCost.Name = "labMaintCost"
        Me.labMaintCost.Size = New System.Drawing.Size(195, 13)
        Me.labMaintCost.TabIndex = 2
        Me.labMaintCost.Text = "Annual Maintenance Cost ($/kW-year) :"
        Me.toolTip.SetToolTip(Me.labMaintCost, "Fixed annual operation and maintenance costs of this solar technology.")
        '
        'labVarCost
        '
        Me.labVarCost.AutoSize = True
        Me.labVarCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labVarCost.Location = New System.Drawing.Point(9, 83)
        Me.labVarCost.Name = "labVarCost"
        Me.labVarCost.Size = New System.Drawing.Size(185, 13)
        Me.labVarCost.TabIndex = 1
        Me.labVarCost.Text = "Upfront Variable Capital Cost ($/kW) :"
        Me.toolTip.SetToolTip(Me.labVarCost, "Upfront variable capital costs of this solar technology.")
        '
        'labFixedCost
        '
        Me.labFixedCost.AutoSize = True
        Me.labFixedCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labFixedCost.Location = New System.Drawing.Point(9, 41)
        Me.labFixedCost.Name = "labFixedCost"
        Me.labFixedCost.Size = New System.Drawing.Size(150, 13)
        Me.labFixedCost.TabIndex = 0
        Me.labFixedCost.Text = "Upfront Fixed Capital Cost ($) :"
        Me.toolTip.SetToolTip(Me.labFixedCost, "Upfront fixed capital cost of this solar technology.")
        '
        'cbUseInvestments
        '
        Me.cbUseInvestments.AutoSize = True
        Me.cbUseInvestments.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.MSCSolarGeneratorBindingSource, "AllowPurchase", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbUseInvestments.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseInvestments.Location = New System.Drawing.Point(12, 14)
        Me.cbUseInvestments.Name = "cbUseInvestments"
        Me.cbUseInvestments.Size = New System.Drawing.Size(368, 17)
        Me.cbUseInvestments.TabIndex = 0
        Me.cbUseInvestments.Text = "Please check this box to allow investments in photovoltaics."
        Me.cbUseInvestments.UseVisualStyleBackColor = True
        '
        'frmMSCSolarGenerators
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(676, 475)
        Me.Controls.Add(Me.cscMain)
        Me.Name = "frmMSCSolarGenerators"
        Me.Text = "Edit MSC Solar Technologies"
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspBoolInvestments.ResumeLayout(False)
        Me.cspBoolInvestments.PerformLayout()
        CType(Me.MSCSolarGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSolar.ResumeLayout(False)
        Me.gbSolar.PerformLayout()
        CType(Me.cddcSolarInsolation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents MSCSolarGeneratorBindingSource As BindingSource
    Protected Friend WithEvents cspBoolInvestments As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gbSolar As GroupBox
    Protected Friend WithEvents labMaintCost As Label
    Protected Friend WithEvents labVarCost As Label
    Protected Friend WithEvents labFixedCost As Label
    Protected Friend WithEvents cbUseInvestments As CheckBox
    Protected Friend WithEvents txtCapMax As TextBox
    Protected Friend WithEvents txtLifetime As TextBox
    Protected Friend WithEvents txtMaintCost As TextBox
    Protected Friend WithEvents txtVariableCost As TextBox
    Protected Friend WithEvents txtFixedCost As TextBox
    Protected Friend WithEvents labMaxCap As Label
    Protected Friend WithEvents labLifetime As Label
    Protected Friend WithEvents labSolarRec As Label
    Protected Friend WithEvents cddcSolarInsolation As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents txtCapMin As TextBox
    Protected Friend WithEvents labMinCap As Label
    Protected Friend WithEvents ckbRequireInvest As CheckBox
End Class
