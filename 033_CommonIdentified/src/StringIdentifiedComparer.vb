''' <summary>
''' A comparer class for comparing StringIdentified objects by their StringID.
''' </summary>
''' <typeparam name="T">The type of objects being compared in the
''' comparer.</typeparam>
<Serializable()> _
Public Class StringIdentifiedComparer(Of T As IStringIdentified)
    Implements IComparer(Of T), IEqualityComparer(Of T), System.Collections.IComparer
    ''' <summary>
    ''' An instance of the StringIdentifiedComparer.
    ''' </summary>
    <NonSerialized()> _
    Public Shared ReadOnly INSTANCE As New StringIdentifiedComparer(Of T)()

    ''' <summary>
    ''' Null items and null StringIDs both become the empty string, so they tie with each other. For
    ''' example, "a" against a null item gives "a".CompareTo(""), which is positive.
    ''' String.CompareTo uses the current culture for ordering.
    ''' </summary>
    Public Overridable Overloads Function Compare(ByVal si1 As T, ByVal si2 As T) As _
     Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        Dim s1 As String = String.Empty
        Dim s2 As String = String.Empty
        If si1 IsNot Nothing Then s1 = If(si1.StringID, String.Empty)
        If si2 IsNot Nothing Then s2 = If(si2.StringID, String.Empty)
        Return s1.CompareTo(s2)
    End Function

    ''' <summary>
    ''' Nulls map to the empty string, as in Compare, but String.Equals is ordinal and
    ''' case-sensitive. So "A" and "a" are unequal here even where Compare ranks them near each
    ''' other.
    ''' </summary>
    Public Overridable Overloads Function Equals(ByVal si1 As T, ByVal si2 As T) As _
     Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
        Dim s1 As String = String.Empty
        Dim s2 As String = String.Empty
        If si1 IsNot Nothing Then s1 = If(si1.StringID, String.Empty)
        If si2 IsNot Nothing Then s2 = If(si2.StringID, String.Empty)
        Return s1.Equals(s2)
    End Function

    ''' <summary>
    ''' Hashes the same substituted string that Equals compares: null items and null StringIDs both
    ''' hash as the empty string, so items that are equal hash alike.
    ''' </summary>
    Public Overridable Overloads Function GetHashCode(ByVal si As T) As _
     Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
        If si Is Nothing Then Return String.Empty.GetHashCode()
        Return If(si.StringID, String.Empty).GetHashCode()
    End Function

    ''' <summary>
    ''' This allows non-generic callers to use this comparer.
    ''' </summary>
    ''' <param name="x">First object</param>
    ''' <param name="y">second object</param>
    ''' <returns>x.CompareTo(y)</returns>
    Protected Function NonGenericCompare(ByVal x As Object, _
     ByVal y As Object) As Integer
        ' Both arguments are type-checked before the casts, so a wrong type raises an
        ' ArgumentException. Nulls pass through to Compare, which treats them as an empty
        ' StringID.
        If x IsNot Nothing AndAlso Not TypeOf x Is T Then
            Throw New ArgumentException("Comparer for items of type """ & _
             GetType(T).Name & """ received an argument of type """ & _
             x.GetType.Name & """.")
        End If
        If y IsNot Nothing AndAlso Not TypeOf y Is T Then
            Throw New ArgumentException("Comparer for items of type """ & _
             GetType(T).Name & """ received an argument of type """ & _
             y.GetType.Name & """.")
        End If
        Return Compare(DirectCast(x, T), DirectCast(y, T))
    End Function

    ''' <summary>
    ''' Non-generic IComparer callers come through here and reach the overridable Compare.
    ''' </summary>
    Private Overloads Function System_Collections_IComparer_Compare( _
     ByVal x As Object, ByVal y As Object) As Integer _
     Implements System.Collections.IComparer.Compare
        Return NonGenericCompare(x, y)
    End Function

End Class
