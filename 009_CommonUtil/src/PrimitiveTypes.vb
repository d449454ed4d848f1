Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports System.Text.Json
Imports System.Text.Json.Serialization

''' <summary>
''' Represents a generic holder class
''' </summary>
<Serializable>
Partial Public Class Holder(Of T)
    Implements IEquatable(Of Holder(Of T))

    Private _held As T

    ''' <summary>
    ''' The value being held
    ''' </summary>
    Public Property Held() As T
        Get
            Return _held
        End Get
        Set(value As T)
            _held = value
        End Set
    End Property

#Region "Overrides of Object"


    ''' <summary>
    ''' Determines whether the specified object is equal to the current object.
    ''' </summary>
    ''' <returns>
    ''' true if the specified object is equal to the current object; otherwise, false.
    ''' </returns>
    ''' <param name="obj">The object to compare with the current object. </param><filterpriority>2</filterpriority>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Reference identity returns early. Any object that is not a Holder(Of T), including
        ' Nothing, is unequal.
        If obj Is Me Then Return True
        If TypeOf obj Is Holder(Of T) = False Then Return False
        Return Equals(CType(obj, Holder(Of T)))
    End Function

    Public Overloads Function Equals(other As Holder(Of T)) As Boolean Implements IEquatable(Of Holder(Of T)).Equals
        Return other IsNot Nothing AndAlso Object.Equals(_held, other._held)
    End Function

#End Region

#Region "Operators"


    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        _held = Nothing
    End Sub

    ''' <summary>
    ''' Argument constructor to set the value being held
    ''' </summary>
    ''' <param name="held">the value to hold</param>
    Public Sub New(held As T)
        _held = held
    End Sub

    ''' <summary>
    ''' Explicitly convert this type to the Held type
    ''' </summary>
    ''' <param name="h">the Holder being converted to Held</param>
    Public Shared Narrowing Operator CType(h As Holder(Of T)) As T
        ' h must not be Nothing; a Nothing holder throws NullReferenceException instead of
        ' converting to Nothing.
        Return h.Held
    End Operator

#End Region

End Class

''' <summary>
''' Compares objects where numbers are encased in the string should be ordered naturally
''' </summary>
Public Class NaturalStringComparer(Of T)
    Implements IComparer(Of T)
    Implements IComparer

    ''' <summary>
    ''' Matches an optional sign, optional integer digits, an optional decimal point, required
    ''' digits and an optional exponent, e.g. "-3.5e2".
    ''' </summary>
    Private Const RN_RX As String = "[-+]?[0-9]*\.?[0-9]+([eE][-+]?[0-9]+)?"

