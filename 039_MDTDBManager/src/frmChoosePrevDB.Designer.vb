<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChoosePrevDB
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChoosePrevDB))
        Me.labInstructions = New System.Windows.Forms.Label()
        Me.gridPrevDBs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PreviousDBEntryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.splitItemsProgress = New System.Windows.Forms.SplitContainer()
        CType(Me.gridPrevDBs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviousDBEntryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.splitItemsProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitItemsProgress.Panel1.SuspendLayout()
        Me.splitItemsProgress.Panel2.SuspendLayout()
        Me.splitItemsProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'labInstructions
        '
        Me.labInstructions.Dock = System.Windows.Forms.DockStyle.Top
        Me.labInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstructions.Location = New System.Drawing.Point(0, 0)
        Me.labInstructions.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(665, 130)
        Me.labInstructions.TabIndex = 0
        Me.labInstructions.Text = resources.GetString("labInstructions.Text")
        Me.labInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gridPrevDBs
        '
        Me.gridPrevDBs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPrevDBs.AutoGenerateColumns = False
        Me.gridPrevDBs.ColumnInfo = resources.GetString("gridPrevDBs.ColumnInfo")
        Me.gridPrevDBs.DataSource = Me.PreviousDBEntryBindingSource
        Me.gridPrevDBs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPrevDBs.ExtendLastCol = True
        Me.gridPrevDBs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridPrevDBs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridPrevDBs.Location = New System.Drawing.Point(0, 0)
        Me.gridPrevDBs.Margin = New System.Windows.Forms.Padding(4)
        Me.gridPrevDBs.Name = "gridPrevDBs"
        Me.gridPrevDBs.Rows.Count = 1
        Me.gridPrevDBs.Rows.DefaultSize = 19
        Me.gridPrevDBs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridPrevDBs.Size = New System.Drawing.Size(665, 319)
        Me.gridPrevDBs.TabIndex = 1
        '
        'PreviousDBEntryBindingSource
        '
        Me.PreviousDBEntryBindingSource.DataSource = GetType(MDT_DB_Manager.PreviousDBEntry)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnBrowse)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnAccept)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 545)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(665, 44)
        Me.Panel1.TabIndex = 2
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(448, 7)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(100, 28)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(172, 7)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(268, 28)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel and Use Default Empty DB"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnAccept
        '
        Me.btnAccept.Location = New System.Drawing.Point(64, 7)
        Me.btnAccept.Margin = New System.Windows.Forms.Padding(4)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(100, 28)
        Me.btnAccept.TabIndex = 0
        Me.btnAccept.Text = "Accept"
        Me.btnAccept.UseVisualStyleBackColor = True
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Info
        Me.txtStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtStatus.Location = New System.Drawing.Point(0, 0)
        Me.txtStatus.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtStatus.Size = New System.Drawing.Size(665, 91)
        Me.txtStatus.TabIndex = 4
        '
        'splitItemsProgress
        '
        Me.splitItemsProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitItemsProgress.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splitItemsProgress.Location = New System.Drawing.Point(0, 130)
        Me.splitItemsProgress.Margin = New System.Windows.Forms.Padding(4)
        Me.splitItemsProgress.Name = "splitItemsProgress"
        Me.splitItemsProgress.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitItemsProgress.Panel1
        '
        Me.splitItemsProgress.Panel1.Controls.Add(Me.gridPrevDBs)
        '
        'splitItemsProgress.Panel2
        '
        Me.splitItemsProgress.Panel2.Controls.Add(Me.txtStatus)
        Me.splitItemsProgress.Size = New System.Drawing.Size(665, 415)
        Me.splitItemsProgress.SplitterDistance = 319
        Me.splitItemsProgress.SplitterWidth = 5
        Me.splitItemsProgress.TabIndex = 5
        '
        'frmChoosePrevDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 589)
        Me.ControlBox = False
        Me.Controls.Add(Me.splitItemsProgress)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.labInstructions)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmChoosePrevDB"
        Me.Text = "Choose Previous Database"
        CType(Me.gridPrevDBs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviousDBEntryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.splitItemsProgress.Panel1.ResumeLayout(False)
        Me.splitItemsProgress.Panel2.ResumeLayout(False)
        Me.splitItemsProgress.Panel2.PerformLayout()
        CType(Me.splitItemsProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitItemsProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents labInstructions As Label
    Protected Friend WithEvents gridPrevDBs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents PreviousDBEntryBindingSource As BindingSource
    Protected Friend WithEvents Panel1 As Panel
    Protected Friend WithEvents btnAccept As Button
    Protected Friend WithEvents btnCancel As Button
    Protected Friend WithEvents toolTip As ToolTip
    Protected Friend WithEvents txtStatus As TextBox
    Friend WithEvents btnBrowse As Button
    Friend WithEvents splitItemsProgress As SplitContainer
End Class
