<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCapacitatedImpedingSpecGenerator
    Inherits ucCapacitatedSpecGenerator

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCapacitatedImpedingSpecGenerator))
        Me.txtRealImp = New System.Windows.Forms.TextBox()
        Me.txtReactImp = New System.Windows.Forms.TextBox()
        Me.labReactiveImp = New System.Windows.Forms.Label()
        Me.labRealImp = New System.Windows.Forms.Label()
        Me.CapacitatedImpedingSpecGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.CapacitatedSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbName.SuspendLayout()
        Me.gbFailModes.SuspendLayout()
        Me.gbProps.SuspendLayout()
        CType(Me.gridFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpecificationGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CapacitatedImpedingSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbFailModes
        '
        Me.gbFailModes.Location = New System.Drawing.Point(0, 372)
        Me.gbFailModes.Size = New System.Drawing.Size(713, 168)
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.txtRealImp)
        Me.gbProps.Controls.Add(Me.txtReactImp)
        Me.gbProps.Controls.Add(Me.labReactiveImp)
        Me.gbProps.Controls.Add(Me.labRealImp)
        Me.gbProps.Size = New System.Drawing.Size(713, 300)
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
        Me.gbProps.Controls.SetChildIndex(Me.labRealImp, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labReactiveImp, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtReactImp, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtRealImp, 0)
        '
        'txtRealImp
        '
        Me.txtRealImp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CapacitatedImpedingSpecGeneratorBindingSource, "RealImpedance", True))
        Me.txtRealImp.Location = New System.Drawing.Point(159, 262)
        Me.txtRealImp.Name = "txtRealImp"
        Me.txtRealImp.Size = New System.Drawing.Size(148, 20)
        Me.txtRealImp.TabIndex = 10
        '
        'txtReactImp
        '
        Me.txtReactImp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CapacitatedImpedingSpecGeneratorBindingSource, "ReactiveImpedance", True))
        Me.txtReactImp.Location = New System.Drawing.Point(501, 262)
        Me.txtReactImp.Name = "txtReactImp"
        Me.txtReactImp.Size = New System.Drawing.Size(148, 20)
        Me.txtReactImp.TabIndex = 11
        '
        'labReactiveImp
        '
        Me.labReactiveImp.AutoSize = True
        Me.labReactiveImp.Location = New System.Drawing.Point(354, 265)
        Me.labReactiveImp.Name = "labReactiveImp"
        Me.labReactiveImp.Size = New System.Drawing.Size(96, 13)
        Me.labReactiveImp.TabIndex = 8
        Me.labReactiveImp.Text = "Reactance (Ohms)"
        '
        'labRealImp
        '
        Me.labRealImp.AutoSize = True
        Me.labRealImp.Location = New System.Drawing.Point(24, 265)
        Me.labRealImp.Name = "labRealImp"
        Me.labRealImp.Size = New System.Drawing.Size(96, 13)
        Me.labRealImp.TabIndex = 9
        Me.labRealImp.Text = "Resistance (Ohms)"
        '
        'CapacitatedImpedingSpecGeneratorBindingSource
        '
        Me.CapacitatedImpedingSpecGeneratorBindingSource.DataSource = GetType(MDT.CapacitatedImpedingSpecGenerator)
        '
        'ucCapacitatedImpedingSpecGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucCapacitatedImpedingSpecGenerator"
        CType(Me.CapacitatedSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbName.ResumeLayout(False)
        Me.gbName.PerformLayout()
        Me.gbFailModes.ResumeLayout(False)
        Me.gbProps.ResumeLayout(False)
        Me.gbProps.PerformLayout()
        CType(Me.gridFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpecificationGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CapacitatedImpedingSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtRealImp As System.Windows.Forms.TextBox
    Friend WithEvents txtReactImp As System.Windows.Forms.TextBox
    Friend WithEvents labReactiveImp As System.Windows.Forms.Label
    Friend WithEvents labRealImp As System.Windows.Forms.Label
    Friend WithEvents CapacitatedImpedingSpecGeneratorBindingSource As System.Windows.Forms.BindingSource
End Class
