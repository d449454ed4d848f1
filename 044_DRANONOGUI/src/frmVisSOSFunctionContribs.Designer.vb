<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmVisSOSFunctionContribs
  Inherits TMOSOSForm

  Private components As System.ComponentModel.IContainer

  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
  Me.components = New System.ComponentModel.Container()
  Me.tcCharts = New System.Windows.Forms.TabControl()
  Me.tpUnavail = New System.Windows.Forms.TabPage()
  Me.plotUnavail = New DRANONO.GUI.Controls.ucUnavailContribPlot()
  Me.tpDowntime = New System.Windows.Forms.TabPage()
  Me.plotDowntime = New DRANONO.GUI.Controls.ucDowntimeContribPlot()
  Me.tpFailRate = New System.Windows.Forms.TabPage()
  Me.plotFailureRate = New DRANONO.GUI.Controls.ucFailureRateContribPlot()
  Me.panMain = New System.Windows.Forms.Panel()
  Me.labFunctions = New System.Windows.Forms.Label()
  Me.comboFunctions = New System.Windows.Forms.ComboBox()
  Me.SOSFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
  CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
  Me.panFormBtns.SuspendLayout()
  Me.tcCharts.SuspendLayout()
  Me.tpUnavail.SuspendLayout()
  Me.tpDowntime.SuspendLayout()
  Me.tpFailRate.SuspendLayout()
  Me.panMain.SuspendLayout()
  CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
  Me.SuspendLayout()
  '
  'panFormBtns
  '
  Me.panFormBtns.Size = New System.Drawing.Size(684, 29)
  '
  'tspBottom
  '
  Me.tspBottom.Size = New System.Drawing.Size(684, 0)
  '
  'tspRight
  '
  Me.tspRight.Location = New System.Drawing.Point(684, 0)
  '
  'tspTop
  '
  Me.tspTop.Size = New System.Drawing.Size(684, 49)
  '
  'tcCharts
  '
  Me.tcCharts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
  Me.tcCharts.Controls.Add(Me.tpUnavail)
  Me.tcCharts.Controls.Add(Me.tpDowntime)
  Me.tcCharts.Controls.Add(Me.tpFailRate)
  Me.tcCharts.Location = New System.Drawing.Point(3, 30)
  Me.tcCharts.Name = "tcCharts"
  Me.tcCharts.SelectedIndex = 0
  Me.tcCharts.Size = New System.Drawing.Size(681, 267)
  Me.tcCharts.TabIndex = 12
  '
  'tpUnavail
  '
  Me.tpUnavail.Controls.Add(Me.plotUnavail)
  Me.tpUnavail.Location = New System.Drawing.Point(4, 22)
  Me.tpUnavail.Name = "tpUnavail"
  Me.tpUnavail.Padding = New System.Windows.Forms.Padding(3)
  Me.tpUnavail.Size = New System.Drawing.Size(673, 241)
  Me.tpUnavail.TabIndex = 0
  Me.tpUnavail.Text = "Unavailability"
  Me.tpUnavail.UseVisualStyleBackColor = True
  '
  'plotUnavail
  '
  Me.plotUnavail.AllowMaxTermsControl = True
  Me.plotUnavail.AllowSortControl = True
  Me.plotUnavail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
  Me.plotUnavail.CurrentDateRange = Nothing
  Me.plotUnavail.CurrentTerm = Nothing
  Me.plotUnavail.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
  Me.plotUnavail.Function = Nothing
  Me.plotUnavail.Location = New System.Drawing.Point(0, 0)
  Me.plotUnavail.MaxShownTerms = -1
  Me.plotUnavail.Name = "plotUnavail"
  Me.plotUnavail.ShowBaseline = True
  Me.plotUnavail.ShowControls = True
  Me.plotUnavail.Size = New System.Drawing.Size(673, 241)
  Me.plotUnavail.SortDirection = System.ComponentModel.ListSortDirection.Descending
  Me.plotUnavail.TabIndex = 0
  Me.plotUnavail.UpgradeConfiguration = Nothing
  '
  'tpDowntime
  '
  Me.tpDowntime.Controls.Add(Me.plotDowntime)
  Me.tpDowntime.Location = New System.Drawing.Point(4, 22)
  Me.tpDowntime.Name = "tpDowntime"
  Me.tpDowntime.Padding = New System.Windows.Forms.Padding(3)
  Me.tpDowntime.Size = New System.Drawing.Size(673, 279)
  Me.tpDowntime.TabIndex = 1
  Me.tpDowntime.Text = "Downtime"
  Me.tpDowntime.UseVisualStyleBackColor = True
  '
  'plotDowntime
  '
  Me.plotDowntime.AllowMaxTermsControl = True
  Me.plotDowntime.AllowSortControl = True
  Me.plotDowntime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
  Me.plotDowntime.CurrentDateRange = Nothing
  Me.plotDowntime.CurrentTerm = Nothing
  Me.plotDowntime.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
  Me.plotDowntime.Function = Nothing
  Me.plotDowntime.Location = New System.Drawing.Point(0, 0)
  Me.plotDowntime.MaxShownTerms = -1
  Me.plotDowntime.Name = "plotDowntime"
  Me.plotDowntime.ShowBaseline = True
  Me.plotDowntime.ShowControls = True
  Me.plotDowntime.Size = New System.Drawing.Size(489, 279)
  Me.plotDowntime.SortDirection = System.ComponentModel.ListSortDirection.Descending
  Me.plotDowntime.TabIndex = 0
  Me.plotDowntime.UpgradeConfiguration = Nothing
  '
  'tpFailRate
  '
  Me.tpFailRate.Controls.Add(Me.plotFailureRate)
  Me.tpFailRate.Location = New System.Drawing.Point(4, 22)
  Me.tpFailRate.Name = "tpFailRate"
  Me.tpFailRate.Padding = New System.Windows.Forms.Padding(3)
  Me.tpFailRate.Size = New System.Drawing.Size(673, 279)
  Me.tpFailRate.TabIndex = 2
  Me.tpFailRate.Text = "Failure Rate"
  Me.tpFailRate.UseVisualStyleBackColor = True
  '
  'plotFailureRate
  '
  Me.plotFailureRate.AllowMaxTermsControl = True
  Me.plotFailureRate.AllowSortControl = True
  Me.plotFailureRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
  Me.plotFailureRate.CurrentDateRange = Nothing
  Me.plotFailureRate.CurrentTerm = Nothing
  Me.plotFailureRate.DisplayType = DRANONO.GUI.Controls.ucFctnContribPlot.DisplayTypeEnum.AllTerms
  Me.plotFailureRate.Function = Nothing
  Me.plotFailureRate.Location = New System.Drawing.Point(0, 0)
  Me.plotFailureRate.MaxShownTerms = -1
  Me.plotFailureRate.Name = "plotFailureRate"
  Me.plotFailureRate.ShowBaseline = True
  Me.plotFailureRate.ShowControls = True
  Me.plotFailureRate.Size = New System.Drawing.Size(489, 279)
  Me.plotFailureRate.SortDirection = System.ComponentModel.ListSortDirection.Descending
  Me.plotFailureRate.TabIndex = 0
  Me.plotFailureRate.UpgradeConfiguration = Nothing
  '
  'panMain
  '
  Me.panMain.Controls.Add(Me.labFunctions)
  Me.panMain.Controls.Add(Me.comboFunctions)
  Me.panMain.Controls.Add(Me.tcCharts)
  Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
  Me.panMain.Location = New System.Drawing.Point(0, 49)
  Me.panMain.Name = "panMain"
  Me.panMain.Size = New System.Drawing.Size(684, 300)
  Me.panMain.TabIndex = 13
  '
  'labFunctions
  '
  Me.labFunctions.AutoSize = True
  Me.labFunctions.Location = New System.Drawing.Point(4, 6)
  Me.labFunctions.Name = "labFunctions"
  Me.labFunctions.Size = New System.Drawing.Size(48, 13)
  Me.labFunctions.TabIndex = 14
  Me.labFunctions.Text = "Function"
  '
  'comboFunctions
  '
  Me.comboFunctions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
  Me.comboFunctions.DataSource = Me.SOSFunctionBindingSource
  Me.comboFunctions.FormattingEnabled = True
  Me.comboFunctions.Location = New System.Drawing.Point(58, 3)
  Me.comboFunctions.MaxDropDownItems = 100
  Me.comboFunctions.Name = "comboFunctions"
  Me.comboFunctions.Size = New System.Drawing.Size(622, 21)
  Me.comboFunctions.TabIndex = 13
  '
  'SOSFunctionBindingSource
  '
  Me.SOSFunctionBindingSource.DataSource = GetType(SOSFunction)
  '
  'frmVisSOSFunctionContribs
  '
  Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  Me.ClientSize = New System.Drawing.Size(684, 400)
  Me.Controls.Add(Me.panMain)
  Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
  Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
  Me.Name = "frmVisSOSFunctionContribs"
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
  Me.tcCharts.ResumeLayout(False)
  Me.tpUnavail.ResumeLayout(False)
  Me.tpDowntime.ResumeLayout(False)
  Me.tpFailRate.ResumeLayout(False)
  Me.panMain.ResumeLayout(False)
  Me.panMain.PerformLayout()
  CType(Me.SOSFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
  Me.ResumeLayout(False)
  Me.PerformLayout()

End Sub

  Protected Friend WithEvents tcCharts As Windows.Forms.TabControl
  Protected Friend WithEvents tpUnavail As Windows.Forms.TabPage
  Protected Friend WithEvents panMain As Windows.Forms.Panel
  Protected Friend WithEvents labFunctions As Windows.Forms.Label
  Protected Friend WithEvents comboFunctions As Windows.Forms.ComboBox
  Protected Friend WithEvents SOSFunctionBindingSource As Windows.Forms.BindingSource
  Protected Friend WithEvents plotUnavail As DRANONO.GUI.Controls.ucUnavailContribPlot
  Protected Friend WithEvents tpDowntime As Windows.Forms.TabPage
  Protected Friend WithEvents tpFailRate As Windows.Forms.TabPage
  Protected Friend WithEvents plotDowntime As DRANONO.GUI.Controls.ucDowntimeContribPlot
  Protected Friend WithEvents plotFailureRate As DRANONO.GUI.Controls.ucFailureRateContribPlot

End Class
