<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisModelTechOptEffects
    Inherits TMOModelForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVisModelTechOptEffects))
        Me.gridEffects = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridEffects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 757)
        Me.panFormBtns.Size = New System.Drawing.Size(1127, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 786)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 786)
        Me.tspBottom.Size = New System.Drawing.Size(1127, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1127, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 786)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1127, 49)
        '
        'gridEffects
        '
        Me.gridEffects.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEffects.AllowEditing = False
        Me.gridEffects.AllowFiltering = True
        Me.gridEffects.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Rows
        Me.gridEffects.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridEffects.ColumnInfo = "2,1,0,0,0,85,Columns:0{Style:""TextAlign:CenterCenter;"";StyleFixed:""TextAlign:Cen" & _
    "terCenter;"";}" & vbTab & "1{Caption:""Suboption Effects"";StyleFixed:""TextAlign:CenterCen" & _
    "ter;"";}" & vbTab
        Me.gridEffects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEffects.EditOptions = C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick Or C1.Win.C1FlexGrid.EditFlags.MultiCheck Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys Or C1.Win.C1FlexGrid.EditFlags.UseMouseWheel Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor
        Me.gridEffects.ExtendLastCol = True
        Me.gridEffects.Location = New System.Drawing.Point(0, 49)
        Me.gridEffects.Name = "gridEffects"
        Me.gridEffects.Rows.Count = 1
        Me.gridEffects.Rows.DefaultSize = 17
        Me.gridEffects.ShowCellLabels = True
        Me.gridEffects.Size = New System.Drawing.Size(1127, 708)
        Me.gridEffects.StyleInfo = resources.GetString("gridEffects.StyleInfo")
        Me.gridEffects.TabIndex = 11
        Me.gridEffects.Tree.Column = 0
        '
        'frmVisModelTechOptEffects
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1127, 808)
        Me.Controls.Add(Me.gridEffects)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmVisModelTechOptEffects"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Visualize Technology Option Effects"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.gridEffects, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridEffects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub

    Protected Friend WithEvents gridEffects As C1.Win.C1FlexGrid.C1FlexGrid
End Class
