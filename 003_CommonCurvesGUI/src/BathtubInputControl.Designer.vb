<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BathtubInputControl
    Inherits CurveInputControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.gbEarlyFailure = New System.Windows.Forms.GroupBox()
        Me.labC1 = New System.Windows.Forms.Label()
        Me.labC0 = New System.Windows.Forms.Label()
        Me.txtC1 = New System.Windows.Forms.TextBox()
        Me.BathtubCurveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtC0 = New System.Windows.Forms.TextBox()
        Me.gbSteadyFailure = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtT0 = New System.Windows.Forms.TextBox()
        Me.labLambda = New System.Windows.Forms.Label()
        Me.txtLambda = New System.Windows.Forms.TextBox()
        Me.gbWearoutFailure = New System.Windows.Forms.GroupBox()
        Me.labC2 = New System.Windows.Forms.Label()
        Me.txtC2 = New System.Windows.Forms.TextBox()
        Me.gbEarlyFailure.SuspendLayout()
        CType(Me.BathtubCurveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSteadyFailure.SuspendLayout()
        Me.gbWearoutFailure.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbEarlyFailure
        '
        Me.gbEarlyFailure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbEarlyFailure.Controls.Add(Me.labC1)
        Me.gbEarlyFailure.Controls.Add(Me.labC0)
        Me.gbEarlyFailure.Controls.Add(Me.txtC1)
        Me.gbEarlyFailure.Controls.Add(Me.txtC0)
        Me.gbEarlyFailure.Location = New System.Drawing.Point(3, 3)
        Me.gbEarlyFailure.Name = "gbEarlyFailure"
        Me.gbEarlyFailure.Size = New System.Drawing.Size(262, 77)
        Me.gbEarlyFailure.TabIndex = 0
        Me.gbEarlyFailure.TabStop = False
        Me.gbEarlyFailure.Text = "Section 1"
        '
        'labC1
        '
        Me.labC1.AutoSize = True
        Me.labC1.Location = New System.Drawing.Point(6, 48)
        Me.labC1.Name = "labC1"
        Me.labC1.Size = New System.Drawing.Size(20, 13)
        Me.labC1.TabIndex = 2
        Me.labC1.Text = "C1"
        '
        'labC0
        '
        Me.labC0.AutoSize = True
        Me.labC0.Location = New System.Drawing.Point(6, 22)
        Me.labC0.Name = "labC0"
        Me.labC0.Size = New System.Drawing.Size(20, 13)
        Me.labC0.TabIndex = 2
        Me.labC0.Text = "C0"
        '
        'txtC1
        '
        Me.txtC1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC1.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BathtubCurveBindingSource, "C1", True))
        Me.txtC1.Location = New System.Drawing.Point(82, 45)
        Me.txtC1.Name = "txtC1"
        Me.txtC1.Size = New System.Drawing.Size(152, 20)
        Me.txtC1.TabIndex = 0
        '
        'BathtubCurveBindingSource
        '
        Me.BathtubCurveBindingSource.DataSource = GetType(Common.Curves.BathtubCurve)
        '
        'txtC0
        '
        Me.txtC0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC0.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BathtubCurveBindingSource, "C0", True))
        Me.txtC0.Location = New System.Drawing.Point(82, 19)
        Me.txtC0.Name = "txtC0"
        Me.txtC0.Size = New System.Drawing.Size(152, 20)
        Me.txtC0.TabIndex = 0
        '
        'gbSteadyFailure
        '
        Me.gbSteadyFailure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSteadyFailure.Controls.Add(Me.Label1)
        Me.gbSteadyFailure.Controls.Add(Me.txtT0)
        Me.gbSteadyFailure.Controls.Add(Me.labLambda)
        Me.gbSteadyFailure.Controls.Add(Me.txtLambda)
        Me.gbSteadyFailure.Location = New System.Drawing.Point(3, 86)
        Me.gbSteadyFailure.Name = "gbSteadyFailure"
        Me.gbSteadyFailure.Size = New System.Drawing.Size(262, 84)
        Me.gbSteadyFailure.TabIndex = 1
        Me.gbSteadyFailure.TabStop = False
        Me.gbSteadyFailure.Text = "Section 2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Upper Bound"
        '
        'txtT0
        '
        Me.txtT0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtT0.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BathtubCurveBindingSource, "T0", True))
        Me.txtT0.Location = New System.Drawing.Point(82, 48)
        Me.txtT0.Name = "txtT0"
        Me.txtT0.Size = New System.Drawing.Size(152, 20)
        Me.txtT0.TabIndex = 1
        '
        'labLambda
        '
        Me.labLambda.AutoSize = True
        Me.labLambda.Location = New System.Drawing.Point(6, 22)
        Me.labLambda.Name = "labLambda"
        Me.labLambda.Size = New System.Drawing.Size(45, 13)
        Me.labLambda.TabIndex = 2
        Me.labLambda.Text = "Lambda"
        '
        'txtLambda
        '
        Me.txtLambda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLambda.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BathtubCurveBindingSource, "Lambda", True))
        Me.txtLambda.Location = New System.Drawing.Point(82, 19)
        Me.txtLambda.Name = "txtLambda"
        Me.txtLambda.Size = New System.Drawing.Size(152, 20)
        Me.txtLambda.TabIndex = 1
        '
        'gbWearoutFailure
        '
        Me.gbWearoutFailure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbWearoutFailure.Controls.Add(Me.labC2)
        Me.gbWearoutFailure.Controls.Add(Me.txtC2)
        Me.gbWearoutFailure.Location = New System.Drawing.Point(3, 176)
        Me.gbWearoutFailure.Name = "gbWearoutFailure"
        Me.gbWearoutFailure.Size = New System.Drawing.Size(262, 56)
        Me.gbWearoutFailure.TabIndex = 1
        Me.gbWearoutFailure.TabStop = False
        Me.gbWearoutFailure.Text = "Section 3"
        '
        'labC2
        '
        Me.labC2.AutoSize = True
        Me.labC2.Location = New System.Drawing.Point(6, 22)
        Me.labC2.Name = "labC2"
        Me.labC2.Size = New System.Drawing.Size(20, 13)
        Me.labC2.TabIndex = 4
        Me.labC2.Text = "C2"
        '
        'txtC2
        '
        Me.txtC2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtC2.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BathtubCurveBindingSource, "C2", True))
        Me.txtC2.Location = New System.Drawing.Point(82, 19)
        Me.txtC2.Name = "txtC2"
        Me.txtC2.Size = New System.Drawing.Size(152, 20)
        Me.txtC2.TabIndex = 3
        '
        'BathtubInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.gbWearoutFailure)
        Me.Controls.Add(Me.gbSteadyFailure)
        Me.Controls.Add(Me.gbEarlyFailure)
        Me.MinimumSize = New System.Drawing.Size(159, 50)
        Me.Name = "BathtubInputControl"
        Me.Size = New System.Drawing.Size(268, 237)
        Me.gbEarlyFailure.ResumeLayout(False)
        Me.gbEarlyFailure.PerformLayout()
        CType(Me.BathtubCurveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSteadyFailure.ResumeLayout(False)
        Me.gbSteadyFailure.PerformLayout()
        Me.gbWearoutFailure.ResumeLayout(False)
        Me.gbWearoutFailure.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbEarlyFailure As System.Windows.Forms.GroupBox
    Friend WithEvents gbSteadyFailure As System.Windows.Forms.GroupBox
    Friend WithEvents gbWearoutFailure As System.Windows.Forms.GroupBox
    Friend WithEvents txtC0 As System.Windows.Forms.TextBox
    Friend WithEvents txtLambda As System.Windows.Forms.TextBox
    Friend WithEvents labLambda As System.Windows.Forms.Label
    Friend WithEvents labC1 As System.Windows.Forms.Label
    Friend WithEvents labC0 As System.Windows.Forms.Label
    Friend WithEvents txtC1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtT0 As System.Windows.Forms.TextBox
    Friend WithEvents labC2 As System.Windows.Forms.Label
    Friend WithEvents txtC2 As System.Windows.Forms.TextBox
    Friend WithEvents BathtubCurveBindingSource As System.Windows.Forms.BindingSource

End Class
