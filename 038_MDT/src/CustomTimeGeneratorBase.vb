' Serves as the default time generator for fragility curves: its GenerateTime always returns 0, so
' derived types must supply the real timing. Its only state is a cached display name, which
' ToString returns and which both Clone and the copy constructor carry over. Equality is reference
' identity, because the IEquatable overload hands off to the comparer overload, which compares
' references.
Imports System.ComponentModel
Imports Common.Util
''' <summary>
''' Base type for custom time generators. Derived types must implement
''' the GenerateTime function.
''' </summary>
<TypeName("custom time generator"), DisplayName("Custom Time Generator")>
Public Class CustomTimeGeneratorBase : Implements FragilityCurve.ITimeGenerator,
      IEqualityComparer(Of CustomTimeGeneratorBase),
      IEquatable(Of FragilityCurve.ITimeGenerator)

   Private _cachedName As String = ""
   Public Overrides Function ToString() As String
      Return _cachedName
   End Function
   Public Overridable ReadOnly Property TypeName() As String
      Get
         Return GetTypeName(Of CustomTimeGeneratorBase)(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' Returns a plain base instance with the same name, so a derived generator that does not
   ''' override this loses its derived behaviour in the copy.
   ''' </summary>
   Public Overridable Function Clone() As FragilityCurve.ITimeGenerator Implements FragilityCurve.ITimeGenerator.Clone
      Return New CustomTimeGeneratorBase(Me)
   End Function

   ''' <summary>
   ''' Note: This function must be overriden by derived classes to be at all
   ''' useful.
   ''' </summary>
   Public Overridable Function GenerateTime(ByVal currTime As Double, ByVal endTime As Double, ByVal hazIntensity As Double) As Double Implements FragilityCurve.ITimeGenerator.GenerateTime
      Return 0
   End Function

   Public Overridable Function Equals(ByVal other As FragilityCurve.ITimeGenerator) As Boolean Implements IEquatable(Of FragilityCurve.ITimeGenerator).Equals
      If (other Is Me) Then Return True
      Dim ocust As CustomTimeGeneratorBase = TryCast(other, CustomTimeGeneratorBase)
      ' Equals(Me, ocust) resolves to the two-argument comparer below, so two generators match
      ' only when they are the same object, even when their names are identical.
      Return (ocust IsNot Nothing AndAlso Equals(Me, ocust))
   End Function

   Public Overridable Function Equals(ByVal x As CustomTimeGeneratorBase, ByVal y As CustomTimeGeneratorBase) As Boolean Implements IEqualityComparer(Of CustomTimeGeneratorBase).Equals
      Return x Is y
   End Function

   Public Overridable Overloads Function GetHashCode(ByVal obj As CustomTimeGeneratorBase) As Integer Implements IEqualityComparer(Of CustomTimeGeneratorBase).GetHashCode
      Return obj.GetHashCode
   End Function

   Public Sub New()
      _cachedName = ToString()
   End Sub
   Public Sub New(ByVal givenName As String)
      _cachedName = givenName
   End Sub
   Public Sub New(ByVal copy As CustomTimeGeneratorBase)
      _cachedName = copy._cachedName
   End Sub
End Class
