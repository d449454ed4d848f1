Imports Common.Logging.GUI
Imports Common.GUI.Util

Public Class CurveInputControl

#Region "Properties"
  Protected WithEvents myCurve As ICurve
  Protected WithEvents myChooser As CurveChooserControl

  Public Overridable ReadOnly Property Curve As ICurve
    Get
      Return myCurve
    End Get
  End Property
#End Region

#Region "Methods"
  ''' <summary>
  ''' The base adds nothing to the new Log; derived panels add their own checks.
  ''' </summary>
  Public Overridable Function CheckAllInput() As Logging.Log
    Return New Logging.Log
  End Function

  Public Overridable Sub UpdateAllErrorIndicators()
    'Nothing to do; you'll need to override this in child classes
  End Sub

  Public Overridable Sub StoreInput()
    'Nothing to do; you'll need to override this in child classes
  End Sub

  Protected Sub SetError(ByVal cont As Control, ByVal err As String)
    ' An empty string clears the icon beside cont; other text is shown as its tooltip.
    Me.epGeneral.SetError(cont, err)
  End Sub
  Protected Sub SetError(ByVal cont As Control, ByVal err As Logging.LogEntry)
    SetError(cont, err.ToString())
  End Sub
  ''' <summary>
  ''' maxErrCt, 12 unless given, is passed on to the Log's ToString.
  ''' </summary>
  Protected Sub SetError(ByVal cont As Control, ByVal err As Common.Logging.Log, Optional ByVal maxErrCt As Integer = 12)
    SetError(cont, err.ToString(maxErrCt))
  End Sub

  ''' <summary>
  ''' Both fields are WithEvents, so setting them to Nothing also unhooks this control's handlers
  ''' for their events.
  ''' </summary>
  Friend Overridable Sub Detach()
    Me.myChooser = Nothing
    Me.myCurve = Nothing
  End Sub
#End Region

#Region " Constructors "
  Protected Shared ReadOnly MMPropChangeCanceled As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Property Change Canceled")

  Protected Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.myCurve = Nothing
    Me.myChooser = Nothing
  End Sub
  Protected Sub New(ByVal chooser As CurveChooserControl)
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.myCurve = Nothing
    Me.myChooser = chooser
  End Sub
  Protected Sub New(ByVal chooser As CurveChooserControl, ByVal curve As ICurve)
    Me.New(chooser)
    Me.myCurve = curve
  End Sub
#End Region

End Class
