<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBusWizardMain
    Inherits MDT.GUI.frmWizardBase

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBusWizardMain))
        Me.btnPrevBus = New System.Windows.Forms.Button()
        Me.cmsMoveBus = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnNextBus = New System.Windows.Forms.Button()
        Me.splitInputProps = New System.Windows.Forms.SplitContainer()
        Me.ucPropGrid = New MDT.GUI.ucPropertiesGrid()
        Me.panBusProps = New System.Windows.Forms.Panel()
        Me.gridBusProps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.BusBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.splitBusProps = New System.Windows.Forms.Splitter()
        Me.panControls.SuspendLayout()
        Me.cdtpTasks.SuspendLayout()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbpInput.SuspendLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbMain.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.cdtpMain.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpErrors.SuspendLayout()
        CType(Me.splitInputProps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitInputProps.Panel1.SuspendLayout()
        Me.splitInputProps.Panel2.SuspendLayout()
        Me.splitInputProps.SuspendLayout()
        Me.panBusProps.SuspendLayout()
        CType(Me.gridBusProps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.btnNextBus)
        Me.panControls.Controls.Add(Me.btnPrevBus)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnNextForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnFinish, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevBus, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnNextBus, 0)
        '
        'toolTip
        '
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        '
        'legTasks
        '
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Common.Logging.Log)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        '
        'labTasks
        '
        Me.labTasks.Image = CType(resources.GetObject("labTasks.Image"), System.Drawing.Image)
        Me.labTasks.Text = "              Task Report"
        Me.toolTip.SetToolTip(Me.labTasks, "To create Tasks, add ""TODO"" messages to the notes of any item (ex. ""TODO: Comple" & _
        "te this entry."").")
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input"
        Me.nbpInput.Controls.Add(Me.splitInputProps)
        Me.nbpInput.Size = New System.Drawing.Size(295, 502)
        Me.nbpInput.Controls.SetChildIndex(Me.splitInputProps, 0)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Size = New System.Drawing.Size(295, 502)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Size = New System.Drawing.Size(295, 502)
        '
        'legMain
        '
        Me.legMain.Location = New System.Drawing.Point(0, 48)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(837, 125)
        '
        'wgInput
        '
        Me.wgInput.Location = New System.Drawing.Point(0, 0)
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Size = New System.Drawing.Size(295, 191)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf
        '
        'nbMain
        '
        Me.nbMain.ShowOptionsMenu = False
        Me.nbMain.Size = New System.Drawing.Size(297, 641)
        Me.nbMain.Style.Panel.Header.Background = System.Drawing.SystemColors.ControlLight
        Me.nbMain.Style.Panel.Header.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Panel.Header.Height = 1
        Me.nbMain.Style.Section.Header.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Section.Header.Height = 24
        Me.nbMain.Style.Separator.LightColor = System.Drawing.SystemColors.InactiveBorder
        Me.nbMain.Style.Separator.NormalColor = System.Drawing.SystemColors.ActiveBorder
        '
        'cdtpMain
        '
        Me.cdtpMain.Text = "Input"
        '
        'cdtBottom
        '
        Me.cdtBottom.SelectedIndex = 1
        '
        'btnPrevBus
        '
        Me.btnPrevBus.AutoSize = True
        Me.btnPrevBus.ContextMenuStrip = Me.cmsMoveBus
        Me.btnPrevBus.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPrevBus.Location = New System.Drawing.Point(0, 0)
        Me.btnPrevBus.MaximumSize = New System.Drawing.Size(0, 23)
        Me.btnPrevBus.Name = "btnPrevBus"
        Me.btnPrevBus.Size = New System.Drawing.Size(79, 23)
        Me.btnPrevBus.TabIndex = 5
        Me.btnPrevBus.Text = "Previous Bus"
        Me.btnPrevBus.UseVisualStyleBackColor = True
        '
        'cmsMoveBus
        '
        Me.cmsMoveBus.Name = "cmsMoveBus"
        Me.cmsMoveBus.Size = New System.Drawing.Size(61, 4)
        '
        'btnNextBus
        '
        Me.btnNextBus.AutoSize = True
        Me.btnNextBus.ContextMenuStrip = Me.cmsMoveBus
        Me.btnNextBus.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnNextBus.Location = New System.Drawing.Point(79, 0)
        Me.btnNextBus.MaximumSize = New System.Drawing.Size(0, 23)
        Me.btnNextBus.Name = "btnNextBus"
        Me.btnNextBus.Size = New System.Drawing.Size(60, 23)
        Me.btnNextBus.TabIndex = 6
        Me.btnNextBus.Text = "Next Bus"
        Me.btnNextBus.UseVisualStyleBackColor = True
        '
        'splitInputProps
        '
        Me.splitInputProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitInputProps.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitInputProps.Location = New System.Drawing.Point(0, 25)
        Me.splitInputProps.Name = "splitInputProps"
        Me.splitInputProps.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitInputProps.Panel1
        '
        Me.splitInputProps.Panel1.Controls.Add(Me.wgInput)
        '
        'splitInputProps.Panel2
        '
        Me.splitInputProps.Panel2.Controls.Add(Me.ucPropGrid)
        Me.splitInputProps.Size = New System.Drawing.Size(295, 477)
        Me.splitInputProps.SplitterDistance = 191
        Me.splitInputProps.TabIndex = 3
        '
        'ucPropGrid
        '
        Me.ucPropGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucPropGrid.EventsSuspended = False
        Me.ucPropGrid.Location = New System.Drawing.Point(0, 0)
        Me.ucPropGrid.Name = "ucPropGrid"
        Me.ucPropGrid.SelectedObject = Nothing
        Me.ucPropGrid.ShowUnitsColumn = True
        Me.ucPropGrid.Size = New System.Drawing.Size(295, 282)
        Me.ucPropGrid.StoredExpansionStates = Nothing
        Me.ucPropGrid.TabIndex = 0
        Me.ucPropGrid.ViewManager = Nothing
        '
        'panBusProps
        '
        Me.panBusProps.Controls.Add(Me.gridBusProps)
        Me.panBusProps.Dock = System.Windows.Forms.DockStyle.Top
        Me.panBusProps.Location = New System.Drawing.Point(300, 49)
        Me.panBusProps.Name = "panBusProps"
        Me.panBusProps.Size = New System.Drawing.Size(837, 90)
        Me.panBusProps.TabIndex = 19
        '
        'gridBusProps
        '
        Me.gridBusProps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridBusProps.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridBusProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridBusProps.AutoClipboard = True
        Me.gridBusProps.AutoGenerateColumns = False
        Me.gridBusProps.ColumnInfo = resources.GetString("gridBusProps.ColumnInfo")
        Me.gridBusProps.DataSource = Me.BusBindingSource
        Me.gridBusProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBusProps.ExtendLastCol = True
        Me.gridBusProps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBusProps.Location = New System.Drawing.Point(0, 0)
        Me.gridBusProps.Name = "gridBusProps"
        Me.gridBusProps.Rows.Count = 2
        Me.gridBusProps.Rows.DefaultSize = 19
        Me.gridBusProps.Rows.Fixed = 2
        Me.gridBusProps.Size = New System.Drawing.Size(837, 90)
        Me.gridBusProps.StyleInfo = resources.GetString("gridBusProps.StyleInfo")
        Me.gridBusProps.TabIndex = 0
        '
        'BusBindingSource
        '
        Me.BusBindingSource.DataSource = GetType(MDT.Bus)
        '
        'splitBusProps
        '
        Me.splitBusProps.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitBusProps.Location = New System.Drawing.Point(300, 139)
        Me.splitBusProps.Name = "splitBusProps"
        Me.splitBusProps.Size = New System.Drawing.Size(837, 5)
        Me.splitBusProps.TabIndex = 20
        Me.splitBusProps.TabStop = False
        '
        'frmBusWizardMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        Me.Controls.Add(Me.splitBusProps)
        Me.Controls.Add(Me.panBusProps)
        Me.Name = "frmBusWizardMain"
        Me.Text = "Edit {0}"
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.panBusProps, 0)
        Me.Controls.SetChildIndex(Me.splitBusProps, 0)
        Me.panControls.ResumeLayout(False)
        Me.panControls.PerformLayout()
        Me.cdtpTasks.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbpInput.ResumeLayout(False)
        Me.nbpInput.PerformLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbMain.ResumeLayout(False)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.cdtpMain.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpErrors.ResumeLayout(False)
        Me.splitInputProps.Panel1.ResumeLayout(False)
        Me.splitInputProps.Panel2.ResumeLayout(False)
        CType(Me.splitInputProps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitInputProps.ResumeLayout(False)
        Me.panBusProps.ResumeLayout(False)
        CType(Me.gridBusProps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents btnPrevBus As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextBus As System.Windows.Forms.Button
    Protected Friend WithEvents cmsMoveBus As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents splitInputProps As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents ucPropGrid As MDT.GUI.ucPropertiesGrid
    Protected Friend WithEvents panBusProps As System.Windows.Forms.Panel
    Protected Friend WithEvents BusBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents splitBusProps As System.Windows.Forms.Splitter
    Protected Friend WithEvents gridBusProps As C1.Win.C1FlexGrid.C1FlexGrid
End Class
