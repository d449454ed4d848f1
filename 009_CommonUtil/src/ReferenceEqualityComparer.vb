'''
''' A workaround for a stupid oversight in the C# and .net code.
''' The Equality Comparer class automatically uses the class's
''' overload of the Equals method if it exists.  BullSh!t!  This
''' basically makes the KeyValueCollection useless for objects with this
''' sign in.
''' This class is a work-around, used in conjunction with an overrided 
''' GetHashCode that returns obj.GetHashCode() to get a simulated 
''' "ReferenceEquals" userMap.
'''
<Serializable()>
Partial Public Class ReferenceEqualityComparer(Of T)
    Implements IEqualityComparer(Of T)
    <NonSerialized()>
    Public Shared ReadOnly INSTANCE As New ReferenceEqualityComparer(Of T)

    <NonSerialized()>
    Private Shared ReadOnly TISREF As Boolean = Not GetType(T).IsValueType

    Public Function Equals(ByVal x As T, ByVal y As T) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
        ' TISREF is fixed per closed type T, so value types always take StructureEquals and
        ' reference types always compare identity.
        If Not TISREF Then
            Return StructureEquals(x, y)
        End If
        Return ClassEquals(x, y)
    End Function
    Public Shared Function SharedEquals(ByVal x As T, ByVal y As T) As Boolean
        If Not TISREF Then
            Return StructureEquals(x, y)
        End If
        Return ClassEquals(x, y)
    End Function
    Public Function GetHashCode(ByVal obj As T) As Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
        ' Objects equal by reference give the same hash even if T overrides GetHashCode. For
        ' reference types obj must not be Nothing.
        Return obj.GetHashCode()
    End Function
    Public Shared Function SharedGetHashCode(ByVal obj As T) As Integer
        Return obj.GetHashCode
    End Function
    Private Shared Function StructureEquals(ByVal x As T, ByVal y As T) As Boolean
        Return x.Equals(y)
    End Function
    Private Shared Function ClassEquals(ByVal x As T, ByVal y As T) As Boolean
        ' Ignores any Equals override on T, and two Nothing values compare equal.
        Return Object.ReferenceEquals(x, y)
    End Function
End Class
