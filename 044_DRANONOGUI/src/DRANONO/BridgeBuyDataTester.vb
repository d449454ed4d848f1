Imports DRANONO.GUI

Namespace Global.DRANONO

''' <summary>
''' Base class for all implementations of <see cref="DataTester" /> that test the
''' <see cref="BridgeSuboptionManager" /> edited by the bridge buy wizard's forms.
''' </summary>
Public MustInherit Class BridgeBuyDataTester
  Inherits DataTester

  ''' <summary>
  ''' Gets or sets the <see cref="BridgeSuboptionManager" /> tested by this <see cref="BridgeBuyDataTester" />.
  ''' </summary>
  Public Overridable Property BridgeSuboptionManager As BridgeSuboptionManager

  ''' <summary>
  ''' Creates a new <see cref="BridgeBuyDataTester" /> that tests the given manager.
  ''' </summary>
  ''' <param name="mgr">The <see cref="BridgeSuboptionManager" /> tested by the new <see cref="BridgeBuyDataTester" />.</param>
  Protected Sub New(ByVal mgr As BridgeSuboptionManager)
    Me.BridgeSuboptionManager = mgr
  End Sub

End Class

End Namespace
