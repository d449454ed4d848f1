Imports DRANONO.GUI.Controls
Imports C1.Win.C1Chart
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucMSCInvestmentOutput
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMSCInvestmentOutput))
        Me.gridContInvestments = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ContInvestmentsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspContinuousInvestments = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspDERInvestments = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridDERInvestments = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DERInvestmentsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspWindInvestments = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridWindInvestments = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WindInvestmentsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridContInvestments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.cspContinuousInvestments.SuspendLayout()
        Me.cspDERInvestments.SuspendLayout()
        CType(Me.gridDERInvestments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DERInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspWindInvestments.SuspendLayout()
        CType(Me.gridWindInvestments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WindInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridContInvestments
        '
        Me.gridContInvestments.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridContInvestments.AllowEditing = False
        Me.gridContInvestments.AutoGenerateColumns = False
        Me.gridContInvestments.ColumnInfo = resources.GetString("gridContInvestments.ColumnInfo")
        Me.gridContInvestments.DataSource = Me.ContInvestmentsBindingSource
        Me.gridContInvestments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridContInvestments.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridContInvestments.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridContInvestments.Location = New System.Drawing.Point(0, 0)
        Me.gridContInvestments.Name = "gridContInvestments"
        Me.gridContInvestments.NewRowWatermark = "double-click or type to add new"
        Me.gridContInvestments.Rows.Count = 1
        Me.gridContInvestments.Rows.DefaultSize = 19
        Me.gridContInvestments.Size = New System.Drawing.Size(524, 99)
        Me.gridContInvestments.StyleInfo = resources.GetString("gridContInvestments.StyleInfo")
        Me.gridContInvestments.TabIndex = 1
        '
        'ContInvestmentsBindingSource
        '
        Me.ContInvestmentsBindingSource.DataSource = GetType(MSCInvestmentOutput)
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.cspContinuousInvestments)
        Me.C1SplitContainer1.Panels.Add(Me.cspDERInvestments)
        Me.C1SplitContainer1.Panels.Add(Me.cspWindInvestments)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(524, 373)
        Me.C1SplitContainer1.TabIndex = 2
        '
        'cspContinuousInvestments
        '
        Me.cspContinuousInvestments.Controls.Add(Me.gridContInvestments)
        Me.cspContinuousInvestments.Height = 120
        Me.cspContinuousInvestments.Location = New System.Drawing.Point(0, 21)
        Me.cspContinuousInvestments.Name = "cspContinuousInvestments"
        Me.cspContinuousInvestments.Size = New System.Drawing.Size(524, 99)
        Me.cspContinuousInvestments.SizeRatio = 32.52R
        Me.cspContinuousInvestments.TabIndex = 0
        Me.cspContinuousInvestments.Text = "Continuous Investments"
        '
        'cspDERInvestments
        '
        Me.cspDERInvestments.Controls.Add(Me.gridDERInvestments)
        Me.cspDERInvestments.Height = 117
        Me.cspDERInvestments.Location = New System.Drawing.Point(0, 145)
        Me.cspDERInvestments.Name = "cspDERInvestments"
        Me.cspDERInvestments.Size = New System.Drawing.Size(524, 96)
        Me.cspDERInvestments.SizeRatio = 47.917R
        Me.cspDERInvestments.TabIndex = 1
        Me.cspDERInvestments.Text = "DER Investments"
        '
        'gridDERInvestments
        '
        Me.gridDERInvestments.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDERInvestments.AllowEditing = False
        Me.gridDERInvestments.AutoGenerateColumns = False
        Me.gridDERInvestments.ColumnInfo = resources.GetString("gridDERInvestments.ColumnInfo")
        Me.gridDERInvestments.DataSource = Me.DERInvestmentsBindingSource
        Me.gridDERInvestments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDERInvestments.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridDERInvestments.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDERInvestments.Location = New System.Drawing.Point(0, 0)
        Me.gridDERInvestments.Name = "gridDERInvestments"
        Me.gridDERInvestments.NewRowWatermark = "double-click or type to add new"
        Me.gridDERInvestments.Rows.Count = 1
        Me.gridDERInvestments.Rows.DefaultSize = 19
        Me.gridDERInvestments.Size = New System.Drawing.Size(524, 96)
        Me.gridDERInvestments.StyleInfo = resources.GetString("gridDERInvestments.StyleInfo")
        Me.gridDERInvestments.TabIndex = 5
        '
        'DERInvestmentsBindingSource
        '
        Me.DERInvestmentsBindingSource.DataSource = GetType(MSCInvestmentOutput)
        '
        'cspWindInvestments
        '
        Me.cspWindInvestments.Controls.Add(Me.gridWindInvestments)
        Me.cspWindInvestments.Height = 128
        Me.cspWindInvestments.Location = New System.Drawing.Point(0, 266)
        Me.cspWindInvestments.Name = "cspWindInvestments"
        Me.cspWindInvestments.Size = New System.Drawing.Size(524, 107)
        Me.cspWindInvestments.TabIndex = 2
        Me.cspWindInvestments.Text = "Wind Investments"
        '
        'gridWindInvestments
        '
        Me.gridWindInvestments.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridWindInvestments.AllowEditing = False
        Me.gridWindInvestments.AutoGenerateColumns = False
        Me.gridWindInvestments.ColumnInfo = resources.GetString("gridWindInvestments.ColumnInfo")
        Me.gridWindInvestments.DataSource = Me.WindInvestmentsBindingSource
        Me.gridWindInvestments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWindInvestments.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridWindInvestments.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridWindInvestments.Location = New System.Drawing.Point(0, 0)
        Me.gridWindInvestments.Name = "gridWindInvestments"
        Me.gridWindInvestments.NewRowWatermark = "double-click or type to add new"
        Me.gridWindInvestments.Rows.Count = 1
        Me.gridWindInvestments.Rows.DefaultSize = 19
        Me.gridWindInvestments.Size = New System.Drawing.Size(524, 107)
        Me.gridWindInvestments.StyleInfo = resources.GetString("gridWindInvestments.StyleInfo")
        Me.gridWindInvestments.TabIndex = 6
        '
        'WindInvestmentsBindingSource
        '
        Me.WindInvestmentsBindingSource.DataSource = GetType(MSCInvestmentOutput)
        '
        'ucMSCInvestmentOutput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "ucMSCInvestmentOutput"
        Me.Size = New System.Drawing.Size(524, 373)
        CType(Me.gridContInvestments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.cspContinuousInvestments.ResumeLayout(False)
        Me.cspDERInvestments.ResumeLayout(False)
        CType(Me.gridDERInvestments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DERInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspWindInvestments.ResumeLayout(False)
        CType(Me.gridWindInvestments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WindInvestmentsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridContInvestments As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ContInvestmentsBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspContinuousInvestments As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspDERInvestments As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridDERInvestments As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DERInvestmentsBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cspWindInvestments As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridWindInvestments As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents WindInvestmentsBindingSource As BindingSource
End Class
