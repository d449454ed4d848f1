<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtractSolData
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
        Me.ucExtractSolDat = New Global.DRANONO.GUI.Controls.ucExtractSolutionData()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 588)
        Me.panFormBtns.Size = New System.Drawing.Size(811, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 617)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 617)
        Me.tspBottom.Size = New System.Drawing.Size(811, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(811, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 617)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(811, 49)
        '
        'ucExtractSolDat
        '
        Me.ucExtractSolDat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucExtractSolDat.Location = New System.Drawing.Point(0, 49)
        Me.ucExtractSolDat.Name = "ucExtractSolDat"
        Me.ucExtractSolDat.RefreshRate = 2000
        Me.ucExtractSolDat.ShowConfigurationNumber = False
        Me.ucExtractSolDat.ShowCumulativeResponse = False
        Me.ucExtractSolDat.ShowCurrentOnly = False
        Me.ucExtractSolDat.ShowImprovementType = False
        Me.ucExtractSolDat.ShowPerPeriodResponse = False
        Me.ucExtractSolDat.ShowRoadmaps = False
        Me.ucExtractSolDat.ShowSelectedOnly = False
        Me.ucExtractSolDat.ShowSingleValueResponse = False
        Me.ucExtractSolDat.ShowVisibleOnly = False
        Me.ucExtractSolDat.Size = New System.Drawing.Size(811, 539)
        Me.ucExtractSolDat.TabIndex = 4
        Me.ucExtractSolDat.ViewManager = Nothing
        Me.ucExtractSolDat.ViewType = Global.DRANONO.GUI.Controls.ucExtractSolutionData.ViewTypeEnum.ALL
        '
        'frmExtractSolData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(811, 639)
        Me.Controls.Add(Me.ucExtractSolDat)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmExtractSolData"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Solution Extraction"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.ucExtractSolDat, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucExtractSolDat As Global.DRANONO.GUI.Controls.ucExtractSolutionData
End Class
