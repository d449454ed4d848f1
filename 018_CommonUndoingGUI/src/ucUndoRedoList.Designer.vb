<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucUndoRedoList
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.labActCount = New System.Windows.Forms.Label()
        Me.lbItems = New System.Windows.Forms.ListBox()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.SuspendLayout()
        '
        'labActCount
        '
        Me.labActCount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labActCount.BackColor = System.Drawing.SystemColors.Info
        Me.labActCount.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labActCount.Location = New System.Drawing.Point(0, 254)
        Me.labActCount.Name = "labActCount"
        Me.labActCount.Size = New System.Drawing.Size(290, 26)
        Me.labActCount.TabIndex = 1
        Me.labActCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbItems
        '
        Me.lbItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbItems.FormattingEnabled = True
        Me.lbItems.HorizontalScrollbar = True
        Me.lbItems.Location = New System.Drawing.Point(0, 0)
        Me.lbItems.Name = "lbItems"
        Me.lbItems.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbItems.Size = New System.Drawing.Size(290, 251)
        Me.lbItems.TabIndex = 2
        '
        'toolTip
        '
        Me.toolTip.AutomaticDelay = 1000
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'ucUndoRedoList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbItems)
        Me.Controls.Add(Me.labActCount)
        Me.MaximumSize = New System.Drawing.Size(900, 700)
        Me.Name = "ucUndoRedoList"
        Me.Size = New System.Drawing.Size(290, 280)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents labActCount As System.Windows.Forms.Label
    Friend WithEvents lbItems As System.Windows.Forms.ListBox
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
