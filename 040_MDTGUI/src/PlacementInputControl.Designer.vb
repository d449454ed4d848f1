<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlacementInputControl
    Inherits Common.Distributions.GUI.DistributionInputControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        If myPlaceDist IsNot Nothing Then
            RemoveDistributionHandlers(myPlaceDist.InitialDistribution)
            RemoveDistributionHandlers(myPlaceDist.SubsequentDistribution)
        End If

        myPlaceDist = Nothing
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspInitDist = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspSubseqDist = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1SplitContainer1
        '
        '
        'C1SplitContainer1.Display
        '
        Me.C1SplitContainer1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspInitDist)
        Me.C1SplitContainer1.Panels.Add(Me.cspSubseqDist)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(301, 365)
        Me.C1SplitContainer1.TabIndex = 0
        '
        'cspInitDist
        '
        Me.cspInitDist.Height = 180
        Me.cspInitDist.Location = New System.Drawing.Point(0, 21)
        Me.cspInitDist.Name = "cspInitDist"
        Me.cspInitDist.Size = New System.Drawing.Size(301, 159)
        Me.cspInitDist.TabIndex = 0
        Me.cspInitDist.Text = "Initial Distribution"
        '
        'cspSubseqDist
        '
        Me.cspSubseqDist.Height = 181
        Me.cspSubseqDist.Location = New System.Drawing.Point(0, 205)
        Me.cspSubseqDist.Name = "cspSubseqDist"
        Me.cspSubseqDist.Size = New System.Drawing.Size(301, 160)
        Me.cspSubseqDist.TabIndex = 1
        Me.cspSubseqDist.Text = "Subsequent Distribution"
        '
        'PlacementInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "PlacementInputControl"
        Me.Size = New System.Drawing.Size(301, 365)
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents cspInitDist As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cspSubseqDist As C1.Win.C1SplitContainer.C1SplitterPanel

End Class
