''' <summary>
''' Base form for bridge-buy screens that keeps a suboption manager, its suboption and that
''' suboption's time provider in WithEvents fields, so derived forms can handle their events with
''' Handles clauses; the three-argument constructor fills all three from the manager alone.
''' </summary>
Public Class TMOBridgeBuyForm
  Inherits TMOForm

  Protected WithEvents myGenerator As BridgeSuboptionManager
  Protected WithEvents mySuboption As TechnologySuboption
  Protected WithEvents myTimeProvider As ITimeframeProvider

  ''' <summary>
  ''' Returns Nothing here; derived forms override this to supply their own tester.
  ''' </summary>
  Public Overridable Function GetBridgeBuyDataTester(manager As BridgeSuboptionManager) As BridgeBuyDataTester
    Return Nothing
  End Function

  Property Generator As BridgeSuboptionManager
    Get
      Return myGenerator
    End Get
    Set(value As BridgeSuboptionManager)
      myGenerator = value
    End Set
  End Property

  Property Suboption As TechnologySuboption
    Get
      Return mySuboption
    End Get
    Set(value As TechnologySuboption)
      mySuboption = value
    End Set
  End Property

  Property TimeframeProvider As ITimeframeProvider
    Get
      Return myTimeProvider
    End Get
    Set(value As ITimeframeProvider)
      myTimeProvider = value
    End Set
  End Property

#Region "Me. Events"
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Clearing each WithEvents field detaches the Handles-clause handlers, so the closed form
    ' stops reacting to objects that outlive it.
    myGenerator = Nothing
    mySuboption = Nothing
    myTimeProvider = Nothing
  End Sub
#End Region

#Region "New"
  Public Sub New()
    InitializeComponent()
  End Sub

  Public Sub New(generator As BridgeSuboptionManager, parent As Form, utils As Utilities)
    MyBase.New(parent, utils)
    InitializeComponent()

    myGenerator = generator
    ' The manager must not be Nothing, since the suboption is read from it and the time provider
    ' from the suboption.
    mySuboption = myGenerator.Suboption
    myTimeProvider = mySuboption.InnerTimeProvider
  End Sub

#End Region

End Class
