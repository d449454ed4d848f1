<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSEchelonsAssignModels
    Inherits DRANONO.GUI.TMOSOSForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSEchelonsAssignModels))
        Me.gridEchelons = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panMain = New System.Windows.Forms.Panel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridEchelons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 365)
        Me.panFormBtns.Size = New System.Drawing.Size(792, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 394)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 394)
        Me.tspBottom.Size = New System.Drawing.Size(792, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(792, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 394)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(792, 49)
        '
        'gridEchelons
        '
        Me.gridEchelons.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEchelons.AllowFiltering = True
        Me.gridEchelons.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridEchelons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridEchelons.AutoClipboard = True
        Me.gridEchelons.AutoGenerateColumns = False
        Me.gridEchelons.ColumnInfo = "2,1,1,0,0,85,Columns:0{Width:57;AllowSorting:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:200;AllowSorting:False;Name:""StringID"";Caption:""Name"";AllowEditing:" & _
            "False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridEchelons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridEchelons.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridEchelons.Location = New System.Drawing.Point(0, 3)
        Me.gridEchelons.Name = "gridEchelons"
        Me.gridEchelons.Rows.Count = 4
        Me.gridEchelons.Rows.DefaultSize = 17
        Me.gridEchelons.ShowCellLabels = True
        Me.gridEchelons.Rows.Frozen = 3
        Me.gridEchelons.Size = New System.Drawing.Size(792, 310)
        Me.gridEchelons.StyleInfo = resources.GetString("gridEchelons.StyleInfo")
        Me.gridEchelons.TabIndex = 11
        Me.gridEchelons.Tree.Column = 1
        Me.gridEchelons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.gridEchelons)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(792, 316)
        Me.panMain.TabIndex = 14
        '
        'frmEditSOSEchelonsAssignModels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 416)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 450)
        Me.Name = "frmEditSOSEchelonsAssignModels"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model-to-Echelon Assignments"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridEchelons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridEchelons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
End Class