#Region "IComparer Members"

    ''' <summary>
    ''' Compare the string value of the two values given.
    ''' Where both strings reach a number at the same point, compare
    ''' those numbers based on their numeric value.
    ''' Otherwise, sort lexographically.
    ''' </summary>
    Public Function Compare(x As T, y As T) As Integer Implements IComparer(Of T).Compare
        'If x or y (or both) are null, then they are equal if both are null, or
        'greater than the one that is not null.
        If x Is Nothing AndAlso y Is Nothing Then Return 0
        If x Is Nothing Then Return 1
        If y Is Nothing Then Return -1

        Dim xStr As String = x.ToString()
        Dim yStr As String = y.ToString()
        Dim xEmpty As Boolean = String.IsNullOrEmpty(xStr)
        Dim yEmpty As Boolean = String.IsNullOrEmpty(yStr)

        'If x or y (or both) are empty, then they are equal if both are empty, or
        'greater than the one that is not empty.
        If xEmpty AndAlso yEmpty Then Return 0
        If xEmpty Then Return 1
        If yEmpty Then Return -1

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' Obvious cases where we can return without digging deeper
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim xi As Integer = 0
        Dim yi As Integer = 0
        ' Each pass compares a run of non-numeric characters, then one number from each string.
        ' Example: "file2" vs "file10" matches "file", then compares 2 with 10 and returns
        ' negative.
        While True
            Dim xC As Char = xStr(xi)
            Dim yC As Char = yStr(yi)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            ' Handle the case where the strings start out differently
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            While [IsNumberRelevant](xC) = False AndAlso [IsNumberRelevant](yC) = False
                ' Char.CompareTo is ordinal, so case and culture are not folded and "B" sorts
                ' before "a".
                Dim comp As Integer = xC.CompareTo(yC)
                If comp <> 0 Then Return comp

                xi += 1
                yi += 1
                If xi >= xStr.Length AndAlso yi >= yStr.Length Then Return 0
                ' When one string runs out first, it is a prefix of the other and sorts first.
                If xi >= xStr.Length Then Return -1
                If yi >= yStr.Length Then Return 1

                xC = xStr(xi)
                yC = yStr(yi)
            End While

            Dim xRelev As Boolean = [IsNumberRelevant](xC)
            Dim yReleav As Boolean = [IsNumberRelevant](yC)
            ' At the same position, a digit, "." or "-" sorts before any other character.
            If xRelev = True AndAlso yReleav = False Then Return -1
            If xRelev = False AndAlso yReleav = True Then Return 1

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            ' Handle the case where the strings begin to have numbers in them
            ' This is the hard part...
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim countX As Integer = 0
            Dim countY As Integer = 0
            Dim numX As Double = ScanNumber(xStr, xi, countX)
            Dim numY As Double = ScanNumber(yStr, yi, countY)
            ' Numbers compare by value, so leading zeros are ignored. "a007b" and "a7b" both read
            ' 7, skip 3 and 1 characters, and continue from "b" as equal.
            Dim comp2 As Integer = numX.CompareTo(numY)
            If comp2 <> 0 Then Return comp2

            ' ScanNumber leaves the count at 0 when nothing parses, as with a lone "-" or ".";
            ' stepping one character keeps the loop advancing. A NaN result compares equal to NaN
            ' and below every number.
            If countX = 0 Then countX = 1
            If countY = 0 Then countY = 1
            xi += countX
            yi += countY
            If xi >= xStr.Length AndAlso yi >= yStr.Length Then Return 0
            If xi >= xStr.Length Then Return -1
            If yi >= yStr.Length Then Return 1
        End While

        Return 0
    End Function

    Private Function IComparer_Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        ' An argument that cannot be converted to T throws InvalidCastException.
        Return Compare(CType(x, T), CType(y, T))
    End Function

    Private Shared ReadOnly Property [IsNumberRelevant](c As Char) As Boolean
        Get
            ' "+" is not treated as a number start, so "+5" compares the "+" as text before the
            ' digit is scanned.
            Return c = "."c OrElse c = "-"c OrElse Char.IsNumber(c)
        End Get
    End Property

    Private Function ScanNumber(str As String, index As Integer, ByRef count As Integer) As Double
        ' Only the text from index onward is scanned.
        If index > 0 Then str = str.Substring(index, str.Length - index)

        Dim match As Match = Regex.Match(str, "^(?:" & RN_RX & ")")
        If match.Success = False Then Return Double.NaN

        Dim numStr As String = match.Groups(0).Captures(0).Value.Trim()
        Dim dbl As Double = 0
        If Double.TryParse(numStr, dbl) = False Then Return Double.NaN

        ' The caller uses count to skip past the number; when parsing fails, count keeps the value
        ' passed in.
        count = numStr.Length
        Return dbl
    End Function

#End Region

End Class

''' <summary>
''' Compares things the same way every time
''' </summary>
<Serializable>
Public Class FixedEqualityComparer(Of T)
    Implements IEqualityComparer(Of T)

    Public ReadOnly Property ReturnValue As Boolean = True

#Region "IEqualityComparer Members"

    <NonSerialized>
    Public Shared ReadOnly TRUE_INSTANCE As New FixedEqualityComparer(Of T)(True)
    <NonSerialized>
    Public Shared ReadOnly FALSE_INSTANCE As New FixedEqualityComparer(Of T)(False)

    ''' <summary>
    ''' Returns the same instance value each time, no matter the input
    ''' </summary>
    ''' <param name="x">not used</param>
    ''' <param name="y">not used</param>
    Public Overloads Function Equals(x As T, y As T) As Boolean Implements IEqualityComparer(Of T).Equals
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Every object gets the same hash, so a hashed collection puts all keys in one bucket. With
    ''' True all keys count as one; with False no lookup ever finds a key, not even the same one.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
        Return ReturnValue.GetHashCode()
    End Function

    ''' <summary>
    ''' The default of True makes a new comparer treat all values as equal.
    ''' </summary>
    Public Sub New(Optional retVal As Boolean = True)
        ReturnValue = retVal
    End Sub

#End Region

End Class

