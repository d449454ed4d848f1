<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSCGeneral
    Inherits MDT.GUI.MDTMSCForm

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
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.txtSolverDesc = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.labSolver = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboSolver = New System.Windows.Forms.ComboBox()
        Me.txtMaxPayback = New System.Windows.Forms.TextBox()
        Me.MSCBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtInterestRate = New System.Windows.Forms.TextBox()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        CType(Me.MSCBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.C1SplitContainer1.Panels.Add(Me.C1SplitterPanel1)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(957, 701)
        Me.C1SplitContainer1.TabIndex = 4
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Controls.Add(Me.txtSolverDesc)
        Me.C1SplitterPanel1.Controls.Add(Me.Label1)
        Me.C1SplitterPanel1.Controls.Add(Me.labSolver)
        Me.C1SplitterPanel1.Controls.Add(Me.txtInterestRate)
        Me.C1SplitterPanel1.Controls.Add(Me.Label2)
        Me.C1SplitterPanel1.Controls.Add(Me.txtMaxPayback)
        Me.C1SplitterPanel1.Controls.Add(Me.comboSolver)
        Me.C1SplitterPanel1.Height = 701
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 21)
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(957, 680)
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "General Inputs"
        '
        'txtSolverDesc
        '
        Me.txtSolverDesc.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtSolverDesc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSolverDesc.Location = New System.Drawing.Point(257, 117)
        Me.txtSolverDesc.Multiline = True
        Me.txtSolverDesc.Name = "txtSolverDesc"
        Me.txtSolverDesc.ReadOnly = True
        Me.txtSolverDesc.Size = New System.Drawing.Size(207, 71)
        Me.txtSolverDesc.TabIndex = 6
        Me.txtSolverDesc.Text = "NOTE:  Currently, only CBC and GLPK are included in the MDT distribution.  Gurobi" & _
            " and CPLEX can be selected but a licensed installation must exist on the machine" & _
            " for them to work."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 26)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Maximum number of years to payback" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "microgrid purchases (years) :"
        Me.toolTip.SetToolTip(Me.Label1, "If the energy savings over this number of years does not exceed the upfront capit" & _
        "al cost, then no microgrid purchases will be made")
        '
        'labSolver
        '
        Me.labSolver.AutoSize = True
        Me.labSolver.Location = New System.Drawing.Point(19, 120)
        Me.labSolver.Name = "labSolver"
        Me.labSolver.Size = New System.Drawing.Size(37, 13)
        Me.labSolver.TabIndex = 5
        Me.labSolver.Text = "Solver"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(198, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Interest rate for microgrid purchases (%) :"
        Me.toolTip.SetToolTip(Me.Label2, "The upfront capital costs are annuitized over the expected lifetime of the purcha" & _
        "ses.  This interest rate is used in the annuity calculations.")
        '
        'comboSolver
        '
        Me.comboSolver.FormattingEnabled = True
        Me.comboSolver.Location = New System.Drawing.Point(79, 117)
        Me.comboSolver.Name = "comboSolver"
        Me.comboSolver.Size = New System.Drawing.Size(152, 21)
        Me.comboSolver.TabIndex = 4
        '
        'txtMaxPayback
        '
        Me.txtMaxPayback.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCBindingSource, "MaxPaybackPeriod", True))
        Me.txtMaxPayback.Location = New System.Drawing.Point(274, 8)
        Me.txtMaxPayback.Name = "txtMaxPayback"
        Me.txtMaxPayback.Size = New System.Drawing.Size(126, 20)
        Me.txtMaxPayback.TabIndex = 2
        '
        'MSCBindingSource
        '
        Me.MSCBindingSource.DataSource = GetType(MicrogridSizingCapability)
        '
        'txtInterestRate
        '
        Me.txtInterestRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MSCBindingSource, "InterestRate", True))
        Me.txtInterestRate.Location = New System.Drawing.Point(274, 51)
        Me.txtInterestRate.Name = "txtInterestRate"
        Me.txtInterestRate.Size = New System.Drawing.Size(126, 20)
        Me.txtInterestRate.TabIndex = 3
        '
        'frmMSCGeneral
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "frmMSCGeneral"
        Me.Text = "frmGeneral"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.C1SplitContainer1, 0)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        Me.C1SplitterPanel1.PerformLayout()
        CType(Me.MSCBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtInterestRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMaxPayback As System.Windows.Forms.TextBox
    Protected Friend WithEvents Label2 As System.Windows.Forms.Label
    Protected Friend WithEvents Label1 As System.Windows.Forms.Label
    Protected Friend WithEvents MSCBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents labSolver As System.Windows.Forms.Label
    Friend WithEvents comboSolver As System.Windows.Forms.ComboBox
    Friend WithEvents txtSolverDesc As System.Windows.Forms.TextBox
End Class
