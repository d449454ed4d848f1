<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmChooseUnresolvedSpecs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChooseUnresolvedSpecs))
        Me.gridUnresolved = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.UnresolvedSpecInfoBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labInstructions = New System.Windows.Forms.Label()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnDeselectAll = New System.Windows.Forms.Button()
        Me.splitDismissButtons = New System.Windows.Forms.SplitContainer()
        Me.btnSelAllAndExit = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.gridUnresolved, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnresolvedSpecInfoBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.splitDismissButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitDismissButtons.Panel1.SuspendLayout()
        Me.splitDismissButtons.Panel2.SuspendLayout()
        Me.splitDismissButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridUnresolved
        '
        Me.gridUnresolved.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUnresolved.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
        Me.gridUnresolved.AutoGenerateColumns = False
        Me.gridUnresolved.ColumnInfo = resources.GetString("gridUnresolved.ColumnInfo")
        Me.gridUnresolved.DataSource = Me.UnresolvedSpecInfoBindingSource
        Me.gridUnresolved.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUnresolved.ExtendLastCol = True
        Me.gridUnresolved.Location = New System.Drawing.Point(0, 69)
        Me.gridUnresolved.Margin = New System.Windows.Forms.Padding(2)
        Me.gridUnresolved.Name = "gridUnresolved"
        Me.gridUnresolved.Rows.Count = 1
        Me.gridUnresolved.Size = New System.Drawing.Size(998, 353)
        Me.gridUnresolved.StyleInfo = resources.GetString("gridUnresolved.StyleInfo")
        Me.gridUnresolved.TabIndex = 0
        '
        'UnresolvedSpecInfoBindingSource
        '
        Me.UnresolvedSpecInfoBindingSource.DataSource = GetType(Global.MDT.UnresolvedSpecInfo)
        '
        'labInstructions
        '
        Me.labInstructions.Dock = System.Windows.Forms.DockStyle.Top
        Me.labInstructions.Location = New System.Drawing.Point(0, 0)
        Me.labInstructions.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(998, 45)
        Me.labInstructions.TabIndex = 1
        Me.labInstructions.Text = resources.GetString("labInstructions.Text")
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(3, 2)
        Me.btnSelectAll.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(69, 20)
        Me.btnSelectAll.TabIndex = 2
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnDeselectAll)
        Me.Panel1.Controls.Add(Me.btnSelectAll)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 45)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(998, 24)
        Me.Panel1.TabIndex = 3
        '
        'btnDeselectAll
        '
        Me.btnDeselectAll.Location = New System.Drawing.Point(76, 2)
        Me.btnDeselectAll.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDeselectAll.Name = "btnDeselectAll"
        Me.btnDeselectAll.Size = New System.Drawing.Size(79, 20)
        Me.btnDeselectAll.TabIndex = 3
        Me.btnDeselectAll.Text = "Deselect All"
        Me.btnDeselectAll.UseVisualStyleBackColor = True
        '
        'splitDismissButtons
        '
        Me.splitDismissButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitDismissButtons.Location = New System.Drawing.Point(0, 422)
        Me.splitDismissButtons.Margin = New System.Windows.Forms.Padding(2)
        Me.splitDismissButtons.Name = "splitDismissButtons"
        '
        'splitDismissButtons.Panel1
        '
        Me.splitDismissButtons.Panel1.Controls.Add(Me.btnSelAllAndExit)
        Me.splitDismissButtons.Panel1.Controls.Add(Me.btnOk)
        '
        'splitDismissButtons.Panel2
        '
        Me.splitDismissButtons.Panel2.Controls.Add(Me.btnCancel)
        Me.splitDismissButtons.Size = New System.Drawing.Size(998, 30)
        Me.splitDismissButtons.SplitterDistance = 494
        Me.splitDismissButtons.SplitterWidth = 3
        Me.splitDismissButtons.TabIndex = 4
        '
        'btnSelAllAndExit
        '
        Me.btnSelAllAndExit.Location = New System.Drawing.Point(11, 2)
        Me.btnSelAllAndExit.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSelAllAndExit.Name = "btnSelAllAndExit"
        Me.btnSelAllAndExit.Size = New System.Drawing.Size(111, 26)
        Me.btnSelAllAndExit.TabIndex = 0
        Me.btnSelAllAndExit.Text = "Select All and Exit"
        Me.btnSelAllAndExit.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(359, 2)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(105, 26)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(31, 2)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(105, 26)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'frmChooseUnresolvedSpecs
        '
        Me.AcceptButton = Me.btnSelAllAndExit
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(998, 452)
        Me.Controls.Add(Me.gridUnresolved)
        Me.Controls.Add(Me.splitDismissButtons)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.labInstructions)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChooseUnresolvedSpecs"
        Me.Text = "Choose Unresolved Specifications for Installation"
        CType(Me.gridUnresolved, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnresolvedSpecInfoBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.splitDismissButtons.Panel1.ResumeLayout(False)
        Me.splitDismissButtons.Panel2.ResumeLayout(False)
        CType(Me.splitDismissButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitDismissButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridUnresolved As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents UnresolvedSpecInfoBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents labInstructions As System.Windows.Forms.Label
    Protected Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Protected Friend WithEvents btnDeselectAll As System.Windows.Forms.Button
    Protected Friend WithEvents splitDismissButtons As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnSelAllAndExit As System.Windows.Forms.Button
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
