Imports System.Numerics

''' <summary>
''' Represents a <see cref="Generation.CapacitatedSpecGenerator"/> that generates a range of generator specifications 
''' that vary based on an adjustable capacity value.
''' </summary>
''' <seealso cref="CapacitatedSpecGenerator"/>
''' <seealso cref="LineSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
Public MustInherit Class GeneratorSpecGenerator
  Inherits CapacitatedSpecGenerator

#Region "Fields"

  ''' <summary>
  ''' Complex defaults to zero, so generators get 0 + 0i volts until Voltage is set.
  ''' </summary>
  Private _voltage As Complex

#End Region ' Fields

#Region "Properties"

  ''' <summary>
  ''' Gets or sets the <see cref="Complex"/> voltage that each generator will have; the generator is meant to be used with a bus of this voltage.
  ''' </summary>
  ''' <value><see cref="Complex"/></value>
  Public Property Voltage() As Complex
    Get
      Return _voltage
    End Get
    Set(ByVal value As Numerics.Complex)
      _voltage = value
      ' Only "Voltage" is announced, even when RealVoltage or ReactiveVoltage is set, because
      ' both setters go through this one.
      RaisePropertyChanged("Voltage")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the real portion of the complex <see cref="Voltage"/> value. 
  ''' </summary>
  ''' <value><see cref="Double"/></value>
  ''' <remarks>This is used to get around the Complex-type display issues.</remarks>
  Public Property RealVoltage() As Double
    Get
      Return Voltage.Real
    End Get
    Set(ByVal value As Double)
      ' The current reactive part is kept; only the real part changes.
      Voltage = New Complex(value, ReactiveVoltage)
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the imaginary portion of the complex <see cref="Voltage"/> value. 
  ''' </summary>
  ''' <value><see cref="Double"/></value>
  ''' <remarks>This is used to get around the Complex-type display issues.</remarks>
  Public Property ReactiveVoltage() As Double
    Get
      Return Voltage.Imaginary
    End Get
    Set(ByVal value As Double)
      ' The current real part is kept; only the reactive part changes.
      Voltage = New Complex(RealVoltage, value)
    End Set
  End Property

#End Region ' Properties

#Region "Overrides"

  ''' <summary>
  ''' Overridden.  Installs properties into the given <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="into">The spec to install on.</param>
  Public Overrides Sub InstallProperties(ByVal into As Specification)
    MyBase.InstallProperties(into)
    Dim genSpec As GeneratorSpec = TryCast(into, GeneratorSpec)
    ' Specs that are not a GeneratorSpec are skipped without notice and keep their own voltage.
    If genSpec IsNot Nothing Then
      ' Every spec in the batch gets the same voltage. Complex is a structure, so each spec
      ' holds its own copy.
      genSpec.Voltage = Voltage
    End If
  End Sub

  ''' <summary>
  ''' Overridden.  Gets the capacity units of the generator specification (kilowatts).
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property CapacityUnits As String
    Get
      Return "kW"
    End Get
  End Property

#End Region ' Overrides

End Class ' GeneratorSpecGenerator
