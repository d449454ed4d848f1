''' <summary>
''' A comparer class for comparing UniquelyIdentified objects.
''' </summary>
''' <typeparam name="T">The type of objects being compared in the
''' comparer.</typeparam>
<Serializable()> _
Public Class UniquelyIdentifiedComparer(Of T As IUniquelyIdentified)
    Implements IComparer(Of T), IEqualityComparer(Of T), System.Collections.IComparer
    ''' <summary>
    ''' True by default and for INSTANCE, so Equals compares GUIDHashCode values unless this is
    ''' switched off.
    ''' </summary>
    Private _hashEqual As Boolean
    ''' <summary>
    ''' An instance of the UniquelyIdentifiedComparer which uses Hash Code Equals.
    ''' </summary>
    <NonSerialized()> _
    Public Shared ReadOnly INSTANCE As New UniquelyIdentifiedComparer(Of T)(True)

    ''' <summary>
    ''' Instantiates a new comparer.  When <c>true</c> is given, Equals compares
    ''' the <c>GUIDHashCode</c> values instead of calling <c>GUIDEquals</c>.
    ''' </summary>
    ''' <param name="useHashEquals">If true, GUIDHashCode instead of Guid.Equals
    ''' is used.</param>
     Public Sub New(Optional ByVal useHashEquals As Boolean = True)
        _hashEqual = useHashEquals
    End Sub

    ''' <summary>
    ''' Gets and sets whether the comparer uses the <c>GUIDHashCode</c> for equality.
    ''' </summary>
    Public Property UseHashForEquals() As Boolean
        Get
            Return _hashEqual
        End Get
        Set(ByVal value As Boolean)
            _hashEqual = value
        End Set
    End Property

    Public Overridable Overloads Function Compare(ByVal ui1 As T, ByVal ui2 As T) As _
     Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        ' A null item takes the default Guid, so two null items tie, as does a null item with an
        ' item whose GUID is that default.
        Dim d1 As Guid = Nothing
        If ui1 IsNot Nothing Then d1 = ui1.GUID
        Dim d2 As Guid = Nothing
        If ui2 IsNot Nothing Then d2 = ui2.GUID
        ' Do a GUID-based comparison...
        Return d1.CompareTo(d2)
    End Function

    Public Overridable Overloads Function Equals(ByVal ui1 As T, ByVal ui2 As T) As _
     Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
        If ui1 Is Nothing Then Return (ui2 Is Nothing)
        If ui2 Is Nothing Then Return False
        ' In hash mode, two objects whose different GUIDs share a GUIDHashCode are reported equal.
        ' Setting UseHashForEquals to False compares them with GUIDEquals instead.
        Return If(_hashEqual, ui1.GUIDHashCode = ui2.GUIDHashCode(), _
                  ui1.GUIDEquals(ui2))
    End Function

    Public Overridable Overloads Function GetHashCode(ByVal ui As T) As _
     Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
        ' Nulls hash to 0, matching Equals, which treats two nulls as equal.
        If ui Is Nothing Then Return 0
        Return ui.GUIDHashCode()
    End Function

    ''' <summary>
    ''' This allows non-generic callers to use this comparer.
    ''' </summary>
    ''' <param name="x">First object</param>
    ''' <param name="y">second object</param>
    ''' <returns>x.CompareTo(y)</returns>
    Protected Function NonGenericCompare(ByVal x As Object, _
     ByVal y As Object) As Integer
        ' Nulls pass through to Compare. An object of another type throws ArgumentException naming
        ' both types.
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

    Private Overloads Function System_Collections_IComparer_Compare( _
     ByVal x As Object, ByVal y As Object) As Integer _
     Implements System.Collections.IComparer.Compare
        Return NonGenericCompare(x, y)
    End Function

End Class
