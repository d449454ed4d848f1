<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseRawPlot
    Inherits DRANONO.GUI.Controls.ucResponseViewPlot

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucResponseRawPlot))
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSingleValue = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.chrtSingValC1 = New C1.Win.C1Chart.C1Chart()
        Me.cspCumulative = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.chrtCumRespsC1 = New C1.Win.C1Chart.C1Chart()
        Me.cspPerPeriod = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.chrtPerRespsC1 = New C1.Win.C1Chart.C1Chart()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspSingleValue.SuspendLayout()
        CType(Me.chrtSingValC1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspCumulative.SuspendLayout()
        CType(Me.chrtCumRespsC1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspPerPeriod.SuspendLayout()
        CType(Me.chrtPerRespsC1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscMain.Location = New System.Drawing.Point(0, 0)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspSingleValue)
        Me.cscMain.Panels.Add(Me.cspCumulative)
        Me.cscMain.Panels.Add(Me.cspPerPeriod)
        Me.cscMain.Size = New System.Drawing.Size(1102, 786)
        Me.cscMain.TabIndex = 4
        '
        'cspSingleValue
        '
        Me.cspSingleValue.Collapsible = True
        Me.cspSingleValue.Controls.Add(Me.chrtSingValC1)
        Me.cspSingleValue.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspSingleValue.Height = 786
        Me.cspSingleValue.Location = New System.Drawing.Point(842, 21)
        Me.cspSingleValue.Name = "cspSingleValue"
        Me.cspSingleValue.ResizeWhileDragging = True
        Me.cspSingleValue.Size = New System.Drawing.Size(260, 765)
        Me.cspSingleValue.SizeRatio = 24.317R
        Me.cspSingleValue.TabIndex = 0
        Me.cspSingleValue.Text = "Single Value Response"
        Me.cspSingleValue.Width = 267
        '
        'chrtSingValC1
        '
        Me.chrtSingValC1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.chrtSingValC1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtSingValC1.ForeColor = System.Drawing.Color.Black
        Me.chrtSingValC1.Location = New System.Drawing.Point(0, 0)
        Me.chrtSingValC1.Name = "chrtSingValC1"
        Me.chrtSingValC1.PropBag = resources.GetString("chrtSingValC1.PropBag")
        Me.chrtSingValC1.Size = New System.Drawing.Size(260, 765)
        Me.chrtSingValC1.TabIndex = 0
        '
        'cspCumulative
        '
        Me.cspCumulative.Collapsible = True
        Me.cspCumulative.Controls.Add(Me.chrtCumRespsC1)
        Me.cspCumulative.Height = 394
        Me.cspCumulative.Location = New System.Drawing.Point(0, 21)
        Me.cspCumulative.Name = "cspCumulative"
        Me.cspCumulative.ResizeWhileDragging = True
        Me.cspCumulative.Size = New System.Drawing.Size(831, 366)
        Me.cspCumulative.SizeRatio = 50.357R
        Me.cspCumulative.TabIndex = 1
        Me.cspCumulative.Text = "Cumulative Responses"
        '
        'chrtCumRespsC1
        '
        Me.chrtCumRespsC1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtCumRespsC1.ForeColor = System.Drawing.Color.Black
        Me.chrtCumRespsC1.Location = New System.Drawing.Point(0, 0)
        Me.chrtCumRespsC1.Name = "chrtCumRespC1"
        Me.chrtCumRespsC1.PropBag = resources.GetString("chrtCumRespC1.PropBag")
        Me.chrtCumRespsC1.Size = New System.Drawing.Size(831, 366)
        Me.chrtCumRespsC1.TabIndex = 0
        '
        'cspPerPeriod
        '
        Me.cspPerPeriod.Collapsible = True
        Me.cspPerPeriod.Controls.Add(Me.chrtPerRespsC1)
        Me.cspPerPeriod.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspPerPeriod.Location = New System.Drawing.Point(0, 419)
        Me.cspPerPeriod.Name = "cspPerPeriod"
        Me.cspPerPeriod.ResizeWhileDragging = True
        Me.cspPerPeriod.Size = New System.Drawing.Size(831, 367)
        Me.cspPerPeriod.TabIndex = 2
        Me.cspPerPeriod.Text = "Per Period Responses"
        Me.cspPerPeriod.Width = 831
        '
        'chrtPerRespsC1
        '
        Me.chrtPerRespsC1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtPerRespsC1.ForeColor = System.Drawing.Color.Black
        Me.chrtPerRespsC1.Location = New System.Drawing.Point(0, 0)
        Me.chrtPerRespsC1.Name = "chrtPerRespsC1"
        Me.chrtPerRespsC1.PropBag = resources.GetString("chrtPerRespsC1.PropBag")
        Me.chrtPerRespsC1.Size = New System.Drawing.Size(831, 367)
        Me.chrtPerRespsC1.TabIndex = 0
        '
        'ucResponseRawPlot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cscMain)
        Me.Name = "ucResponseRawPlot"
        Me.Size = New System.Drawing.Size(1102, 786)
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspSingleValue.ResumeLayout(False)
        CType(Me.chrtSingValC1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspCumulative.ResumeLayout(False)
        CType(Me.chrtCumRespsC1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspPerPeriod.ResumeLayout(False)
        CType(Me.chrtPerRespsC1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSingleValue As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspCumulative As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPerPeriod As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents chrtSingValC1 As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents chrtPerRespsC1 As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents chrtCumRespsC1 As C1.Win.C1Chart.C1Chart

End Class
