<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetUnsupportabilityDate
    Inherits TMOBridgeBuyForm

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
        Me.panMain = New System.Windows.Forms.Panel()
        Me.flpDates = New System.Windows.Forms.FlowLayoutPanel()
        Me.labInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.gridAllProbs = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        CType(Me.gridAllProbs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 544)
        Me.panFormBtns.Size = New System.Drawing.Size(1101, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 573)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 573)
        Me.tspBottom.Size = New System.Drawing.Size(1101, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1101, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 573)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1101, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.flpDates)
        Me.panMain.Controls.Add(Me.labInstructions)
        Me.panMain.Controls.Add(Me.gridAllProbs)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1101, 495)
        Me.panMain.TabIndex = 11
        '
        'flpDates
        '
        Me.flpDates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpDates.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.flpDates.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpDates.Location = New System.Drawing.Point(3, 150)
        Me.flpDates.Name = "flpDates"
        Me.flpDates.Size = New System.Drawing.Size(1095, 256)
        Me.flpDates.TabIndex = 2
        '
        'labInstructions
        '
        Me.labInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labInstructions.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstructions.Location = New System.Drawing.Point(3, 3)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(1095, 141)
        Me.labInstructions.TabIndex = 1
        Me.labInstructions.Text = "C1SuperLabel1"
        Me.labInstructions.UseMnemonic = True
        '
        'gridAllProbs
        '
        Me.gridAllProbs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAllProbs.AllowEditing = False
        Me.gridAllProbs.AllowFiltering = True
        Me.gridAllProbs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridAllProbs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridAllProbs.AutoClipboard = True
        Me.gridAllProbs.AutoGenerateColumns = False
        Me.gridAllProbs.ColumnInfo = "1,1,0,0,0,85,Columns:"
        Me.gridAllProbs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridAllProbs.Location = New System.Drawing.Point(3, 412)
        Me.gridAllProbs.Name = "gridAllProbs"
        Me.gridAllProbs.Rows.Count = 3
        Me.gridAllProbs.Rows.DefaultSize = 17
        Me.gridAllProbs.ShowCellLabels = True
        Me.gridAllProbs.Size = New System.Drawing.Size(1095, 80)
        Me.gridAllProbs.TabIndex = 0
        '
        'frmGetUnsupportabilityDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1101, 595)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmGetUnsupportabilityDate"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Choose Obsolescence Date"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        CType(Me.gridAllProbs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents gridAllProbs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents labInstructions As C1.Win.C1SuperTooltip.C1SuperLabel
    Protected Friend WithEvents flpDates As FlowLayoutPanel
End Class
