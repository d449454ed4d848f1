Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSOSConstraintContributions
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
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSConstraintContributions))
		Me.splitMain = New System.Windows.Forms.SplitContainer()
		Me.gbSOSCons = New System.Windows.Forms.GroupBox()
		Me.gridSOSCons = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ContributedSOSConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
		Me.gbModCons = New System.Windows.Forms.GroupBox()
		Me.gridModCons = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ModelConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.gbEchCons = New System.Windows.Forms.GroupBox()
		Me.gridEchCons = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.EchelonConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.panFormBtns.SuspendLayout()
		Me.splitMain.Panel1.SuspendLayout()
		Me.splitMain.Panel2.SuspendLayout()
		Me.splitMain.SuspendLayout()
		Me.gbSOSCons.SuspendLayout()
		CType(Me.gridSOSCons, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ContributedSOSConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		Me.gbModCons.SuspendLayout()
		CType(Me.gridModCons, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.gbEchCons.SuspendLayout()
		CType(Me.gridEchCons, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.EchelonConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'panFormBtns
		'
		Me.panFormBtns.Location = New System.Drawing.Point(0, 493)
		Me.panFormBtns.Size = New System.Drawing.Size(787, 29)
		'
		'tspLeft
		'
		Me.tspLeft.Size = New System.Drawing.Size(0, 522)
		'
		'tspBottom
		'
		Me.tspBottom.Location = New System.Drawing.Point(0, 522)
		Me.tspBottom.Size = New System.Drawing.Size(787, 0)
		'
		'tspRight
		'
		Me.tspRight.Location = New System.Drawing.Point(787, 0)
		Me.tspRight.Size = New System.Drawing.Size(0, 522)
		'
		'tspTop
		'
		Me.tspTop.Size = New System.Drawing.Size(787, 49)
		'
		'splitMain
		'
		Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splitMain.Location = New System.Drawing.Point(0, 49)
		Me.splitMain.Name = "splitMain"
		'
		'splitMain.Panel1
		'
		Me.splitMain.Panel1.Controls.Add(Me.gbSOSCons)
		'
		'splitMain.Panel2
		'
		Me.splitMain.Panel2.Controls.Add(Me.SplitContainer1)
		Me.splitMain.Size = New System.Drawing.Size(787, 444)
		Me.splitMain.SplitterDistance = 338
		Me.splitMain.TabIndex = 11
		'
		'gbSOSCons
		'
		Me.gbSOSCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbSOSCons.Controls.Add(Me.gridSOSCons)
		Me.gbSOSCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbSOSCons.ForeColor = System.Drawing.Color.Black
		Me.gbSOSCons.Location = New System.Drawing.Point(3, 3)
		Me.gbSOSCons.Name = "gbSOSCons"
		Me.gbSOSCons.Size = New System.Drawing.Size(330, 435)
		Me.gbSOSCons.TabIndex = 0
		Me.gbSOSCons.TabStop = False
		Me.gbSOSCons.Text = "System of Systems Constraints"
		'
		'gridSOSCons
		'
		Me.gridSOSCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gridSOSCons.AutoGenerateColumns = False
		Me.gridSOSCons.ColumnInfo = resources.GetString("gridSOSCons.ColumnInfo")
		Me.gridSOSCons.DataSource = Me.ContributedSOSConstraintBindingSource
		Me.gridSOSCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
		Me.gridSOSCons.ExtendLastCol = True
		Me.gridSOSCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gridSOSCons.Location = New System.Drawing.Point(7, 20)
		Me.gridSOSCons.Name = "gridSOSCons"
		Me.gridSOSCons.Rows.Count = 1
		Me.gridSOSCons.Rows.DefaultSize = 17
		Me.gridSOSCons.ShowCellLabels = True
		Me.gridSOSCons.Size = New System.Drawing.Size(317, 409)
		Me.gridSOSCons.StyleInfo = resources.GetString("gridSOSCons.StyleInfo")
		Me.gridSOSCons.TabIndex = 0
		Me.gridSOSCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
		'
		'ContributedSOSConstraintBindingSource
		'
		Me.ContributedSOSConstraintBindingSource.DataSource = GetType(SOSConstraint)
		'
		'SplitContainer1
		'
		Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
		Me.SplitContainer1.Name = "SplitContainer1"
		Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'SplitContainer1.Panel1
		'
		Me.SplitContainer1.Panel1.Controls.Add(Me.gbModCons)
		'
		'SplitContainer1.Panel2
		'
		Me.SplitContainer1.Panel2.Controls.Add(Me.gbEchCons)
		Me.SplitContainer1.Size = New System.Drawing.Size(445, 444)
		Me.SplitContainer1.SplitterDistance = 210
		Me.SplitContainer1.TabIndex = 0
		'
		'gbModCons
		'
		Me.gbModCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbModCons.Controls.Add(Me.gridModCons)
		Me.gbModCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbModCons.ForeColor = System.Drawing.Color.Black
		Me.gbModCons.Location = New System.Drawing.Point(3, 3)
		Me.gbModCons.Name = "gbModCons"
		Me.gbModCons.Size = New System.Drawing.Size(436, 204)
		Me.gbModCons.TabIndex = 0
		Me.gbModCons.TabStop = False
		Me.gbModCons.Text = "Contributing Model Constraints"
		'
		'gridModCons
		'
		Me.gridModCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gridModCons.AutoGenerateColumns = False
		Me.gridModCons.ColumnInfo = resources.GetString("gridModCons.ColumnInfo")
		Me.gridModCons.DataSource = Me.ModelConstraintBindingSource
		Me.gridModCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
		Me.gridModCons.ExtendLastCol = True
		Me.gridModCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gridModCons.Location = New System.Drawing.Point(7, 20)
		Me.gridModCons.Name = "gridModCons"
		Me.gridModCons.Rows.Count = 1
		Me.gridModCons.Rows.DefaultSize = 17
		Me.gridModCons.ShowCellLabels = True
		Me.gridModCons.Size = New System.Drawing.Size(423, 178)
		Me.gridModCons.TabIndex = 0
		Me.gridModCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
		'
		'ModelConstraintBindingSource
		'
		Me.ModelConstraintBindingSource.DataSource = GetType(ModelConstraint)
		'
		'gbEchCons
		'
		Me.gbEchCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbEchCons.Controls.Add(Me.gridEchCons)
		Me.gbEchCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbEchCons.ForeColor = System.Drawing.Color.Black
		Me.gbEchCons.Location = New System.Drawing.Point(3, 3)
		Me.gbEchCons.Name = "gbEchCons"
		Me.gbEchCons.Size = New System.Drawing.Size(436, 221)
		Me.gbEchCons.TabIndex = 0
		Me.gbEchCons.TabStop = False
		Me.gbEchCons.Text = "Contributing Echelon Constraints"
		'
		'gridEchCons
		'
		Me.gridEchCons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gridEchCons.AutoGenerateColumns = False
		Me.gridEchCons.ColumnInfo = resources.GetString("gridEchCons.ColumnInfo")
		Me.gridEchCons.DataSource = Me.EchelonConstraintBindingSource
		Me.gridEchCons.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
		Me.gridEchCons.ExtendLastCol = True
		Me.gridEchCons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gridEchCons.Location = New System.Drawing.Point(7, 19)
		Me.gridEchCons.Name = "gridEchCons"
		Me.gridEchCons.Rows.Count = 1
		Me.gridEchCons.Rows.DefaultSize = 17
		Me.gridEchCons.ShowCellLabels = True
		Me.gridEchCons.Size = New System.Drawing.Size(423, 196)
		Me.gridEchCons.TabIndex = 0
		Me.gridEchCons.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
		'
		'EchelonConstraintBindingSource
		'
		Me.EchelonConstraintBindingSource.DataSource = GetType(EchelonConstraint)
		'
		'frmEditSOSConstraintContributions
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(787, 544)
		Me.Controls.Add(Me.splitMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.MinimumSize = New System.Drawing.Size(700, 500)
		Me.Name = "frmEditSOSConstraintContributions"
		Me.hpMain.SetShowHelp(Me, True)
		Me.Text = "Edit System of System Constraint Contributors"
		Me.Controls.SetChildIndex(Me.tspLeft, 0)
		Me.Controls.SetChildIndex(Me.tspBottom, 0)
		Me.Controls.SetChildIndex(Me.tspRight, 0)
		Me.Controls.SetChildIndex(Me.tspTop, 0)
		Me.Controls.SetChildIndex(Me.panFormBtns, 0)
		Me.Controls.SetChildIndex(Me.splitMain, 0)
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.panFormBtns.ResumeLayout(False)
		Me.splitMain.Panel1.ResumeLayout(False)
		Me.splitMain.Panel2.ResumeLayout(False)
		Me.splitMain.ResumeLayout(False)
		Me.gbSOSCons.ResumeLayout(False)
		CType(Me.gridSOSCons, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ContributedSOSConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		Me.SplitContainer1.ResumeLayout(False)
		Me.gbModCons.ResumeLayout(False)
		CType(Me.gridModCons, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ModelConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.gbEchCons.ResumeLayout(False)
		CType(Me.gridEchCons, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.EchelonConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbSOSCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbModCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbEchCons As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridSOSCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridModCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridEchCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents EchelonConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ContributedSOSConstraintBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents ModelConstraintBindingSource As System.Windows.Forms.BindingSource
End Class
