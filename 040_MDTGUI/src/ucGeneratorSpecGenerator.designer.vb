<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGeneratorSpecGenerator
    Inherits MDT.GUI.ucCapacitatedSpecGenerator

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myGenSpecGen = Nothing
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucGeneratorSpecGenerator))
        Me.labRealVolt = New System.Windows.Forms.Label()
        Me.labReactiveVolt = New System.Windows.Forms.Label()
        Me.txtReactVolt = New System.Windows.Forms.TextBox()
        Me.txtRealVolt = New System.Windows.Forms.TextBox()
        Me.GeneratorSpecGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.CapacitatedSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbName.SuspendLayout()
        Me.gbFailModes.SuspendLayout()
        Me.gbProps.SuspendLayout()
        CType(Me.gridFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpecificationGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GeneratorSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbFailModes
        '
        Me.gbFailModes.Location = New System.Drawing.Point(0, 359)
        Me.gbFailModes.Size = New System.Drawing.Size(713, 181)
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.txtRealVolt)
        Me.gbProps.Controls.Add(Me.txtReactVolt)
        Me.gbProps.Controls.Add(Me.labReactiveVolt)
        Me.gbProps.Controls.Add(Me.labRealVolt)
        Me.gbProps.Size = New System.Drawing.Size(713, 287)
        Me.gbProps.Controls.SetChildIndex(Me.labRealVolt, 0)
        Me.gbProps.Controls.SetChildIndex(Me.labReactiveVolt, 0)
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
        Me.gbProps.Controls.SetChildIndex(Me.txtReactVolt, 0)
        Me.gbProps.Controls.SetChildIndex(Me.txtRealVolt, 0)
        '
        'labRealVolt
        '
        Me.labRealVolt.AutoSize = True
        Me.labRealVolt.Location = New System.Drawing.Point(24, 263)
        Me.labRealVolt.Name = "labRealVolt"
        Me.labRealVolt.Size = New System.Drawing.Size(87, 13)
        Me.labRealVolt.TabIndex = 6
        Me.labRealVolt.Text = "Voltage (Real, V)"
        '
        'labReactiveVolt
        '
        Me.labReactiveVolt.AutoSize = True
        Me.labReactiveVolt.Location = New System.Drawing.Point(354, 263)
        Me.labReactiveVolt.Name = "labReactiveVolt"
        Me.labReactiveVolt.Size = New System.Drawing.Size(108, 13)
        Me.labReactiveVolt.TabIndex = 6
        Me.labReactiveVolt.Text = "Voltage (Reactive, V)"
        '
        'txtReactVolt
        '
        Me.txtReactVolt.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.GeneratorSpecGeneratorBindingSource, "ReactiveVoltage", True))
        Me.txtReactVolt.Location = New System.Drawing.Point(501, 260)
        Me.txtReactVolt.Name = "txtReactVolt"
        Me.txtReactVolt.Size = New System.Drawing.Size(148, 20)
        Me.txtReactVolt.TabIndex = 7
        '
        'txtRealVolt
        '
        Me.txtRealVolt.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.GeneratorSpecGeneratorBindingSource, "RealVoltage", True))
        Me.txtRealVolt.Location = New System.Drawing.Point(159, 260)
        Me.txtRealVolt.Name = "txtRealVolt"
        Me.txtRealVolt.Size = New System.Drawing.Size(148, 20)
        Me.txtRealVolt.TabIndex = 7
        '
        'GeneratorSpecGeneratorBindingSource
        '
        Me.GeneratorSpecGeneratorBindingSource.DataSource = GetType(GeneratorSpecGenerator)
        '
        'ucGeneratorSpecGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucGeneratorSpecGenerator"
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
        CType(Me.GeneratorSpecGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents labReactiveVolt As System.Windows.Forms.Label
    Protected Friend WithEvents labRealVolt As System.Windows.Forms.Label
    Protected Friend WithEvents txtRealVolt As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtReactVolt As System.Windows.Forms.TextBox
    Protected Friend WithEvents GeneratorSpecGeneratorBindingSource As System.Windows.Forms.BindingSource
End Class
