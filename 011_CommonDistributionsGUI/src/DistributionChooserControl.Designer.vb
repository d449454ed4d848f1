<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DistributionChooserControl
   Inherits Common.GUI.Util.InputVerifiedUserControl

   'UserControl overrides dispose to clean up the component list.
   <System.Diagnostics.DebuggerNonUserCode()>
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
   <System.Diagnostics.DebuggerStepThrough()>
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DistributionChooserControl))
      Me.comboChooseDist = New System.Windows.Forms.ComboBox()
      Me.panDistInput = New System.Windows.Forms.Panel()
      Me.epMain = New C1Common.SuperTooltip.ErrorProvider(Me.components)
      Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
      Me.scMain = New System.Windows.Forms.SplitContainer()
      CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.scMain.Panel1.SuspendLayout()
      Me.scMain.Panel2.SuspendLayout()
      Me.scMain.SuspendLayout()
      Me.SuspendLayout()
      '
      'comboChooseDist
      '
      Me.comboChooseDist.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.comboChooseDist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.comboChooseDist.FormattingEnabled = True
      Me.comboChooseDist.Location = New System.Drawing.Point(4, 3)
      Me.comboChooseDist.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
      Me.comboChooseDist.Name = "comboChooseDist"
      Me.comboChooseDist.Size = New System.Drawing.Size(640, 28)
      Me.comboChooseDist.Sorted = True
      Me.comboChooseDist.TabIndex = 0
      '
      'panDistInput
      '
      Me.panDistInput.Dock = System.Windows.Forms.DockStyle.Fill
      Me.panDistInput.Location = New System.Drawing.Point(0, 0)
      Me.panDistInput.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
      Me.panDistInput.Name = "panDistInput"
      Me.panDistInput.Size = New System.Drawing.Size(722, 682)
      Me.panDistInput.TabIndex = 1
      '
      'epMain
      '
      Me.epMain.BlinkRate = 250
      Me.epMain.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
      Me.epMain.DefaultIcon = CType(resources.GetObject("epMain.DefaultIcon"), System.Drawing.Icon)
      Me.epMain.Tooltip = Me.toolTip
      '
      'toolTip
      '
      Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Blank", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Info", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)) )
      Me.toolTip.Images.Add( New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images11"), System.Drawing.Image)) )
      Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
      '
      'scMain
      '
      Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
      Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
      Me.scMain.IsSplitterFixed = True
      Me.scMain.Location = New System.Drawing.Point(0, 0)
      Me.scMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
      Me.scMain.Name = "scMain"
      Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
      '
      'scMain.Panel1
      '
      Me.scMain.Panel1.Controls.Add(Me.comboChooseDist)
      '
      'scMain.Panel2
      '
      Me.scMain.Panel2.Controls.Add(Me.panDistInput)
      Me.scMain.Size = New System.Drawing.Size(722, 723)
      Me.scMain.SplitterDistance = 35
      Me.scMain.SplitterWidth = 6
      Me.scMain.TabIndex = 2
      '
      'DistributionChooserControl
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.scMain)
      Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
      Me.Name = "DistributionChooserControl"
      Me.Size = New System.Drawing.Size(722, 723)
      Me.scMain.Panel1.ResumeLayout(False)
      Me.scMain.Panel2.ResumeLayout(False)
      CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
      Me.scMain.ResumeLayout(False)
      Me.ResumeLayout(False)

   End Sub

   Friend WithEvents comboChooseDist As System.Windows.Forms.ComboBox
   Friend WithEvents panDistInput As System.Windows.Forms.Panel
   Friend WithEvents epMain As C1Common.SuperTooltip.ErrorProvider
   Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
   Friend WithEvents scMain As System.Windows.Forms.SplitContainer
End Class
