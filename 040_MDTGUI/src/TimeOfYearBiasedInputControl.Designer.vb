Imports System.Windows.Forms.Layout
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimeOfYearBiasedInputControl
    Inherits Common.Distributions.GUI.DistributionInputControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        'Remove Handlers
        RemoveDistributionHandlers(myToyBiasDist?.BasisDistribution)
        RemoveDistributionHandlers(myToyBiasDist?.TimeOfYearDistribution)

        myToyBiasDist = Nothing
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspNumYears = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspTimeOfYear = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.txtMean = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.labMean = New System.Windows.Forms.Label()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 28)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspNumYears)
        Me.cscMain.Panels.Add(Me.cspTimeOfYear)
        Me.cscMain.Size = New System.Drawing.Size(328, 318)
        Me.cscMain.TabIndex = 0
        '
        'cspNumYears
        '
        Me.cspNumYears.Height = 157
        Me.cspNumYears.Location = New System.Drawing.Point(0, 21)
        Me.cspNumYears.Name = "cspNumYears"
        Me.cspNumYears.Size = New System.Drawing.Size(328, 136)
        Me.cspNumYears.TabIndex = 0
        Me.cspNumYears.Text = "Number of Years Distribution"
        '
        'cspTimeOfYear
        '
        Me.cspTimeOfYear.Height = 157
        Me.cspTimeOfYear.Location = New System.Drawing.Point(0, 182)
        Me.cspTimeOfYear.Name = "cspTimeOfYear"
        Me.cspTimeOfYear.Size = New System.Drawing.Size(328, 136)
        Me.cspTimeOfYear.TabIndex = 1
        Me.cspTimeOfYear.Text = "Time of Year Distribution"
        '
        'txtMean
        '
        Me.txtMean.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMean.Location = New System.Drawing.Point(121, 3)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.ReadOnly = True
        Me.txtMean.Size = New System.Drawing.Size(204, 20)
        Me.txtMean.TabIndex = 1
        Me.txtMean.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.labMean)
        Me.Panel1.Controls.Add(Me.txtMean)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(328, 28)
        Me.Panel1.TabIndex = 2
        '
        'labMean
        '
        Me.labMean.AutoSize = True
        Me.labMean.Location = New System.Drawing.Point(3, 6)
        Me.labMean.Name = "labMean"
        Me.labMean.Size = New System.Drawing.Size(106, 13)
        Me.labMean.TabIndex = 2
        Me.labMean.Text = "Estimated Mean (hrs)"
        '
        'TimeOfYearBiasedInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscMain)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "TimeOfYearBiasedInputControl"
        Me.Size = New System.Drawing.Size(328, 346)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents cspNumYears As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cspTimeOfYear As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents txtMean As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents labMean As Label
End Class
