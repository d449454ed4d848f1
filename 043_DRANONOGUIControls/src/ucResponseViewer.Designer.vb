<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseViewer
    Inherits ucViewManaged

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucResponseViewer))
        Me.ccdChooseResp = New C1.Win.C1Command.C1CommandDock()
        Me.cdtChooseResp = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpChooseResponse = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridRFSResps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrTooltip = New DRANONO.GUI.Controls.ucResponseViewer.ToolTipTimer(Me.components)
        CType(Me.ccdChooseResp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdChooseResp.SuspendLayout()
        CType(Me.cdtChooseResp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtChooseResp.SuspendLayout()
        Me.cdtpChooseResponse.SuspendLayout()
        CType(Me.gridRFSResps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ccdChooseResp
        '
        Me.ccdChooseResp.AllowFloat = False
        Me.ccdChooseResp.AutoDockBottom = False
        Me.ccdChooseResp.AutoDockRight = False
        Me.ccdChooseResp.AutoDockTop = False
        Me.ccdChooseResp.Controls.Add(Me.cdtChooseResp)
        Me.ccdChooseResp.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdChooseResp.Id = 1
        Me.ccdChooseResp.Location = New System.Drawing.Point(0, 0)
        Me.ccdChooseResp.Name = "ccdChooseResp"
        Me.ccdChooseResp.Size = New System.Drawing.Size(300, 698)
        '
        'cdtChooseResp
        '
        Me.cdtChooseResp.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtChooseResp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtChooseResp.CanAutoHide = True
        Me.cdtChooseResp.CanMoveTabs = True
        Me.cdtChooseResp.Controls.Add(Me.cdtpChooseResponse)
        Me.cdtChooseResp.Location = New System.Drawing.Point(0, 0)
        Me.cdtChooseResp.Name = "cdtChooseResp"
        Me.cdtChooseResp.ShowCaption = True
        Me.cdtChooseResp.ShowSingleTab = False
        Me.cdtChooseResp.Size = New System.Drawing.Size(300, 698)
        Me.cdtChooseResp.TabIndex = 0
        Me.cdtChooseResp.TabsSpacing = 0
        Me.cdtChooseResp.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'cdtpChooseResponse
        '
        Me.cdtpChooseResponse.CaptionVisible = True
        Me.cdtpChooseResponse.Controls.Add(Me.gridRFSResps)
        Me.cdtpChooseResponse.Location = New System.Drawing.Point(0, 0)
        Me.cdtpChooseResponse.Name = "cdtpChooseResponse"
        Me.cdtpChooseResponse.Size = New System.Drawing.Size(297, 697)
        Me.cdtpChooseResponse.TabIndex = 0
        Me.cdtpChooseResponse.Text = "Choose Response"
        '
        'gridRFSResps
        '
        Me.gridRFSResps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRFSResps.AllowFiltering = True
        Me.gridRFSResps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridRFSResps.AutoClipboard = True
        Me.gridRFSResps.AutoGenerateColumns = False
        Me.gridRFSResps.ColumnInfo = "1,0,0,0,0,85,Columns:0{Name:""ChooseResponse"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridRFSResps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRFSResps.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridRFSResps.ExtendLastCol = True
        Me.gridRFSResps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridRFSResps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRFSResps.Location = New System.Drawing.Point(0, 24)
        Me.gridRFSResps.Name = "gridRFSResps"
        Me.gridRFSResps.Rows.Count = 0
        Me.gridRFSResps.Rows.DefaultSize = 17
        Me.gridRFSResps.Rows.Fixed = 0
        Me.gridRFSResps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.gridRFSResps.Size = New System.Drawing.Size(297, 673)
        Me.gridRFSResps.StyleInfo = resources.GetString("gridRFSResps.StyleInfo")
        Me.gridRFSResps.TabIndex = 1
        Me.gridRFSResps.Tree.Column = 0
        Me.gridRFSResps.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ucResponseViewer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdChooseResp)
        Me.Name = "ucResponseViewer"
        Me.Size = New System.Drawing.Size(923, 698)
        CType(Me.ccdChooseResp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdChooseResp.ResumeLayout(False)
        CType(Me.cdtChooseResp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtChooseResp.ResumeLayout(False)
        Me.cdtpChooseResponse.ResumeLayout(False)
        CType(Me.gridRFSResps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ccdChooseResp As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtChooseResp As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpChooseResponse As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Protected Friend WithEvents gridRFSResps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tmrTooltip As ucResponseViewer.ToolTipTimer

End Class
