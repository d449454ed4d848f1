<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEnterpriseSuboptFreqChart
    Inherits ucEnterpriseTechOptControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEnterpriseSuboptFreqChart))
        Me.chrtData = New C1.Win.C1Chart.C1Chart()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        CType(Me.ccdStructure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdStructure.SuspendLayout()
        CType(Me.cdtStructure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtStructure.SuspendLayout()
        Me.cdtpStructure.SuspendLayout()
        CType(Me.cspEnterpriseOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspEnterpriseOptions.SuspendLayout()
        Me.cspFilters.SuspendLayout()
        CType(Me.gridOptionFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspTechOpts.SuspendLayout()
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cspFilters
        '
        Me.cspFilters.Height = 281
        Me.cspFilters.Location = New System.Drawing.Point(0, 469)
        Me.cspFilters.Size = New System.Drawing.Size(446, 251)
        Me.cspFilters.SizeRatio = 39.246R
        '
        'gridOptionFilters
        '
        Me.gridOptionFilters.Rows.Count = 1
        Me.gridOptionFilters.Rows.DefaultSize = 19
        Me.gridOptionFilters.Size = New System.Drawing.Size(446, 147)
        '
        'gridOptions
        '
        Me.gridOptions.Rows.Count = 1
        Me.gridOptions.Rows.DefaultSize = 19
        '
        'chrtData
        '
        Me.chrtData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtData.Interaction.Enabled = True
        Me.chrtData.Interaction.RotateData = "AxesXY;None;Left"
        Me.chrtData.Interaction.ScaleData = "AxisX;Control;Left"
        Me.chrtData.Interaction.TranslationData = "AxisX;Shift;Left"
        Me.chrtData.Interaction.ZoomData = "AxisX;Alt;Left"
        Me.chrtData.Location = New System.Drawing.Point(449, 0)
        Me.chrtData.Name = "chrtData"
        Me.chrtData.PropBag = resources.GetString("chrtData.PropBag")
        Me.chrtData.Size = New System.Drawing.Size(706, 745)
        Me.chrtData.TabIndex = 1
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucEnterpriseSuboptFreqChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.chrtData)
        Me.Name = "ucEnterpriseSuboptFreqChart"
        Me.Controls.SetChildIndex(Me.ccdStructure, 0)
        Me.Controls.SetChildIndex(Me.chrtData, 0)
        CType(Me.ccdStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdStructure.ResumeLayout(False)
        CType(Me.cdtStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtStructure.ResumeLayout(False)
        Me.cdtpStructure.ResumeLayout(False)
        CType(Me.cspEnterpriseOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspEnterpriseOptions.ResumeLayout(False)
        Me.cspFilters.ResumeLayout(False)
        Me.cspFilters.PerformLayout()
        CType(Me.gridOptionFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspTechOpts.ResumeLayout(False)
        CType(Me.gridOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chrtData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chrtData As C1.Win.C1Chart.C1Chart
    Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip

End Class
