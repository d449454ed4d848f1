<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisModelFunctionContribs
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
        Me.components = New System.ComponentModel.Container
        Me.panMain = New System.Windows.Forms.Panel
        Me.ucAllFuncPlots = New DRANONO.GUI.Controls.ucAllFunctionContribPlots
        Me.ModelFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.panMain.SuspendLayout()
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 365)
        Me.panFormBtns.Size = New System.Drawing.Size(748, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 394)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 394)
        Me.tspBottom.Size = New System.Drawing.Size(748, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(748, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 394)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(748, 49)
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.ucAllFuncPlots)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(748, 316)
        Me.panMain.TabIndex = 13
        '
        'ucAllFuncPlots
        '
        Me.ucAllFuncPlots.AllowMaxTermsControl = True
        Me.ucAllFuncPlots.AllowSortControl = True
        Me.ucAllFuncPlots.CurrentDateRange = Nothing
        Me.ucAllFuncPlots.CurrentTerm = Nothing
        Me.ucAllFuncPlots.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
        Me.ucAllFuncPlots.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucAllFuncPlots.Function = Nothing
        Me.ucAllFuncPlots.FunctionSource = Nothing
        Me.ucAllFuncPlots.Location = New System.Drawing.Point(0, 0)
        Me.ucAllFuncPlots.MaxShownTerms = 20
        Me.ucAllFuncPlots.Name = "ucAllFuncPlots"
        Me.ucAllFuncPlots.ShowBaseline = True
        Me.ucAllFuncPlots.ShowControls = True
        Me.ucAllFuncPlots.Size = New System.Drawing.Size(748, 316)
        Me.ucAllFuncPlots.SortDirection = System.ComponentModel.ListSortDirection.Descending
        Me.ucAllFuncPlots.TabIndex = 0
        Me.ucAllFuncPlots.TimeframeProvider = Nothing
        Me.ucAllFuncPlots.UpgradeConfiguration = Nothing
        '
        'ModelFunctionBindingSource
        '
        Me.ModelFunctionBindingSource.DataSource = GetType(DRANONO.ModelFunction)
        '
        'frmVisModelFunctionContribs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(748, 416)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmVisModelFunctionContribs"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Visualize Equation Term Contributions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents ModelFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ucAllFuncPlots As DRANONO.GUI.Controls.ucAllFunctionContribPlots
End Class
