<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucResponseValuesChart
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucResponseValuesChart))
        Dim CentralTabMinimumSize1 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize2 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Me.cddcRespValY1 = New C1.Win.C1Input.C1DropDownControl()
        Me.panChooseSpecs = New System.Windows.Forms.Panel()
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SpecificationsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridRealizations = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DesignOptionRealizationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.C1CommandDock1 = New C1.Win.C1Command.C1CommandDock()
        Me.C1DockingTab1 = New C1.Win.C1Command.C1DockingTab()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.SpecificationDBDataSet1 = New SpecificationDBDataSet()
        Me.C1CommandDock2 = New C1.Win.C1Command.C1CommandDock()
        Me.tbResponseVals = New C1.Win.C1Command.C1ToolBar()
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder()
        Me.C1CommandControl1 = New C1.Win.C1Command.C1CommandControl()
        Me.lbRespValY1 = New System.Windows.Forms.Label()
        Me.C1CommandControl2 = New C1.Win.C1Command.C1CommandControl()
        Me.C1CommandControl4 = New C1.Win.C1Command.C1CommandControl()
        Me.lbRespValY2 = New System.Windows.Forms.Label()
        Me.C1CommandControl5 = New C1.Win.C1Command.C1CommandControl()
        Me.cddcRespValY2 = New C1.Win.C1Input.C1DropDownControl()
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.chrtRespVals = New C1.Win.C1Chart.C1Chart()
        CType(Me.cddcRespValY1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panChooseSpecs.SuspendLayout()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpecificationsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DesignOptionRealizationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1CommandDock1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1CommandDock1.SuspendLayout()
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTab1.SuspendLayout()
        Me.C1DockingTabPage1.SuspendLayout()
        CType(Me.SpecificationDBDataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1CommandDock2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1CommandDock2.SuspendLayout()
        Me.tbResponseVals.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcRespValY2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chrtRespVals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cddcRespValY1
        '
        Me.cddcRespValY1.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcRespValY1.Location = New System.Drawing.Point(35, 4)
        Me.cddcRespValY1.Name = "cddcRespValY1"
        Me.cddcRespValY1.Size = New System.Drawing.Size(134, 20)
        Me.cddcRespValY1.TabIndex = 10
        Me.cddcRespValY1.Tag = Nothing
        Me.cddcRespValY1.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'panChooseSpecs
        '
        Me.panChooseSpecs.Controls.Add(Me.gridSpecs)
        Me.panChooseSpecs.Controls.Add(Me.gridRealizations)
        Me.panChooseSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panChooseSpecs.Location = New System.Drawing.Point(0, 24)
        Me.panChooseSpecs.Name = "panChooseSpecs"
        Me.panChooseSpecs.Size = New System.Drawing.Size(992, 225)
        Me.panChooseSpecs.TabIndex = 0
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSpecs.AllowFiltering = True
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.DataSource = Me.SpecificationsBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.Location = New System.Drawing.Point(0, 0)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.Rows.Count = 1
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Size = New System.Drawing.Size(992, 225)
        Me.gridSpecs.TabIndex = 2
        '
        'SpecificationsBindingSource
        '
        Me.SpecificationsBindingSource.DataSource = GetType(Specification)
        '
        'gridRealizations
        '
        Me.gridRealizations.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridRealizations.AllowFiltering = True
        Me.gridRealizations.AutoGenerateColumns = False
        Me.gridRealizations.ColumnInfo = resources.GetString("gridRealizations.ColumnInfo")
        Me.gridRealizations.DataSource = Me.DesignOptionRealizationBindingSource
        Me.gridRealizations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRealizations.ExtendLastCol = True
        Me.gridRealizations.Location = New System.Drawing.Point(0, 0)
        Me.gridRealizations.Name = "gridRealizations"
        Me.gridRealizations.Rows.Count = 1
        Me.gridRealizations.Rows.DefaultSize = 19
        Me.gridRealizations.Size = New System.Drawing.Size(992, 225)
        Me.gridRealizations.TabIndex = 1
        '
        'DesignOptionRealizationBindingSource
        '
        Me.DesignOptionRealizationBindingSource.DataSource = GetType(MicrogridDesignOptionRealization)
        '
        'C1CommandDock1
        '
        CentralTabMinimumSize1.Width = 20
        CentralTabMinimumSize1.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.C1CommandDock1.CentralTabMinimumSize = CentralTabMinimumSize1
        Me.C1CommandDock1.Controls.Add(Me.C1DockingTab1)
        Me.C1CommandDock1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.C1CommandDock1.Id = 1
        Me.C1CommandDock1.Location = New System.Drawing.Point(0, 604)
        Me.C1CommandDock1.Name = "C1CommandDock1"
        Me.C1CommandDock1.Size = New System.Drawing.Size(992, 253)
        '
        'C1DockingTab1
        '
        Me.C1DockingTab1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.C1DockingTab1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1DockingTab1.CanAutoHide = True
        Me.C1DockingTab1.CanMoveTabs = True
        Me.C1DockingTab1.Controls.Add(Me.C1DockingTabPage1)
        Me.C1DockingTab1.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTab1.Name = "C1DockingTab1"
        Me.C1DockingTab1.ShowCaption = True
        Me.C1DockingTab1.ShowTabs = False
        Me.C1DockingTab1.Size = New System.Drawing.Size(992, 253)
        Me.C1DockingTab1.TabIndex = 0
        Me.C1DockingTab1.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Stretch
        Me.C1DockingTab1.TabsSpacing = 0
        Me.C1DockingTab1.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.CaptionVisible = True
        Me.C1DockingTabPage1.Controls.Add(Me.panChooseSpecs)
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(0, 3)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(992, 249)
        Me.C1DockingTabPage1.TabIndex = 0
        Me.C1DockingTabPage1.Text = "X Axis Values"
        '
        'SpecificationDBDataSet1
        '
        Me.SpecificationDBDataSet1.DataSetName = "SpecificationDBDataSet"
        Me.SpecificationDBDataSet1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'C1CommandDock2
        '
        CentralTabMinimumSize2.Width = 20
        CentralTabMinimumSize2.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.C1CommandDock2.CentralTabMinimumSize = CentralTabMinimumSize2
        Me.C1CommandDock2.Controls.Add(Me.tbResponseVals)
        Me.C1CommandDock2.Id = 1
        Me.C1CommandDock2.Location = New System.Drawing.Point(0, 0)
        Me.C1CommandDock2.Name = "C1CommandDock2"
        Me.C1CommandDock2.Size = New System.Drawing.Size(992, 32)
        '
        'tbResponseVals
        '
        Me.tbResponseVals.AccessibleName = "Tool Bar"
        Me.tbResponseVals.CommandHolder = Me.C1CommandHolder1
        Me.tbResponseVals.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink2, Me.C1CommandLink3, Me.C1CommandLink5})
        Me.tbResponseVals.Controls.Add(Me.lbRespValY1)
        Me.tbResponseVals.Controls.Add(Me.lbRespValY2)
        Me.tbResponseVals.Controls.Add(Me.cddcRespValY1)
        Me.tbResponseVals.Controls.Add(Me.cddcRespValY2)
        Me.tbResponseVals.Location = New System.Drawing.Point(3, 0)
        Me.tbResponseVals.Name = "tbResponseVals"
        Me.tbResponseVals.Size = New System.Drawing.Size(332, 28)
        Me.tbResponseVals.Text = "C1ToolBar1"
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl1)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl2)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl4)
        Me.C1CommandHolder1.Commands.Add(Me.C1CommandControl5)
        Me.C1CommandHolder1.Owner = Me
        '
        'C1CommandControl1
        '
        Me.C1CommandControl1.Control = Me.lbRespValY1
        Me.C1CommandControl1.Name = "C1CommandControl1"
        Me.C1CommandControl1.ShortcutText = ""
        Me.C1CommandControl1.Virgin = False
        '
        'lbRespValY1
        '
        Me.lbRespValY1.AutoSize = True
        Me.lbRespValY1.BackColor = System.Drawing.SystemColors.Control
        Me.lbRespValY1.Location = New System.Drawing.Point(10, 7)
        Me.lbRespValY1.Name = "lbRespValY1"
        Me.lbRespValY1.Size = New System.Drawing.Size(23, 13)
        Me.lbRespValY1.TabIndex = 27
        Me.lbRespValY1.Text = "Y1:"
        '
        'C1CommandControl2
        '
        Me.C1CommandControl2.Control = Me.cddcRespValY1
        Me.C1CommandControl2.Name = "C1CommandControl2"
        Me.C1CommandControl2.ShortcutText = ""
        Me.C1CommandControl2.Virgin = False
        '
        'C1CommandControl4
        '
        Me.C1CommandControl4.Control = Me.lbRespValY2
        Me.C1CommandControl4.Name = "C1CommandControl4"
        Me.C1CommandControl4.ShortcutText = ""
        Me.C1CommandControl4.Virgin = False
        '
        'lbRespValY2
        '
        Me.lbRespValY2.AutoSize = True
        Me.lbRespValY2.BackColor = System.Drawing.SystemColors.Control
        Me.lbRespValY2.Location = New System.Drawing.Point(171, 7)
        Me.lbRespValY2.Name = "lbRespValY2"
        Me.lbRespValY2.Size = New System.Drawing.Size(23, 13)
        Me.lbRespValY2.TabIndex = 27
        Me.lbRespValY2.Text = "Y2:"
        '
        'C1CommandControl5
        '
        Me.C1CommandControl5.Control = Me.cddcRespValY2
        Me.C1CommandControl5.Name = "C1CommandControl5"
        Me.C1CommandControl5.ShortcutText = ""
        Me.C1CommandControl5.Virgin = False
        '
        'cddcRespValY2
        '
        Me.cddcRespValY2.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcRespValY2.Location = New System.Drawing.Point(196, 4)
        Me.cddcRespValY2.Name = "cddcRespValY2"
        Me.cddcRespValY2.Size = New System.Drawing.Size(134, 20)
        Me.cddcRespValY2.TabIndex = 11
        Me.cddcRespValY2.Tag = Nothing
        Me.cddcRespValY2.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.C1CommandControl1
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.C1CommandControl2
        Me.C1CommandLink2.SortOrder = 1
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.C1CommandControl4
        Me.C1CommandLink3.SortOrder = 2
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.C1CommandControl5
        Me.C1CommandLink5.SortOrder = 3
        '
        'toolTip
        '
        Me.toolTip.AutoPopDelay = 500000
        Me.toolTip.BackColor = System.Drawing.SystemColors.ControlLight
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'chrtRespVals
        '
        Me.chrtRespVals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtRespVals.Location = New System.Drawing.Point(0, 32)
        Me.chrtRespVals.Name = "chrtRespVals"
        Me.chrtRespVals.PropBag = resources.GetString("chrtRespVals.PropBag")
        Me.chrtRespVals.Size = New System.Drawing.Size(992, 572)
        Me.chrtRespVals.TabIndex = 24
        Me.chrtRespVals.ToolTip.Enabled = True
        '
        'ucResponseValuesChart
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.chrtRespVals)
        Me.Controls.Add(Me.C1CommandDock1)
        Me.Controls.Add(Me.C1CommandDock2)
        Me.Name = "ucResponseValuesChart"
        Me.Size = New System.Drawing.Size(992, 857)
        CType(Me.cddcRespValY1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panChooseSpecs.ResumeLayout(False)
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpecificationsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRealizations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DesignOptionRealizationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1CommandDock1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1CommandDock1.ResumeLayout(False)
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTab1.ResumeLayout(False)
        Me.C1DockingTabPage1.ResumeLayout(False)
        CType(Me.SpecificationDBDataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1CommandDock2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1CommandDock2.ResumeLayout(False)
        Me.tbResponseVals.ResumeLayout(False)
        Me.tbResponseVals.PerformLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcRespValY2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chrtRespVals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    'GENERATED CONTROL DECLARATIONS START
    Protected Friend WithEvents panChooseSpecs As System.Windows.Forms.Panel
    Protected Friend WithEvents gridRealizations As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents C1CommandDock1 As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents C1DockingTab1 As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents C1DockingTabPage1 As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcRespValY1 As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents C1CommandDock2 As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents tbResponseVals As C1.Win.C1Command.C1ToolBar
    Protected Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Protected Friend WithEvents lbRespValY1 As System.Windows.Forms.Label
    Protected Friend WithEvents cddcRespValY2 As C1.Win.C1Input.C1DropDownControl
    Private WithEvents SpecificationsBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents DesignOptionRealizationBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents SpecificationDBDataSet1 As SpecificationDBDataSet
    Protected Friend WithEvents C1CommandControl1 As C1.Win.C1Command.C1CommandControl
    Protected Friend WithEvents C1CommandControl2 As C1.Win.C1Command.C1CommandControl
    Protected Friend WithEvents C1CommandControl4 As C1.Win.C1Command.C1CommandControl
    Protected Friend WithEvents lbRespValY2 As System.Windows.Forms.Label
    Protected Friend WithEvents C1CommandControl5 As C1.Win.C1Command.C1CommandControl
    Protected Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Protected Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Protected Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Protected Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents chrtRespVals As C1.Win.C1Chart.C1Chart
    'GENERATED CONTROL DECLARATIONS FINISH
End Class
