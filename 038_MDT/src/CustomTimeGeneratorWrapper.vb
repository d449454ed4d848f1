' Wraps a custom time generator so it can act as a fragility-curve time generator and still go
' through binary serialization. The inner generator is not serialized; only its last seen name
' survives. Most members first call ValidateImpl, which either refreshes that name from the inner
' generator or, when deserialization has left the inner generator Nothing, rebuilds a base
' generator carrying the saved name. A rebuilt wrapper keeps its name, but its GenerateTime
' returns 0.
Imports System.ComponentModel
Imports Common.Util
''' <summary>
''' Provides a class that is compatible with FragilityCurve.ITimeGenerator and can wrap any derived from CustomTimeGeneratorBase
''' </summary>
<Serializable, TypeName("custom time generator wrapper"), DisplayName("Custom Time Generator Wrapper")>
Public Class CustomTimeGeneratorWrapper : Implements FragilityCurve.ITimeGenerator, IEquatable(Of FragilityCurve.ITimeGenerator), IEqualityComparer(Of CustomTimeGeneratorWrapper)
   ''' <summary>
   ''' Reference to the implementation object in this wrapper
   ''' </summary>
   <NonSerialized>
   Private _impl As CustomTimeGeneratorBase = Nothing
   ''' <summary>
   ''' This name copy is serialized and is used to rebuild the inner generator when it is missing.
   ''' </summary>
   Private _toStrCache As String = ""
   Public Overrides Function ToString() As String
      ValidateImpl()
      Return _impl.ToString
   End Function

   Public Overridable ReadOnly Property TypeName() As String
      Get
         ValidateImpl()
         Return _impl.TypeName
      End Get
   End Property

   Public Overridable Function Clone() As FragilityCurve.ITimeGenerator Implements FragilityCurve.ITimeGenerator.Clone
      ' Ensures _impl is set before the copy constructor clones it, since that constructor does
      ' not check for Nothing.
      ValidateImpl()
      Return New CustomTimeGeneratorWrapper(Me)
   End Function

   Public Overridable Function GenerateTime(ByVal currTime As Double, ByVal endTime As Double, ByVal intensity As Double) As Double Implements FragilityCurve.ITimeGenerator.GenerateTime
      ValidateImpl()
      Return _impl.GenerateTime(currTime, endTime, intensity)
   End Function

   Public Overridable Function Equals(ByVal other As FragilityCurve.ITimeGenerator) As Boolean Implements IEquatable(Of FragilityCurve.ITimeGenerator).Equals
      ' Equality is decided by the inner generator, which receives the inner generator of other
      ' when other is a wrapper, and other exactly as given otherwise.
      ValidateImpl()
      Dim otherWrapper As CustomTimeGeneratorWrapper = TryCast(other, CustomTimeGeneratorWrapper)
      If otherWrapper IsNot Nothing Then
         otherWrapper.ValidateImpl()
         Return _impl.Equals(otherWrapper._impl)
      End If
      Return _impl.Equals(other)
   End Function

   Public Overridable Function Equals(ByVal x As CustomTimeGeneratorWrapper, ByVal y As CustomTimeGeneratorWrapper) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of CustomTimeGeneratorWrapper).Equals
      ' A Nothing x matches only a Nothing y; otherwise the IEquatable overload decides, so
      ' wrappers around the same inner object are equal.
      Return If(x Is Nothing, y Is Nothing, x.Equals(CType(y, FragilityCurve.ITimeGenerator)))
   End Function

   Public Overridable Overloads Function GetHashCode(ByVal obj As CustomTimeGeneratorWrapper) As Integer Implements System.Collections.Generic.IEqualityComparer(Of CustomTimeGeneratorWrapper).GetHashCode
      Return obj.GetHashCode
   End Function
   Private Sub ValidateImpl()
      If (_impl Is Nothing) Then
         _impl = New CustomTimeGeneratorBase(_toStrCache)
      Else
         _toStrCache = _impl.ToString
      End If
   End Sub
   Public Sub New(ByVal inner As CustomTimeGeneratorBase)
      _impl = inner
      _toStrCache = inner.ToString
   End Sub
   Public Sub New(ByVal copy As CustomTimeGeneratorWrapper)
      ' Clones the inner generator rather than sharing it, then ValidateImpl copies its name into
      ' the cache.
      _impl = CType(copy._impl.Clone, CustomTimeGeneratorBase)
      ValidateImpl()
   End Sub
End Class
