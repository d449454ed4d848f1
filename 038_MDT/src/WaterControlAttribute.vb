' Describes a named control attribute for an element, with a value type, and turns arbitrary input
' into a value of that type. MakeValue tries, in order: an exact type match, then a match against
' the enumeration members when the type is an enum, then a TypeConverter. Equality combines the
' inherited string identity with the value type, so two attributes with the same name but
' different types are not equal.
Imports MDT
Imports System.ComponentModel

Imports Common.Identified

Imports Vec_I = System.Collections.IEnumerator

Namespace Global.MDT
''' <summary> An attribute by which one can control an element. </summary>
<Serializable()> Public Class WaterControlAttribute : Inherits BasicStringIdentified

   ''' <summary>
   ''' Set only by the constructor; it may be Nothing, in which case EnumerationValues is Nothing.
   ''' </summary>
   Public ReadOnly Property ValueType As Type

   Public ReadOnly Property EnumerationValues As Array
      Get
         ' Non-enum types yield Nothing rather than an empty array, which tells MakeValue to skip
         ' the member search.
         Return If(ValueType Is Nothing OrElse Not ValueType.IsEnum, Nothing, System.Enum.GetValues(ValueType))
      End Get
   End Property

   ''' <summary>
   ''' Returns <paramref name="fromObj"/> or the matching enumeration value or converted value of this attribute's type, or Nothing.
   ''' </summary>
   Public Function MakeValue(fromObj As Object) As Object
      If fromObj.GetType Is ValueType Then Return fromObj
      Dim vals As Array = Me.EnumerationValues
      If Not Common.Collections.UtilFuncs.IsNullOrEmpty(vals) Then
         Dim valEnum As Vec_I = vals.GetEnumerator
         Do While valEnum.MoveNext
            ' A reference match returns the input itself, while the next two checks return the
            ' enum member.
            If valEnum.Current Is fromObj Then Return fromObj
            If valEnum.Current.Equals(fromObj) Then Return valEnum.Current
            ' Case-insensitive name match, so "open" finds a member named Open.
            If valEnum.Current.ToString.ToLower = fromObj.ToString.ToLower Then Return valEnum.Current
         Loop
      End If
      ' The converter comes from the input's type, not from ValueType, so it is asked whether it
      ' can produce ValueType.
      Dim tc As TypeConverter = TypeDescriptor.GetConverter(fromObj)
      If tc Is Nothing Then Return Nothing
      If tc.CanConvertTo(ValueType) Then Return tc.ConvertTo(fromObj, ValueType)
      Return Nothing
   End Function

   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim r As WaterControlAttribute = TryCast(obj, WaterControlAttribute)
      Return r IsNot Nothing AndAlso (Me = r)
   End Function

   Public Shared Operator =(o1 As WaterControlAttribute, o2 As WaterControlAttribute) As Boolean
      ' The first check is done by the inherited string-identity operator; only a match there goes
      ' on to compare value types.
      If Not (DirectCast(o1, BasicStringIdentified) = DirectCast(o2, IStringIdentified)) Then Return False
      Return o1.ValueType = o2.ValueType
   End Operator

   Public Shared Operator <>(o1 As WaterControlAttribute, o2 As WaterControlAttribute) As Boolean
      Return Not (o1 = o2)
   End Operator

   Public Sub New(attribute As String, vType As Type)
      MyBase.New(attribute)
      Me._ValueType = vType
   End Sub

End Class

End Namespace
