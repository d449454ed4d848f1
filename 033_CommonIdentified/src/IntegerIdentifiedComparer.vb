''' <summary>
''' A comparer class for comparing IntegerIdentified objects.
''' </summary>
''' <typeparam name="T">The type of objects being compared in the
''' comparer.</typeparam>
<Serializable()> _
Public Class IntegerIdentifiedComparer(Of T As IIntegerIdentified)
    Implements IComparer(Of T), IEqualityComparer(Of T), System.Collections.IComparer
    ''' <summary>
    ''' An instance of the IntegerIdentifiedComparer.
    ''' </summary>
    <NonSerialized()> _
    Public Shared ReadOnly INSTANCE As New IntegerIdentifiedComparer(Of T)()

    ''' <summary>
    ''' Null items count as ID 0, so a null ties with an item whose ID is 0 and ranks above any
    ''' negative ID. For example, null against ID -5 gives 0.CompareTo(-5), which is positive.
    ''' Generator.Next starts counting from Integer.MinValue, so its IDs stay negative for a long
    ''' run.
    ''' </summary>
    Public Overridable Overloads Function Compare(ByVal ui1 As T, ByVal ui2 As T) As _
     Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        Dim d1 As Integer = 0
        If ui1 IsNot Nothing Then d1 = ui1.ID
        Dim d2 As Integer = 0
        If ui2 IsNot Nothing Then d2 = ui2.ID
        ' Do an ID-based comparison...
        Return d1.CompareTo(d2)
    End Function

    ''' <summary>
    ''' Equality comes from the item's own Equals, not from its ID, so this result need not match
    ''' Compare returning 0.
    ''' </summary>
    Public Overridable Overloads Function Equals(ByVal ui1 As T, ByVal ui2 As T) As _
     Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
        If ui1 Is Nothing Then Return (ui2 Is Nothing)
        If ui2 Is Nothing Then Return False
        Return ui1.Equals(ui2)
    End Function

    ''' <summary>
    ''' A null item hashes to 0; any other item uses its own GetHashCode, which keeps hashing
    ''' consistent with Equals above.
    ''' </summary>
    Public Overridable Overloads Function GetHashCode(ByVal ui As T) As _
     Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
        If ui Is Nothing Then Return 0
        Return ui.GetHashCode()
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
        ' ArgumentException naming both types. Nulls pass through to Compare, which ranks them as
        ' ID 0.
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
    ''' Non-generic IComparer callers come through here and reach the overridable Compare, so a
    ''' subclass override affects them too.
    ''' </summary>
    Private Overloads Function System_Collections_IComparer_Compare( _
     ByVal x As Object, ByVal y As Object) As Integer _
     Implements System.Collections.IComparer.Compare
        Return NonGenericCompare(x, y)
    End Function

End Class
