Imports DRANONO.GUI
Imports Common.Entities

Namespace Global.DRANONO

''' <summary>
''' A base class for implementations of <see cref="DataTester" /> that test whether a particular <see cref="Echelon" /> may be edited or 
''' not.
''' </summary>
Public MustInherit Class EchelonDataTester
  Inherits DataTester

  ''' <summary>
  ''' Gets or sets the <see cref="Echelon" /> that is tested by this <see cref="EchelonDataTester" />.
  ''' </summary>
  Public Overridable Property Echelon As Echelon

  ''' <summary>
  ''' Creates a new <see cref="EchelonDataTester" /> for the specified echelon.
  ''' </summary>
  ''' <param name="ech">The <see cref="Echelon" /> to be tested by this <see cref="EchelonDataTester" />.</param>
  Protected Sub New(ByVal ech As Echelon)
    ' Set through the Overridable property, so a subclass's override of the setter runs during
    ' construction.
    Me.Echelon = ech
  End Sub

End Class

End Namespace
