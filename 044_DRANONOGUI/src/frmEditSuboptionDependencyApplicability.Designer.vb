<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSuboptionDependencyApplicability
    Inherits TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSuboptionDependencyApplicability))
        Me.gridApplicability = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridApplicability, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(126, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(45, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 411)
        Me.panFormBtns.Size = New System.Drawing.Size(384, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 440)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 440)
        Me.tspBottom.Size = New System.Drawing.Size(384, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(384, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 440)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(384, 49)
        '
        'gridApplicability
        '
        Me.gridApplicability.ColumnInfo = resources.GetString("gridApplicability.ColumnInfo")
        Me.gridApplicability.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridApplicability.ExtendLastCol = True
        Me.gridApplicability.Location = New System.Drawing.Point(0, 49)
        Me.gridApplicability.Name = "gridApplicability"
        Me.gridApplicability.Rows.Count = 1
        Me.gridApplicability.Rows.DefaultSize = 19
        Me.gridApplicability.Size = New System.Drawing.Size(384, 362)
        Me.gridApplicability.TabIndex = 5
        '
        'frmEditSuboptionDependencyApplicability
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 462)
        Me.Controls.Add(Me.gridApplicability)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "frmEditSuboptionDependencyApplicability"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.gridApplicability, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridApplicability, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridApplicability As C1.Win.C1FlexGrid.C1FlexGrid
End Class
