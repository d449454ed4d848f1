<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCapacitatedSpecGenerator
    Inherits MDT.GUI.ucSpecGenerator

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>Clears the handle to the current capacitated specification generator when the control gets disposed (this makes sure that we
    ''' don't have hanging bindings to disposed objects).</summary>
    ''' <param name="disposing">A <see cref="Boolean"/> value that is passed on to base class handler.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myCapSpecGen = Nothing
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCapacitatedSpecGenerator))
        Me.labMinCap = New System.Windows.Forms.Label()
        Me.labMaxCap = New System.Windows.Forms.Label()
        Me.labCapInc = New System.Windows.Forms.Label()
        Me.txtMinCap = New System.Windows.Forms.TextBox()
        Me.CapacitatedSpecGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtMaxCap = New System.Windows.Forms.TextBox()
        Me.txtCapInc = New System.Windows.Forms.TextBox()
        Me.gbName.SuspendLayout
        Me.gbFailModes.SuspendLayout
        Me.gbProps.SuspendLayout
        CType(Me.gridFailModes,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.SpecificationGeneratorBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.FailureModeBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.cddcDistEdit,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.CapacitatedSpecGeneratorBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'gbName
        '
        Me.gbName.Size = New System.Drawing.Size(713, 53)
        '
        'txtNamePat
        '
        Me.txtNamePat.Size = New System.Drawing.Size(433, 20)
        '
        'gbFailModes
        '
        Me.gbFailModes.Location = New System.Drawing.Point(0, 310)
        Me.gbFailModes.Size = New System.Drawing.Size(713, 230)
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.txtCapInc)
        Me.gbProps.Controls.Add(Me.txtMaxCap)
        Me.gbProps.Controls.Add(Me.txtMinCap)
        Me.gbProps.Controls.Add(Me.labCapInc)
        Me.gbProps.Controls.Add(Me.labMaxCap)
        Me.gbProps.Controls.Add(Me.labMinCap)
        Me.gbProps.Size = New System.Drawing.Size(713, 257)
        Me.gbProps.Controls.SetChildIndex(Me.labMultInst, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labBaseInst, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labMinCap, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labMaxCap, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labCapInc, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtMinCap, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtMaxCap, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtCapInc, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labBaseCost, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labCostMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labBaseWeight, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtBaseCost, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labBaseOpCost, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labBaseVol, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labWeightMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtBaseWeight, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labOpCostMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtBaseOpCost, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labVolMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtBaseVol, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtCostMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtWeightMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtOpCostMult, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtVolMult, 0)
        '
        'gridFailModes
        '
        Me.gridFailModes.Rows.Count = 1
        Me.gridFailModes.Size = New System.Drawing.Size(707, 211)
        '
        'txtCostMult
        '
        Me.txtCostMult.Location = New System.Drawing.Point(501, 98)
        Me.txtCostMult.TabIndex = 4
        '
        'txtBaseCost
        '
        Me.txtBaseCost.Location = New System.Drawing.Point(159, 98)
        Me.txtBaseCost.TabIndex = 3
        '
        'labCostMult
        '
        Me.labCostMult.Location = New System.Drawing.Point(354, 101)
        '
        'labBaseCost
        '
        Me.labBaseCost.Location = New System.Drawing.Point(20, 101)
        '
        'txtVolMult
        '
        Me.txtVolMult.Location = New System.Drawing.Point(501, 222)
        Me.txtVolMult.TabIndex = 10
        '
        'txtWeightMult
        '
        Me.txtWeightMult.Location = New System.Drawing.Point(501, 184)
        Me.txtWeightMult.TabIndex = 8
        '
        'txtBaseVol
        '
        Me.txtBaseVol.Location = New System.Drawing.Point(159, 222)
        Me.txtBaseVol.TabIndex = 9
        '
        'labVolMult
        '
        Me.labVolMult.Location = New System.Drawing.Point(354, 225)
        '
        'txtBaseWeight
        '
        Me.txtBaseWeight.Location = New System.Drawing.Point(159, 184)
        Me.txtBaseWeight.TabIndex = 7
        '
        'labWeightMult
        '
        Me.labWeightMult.Location = New System.Drawing.Point(354, 187)
        '
        'labBaseVol
        '
        Me.labBaseVol.Location = New System.Drawing.Point(20, 225)
        '
        'labBaseWeight
        '
        Me.labBaseWeight.Location = New System.Drawing.Point(20, 187)
        '
        'txtOpCostMult
        '
        Me.txtOpCostMult.Location = New System.Drawing.Point(501, 141)
        Me.txtOpCostMult.TabIndex = 6
        '
        'txtBaseOpCost
        '
        Me.txtBaseOpCost.Location = New System.Drawing.Point(159, 141)
        Me.txtBaseOpCost.TabIndex = 5
        '
        'labOpCostMult
        '
        Me.labOpCostMult.Location = New System.Drawing.Point(354, 144)
        '
        'labBaseOpCost
        '
        Me.labBaseOpCost.Location = New System.Drawing.Point(20, 144)
        '
        'btnInsertTag
        '
        Me.btnInsertTag.Location = New System.Drawing.Point(478, 18)
        '
        'comboNameTags
        '
        Me.comboNameTags.Location = New System.Drawing.Point(553, 19)
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"),System.Drawing.Image)))
        '
        'labMinCap
        '
        Me.labMinCap.AutoSize = true
        Me.labMinCap.Location = New System.Drawing.Point(18, 63)
        Me.labMinCap.Name = "labMinCap"
        Me.labMinCap.Size = New System.Drawing.Size(91, 13)
        Me.labMinCap.TabIndex = 2
        Me.labMinCap.Text = "Min Capacity ({0})"
        '
        'labMaxCap
        '
        Me.labMaxCap.AutoSize = true
        Me.labMaxCap.Location = New System.Drawing.Point(230, 63)
        Me.labMaxCap.Name = "labMaxCap"
        Me.labMaxCap.Size = New System.Drawing.Size(94, 13)
        Me.labMaxCap.TabIndex = 3
        Me.labMaxCap.Text = "Max Capacity ({0})"
        '
        'labCapInc
        '
        Me.labCapInc.AutoSize = true
        Me.labCapInc.Location = New System.Drawing.Point(440, 63)
        Me.labCapInc.Name = "labCapInc"
        Me.labCapInc.Size = New System.Drawing.Size(121, 13)
        Me.labCapInc.TabIndex = 4
        Me.labCapInc.Text = "Capacity Increment ({0})"
        '
        'txtMinCap
        '
        Me.txtMinCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CapacitatedSpecGeneratorBindingSource, "LowCapacity", true))
        Me.txtMinCap.Location = New System.Drawing.Point(121, 59)
        Me.txtMinCap.Name = "txtMinCap"
        Me.txtMinCap.Size = New System.Drawing.Size(79, 20)
        Me.txtMinCap.TabIndex = 0
        '
        'CapacitatedSpecGeneratorBindingSource
        '
        Me.CapacitatedSpecGeneratorBindingSource.DataSource = GetType(MDT.CapacitatedSpecGenerator)
        '
        'txtMaxCap
        '
        Me.txtMaxCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CapacitatedSpecGeneratorBindingSource, "HighCapacity", true))
        Me.txtMaxCap.Location = New System.Drawing.Point(334, 59)
        Me.txtMaxCap.Name = "txtMaxCap"
        Me.txtMaxCap.Size = New System.Drawing.Size(80, 20)
        Me.txtMaxCap.TabIndex = 1
        '
        'txtCapInc
        '
        Me.txtCapInc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CapacitatedSpecGeneratorBindingSource, "CapacityIncrement", true))
        Me.txtCapInc.Location = New System.Drawing.Point(574, 59)
        Me.txtCapInc.Name = "txtCapInc"
        Me.txtCapInc.Size = New System.Drawing.Size(75, 20)
        Me.txtCapInc.TabIndex = 2
        '
        'ucCapacitatedSpecGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucCapacitatedSpecGenerator"
        Me.Size = New System.Drawing.Size(713, 540)
        Me.gbName.ResumeLayout(false)
        Me.gbName.PerformLayout
        Me.gbFailModes.ResumeLayout(false)
        Me.gbProps.ResumeLayout(false)
        Me.gbProps.PerformLayout
        CType(Me.gridFailModes,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.SpecificationGeneratorBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.FailureModeBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.cddcDistEdit,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.CapacitatedSpecGeneratorBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub

    Protected Friend WithEvents txtCapInc As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMaxCap As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMinCap As System.Windows.Forms.TextBox
    Protected Friend WithEvents labCapInc As System.Windows.Forms.Label
    Protected Friend WithEvents labMaxCap As System.Windows.Forms.Label
    Protected Friend WithEvents labMinCap As System.Windows.Forms.Label
    Protected Friend WithEvents CapacitatedSpecGeneratorBindingSource As System.Windows.Forms.BindingSource
End Class
