<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMarket
    Inherits MDTMSCForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents cspMSCGeneral As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspMSCMain As C1.Win.C1SplitContainer.C1SplitContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.cspMSCGeneral = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.UcMarket1 = New MDT.GUI.ucMarket()
        Me.cspMSCMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspMSCGeneral.SuspendLayout()
        CType(Me.cspMSCMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMSCMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cspMSCGeneral
        '
        Me.cspMSCGeneral.Collapsible = True
        Me.cspMSCGeneral.Controls.Add(Me.UcMarket1)
        Me.cspMSCGeneral.Height = 750
        Me.cspMSCGeneral.Location = New System.Drawing.Point(0, 0)
        Me.cspMSCGeneral.Name = "cspMSCGeneral"
        Me.cspMSCGeneral.Size = New System.Drawing.Size(957, 750)
        Me.cspMSCGeneral.TabIndex = 0
        '
        'UcMarket1
        '
        Me.UcMarket1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcMarket1.Location = New System.Drawing.Point(0, 0)
        Me.UcMarket1.Market = Nothing
        Me.UcMarket1.Name = "UcMarket1"
        Me.UcMarket1.NeedsErrorCheck = True
        Me.UcMarket1.NeedsSaveCheck = True
        Me.UcMarket1.NeedsTaskCheck = True
        Me.UcMarket1.Size = New System.Drawing.Size(957, 750)
        Me.UcMarket1.TabIndex = 0
        '
        'cspMSCMain
        '
        Me.cspMSCMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMSCMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMSCMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMSCMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMSCMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMSCMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMSCMain.Name = "cspMSCMain"
        Me.cspMSCMain.Panels.Add(Me.cspMSCGeneral)
        Me.cspMSCMain.Size = New System.Drawing.Size(957, 750)
        Me.cspMSCMain.TabIndex = 4
        '
        'frmMarket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.cspMSCMain)
        Me.Name = "frmMarket"
        Me.Controls.SetChildIndex(Me.cspMSCMain, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.cspMSCGeneral.ResumeLayout(False)
        CType(Me.cspMSCMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMSCMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Component Variables"
    Protected Friend WithEvents UcMarket1 As ucMarket
#End Region

End Class
