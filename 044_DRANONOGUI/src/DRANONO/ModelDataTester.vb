Imports DRANONO.GUI
Imports Common.Entities

Namespace Global.DRANONO

''' <summary>
''' Base class for all implementations of <see cref="DataTester" /> that test <see cref="Model" /> objects.
''' </summary>
Public MustInherit Class ModelDataTester
  Inherits DataTester

  ''' <summary>
  ''' Gets or sets the <see cref="Model" /> object tested by this <see cref="ModelDataTester" />.
  ''' </summary>
  Public Overridable Property Model As Model
    Get
      Return _m
    End Get
    Set(value As Model)
      _m = value
    End Set
  End Property
  Private _m As Model

  ''' <summary>
  ''' Creates a new <see cref="ModelDataTester" /> that tests the given model.
  ''' </summary>
  ''' <param name="m">A <see cref="Model" /> object tested by the new <see cref="ModelDataTester" />.</param>
  Protected Sub New(ByVal m As Model)
    ' Assigns the backing field directly, so an overriding Model setter is not called during
    ' construction.
    _m = m
  End Sub

End Class

End Namespace
