<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDERTechnology
    Inherits MDTUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDERTechnology))
        Me.gbRequirements = New System.Windows.Forms.GroupBox()
        Me.txtMinPurchase = New System.Windows.Forms.TextBox()
        Me.DERBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtMaxPurchase = New System.Windows.Forms.TextBox()
        Me.lblMinPurchase = New System.Windows.Forms.Label()
        Me.txtMaxAnnualHours = New System.Windows.Forms.TextBox()
        Me.lblMaxPurchase = New System.Windows.Forms.Label()
        Me.lblMaxAnnualHours = New System.Windows.Forms.Label()
        Me.gbCharacteristics = New System.Windows.Forms.GroupBox()
        Me.txtLifetime = New System.Windows.Forms.TextBox()
        Me.lblLifetime = New System.Windows.Forms.Label()
        Me.cddcFuelType = New C1.Win.C1Input.C1DropDownControl()
        Me.txtEfficiency = New System.Windows.Forms.TextBox()
        Me.txtMinLoad = New System.Windows.Forms.TextBox()
        Me.txtSprintCap = New System.Windows.Forms.TextBox()
        Me.lblFuelType = New System.Windows.Forms.Label()
        Me.lblEfficiency = New System.Windows.Forms.Label()
        Me.lblMinLoad = New System.Windows.Forms.Label()
        Me.lblSprintCap = New System.Windows.Forms.Label()
        Me.gbCosts = New System.Windows.Forms.GroupBox()
        Me.txtAnnualMaintenance = New System.Windows.Forms.TextBox()
        Me.txtVariableCost = New System.Windows.Forms.TextBox()
        Me.txtFixedCost = New System.Windows.Forms.TextBox()
        Me.lblAnnualMaintenance = New System.Windows.Forms.Label()
        Me.lblVariableCost = New System.Windows.Forms.Label()
        Me.lblFixedCost = New System.Windows.Forms.Label()
        Me.gbRequirements.SuspendLayout()
        CType(Me.DERBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCharacteristics.SuspendLayout()
        CType(Me.cddcFuelType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCosts.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images11"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images12"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images13"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images14"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images15"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images16"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images17"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images18"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images19"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images20"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images21"), System.Drawing.Image)))
        '
        'gbRequirements
        '
        Me.gbRequirements.Controls.Add(Me.txtMinPurchase)
        Me.gbRequirements.Controls.Add(Me.txtMaxPurchase)
        Me.gbRequirements.Controls.Add(Me.lblMinPurchase)
        Me.gbRequirements.Controls.Add(Me.txtMaxAnnualHours)
        Me.gbRequirements.Controls.Add(Me.lblMaxPurchase)
        Me.gbRequirements.Controls.Add(Me.lblMaxAnnualHours)
        Me.gbRequirements.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRequirements.Location = New System.Drawing.Point(699, 13)
        Me.gbRequirements.Name = "gbRequirements"
        Me.gbRequirements.Size = New System.Drawing.Size(328, 327)
        Me.gbRequirements.TabIndex = 4
        Me.gbRequirements.TabStop = False
        Me.gbRequirements.Text = "Requirements"
        '
        'txtMinPurchase
        '
        Me.txtMinPurchase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "MinPurchase", True))
        Me.txtMinPurchase.Location = New System.Drawing.Point(181, 111)
        Me.txtMinPurchase.Name = "txtMinPurchase"
        Me.txtMinPurchase.Size = New System.Drawing.Size(100, 23)
        Me.txtMinPurchase.TabIndex = 5
        '
        'DERBindingSource
        '
        Me.DERBindingSource.DataSource = GetType(Global.MDT.DER)
        '
        'txtMaxPurchase
        '
        Me.txtMaxPurchase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "MaxPurchase", True))
        Me.txtMaxPurchase.Location = New System.Drawing.Point(181, 177)
        Me.txtMaxPurchase.Name = "txtMaxPurchase"
        Me.txtMaxPurchase.Size = New System.Drawing.Size(100, 23)
        Me.txtMaxPurchase.TabIndex = 5
        '
        'lblMinPurchase
        '
        Me.lblMinPurchase.AutoSize = True
        Me.lblMinPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinPurchase.Location = New System.Drawing.Point(7, 113)
        Me.lblMinPurchase.Name = "lblMinPurchase"
        Me.lblMinPurchase.Size = New System.Drawing.Size(160, 34)
        Me.lblMinPurchase.TabIndex = 1
        Me.lblMinPurchase.Text = "Minimum DER Purchase" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Allowed :"
        '
        'txtMaxAnnualHours
        '
        Me.txtMaxAnnualHours.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "MaxAnnualHours", True))
        Me.txtMaxAnnualHours.Location = New System.Drawing.Point(181, 44)
        Me.txtMaxAnnualHours.Name = "txtMaxAnnualHours"
        Me.txtMaxAnnualHours.Size = New System.Drawing.Size(100, 23)
        Me.txtMaxAnnualHours.TabIndex = 4
        '
        'lblMaxPurchase
        '
        Me.lblMaxPurchase.AutoSize = True
        Me.lblMaxPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxPurchase.Location = New System.Drawing.Point(7, 179)
        Me.lblMaxPurchase.Name = "lblMaxPurchase"
        Me.lblMaxPurchase.Size = New System.Drawing.Size(163, 34)
        Me.lblMaxPurchase.TabIndex = 1
        Me.lblMaxPurchase.Text = "Maximum DER Purchase" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Allowed :"
        Me.toolTip.SetToolTip(Me.lblMaxPurchase, "No more than this many units of this DER technology will be purchased")
        '
        'lblMaxAnnualHours
        '
        Me.lblMaxAnnualHours.AutoSize = True
        Me.lblMaxAnnualHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxAnnualHours.Location = New System.Drawing.Point(6, 47)
        Me.lblMaxAnnualHours.Name = "lblMaxAnnualHours"
        Me.lblMaxAnnualHours.Size = New System.Drawing.Size(216, 34)
        Me.lblMaxAnnualHours.TabIndex = 0
        Me.lblMaxAnnualHours.Text = "Maximum Annual Hours " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of DER Usage (hours/unit-year) :"
        Me.toolTip.SetToolTip(Me.lblMaxAnnualHours, "This DER technology will not be used beyond this many hours.")
        '
        'gbCharacteristics
        '
        Me.gbCharacteristics.Controls.Add(Me.txtLifetime)
        Me.gbCharacteristics.Controls.Add(Me.lblLifetime)
        Me.gbCharacteristics.Controls.Add(Me.cddcFuelType)
        Me.gbCharacteristics.Controls.Add(Me.txtEfficiency)
        Me.gbCharacteristics.Controls.Add(Me.txtMinLoad)
        Me.gbCharacteristics.Controls.Add(Me.txtSprintCap)
        Me.gbCharacteristics.Controls.Add(Me.lblFuelType)
        Me.gbCharacteristics.Controls.Add(Me.lblEfficiency)
        Me.gbCharacteristics.Controls.Add(Me.lblMinLoad)
        Me.gbCharacteristics.Controls.Add(Me.lblSprintCap)
        Me.gbCharacteristics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCharacteristics.Location = New System.Drawing.Point(355, 13)
        Me.gbCharacteristics.Name = "gbCharacteristics"
        Me.gbCharacteristics.Size = New System.Drawing.Size(326, 327)
        Me.gbCharacteristics.TabIndex = 3
        Me.gbCharacteristics.TabStop = False
        Me.gbCharacteristics.Text = "DER Characteristics"
        '
        'txtLifetime
        '
        Me.txtLifetime.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "Lifetime", True))
        Me.txtLifetime.Location = New System.Drawing.Point(181, 234)
        Me.txtLifetime.Name = "txtLifetime"
        Me.txtLifetime.Size = New System.Drawing.Size(100, 23)
        Me.txtLifetime.TabIndex = 14
        '
        'lblLifetime
        '
        Me.lblLifetime.AutoSize = True
        Me.lblLifetime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLifetime.Location = New System.Drawing.Point(6, 237)
        Me.lblLifetime.Name = "lblLifetime"
        Me.lblLifetime.Size = New System.Drawing.Size(128, 34)
        Me.lblLifetime.TabIndex = 13
        Me.lblLifetime.Text = "Equipment Lifetime" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(years):"
        Me.toolTip.SetToolTip(Me.lblLifetime, "Expected lifetime of this DER technology.")
        '
        'cddcFuelType
        '
        Me.cddcFuelType.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.cddcFuelType.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.DERBindingSource, "FuelType", True))
        Me.cddcFuelType.DataType = GetType(Global.MDT.FuelType)
        Me.cddcFuelType.DropDownStyle = C1.Win.C1Input.DropDownStyle.DropDownList
        Me.cddcFuelType.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFuelType.Location = New System.Drawing.Point(181, 297)
        Me.cddcFuelType.Name = "cddcFuelType"
        Me.cddcFuelType.Size = New System.Drawing.Size(100, 21)
        Me.cddcFuelType.TabIndex = 12
        Me.cddcFuelType.Tag = Nothing
        Me.cddcFuelType.TextDetached = True
        Me.cddcFuelType.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'txtEfficiency
        '
        Me.txtEfficiency.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "Efficiency", True))
        Me.txtEfficiency.Location = New System.Drawing.Point(181, 171)
        Me.txtEfficiency.Name = "txtEfficiency"
        Me.txtEfficiency.Size = New System.Drawing.Size(100, 23)
        Me.txtEfficiency.TabIndex = 6
        '
        'txtMinLoad
        '
        Me.txtMinLoad.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "MinLoad", True))
        Me.txtMinLoad.Location = New System.Drawing.Point(181, 108)
        Me.txtMinLoad.Name = "txtMinLoad"
        Me.txtMinLoad.Size = New System.Drawing.Size(100, 23)
        Me.txtMinLoad.TabIndex = 5
        '
        'txtSprintCap
        '
        Me.txtSprintCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "SprintCap", True))
        Me.txtSprintCap.Location = New System.Drawing.Point(181, 44)
        Me.txtSprintCap.Name = "txtSprintCap"
        Me.txtSprintCap.Size = New System.Drawing.Size(100, 23)
        Me.txtSprintCap.TabIndex = 4
        '
        'lblFuelType
        '
        Me.lblFuelType.AutoSize = True
        Me.lblFuelType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFuelType.Location = New System.Drawing.Point(6, 300)
        Me.lblFuelType.Name = "lblFuelType"
        Me.lblFuelType.Size = New System.Drawing.Size(79, 17)
        Me.lblFuelType.TabIndex = 3
        Me.lblFuelType.Text = "Fuel Type :"
        Me.toolTip.SetToolTip(Me.lblFuelType, "Type of fuel used by this DER technology." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Fuel types are specified in the " & Global.Microsoft.VisualBasic.ChrW(34) & "Market" & Global.Microsoft.VisualBasic.ChrW(34) & " se" & _
        "ction in the " & Global.Microsoft.VisualBasic.ChrW(34) & "Others" & Global.Microsoft.VisualBasic.ChrW(34) & " tab. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Separate fuel types can be entered for each DER technology.")
        '
        'lblEfficiency
        '
        Me.lblEfficiency.AutoSize = True
        Me.lblEfficiency.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEfficiency.Location = New System.Drawing.Point(6, 174)
        Me.lblEfficiency.Name = "lblEfficiency"
        Me.lblEfficiency.Size = New System.Drawing.Size(143, 17)
        Me.lblEfficiency.TabIndex = 2
        Me.lblEfficiency.Text = "Efficiency (0.0 - 1.0) :"
        Me.toolTip.SetToolTip(Me.lblEfficiency, "Energy conversion efficiency of this DER technology")
        '
        'lblMinLoad
        '
        Me.lblMinLoad.AutoSize = True
        Me.lblMinLoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinLoad.Location = New System.Drawing.Point(6, 111)
        Me.lblMinLoad.Name = "lblMinLoad"
        Me.lblMinLoad.Size = New System.Drawing.Size(115, 34)
        Me.lblMinLoad.TabIndex = 1
        Me.lblMinLoad.Text = "Minimum Load to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Operate (kW) :"
        Me.toolTip.SetToolTip(Me.lblMinLoad, "Minimum load at which this DER technology must operate.")
        '
        'lblSprintCap
        '
        Me.lblSprintCap.AutoSize = True
        Me.lblSprintCap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSprintCap.Location = New System.Drawing.Point(6, 47)
        Me.lblSprintCap.Name = "lblSprintCap"
        Me.lblSprintCap.Size = New System.Drawing.Size(172, 17)
        Me.lblSprintCap.TabIndex = 0
        Me.lblSprintCap.Text = "Nameplate Capacity (kW):"
        Me.toolTip.SetToolTip(Me.lblSprintCap, "Power rating of this DER technology.")
        '
        'gbCosts
        '
        Me.gbCosts.Controls.Add(Me.txtAnnualMaintenance)
        Me.gbCosts.Controls.Add(Me.txtVariableCost)
        Me.gbCosts.Controls.Add(Me.txtFixedCost)
        Me.gbCosts.Controls.Add(Me.lblAnnualMaintenance)
        Me.gbCosts.Controls.Add(Me.lblVariableCost)
        Me.gbCosts.Controls.Add(Me.lblFixedCost)
        Me.gbCosts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCosts.Location = New System.Drawing.Point(13, 13)
        Me.gbCosts.Name = "gbCosts"
        Me.gbCosts.Size = New System.Drawing.Size(324, 327)
        Me.gbCosts.TabIndex = 2
        Me.gbCosts.TabStop = False
        Me.gbCosts.Text = "Costs"
        '
        'txtAnnualMaintenance
        '
        Me.txtAnnualMaintenance.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "FixedMaintenance", True))
        Me.txtAnnualMaintenance.Location = New System.Drawing.Point(181, 171)
        Me.txtAnnualMaintenance.Name = "txtAnnualMaintenance"
        Me.txtAnnualMaintenance.Size = New System.Drawing.Size(100, 23)
        Me.txtAnnualMaintenance.TabIndex = 5
        '
        'txtVariableCost
        '
        Me.txtVariableCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "VariableCost", True))
        Me.txtVariableCost.Location = New System.Drawing.Point(181, 108)
        Me.txtVariableCost.Name = "txtVariableCost"
        Me.txtVariableCost.Size = New System.Drawing.Size(100, 23)
        Me.txtVariableCost.TabIndex = 4
        '
        'txtFixedCost
        '
        Me.txtFixedCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DERBindingSource, "FixedCost", True))
        Me.txtFixedCost.Location = New System.Drawing.Point(181, 47)
        Me.txtFixedCost.Name = "txtFixedCost"
        Me.txtFixedCost.Size = New System.Drawing.Size(100, 23)
        Me.txtFixedCost.TabIndex = 3
        '
        'lblAnnualMaintenance
        '
        Me.lblAnnualMaintenance.AutoSize = True
        Me.lblAnnualMaintenance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnnualMaintenance.Location = New System.Drawing.Point(6, 165)
        Me.lblAnnualMaintenance.Name = "lblAnnualMaintenance"
        Me.lblAnnualMaintenance.Size = New System.Drawing.Size(141, 34)
        Me.lblAnnualMaintenance.TabIndex = 2
        Me.lblAnnualMaintenance.Text = "Annual Maintenance " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Cost ($/unit-year) :"
        Me.toolTip.SetToolTip(Me.lblAnnualMaintenance, "Annual maintenance cost charged per unit per year.")
        '
        'lblVariableCost
        '
        Me.lblVariableCost.AutoSize = True
        Me.lblVariableCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVariableCost.Location = New System.Drawing.Point(6, 111)
        Me.lblVariableCost.Name = "lblVariableCost"
        Me.lblVariableCost.Size = New System.Drawing.Size(149, 34)
        Me.lblVariableCost.TabIndex = 1
        Me.lblVariableCost.Text = "Variable Maintenance " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Cost ($/kWh) :"
        Me.toolTip.SetToolTip(Me.lblVariableCost, "The O&M cost per kWh for running this DER technology")
        '
        'lblFixedCost
        '
        Me.lblFixedCost.AutoSize = True
        Me.lblFixedCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFixedCost.Location = New System.Drawing.Point(6, 47)
        Me.lblFixedCost.Name = "lblFixedCost"
        Me.lblFixedCost.Size = New System.Drawing.Size(139, 34)
        Me.lblFixedCost.TabIndex = 0
        Me.lblFixedCost.Text = "Upfront Fixed Capital" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Cost ($/unit) :"
        Me.toolTip.SetToolTip(Me.lblFixedCost, "The one-time fixed cost for purchasing a unit of this DER technology.")
        '
        'ucDERTechnology
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.gbRequirements)
        Me.Controls.Add(Me.gbCharacteristics)
        Me.Controls.Add(Me.gbCosts)
        Me.Name = "ucDERTechnology"
        Me.Size = New System.Drawing.Size(1049, 354)
        Me.gbRequirements.ResumeLayout(False)
        Me.gbRequirements.PerformLayout()
        CType(Me.DERBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCharacteristics.ResumeLayout(False)
        Me.gbCharacteristics.PerformLayout()
        CType(Me.cddcFuelType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCosts.ResumeLayout(False)
        Me.gbCosts.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gbRequirements As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtMaxPurchase As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMaxAnnualHours As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblMaxPurchase As System.Windows.Forms.Label
    Protected Friend WithEvents lblMaxAnnualHours As System.Windows.Forms.Label
    Protected Friend WithEvents gbCharacteristics As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtEfficiency As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMinLoad As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtSprintCap As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblFuelType As System.Windows.Forms.Label
    Protected Friend WithEvents lblEfficiency As System.Windows.Forms.Label
    Protected Friend WithEvents lblMinLoad As System.Windows.Forms.Label
    Protected Friend WithEvents lblSprintCap As System.Windows.Forms.Label
    Protected Friend WithEvents gbCosts As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtAnnualMaintenance As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtVariableCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtFixedCost As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblAnnualMaintenance As System.Windows.Forms.Label
    Protected Friend WithEvents lblVariableCost As System.Windows.Forms.Label
    Protected Friend WithEvents lblFixedCost As System.Windows.Forms.Label
    Protected Friend WithEvents DERBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFuelType As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents txtLifetime As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblLifetime As System.Windows.Forms.Label
    Protected Friend WithEvents txtMinPurchase As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblMinPurchase As System.Windows.Forms.Label

End Class
