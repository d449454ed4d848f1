Imports DRANONO.GUI
Imports Common.Entities

Namespace Global.DRANONO

''' <summary>
''' A base class for classes that test <see cref="SystemOfSystems" /> objects.
''' </summary>
Public MustInherit Class SOSDataTester
  Inherits DataTester

  ''' <summary>
  ''' Gets or sets the <see cref="SystemOfSystems" /> object tested by this <see cref="SOSDataTester" />.
  ''' </summary>
  Public Overridable Property SystemOfSystems As SystemOfSystems
    Get
      Return _sos
    End Get
    Set(value As SystemOfSystems)
      _sos = value
    End Set
  End Property
  Private _sos As SystemOfSystems

  ''' <summary>
  ''' Creates a new instance of <see cref="SOSDataTester" />.
  ''' </summary>
  ''' <param name="sos">The <see cref="SystemOfSystems" /> object tested by this <see cref="SOSDataTester" />.</param>
  Protected Sub New(ByVal sos As SystemOfSystems)
    ' Assigns the backing field directly, so an overriding SystemOfSystems setter is not called
    ' during construction.
    _sos = sos
  End Sub

End Class

End Namespace
