<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucWindGenerator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucWindGenerator))
        Me.gbRequirements = New System.Windows.Forms.GroupBox()
        Me.txtMaxPurchase = New System.Windows.Forms.TextBox()
        Me.WindGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblMaxPurchase = New System.Windows.Forms.Label()
        Me.txtMinPurchase = New System.Windows.Forms.TextBox()
        Me.lblMinPurchase = New System.Windows.Forms.Label()
        Me.gbCharacteristics = New System.Windows.Forms.GroupBox()
        Me.txtLifetime = New System.Windows.Forms.TextBox()
        Me.lblLifetime = New System.Windows.Forms.Label()
        Me.cddcWindResource = New C1.Win.C1Input.C1DropDownControl()
        Me.txtSprintCap = New System.Windows.Forms.TextBox()
        Me.lblWindResource = New System.Windows.Forms.Label()
        Me.lblSprintCap = New System.Windows.Forms.Label()
        Me.gbCosts = New System.Windows.Forms.GroupBox()
        Me.txtFixedMaintenance = New System.Windows.Forms.TextBox()
        Me.txtFixedCost = New System.Windows.Forms.TextBox()
        Me.lblFixedMaintenance = New System.Windows.Forms.Label()
        Me.lblFixedCost = New System.Windows.Forms.Label()
        Me.gbRequirements.SuspendLayout()
        CType(Me.WindGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCharacteristics.SuspendLayout()
        CType(Me.cddcWindResource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCosts.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTip
        '
        '
        '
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
        Me.gbRequirements.Controls.Add(Me.txtMaxPurchase)
        Me.gbRequirements.Controls.Add(Me.lblMaxPurchase)
        Me.gbRequirements.Controls.Add(Me.txtMinPurchase)
        Me.gbRequirements.Controls.Add(Me.lblMinPurchase)
        Me.gbRequirements.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRequirements.Location = New System.Drawing.Point(659, 13)
        Me.gbRequirements.Name = "gbRequirements"
        Me.gbRequirements.Size = New System.Drawing.Size(316, 245)
        Me.gbRequirements.TabIndex = 4
        Me.gbRequirements.TabStop = False
        Me.gbRequirements.Text = "Requirements"
        '
        'txtMaxPurchase
        '
        Me.txtMaxPurchase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "MaxPurchase", True))
        Me.txtMaxPurchase.Location = New System.Drawing.Point(180, 95)
        Me.txtMaxPurchase.Name = "txtMaxPurchase"
        Me.txtMaxPurchase.Size = New System.Drawing.Size(99, 23)
        Me.txtMaxPurchase.TabIndex = 5
        '
        'WindGeneratorBindingSource
        '
        Me.WindGeneratorBindingSource.DataSource = GetType(MDT.MSCWindGenerator)
        '
        'lblMaxPurchase
        '
        Me.lblMaxPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxPurchase.Location = New System.Drawing.Point(6, 97)
        Me.lblMaxPurchase.Name = "lblMaxPurchase"
        Me.lblMaxPurchase.Size = New System.Drawing.Size(159, 38)
        Me.lblMaxPurchase.TabIndex = 1
        Me.lblMaxPurchase.Text = "Maximum units of wind technology purchase allowed:"
        '
        'txtMinPurchase
        '
        Me.txtMinPurchase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "MinPurchase", True))
        Me.txtMinPurchase.Location = New System.Drawing.Point(180, 45)
        Me.txtMinPurchase.Name = "txtMinPurchase"
        Me.txtMinPurchase.Size = New System.Drawing.Size(99, 23)
        Me.txtMinPurchase.TabIndex = 5
        '
        'lblMinPurchase
        '
        Me.lblMinPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinPurchase.Location = New System.Drawing.Point(6, 47)
        Me.lblMinPurchase.Name = "lblMinPurchase"
        Me.lblMinPurchase.Size = New System.Drawing.Size(159, 38)
        Me.lblMinPurchase.TabIndex = 1
        Me.lblMinPurchase.Text = "Minimum units of wind technology purchase allowed:"
        Me.toolTip.SetToolTip(Me.lblMinPurchase, "No more than this many units of this wind technology will be purchased.")
        '
        'gbCharacteristics
        '
        Me.gbCharacteristics.Controls.Add(Me.txtLifetime)
        Me.gbCharacteristics.Controls.Add(Me.lblLifetime)
        Me.gbCharacteristics.Controls.Add(Me.cddcWindResource)
        Me.gbCharacteristics.Controls.Add(Me.txtSprintCap)
        Me.gbCharacteristics.Controls.Add(Me.lblWindResource)
        Me.gbCharacteristics.Controls.Add(Me.lblSprintCap)
        Me.gbCharacteristics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCharacteristics.Location = New System.Drawing.Point(336, 13)
        Me.gbCharacteristics.Name = "gbCharacteristics"
        Me.gbCharacteristics.Size = New System.Drawing.Size(316, 245)
        Me.gbCharacteristics.TabIndex = 3
        Me.gbCharacteristics.TabStop = False
        Me.gbCharacteristics.Text = "Wind Technology Characteristics"
        '
        'txtLifetime
        '
        Me.txtLifetime.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "Lifetime", True))
        Me.txtLifetime.Location = New System.Drawing.Point(168, 108)
        Me.txtLifetime.Name = "txtLifetime"
        Me.txtLifetime.Size = New System.Drawing.Size(116, 23)
        Me.txtLifetime.TabIndex = 14
        '
        'lblLifetime
        '
        Me.lblLifetime.AutoSize = True
        Me.lblLifetime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLifetime.Location = New System.Drawing.Point(6, 111)
        Me.lblLifetime.Name = "lblLifetime"
        Me.lblLifetime.Size = New System.Drawing.Size(128, 34)
        Me.lblLifetime.TabIndex = 13
        Me.lblLifetime.Text = "Equipment Lifetime" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(years):"
        Me.toolTip.SetToolTip(Me.lblLifetime, "Expected lifetime of this wind technology.")
        '
        'cddcWindResource
        '
        Me.cddcWindResource.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.cddcWindResource.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.WindGeneratorBindingSource, "WindResource", True))
        Me.cddcWindResource.DataType = GetType(MDT.SiteDataResource)
        Me.cddcWindResource.DropDownStyle = C1.Win.C1Input.DropDownStyle.DropDownList
        Me.cddcWindResource.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcWindResource.Location = New System.Drawing.Point(168, 171)
        Me.cddcWindResource.Name = "cddcWindResource"
        Me.cddcWindResource.Size = New System.Drawing.Size(116, 21)
        Me.cddcWindResource.TabIndex = 12
        Me.cddcWindResource.Tag = Nothing
        Me.cddcWindResource.TextDetached = True
        Me.cddcWindResource.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'txtSprintCap
        '
        Me.txtSprintCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "SprintCap", True))
        Me.txtSprintCap.Location = New System.Drawing.Point(168, 44)
        Me.txtSprintCap.Name = "txtSprintCap"
        Me.txtSprintCap.Size = New System.Drawing.Size(116, 23)
        Me.txtSprintCap.TabIndex = 4
        '
        'lblWindResource
        '
        Me.lblWindResource.AutoSize = True
        Me.lblWindResource.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWindResource.Location = New System.Drawing.Point(6, 174)
        Me.lblWindResource.Name = "lblWindResource"
        Me.lblWindResource.Size = New System.Drawing.Size(153, 17)
        Me.lblWindResource.TabIndex = 3
        Me.lblWindResource.Text = "Wind Resource Profile:"
        Me.toolTip.SetToolTip(Me.lblWindResource, resources.GetString("lblWindResource.ToolTip"))
        '
        'lblSprintCap
        '
        Me.lblSprintCap.AutoSize = True
        Me.lblSprintCap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSprintCap.Location = New System.Drawing.Point(6, 47)
        Me.lblSprintCap.Name = "lblSprintCap"
        Me.lblSprintCap.Size = New System.Drawing.Size(134, 34)
        Me.lblSprintCap.TabIndex = 0
        Me.lblSprintCap.Text = "Nameplate Capacity" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(kW/unit) :"
        Me.toolTip.SetToolTip(Me.lblSprintCap, "Power rating of this wind technology.")
        '
        'gbCosts
        '
        Me.gbCosts.Controls.Add(Me.txtFixedMaintenance)
        Me.gbCosts.Controls.Add(Me.txtFixedCost)
        Me.gbCosts.Controls.Add(Me.lblFixedMaintenance)
        Me.gbCosts.Controls.Add(Me.lblFixedCost)
        Me.gbCosts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCosts.Location = New System.Drawing.Point(13, 13)
        Me.gbCosts.Name = "gbCosts"
        Me.gbCosts.Size = New System.Drawing.Size(316, 245)
        Me.gbCosts.TabIndex = 2
        Me.gbCosts.TabStop = False
        Me.gbCosts.Text = "Costs"
        '
        'txtFixedMaintenance
        '
        Me.txtFixedMaintenance.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "FixedMaintenance", True))
        Me.txtFixedMaintenance.Location = New System.Drawing.Point(181, 111)
        Me.txtFixedMaintenance.Name = "txtFixedMaintenance"
        Me.txtFixedMaintenance.Size = New System.Drawing.Size(104, 23)
        Me.txtFixedMaintenance.TabIndex = 5
        '
        'txtFixedCost
        '
        Me.txtFixedCost.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WindGeneratorBindingSource, "FixedCost", True))
        Me.txtFixedCost.Location = New System.Drawing.Point(181, 44)
        Me.txtFixedCost.Name = "txtFixedCost"
        Me.txtFixedCost.Size = New System.Drawing.Size(104, 23)
        Me.txtFixedCost.TabIndex = 3
        '
        'lblFixedMaintenance
        '
        Me.lblFixedMaintenance.AutoSize = True
        Me.lblFixedMaintenance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFixedMaintenance.Location = New System.Drawing.Point(6, 111)
        Me.lblFixedMaintenance.Name = "lblFixedMaintenance"
        Me.lblFixedMaintenance.Size = New System.Drawing.Size(141, 34)
        Me.lblFixedMaintenance.TabIndex = 2
        Me.lblFixedMaintenance.Text = "Annual Maintenance " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Cost ($/unit-year) :"
        Me.toolTip.SetToolTip(Me.lblFixedMaintenance, "Annual maintenance cost charged per year for a unit of this wind technology.")
        '
        'lblFixedCost
        '
        Me.lblFixedCost.AutoSize = True
        Me.lblFixedCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFixedCost.Location = New System.Drawing.Point(6, 47)
        Me.lblFixedCost.Name = "lblFixedCost"
        Me.lblFixedCost.Size = New System.Drawing.Size(171, 34)
        Me.lblFixedCost.TabIndex = 0
        Me.lblFixedCost.Text = "Upfront Fixed Capital Cost" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "($/unit) :"
        Me.toolTip.SetToolTip(Me.lblFixedCost, "The one-time fixed cost for purchasing a unit of this wind technology.")
        '
        'ucWindGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbRequirements)
        Me.Controls.Add(Me.gbCharacteristics)
        Me.Controls.Add(Me.gbCosts)
        Me.Name = "ucWindGenerator"
        Me.Size = New System.Drawing.Size(991, 272)
        Me.gbRequirements.ResumeLayout(False)
        Me.gbRequirements.PerformLayout()
        CType(Me.WindGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCharacteristics.ResumeLayout(False)
        Me.gbCharacteristics.PerformLayout()
        CType(Me.cddcWindResource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCosts.ResumeLayout(False)
        Me.gbCosts.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gbRequirements As GroupBox
    Protected Friend WithEvents txtMinPurchase As TextBox
    Protected Friend WithEvents lblMinPurchase As Label
    Protected Friend WithEvents gbCharacteristics As GroupBox
    Protected Friend WithEvents txtSprintCap As TextBox
    Protected Friend WithEvents lblWindResource As Label
    Protected Friend WithEvents lblSprintCap As Label
    Protected Friend WithEvents gbCosts As GroupBox
    Protected Friend WithEvents txtFixedMaintenance As TextBox
    Protected Friend WithEvents txtFixedCost As TextBox
    Protected Friend WithEvents lblFixedMaintenance As Label
    Protected Friend WithEvents lblFixedCost As Label
    Protected Friend WithEvents WindGeneratorBindingSource As BindingSource
    Protected Friend WithEvents cddcWindResource As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents txtLifetime As TextBox
    Protected Friend WithEvents lblLifetime As Label
    Protected Friend WithEvents txtMaxPurchase As TextBox
    Protected Friend WithEvents lblMaxPurchase As Label
End Class
