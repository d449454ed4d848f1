<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSCBatteries
    Inherits MDTMSCForm


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSCBatteries))
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspBoolInvest = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.gbBatteryCharacteristics = New System.Windows.Forms.GroupBox()
        Me.txtPowerEnergyRatio = New System.Windows.Forms.TextBox()
        Me.BatteryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labPowerEnergyRatio = New System.Windows.Forms.Label()
        Me.txtMinSOC = New System.Windows.Forms.TextBox()
        Me.txtFracChargeLost = New System.Windows.Forms.TextBox()
        Me.txtDischargeEff = New System.Windows.Forms.TextBox()
        Me.txtChargeEff = New System.Windows.Forms.TextBox()
        Me.labMinSOC = New System.Windows.Forms.Label()
        Me.labFracChargeLost = New System.Windows.Forms.Label()
        Me.labDischargeEff = New System.Windows.Forms.Label()
        Me.labChargeEff = New System.Windows.Forms.Label()
        Me.gbPowerBattery = New System.Windows.Forms.GroupBox()
        Me.txtPowerMin = New System.Windows.Forms.TextBox()
        Me.txtPowerMax = New System.Windows.Forms.TextBox()
        Me.txtPowerLifetime = New System.Windows.Forms.TextBox()
        Me.txtPowerMaintCost = New System.Windows.Forms.TextBox()
        Me.txtPowerVariableCost = New System.Windows.Forms.TextBox()
        Me.labPowerMin = New System.Windows.Forms.Label()
        Me.txtPowerFixedCost = New System.Windows.Forms.TextBox()
        Me.labPowerMax = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ckbRequireBat = New System.Windows.Forms.CheckBox()
        Me.ckbAllowInvest = New System.Windows.Forms.CheckBox()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspBoolInvest.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.gbBatteryCharacteristics.SuspendLayout()
        CType(Me.BatteryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPowerBattery.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(0, 49)
        Me.tspLeft.Size = New System.Drawing.Size(0, 365)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 414)
        Me.tspBottom.Size = New System.Drawing.Size(815, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(815, 49)
        Me.tspRight.Size = New System.Drawing.Size(0, 365)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(815, 49)
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspBoolInvest)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(815, 365)
        Me.C1SplitContainer1.TabIndex = 4
        '
        'cspBoolInvest
        '
        Me.cspBoolInvest.AutoScroll = True
        Me.cspBoolInvest.Controls.Add(Me.panMain)
        Me.cspBoolInvest.Height = 365
        Me.cspBoolInvest.Location = New System.Drawing.Point(0, 0)
        Me.cspBoolInvest.Name = "cspBoolInvest"
        Me.cspBoolInvest.Size = New System.Drawing.Size(815, 365)
        Me.cspBoolInvest.SizeRatio = 5.739R
        Me.cspBoolInvest.TabIndex = 0
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.gbBatteryCharacteristics)
        Me.panMain.Controls.Add(Me.gbPowerBattery)
        Me.panMain.Controls.Add(Me.ckbRequireBat)
        Me.panMain.Controls.Add(Me.ckbAllowInvest)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 0)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(815, 365)
        Me.panMain.TabIndex = 5
        '
        'gbBatteryCharacteristics
        '
        Me.gbBatteryCharacteristics.Controls.Add(Me.txtPowerEnergyRatio)
        Me.gbBatteryCharacteristics.Controls.Add(Me.labPowerEnergyRatio)
        Me.gbBatteryCharacteristics.Controls.Add(Me.txtMinSOC)
        Me.gbBatteryCharacteristics.Controls.Add(Me.txtFracChargeLost)
        Me.gbBatteryCharacteristics.Controls.Add(Me.txtDischargeEff)
        Me.gbBatteryCharacteristics.Controls.Add(Me.txtChargeEff)
        Me.gbBatteryCharacteristics.Controls.Add(Me.labMinSOC)
        Me.gbBatteryCharacteristics.Controls.Add(Me.labFracChargeLost)
        Me.gbBatteryCharacteristics.Controls.Add(Me.labDischargeEff)
        Me.gbBatteryCharacteristics.Controls.Add(Me.labChargeEff)
        Me.gbBatteryCharacteristics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbBatteryCharacteristics.Location = New System.Drawing.Point(368, 55)
        Me.gbBatteryCharacteristics.Name = "gbBatteryCharacteristics"
        Me.gbBatteryCharacteristics.Size = New System.Drawing.Size(344, 274)
        Me.gbBatteryCharacteristics.TabIndex = 3
        Me.gbBatteryCharacteristics.TabStop = False
        Me.gbBatteryCharacteristics.Text = "Battery Characteristics"
        '
        'txtPowerEnergyRatio
        '
        Me.txtPowerEnergyRatio.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerEnergyRatio", True))
        Me.txtPowerEnergyRatio.Location = New System.Drawing.Point(221, 204)
        Me.txtPowerEnergyRatio.Name = "txtPowerEnergyRatio"
        Me.txtPowerEnergyRatio.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerEnergyRatio.TabIndex = 21
        '
        'BatteryBindingSource
        '
        Me.BatteryBindingSource.DataSource = GetType(MSCBattery)
        '
        'labPowerEnergyRatio
        '
        Me.labPowerEnergyRatio.AutoSize = True
        Me.labPowerEnergyRatio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPowerEnergyRatio.Location = New System.Drawing.Point(6, 204)
        Me.labPowerEnergyRatio.Name = "labPowerEnergyRatio"
        Me.labPowerEnergyRatio.Size = New System.Drawing.Size(106, 13)
        Me.labPowerEnergyRatio.TabIndex = 20
        Me.labPowerEnergyRatio.Text = "Power/Energy Ratio:"
        Me.toolTip.SetToolTip(Me.labPowerEnergyRatio, "Battery power and battery energy will be purchased in this ratio.")
        '
        'txtMinSOC
        '
        Me.txtMinSOC.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "FlowBatteryMinStateOfCharge", True))
        Me.txtMinSOC.Location = New System.Drawing.Point(221, 163)
        Me.txtMinSOC.Name = "txtMinSOC"
        Me.txtMinSOC.Size = New System.Drawing.Size(85, 20)
        Me.txtMinSOC.TabIndex = 18
        '
        'txtFracChargeLost
        '
        Me.txtFracChargeLost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "FlowBatteryEffDecay", True))
        Me.txtFracChargeLost.Location = New System.Drawing.Point(221, 121)
        Me.txtFracChargeLost.Name = "txtFracChargeLost"
        Me.txtFracChargeLost.Size = New System.Drawing.Size(85, 20)
        Me.txtFracChargeLost.TabIndex = 17
        '
        'txtDischargeEff
        '
        Me.txtDischargeEff.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "FlowBatteryEffDischarge", True))
        Me.txtDischargeEff.Location = New System.Drawing.Point(221, 80)
        Me.txtDischargeEff.Name = "txtDischargeEff"
        Me.txtDischargeEff.Size = New System.Drawing.Size(85, 20)
        Me.txtDischargeEff.TabIndex = 16
        '
        'txtChargeEff
        '
        Me.txtChargeEff.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "FlowBatteryEffCharge", True))
        Me.txtChargeEff.Location = New System.Drawing.Point(221, 39)
        Me.txtChargeEff.Name = "txtChargeEff"
        Me.txtChargeEff.Size = New System.Drawing.Size(85, 20)
        Me.txtChargeEff.TabIndex = 15
        '
        'labMinSOC
        '
        Me.labMinSOC.AutoSize = True
        Me.labMinSOC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMinSOC.Location = New System.Drawing.Point(6, 163)
        Me.labMinSOC.Name = "labMinSOC"
        Me.labMinSOC.Size = New System.Drawing.Size(170, 13)
        Me.labMinSOC.TabIndex = 13
        Me.labMinSOC.Text = "Minimum State of Charge (0.0-1.0):"
        Me.toolTip.SetToolTip(Me.labMinSOC, "Fraction of capacity at which the battery must be above in order to function.")
        '
        'labFracChargeLost
        '
        Me.labFracChargeLost.AutoSize = True
        Me.labFracChargeLost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labFracChargeLost.Location = New System.Drawing.Point(6, 121)
        Me.labFracChargeLost.Name = "labFracChargeLost"
        Me.labFracChargeLost.Size = New System.Drawing.Size(137, 26)
        Me.labFracChargeLost.TabIndex = 12
        Me.labFracChargeLost.Text = "Fraction of Energy Lost per " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hour (0.0-1.0):"
        Me.toolTip.SetToolTip(Me.labFracChargeLost, "Energy leakage from the battery.  If it is 0, then no energy is leaked from the b" & _
        "attery.  If it is 1, then the battery will not hold a charge.")
        '
        'labDischargeEff
        '
        Me.labDischargeEff.AutoSize = True
        Me.labDischargeEff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDischargeEff.Location = New System.Drawing.Point(6, 80)
        Me.labDischargeEff.Name = "labDischargeEff"
        Me.labDischargeEff.Size = New System.Drawing.Size(157, 13)
        Me.labDischargeEff.TabIndex = 11
        Me.labDischargeEff.Text = "Discharging Efficiency (0.0-1.0):"
        Me.toolTip.SetToolTip(Me.labDischargeEff, resources.GetString("labDischargeEff.ToolTip"))
        '
        'labChargeEff
        '
        Me.labChargeEff.AutoSize = True
        Me.labChargeEff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labChargeEff.Location = New System.Drawing.Point(6, 39)
        Me.labChargeEff.Name = "labChargeEff"
        Me.labChargeEff.Size = New System.Drawing.Size(143, 13)
        Me.labChargeEff.TabIndex = 10
        Me.labChargeEff.Text = "Charging Efficiency (0.0-1.0):"
        Me.toolTip.SetToolTip(Me.labChargeEff, "This is the efficiency percentage at which battery charging will occur.  If it is " & _
        "0, the battery will not charge, and if it is 1, all of the energy going to the b" & _
        "attery will be stored.")
        '
        'gbPowerBattery
        '
        Me.gbPowerBattery.Controls.Add(Me.txtPowerMin)
        Me.gbPowerBattery.Controls.Add(Me.txtPowerMax)
        Me.gbPowerBattery.Controls.Add(Me.txtPowerLifetime)
        Me.gbPowerBattery.Controls.Add(Me.txtPowerMaintCost)
        Me.gbPowerBattery.Controls.Add(Me.txtPowerVariableCost)
        Me.gbPowerBattery.Controls.Add(Me.labPowerMin)
        Me.gbPowerBattery.Controls.Add(Me.txtPowerFixedCost)
        Me.gbPowerBattery.Controls.Add(Me.labPowerMax)
        Me.gbPowerBattery.Controls.Add(Me.Label2)
        Me.gbPowerBattery.Controls.Add(Me.Label3)
        Me.gbPowerBattery.Controls.Add(Me.Label4)
        Me.gbPowerBattery.Controls.Add(Me.Label5)
        Me.gbPowerBattery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbPowerBattery.Location = New System.Drawing.Point(12, 55)
        Me.gbPowerBattery.Name = "gbPowerBattery"
        Me.gbPowerBattery.Size = New System.Drawing.Size(344, 274)
        Me.gbPowerBattery.TabIndex = 3
        Me.gbPowerBattery.TabStop = False
        Me.gbPowerBattery.Text = "Battery Costs"
        '
        'txtPowerMin
        '
        Me.txtPowerMin.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerMinCapacity", True))
        Me.txtPowerMin.Location = New System.Drawing.Point(222, 201)
        Me.txtPowerMin.Name = "txtPowerMin"
        Me.txtPowerMin.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerMin.TabIndex = 19
        '
        'txtPowerMax
        '
        Me.txtPowerMax.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerMaxCapacity", True))
        Me.txtPowerMax.Location = New System.Drawing.Point(221, 240)
        Me.txtPowerMax.Name = "txtPowerMax"
        Me.txtPowerMax.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerMax.TabIndex = 19
        '
        'txtPowerLifetime
        '
        Me.txtPowerLifetime.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerLifetime", True))
        Me.txtPowerLifetime.Location = New System.Drawing.Point(221, 163)
        Me.txtPowerLifetime.Name = "txtPowerLifetime"
        Me.txtPowerLifetime.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerLifetime.TabIndex = 18
        '
        'txtPowerMaintCost
        '
        Me.txtPowerMaintCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerFixedMaintenance", True))
        Me.txtPowerMaintCost.Location = New System.Drawing.Point(221, 121)
        Me.txtPowerMaintCost.Name = "txtPowerMaintCost"
        Me.txtPowerMaintCost.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerMaintCost.TabIndex = 17
        '
        'txtPowerVariableCost
        '
        Me.txtPowerVariableCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerVariableCost", True))
        Me.txtPowerVariableCost.Location = New System.Drawing.Point(221, 80)
        Me.txtPowerVariableCost.Name = "txtPowerVariableCost"
        Me.txtPowerVariableCost.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerVariableCost.TabIndex = 16
        '
        'labPowerMin
        '
        Me.labPowerMin.AutoSize = True
        Me.labPowerMin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPowerMin.Location = New System.Drawing.Point(7, 201)
        Me.labPowerMin.Name = "labPowerMin"
        Me.labPowerMin.Size = New System.Drawing.Size(161, 13)
        Me.labPowerMin.TabIndex = 14
        Me.labPowerMin.Text = "Minimum Capacity Allowed (kW):"
        '
        'txtPowerFixedCost
        '
        Me.txtPowerFixedCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatteryBindingSource, "PowerFixedCost", True))
        Me.txtPowerFixedCost.Location = New System.Drawing.Point(221, 39)
        Me.txtPowerFixedCost.Name = "txtPowerFixedCost"
        Me.txtPowerFixedCost.Size = New System.Drawing.Size(85, 20)
        Me.txtPowerFixedCost.TabIndex = 15
        '
        'labPowerMax
        '
        Me.labPowerMax.AutoSize = True
        Me.labPowerMax.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPowerMax.Location = New System.Drawing.Point(6, 240)
        Me.labPowerMax.Name = "labPowerMax"
        Me.labPowerMax.Size = New System.Drawing.Size(164, 13)
        Me.labPowerMax.TabIndex = 14
        Me.labPowerMax.Text = "Maximum Capacity Allowed (kW):"
        Me.toolTip.SetToolTip(Me.labPowerMax, "The battery's purchase limit is based on the battery’s power capacity. The purcha" & _
        "sed battery’s power capacity will not exceed this limit.")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 163)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(133, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Equipment Lifetime (years):"
        Me.toolTip.SetToolTip(Me.Label2, "Expected lifetime of the battery.")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(192, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Annual Maintenance Cost ($/kW-year):"
        Me.toolTip.SetToolTip(Me.Label3, "Annual maintenance cost charged per year.")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(185, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Upfront Variable Capital Cost ($/kW) :"
        Me.toolTip.SetToolTip(Me.Label4, "The one-time cost per kW of power capacity for purchasing a battery.")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Upfront Fixed Capital Cost ($) :"
        Me.toolTip.SetToolTip(Me.Label5, "The one-time fixed cost for purchasing a battery.")
        '
        'ckbRequireBat
        '
        Me.ckbRequireBat.AutoSize = True
        Me.ckbRequireBat.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.BatteryBindingSource, "MustPurchase", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbRequireBat.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.BatteryBindingSource, "AllowPurchase", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbRequireBat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbRequireBat.Location = New System.Drawing.Point(56, 29)
        Me.ckbRequireBat.Name = "ckbRequireBat"
        Me.ckbRequireBat.Size = New System.Drawing.Size(300, 17)
        Me.ckbRequireBat.TabIndex = 4
        Me.ckbRequireBat.Text = "Check this box to require investment in batteries"
        Me.ckbRequireBat.UseVisualStyleBackColor = True
        '
        'ckbAllowInvest
        '
        Me.ckbAllowInvest.AutoSize = True
        Me.ckbAllowInvest.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.BatteryBindingSource, "AllowPurchase", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbAllowInvest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbAllowInvest.Location = New System.Drawing.Point(19, 6)
        Me.ckbAllowInvest.Name = "ckbAllowInvest"
        Me.ckbAllowInvest.Size = New System.Drawing.Size(337, 17)
        Me.ckbAllowInvest.TabIndex = 4
        Me.ckbAllowInvest.Text = "Please check this box to allow investments in batteries"
        Me.ckbAllowInvest.UseVisualStyleBackColor = True
        '
        'frmMSCBatteries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(815, 436)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "frmMSCBatteries"
        Me.Text = "frmBatteries"
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspBoolInvest.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.gbBatteryCharacteristics.ResumeLayout(False)
        Me.gbBatteryCharacteristics.PerformLayout()
        CType(Me.BatteryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPowerBattery.ResumeLayout(False)
        Me.gbPowerBattery.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspBoolInvest As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents BatteryBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ckbAllowInvest As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gbBatteryCharacteristics As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtMinSOC As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtFracChargeLost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtDischargeEff As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtChargeEff As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMinSOC As System.Windows.Forms.Label
    Protected Friend WithEvents labFracChargeLost As System.Windows.Forms.Label
    Protected Friend WithEvents labDischargeEff As System.Windows.Forms.Label
    Protected Friend WithEvents labChargeEff As System.Windows.Forms.Label
    Protected Friend WithEvents gbPowerBattery As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtPowerMax As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPowerLifetime As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPowerMaintCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPowerVariableCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPowerFixedCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPowerMax As System.Windows.Forms.Label
    Protected Friend WithEvents Label2 As System.Windows.Forms.Label
    Protected Friend WithEvents Label3 As System.Windows.Forms.Label
    Protected Friend WithEvents Label4 As System.Windows.Forms.Label
    Protected Friend WithEvents Label5 As System.Windows.Forms.Label
    Protected Friend WithEvents txtPowerEnergyRatio As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPowerEnergyRatio As System.Windows.Forms.Label
    Protected Friend WithEvents txtPowerMin As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPowerMin As System.Windows.Forms.Label
    Protected Friend WithEvents ckbRequireBat As System.Windows.Forms.CheckBox
    Friend WithEvents panMain As System.Windows.Forms.Panel
End Class
