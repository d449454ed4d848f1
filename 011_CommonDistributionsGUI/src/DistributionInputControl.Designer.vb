<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionInputControl
  Inherits UserControl

#Region "Windows Form Designer generated code"

  '''<summary>Clean up any resources being used.</summary>
  <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then components.Dispose()
    MyBase.Dispose(disposing)

    myDist = Nothing
  End Sub

  '''<summary>Required method for Designer support - do not modify the contents of this method with the code editor.</summary>
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DistributionInputControl))
    Me.epMain = New C1Common.SuperTooltip.ErrorProvider(Me.components)
    Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
    Me.SuspendLayout()
    '
    'epMain
    '
    Me.epMain.BlinkRate = 250
    Me.epMain.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
    Me.epMain.DefaultIcon = CType(resources.GetObject("epGeneral.DefaultIcon"), System.Drawing.Icon)
    Me.epMain.Tooltip = Me.toolTip
    '
    'toolTip
    '
    Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Blank", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Info", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)))
    Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images11"), System.Drawing.Image)))
    '
    'DistributionInputControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Name = "DistributionInputControl"
    Me.Size = New System.Drawing.Size(235, 46)
    Me.ResumeLayout(False)

  End Sub

  Private components As System.ComponentModel.IContainer
  ''' <summary>The error provider, if any, that this control uses indicate input errors, which either it or its contained
  ''' input controls set or clear and which logs error messages provided by the contained input control.</summary>
  Protected Friend WithEvents epMain As C1Common.SuperTooltip.ErrorProvider
  ''' <summary>Any tooltip provider this control uses, which this control or any contained input controls use to provide
  ''' tooltips providing extra information about the input values (e.g., how to input certain types of data).</summary>
  Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip

#End Region 'Windows Form Designer generated code

End Class