''' <summary>
''' Represents a pair of "related" objects
''' </summary>
<Serializable>
Public Structure Pair(Of FirstType, SecondType)
    Implements IEquatable(Of Pair(Of FirstType, SecondType))
    Implements ISerializable

    Public Property First As FirstType
    Public Property Second As SecondType

    Private Delegate Sub ValueSetter(ByRef p As Pair(Of FirstType, SecondType), v As Object)

    Private Shared ReadOnly Getters As Func(Of Pair(Of FirstType, SecondType), Object)() = {
        Function(p) p.First,
        Function(p) p.Second
    }

    Private Shared ReadOnly Setters As ValueSetter() = {
        Sub(ByRef p As Pair(Of FirstType, SecondType), v As Object) p.First = CType(v, FirstType),
        Sub(ByRef p As Pair(Of FirstType, SecondType), v As Object) p.Second = CType(v, SecondType)
    }

    ''' <summary>
    ''' Index 0 is First and 1 is Second; any other index throws IndexOutOfRangeException. A set
    ''' value that cannot be converted to the field type throws InvalidCastException.
    ''' </summary>
    Default Public Property Value(index As Integer) As Object
        Get
            Return Getters(index).Invoke(Me)
        End Get
        Set(value As Object)
            ' The setter delegate writes into a local copy passed ByRef, and both fields are then
            ' copied back into this instance.
            Dim copy As Pair(Of FirstType, SecondType) = Me
            Setters(index).Invoke(copy, value)
            First = copy.First
            Second = copy.Second
        End Set
    End Property

#Region "Overrides of Object to make HashSets, Dictionaries work correctly"

    Public Overrides Function GetHashCode() As Integer
        Return HashCombine(Of FirstType, SecondType)(First, Second)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Only a Pair with the same type arguments can be equal; Nothing is never equal.
        If TypeOf obj Is Pair(Of FirstType, SecondType) = False Then Return False
        Return Equals(CType(obj, Pair(Of FirstType, SecondType)))
    End Function

    Public Overloads Function Equals(other As Pair(Of FirstType, SecondType)) As Boolean Implements IEquatable(Of Pair(Of FirstType, SecondType)).Equals
        'Compare this and other's firsts and seconds for equality
        If First Is Nothing AndAlso other.First IsNot Nothing Then Return False
        If First IsNot Nothing AndAlso other.First Is Nothing Then Return False
        If Second Is Nothing AndAlso other.Second IsNot Nothing Then Return False
        If Second IsNot Nothing AndAlso other.Second Is Nothing Then Return False
        ' Two Nothing values count as equal; otherwise the field's own Equals decides.
        If First IsNot Nothing Then
            If First.Equals(other.First) = False Then Return False
        End If
        If Second IsNot Nothing Then
            If Second.Equals(other.Second) = False Then Return False
        End If

        Return True
    End Function

#End Region

#Region "ISerializable"

    Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        ' These names are read back by the serialization constructor, so renaming either one
        ' breaks reading data serialized earlier.
        info.AddValue("_First", First)
        info.AddValue("_Second", Second)
    End Sub

    Private Shared Function FindEntry(tag As String, info As SerializationInfo) As SerializationEntry
        For Each e As SerializationEntry In info
            ' Only the entry name is lowercased, so tag must be passed in lowercase.
            If e.Name.ToLower() = tag Then Return e
        Next

        ' An absent name yields a default entry whose Value is Nothing.
        Return Nothing
    End Function

#End Region

#Region "Operators"

    Public Sub New(first As FirstType, second As SecondType)
        Me.First = first
        Me.Second = second
    End Sub

    Public Sub New(tup As ValueTuple(Of FirstType, SecondType))
        Me.First = tup.Item1
        Me.Second = tup.Item2
    End Sub

    Public Sub New(copy As Pair(Of FirstType, SecondType))
        Me.First = copy.First
        Me.Second = copy.Second
    End Sub

#End Region


    Public Sub New(info As SerializationInfo, context As StreamingContext)
        'Read the values based on the names we gave them in the GetObjectData method
        Dim eFirst As SerializationEntry = FindEntry("_first", info)
        Dim eSecond As SerializationEntry = FindEntry("_second", info)

        'Manually cast the values based on their types
        Me.First = DirectCast(eFirst.Value, FirstType)
        Me.Second = DirectCast(eSecond.Value, SecondType)
    End Sub
End Structure

''' <summary>
''' Base for pair comparers that reverse order by swapping the two arguments rather than negating
''' the result.
''' </summary>
Public MustInherit Class PairComparerBase
    Private _sortDir As ListSortDirection

    'For use in derived classes to sort in whatever sort direction for which
    'they were constructed
    Protected ReadOnly Property SortDirection As ListSortDirection
        Get
            Return _sortDir
        End Get
    End Property

    'Arranges x and y in (x, y) format based on ascending or descending sort
    'direction for this comparer
    Protected Sub Arrange(Of WhichT)(ByRef x As WhichT, ByRef y As WhichT)
        ' Every Compare passes its own ByVal parameters here, so only those local copies are
        ' swapped.
        If _sortDir = ListSortDirection.Descending Then
            Dim t As WhichT = x
            x = y
            y = t
        End If
    End Sub

    Public Sub New(sortDir As ListSortDirection)
        _sortDir = sortDir
    End Sub
End Class

''' <summary>
''' Simple comparer that compares two pairs based on their first values in
''' ascending order
''' </summary>
Public Class PairFirstComparer(Of FirstT As IComparable(Of FirstT), SecondT)
    Inherits PairComparerBase
    Implements IComparer(Of Pair(Of FirstT, SecondT))
    Implements IComparer(Of KeyValuePair(Of FirstT, SecondT))
    Implements IComparer

    ''' <summary>
    ''' Shared ascending and descending instances; the sort direction is their only state, so they
    ''' can be reused across sorts.
    ''' </summary>
    Public Shared ReadOnly INSTANCE_A As New PairFirstComparer(Of FirstT, SecondT)(ListSortDirection.Ascending)
    Public Shared ReadOnly INSTANCE_D As New PairFirstComparer(Of FirstT, SecondT)(ListSortDirection.Descending)

    Public Function Compare(x As Pair(Of FirstT, SecondT), y As Pair(Of FirstT, SecondT)) As Integer Implements IComparer(Of Pair(Of FirstT, SecondT)).Compare
        [Arrange](x, y)
        ' x.First must not be Nothing when FirstT is a reference type, or the call throws
        ' NullReferenceException.
        Return x.First.CompareTo(y.First)
    End Function

    Public Function Compare(x As KeyValuePair(Of FirstT, SecondT), y As KeyValuePair(Of FirstT, SecondT)) As Integer Implements IComparer(Of KeyValuePair(Of FirstT, SecondT)).Compare
        [Arrange](x, y)
        Return x.Key.CompareTo(y.Key)
    End Function

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        ' The kind of x picks the overload. y must be the same kind, or the cast throws
        ' InvalidCastException.
        If TypeOf x Is Pair(Of FirstT, SecondT) Then
            Return Compare(CType(x, Pair(Of FirstT, SecondT)), CType(y, Pair(Of FirstT, SecondT)))
        Else
            Return Compare(CType(x, KeyValuePair(Of FirstT, SecondT)), CType(y, KeyValuePair(Of FirstT, SecondT)))
        End If
    End Function

    'Sort either ascending (default) or descending
    Public Sub New(Optional sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Simple comparer that compares two pairs based on their second values in
''' ascending order
''' </summary>
Public Class PairSecondComparer(Of FirstT, SecondT As IComparable(Of SecondT))
    Inherits PairComparerBase
    Implements IComparer(Of Pair(Of FirstT, SecondT))
    Implements IComparer(Of KeyValuePair(Of FirstT, SecondT))
    Implements IComparer

    Public Shared ReadOnly INSTANCE_A As New PairSecondComparer(Of FirstT, SecondT)(ListSortDirection.Ascending)
    Public Shared ReadOnly INSTANCE_D As New PairSecondComparer(Of FirstT, SecondT)(ListSortDirection.Descending)

    Public Function Compare(x As Pair(Of FirstT, SecondT), y As Pair(Of FirstT, SecondT)) As Integer Implements IComparer(Of Pair(Of FirstT, SecondT)).Compare
        [Arrange](x, y)
        Return x.Second.CompareTo(y.Second)
    End Function

    Public Function Compare(x As KeyValuePair(Of FirstT, SecondT), y As KeyValuePair(Of FirstT, SecondT)) As Integer Implements IComparer(Of KeyValuePair(Of FirstT, SecondT)).Compare
        [Arrange](x, y)
        Return x.Value.CompareTo(y.Value)
    End Function

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If TypeOf x Is Pair(Of FirstT, SecondT) Then
            Return Compare(CType(x, Pair(Of FirstT, SecondT)), CType(y, Pair(Of FirstT, SecondT)))
        Else
            Return Compare(CType(x, KeyValuePair(Of FirstT, SecondT)), CType(y, KeyValuePair(Of FirstT, SecondT)))
        End If
    End Function

    'Sort either ascending (default) or descending
    Public Sub New(Optional sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Very basic comparer that compares the first values in a pair, then the second values
''' </summary>
Public Class PairCompoundComparer(Of FirstT As IComparable(Of FirstT), SecondT As IComparable(Of SecondT))
    Inherits PairComparerBase
    Implements IComparer(Of Pair(Of FirstT, SecondT))
    Implements IComparer(Of KeyValuePair(Of FirstT, SecondT))
    Implements IComparer

    Public Shared ReadOnly INSTANCE_A As New PairCompoundComparer(Of FirstT, SecondT)(ListSortDirection.Ascending)
    Public Shared ReadOnly INSTANCE_D As New PairCompoundComparer(Of FirstT, SecondT)(ListSortDirection.Descending)

    Public Function Compare(x As Pair(Of FirstT, SecondT), y As Pair(Of FirstT, SecondT)) As Integer Implements IComparer(Of Pair(Of FirstT, SecondT)).Compare
        ' In descending order the swap reverses both the first and the second comparison.
        [Arrange](x, y)

        Dim comp As Integer = x.First.CompareTo(y.First)
        If comp <> 0 Then Return comp
        Return x.Second.CompareTo(y.Second)
    End Function

    Public Function Compare(x As KeyValuePair(Of FirstT, SecondT), y As KeyValuePair(Of FirstT, SecondT)) As Integer Implements IComparer(Of KeyValuePair(Of FirstT, SecondT)).Compare
        [Arrange](x, y)

        Dim comp As Integer = x.Key.CompareTo(y.Key)
        If comp <> 0 Then Return comp
        Return x.Value.CompareTo(y.Value)
    End Function

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If TypeOf x Is Pair(Of FirstT, SecondT) Then
            Return Compare(CType(x, Pair(Of FirstT, SecondT)), CType(y, Pair(Of FirstT, SecondT)))
        Else
            Return Compare(CType(x, KeyValuePair(Of FirstT, SecondT)), CType(y, KeyValuePair(Of FirstT, SecondT)))
        End If
    End Function

    'Sort either ascending (default) or descending
    Public Sub New(Optional sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Implementation of INotifyPropertyChanged to simplify models.
''' </summary>
<Serializable>
Public Class PropertyChangedBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Event raised when a property has changed on a layer object.
    ''' </summary>
    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' Suspend property change events
    ''' </summary>
    Private _suspendPropChng As Boolean = False

    ''' <summary>
    ''' Suspends property change events from firing
    ''' </summary>
    Public Sub SuspendPropertyChangeEvents()
        ' This is a flag, not a counter: one resume ends any number of suspends.
        _suspendPropChng = True
    End Sub

    ''' <summary>
    ''' Resumes property change events
    ''' </summary>
    ''' <param name="raiseProps">all the properties to fire that were fired while events were suspended</param>
    ''' <remarks>This is a great way to smartly refresh property dependencies</remarks>
    Public Sub ResumePropertyChangeEvents(ParamArray raiseProps As String())
        ' The flag is cleared before raising so that the listed names are not dropped.
        _suspendPropChng = False

        For Each propName As String In raiseProps
            ' Nothing or empty names are skipped; with no names given, this call only resumes.
            If String.IsNullOrEmpty(propName) = False Then RaisePropertyChanged(propName)
        Next
    End Sub

    ''' <summary>
    ''' Get whether property change events are suspended or not
    ''' </summary>
    <Browsable(False)>
    <JsonIgnore>
    Public ReadOnly Property PropertyChangeEventsSuspended As Boolean
        Get
            Return _suspendPropChng
        End Get
    End Property

    ''' <summary>
    ''' Raises the property changed event
    ''' </summary>
    ''' <param name="propName">The name of the property that is raising the event.</param>
    Protected Sub RaisePropertyChanged(propName As String)
        ' Events raised while suspended are dropped, not queued.
        If _suspendPropChng = False Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
End Class
