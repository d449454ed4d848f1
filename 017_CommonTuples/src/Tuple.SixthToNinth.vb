Imports System.ComponentModel
Imports UtilOut = Common.Util.UtilFuncs

#Region "Sixth"

''' <summary>
''' Orders records by their sixth value alone. TupleT may be any record that derives from the
''' six-value type, so this comparer also sorts seven-, eight- and nine-value records by their
''' sixth value.
''' </summary>
<Serializable()>
Public Class TupleSixthComparer(Of
    T1, ' 1stType
    T2, ' 2ndType
    T3, ' 3rdType
    T4, ' 4thType
    T5, ' 5thType
    T6 As IComparable(Of T6), ' 6thType
    TupleT As Tuple(Of
        T1, ' 1stType
        T2, ' 2ndType
        T3, ' 3rdType
        T4, ' 4thType
        T5, ' 5thType
        T6 ' 6thType
    )
)
    Inherits TupleComparerBase
    Implements IComparer(Of TupleT), System.Collections.IComparer

    Public Function Compare(x As TupleT, y As TupleT) As Integer Implements IComparer(Of TupleT).Compare
        ' This must run before the values are read. After the swap, x and y hold each other's
        ' records, so the result below is reversed for Descending. Neither record may be
        ' Nothing.
        MyBase.Arrange(x, y)
        ' CompareTo is called on the left value after any swap, so for a reference type that
        ' value must not be Nothing. Only Sixth is compared, so records with equal sixth
        ' values compare as zero whatever their other values are.
        Return x.Sixth.CompareTo(y.Sixth)
    End Function

    ''' <summary>
    ''' Entry point for APIs that take the non-generic IComparer. DirectCast throws
    ''' InvalidCastException for an argument that is not a TupleT, and passes Nothing on to the
    ''' typed overload.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return Compare(DirectCast(x, TupleT), DirectCast(y, TupleT))
    End Function

    ''' <summary>
    ''' Sorts ascending unless a direction is given. The direction is fixed for the comparer's
    ''' lifetime.
    ''' </summary>
    Public Sub New(Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Equality comparer for six-value records that can use its own rule for each value. Each level
''' adds one value comparer on top of the wrap for one fewer value that it inherits.
''' </summary>
<Serializable()>
Public Class TupleEqualityComparerWrap(Of
    T1, ' 1st Type
    T2, ' 2nd Type
    T3, ' 3rd Type
    T4, ' 4th Type
    T5, ' 5th Type
    T6 ' 6th Type
)
    Inherits TupleEqualityComparerWrap(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5 ' 5th Type
    )
    Implements IEqualityComparer(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6 ' 6th Type
    ))

    ''' <summary>
    ''' Never Nothing after construction, because the constructor assigns it through T6Comparer,
    ''' which substitutes the default comparer.
    ''' </summary>
    Private _t6Comp As IEqualityComparer(Of T6)

    Public Property T6Comparer As IEqualityComparer(Of T6)
        Get
            Return _t6Comp
        End Get
        Set(ByVal value As IEqualityComparer(Of T6))
            _t6Comp = value
            ' Assigning Nothing restores EqualityComparer(Of T6).Default, because Equals and
            ' GetHashCode call this comparer without a null check.
            If _t6Comp Is Nothing Then _t6Comp = EqualityComparer(Of T6).Default
        End Set
    End Property
    Public Overridable Overloads Function Equals(ByVal x As Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6 ' 6th Type
        ),
                                      ByVal y As Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6 ' 6th Type
                                          )
                                          ) As Boolean Implements IEqualityComparer(Of Tuple(Of
                                                                                            T1, ' 1st Type
                                                                                            T2, ' 2nd Type
                                                                                            T3, ' 3rd Type
                                                                                            T4, ' 4th Type
                                                                                            T5, ' 5th Type
                                                                                            T6 ' 6th Type
                                            )
                                            ).Equals
        ' The sixth value is tested first, and AndAlso skips the first five once it differs. x
        ' and y must not be Nothing, since their Sixth is read directly.
        Return _t6Comp.Equals(x.Sixth, y.Sixth) AndAlso MyBase.Equals(x, y)
    End Function

    Public Overridable Overloads Function GetHashCode(ByVal obj As Tuple(Of
                                           T1, ' 1st Type
                                           T2, ' 2nd Type
                                           T3, ' 3rd Type
                                           T4, ' 4th Type
                                           T5, ' 5th Type
                                           T6 ' 6th Type
    )
    ) As Integer Implements IEqualityComparer(Of Tuple(Of
                                                       T1, ' 1st Type
                                                       T2, ' 2nd Type
                                                       T3, ' 3rd Type
                                                       T4, ' 4th Type
                                                       T5, ' 5th Type
                                                       T6 ' 6th Type
    )
).GetHashCode
        ' The sixth value is hashed with the same comparer Equals uses for it, which keeps the
        ' two in step. The base supplies the hash of the first five values.
        Return UtilOut.HashCombine(_t6Comp.GetHashCode(obj.Sixth), MyBase.GetHashCode(obj))
    End Function

    Public Sub New(Optional ByVal t1Comp As IEqualityComparer(Of T1) = Nothing,
                   Optional ByVal t2Comp As IEqualityComparer(Of T2) = Nothing,
                   Optional ByVal t3Comp As IEqualityComparer(Of T3) = Nothing,
                   Optional ByVal t4Comp As IEqualityComparer(Of T4) = Nothing,
                   Optional ByVal t5Comp As IEqualityComparer(Of T5) = Nothing,
                   Optional ByVal t6Comp As IEqualityComparer(Of T6) = Nothing
    )
        ' The base is built first with the first five comparers. The sixth is then set through
        ' the property, so a Nothing argument becomes the default comparer.
        MyBase.New(t1Comp, t2Comp, t3Comp, t4Comp, t5Comp)
        Me.T6Comparer = t6Comp
    End Sub
End Class
#End Region

#Region "Seventh"

''' <summary>
''' Seven-value record made by adding Seventh to the six-value record. The first six values live
''' in the base.
''' </summary>
<Serializable()>
Public Class Tuple(Of
    T1, ' 1st Type
    T2, ' 2nd Type
    T3, ' 3rd Type
    T4, ' 4th Type
    T5, ' 5th Type
    T6, ' 6th Type
    T7 ' 7th Type
)
    Inherits Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6 ' 6th Type
    )
    Implements IEquatable(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7 ' 7th Type
    ))

    ''' <summary>
    ''' Holds the default of T7 until it is set.
    ''' </summary>
    Public Property Seventh As T7

    ''' <summary>
    ''' TryCast also accepts any longer record that derives from this type, and then only the
    ''' first seven values are compared. Any other object, including Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other = TryCast(obj, Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7 ' 7th Type
        ))
        If other Is Nothing Then
            Return False
        Else
            ' other is typed as the seven-value record here, so this calls the typed overload
            ' below and does not call this method again.
            Return Equals(other)
        End If
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7 ' 7th Type
    )
    ) As Boolean Implements IEquatable(Of Tuple(Of
                                               T1, ' 1st Type
                                               T2, ' 2nd Type
                                               T3, ' 3rd Type
                                               T4, ' 4th Type
                                               T5, ' 5th Type
                                               T6, ' 6th Type
                                               T7 ' 7th Type
                )
           ).Equals
        ' The first six values are compared by the base first. The seventh is checked with the
        ' default comparer for T7 only when those six match.
        Return MyBase.Equals(other) AndAlso
               EqualityComparer(Of T7).Default.Equals(Me.Seventh, other.Seventh)
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7 ' 7th Type
    ),
                                     ByVal comparer As IEqualityComparer(Of Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7 ' 7th Type
                                       )
                                                                         )
                                     ) As Boolean
        ' Nothing means the default comparer, which goes through the IEquatable Equals above.
        If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of
                                                                        T1, ' 1st Type
                                                                        T2, ' 2nd Type
                                                                        T3, ' 3rd Type
                                                                        T4, ' 4th Type
                                                                        T5, ' 5th Type
                                                                        T6, ' 6th Type
                                                                        T7 ' 7th Type
                                                                          )
                                                                ).Default
        ' other is passed as the first argument. A wrap comparer reads other.Seventh directly,
        ' so other must not be Nothing when one is supplied. The default comparer handles
        ' Nothing itself.
        Return comparer.Equals(other, Me)
    End Function

    ''' <summary>
    ''' Writes the values in order inside square brackets, separated by a comma and a space.
    ''' Each value's text comes from WriteValue.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "[" + WriteValue(First) + ", " +
                     WriteValue(Second) + ", " +
                     WriteValue(Third) + ", " +
                     WriteValue(Fourth) + ", " +
                     WriteValue(Fifth) + ", " +
                     WriteValue(Sixth) + ", " +
                     WriteValue(Seventh) + "]"
    End Function

    ''' <summary>
    ''' Every value stays at its type's default until it is set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(
        ByVal first As T1,
        ByVal second As T2,
        ByVal third As T3,
        ByVal fourth As T4,
        ByVal fifth As T5,
        ByVal sixth As T6,
        ByVal seventh As T7
    )
        ' The base constructors set the first six values before Seventh is assigned.
        MyBase.New(first, second, third, fourth, fifth, sixth)
        Me.Seventh = seventh
    End Sub

    ''' <summary>
    ''' Full copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7 ' 7th Type
    ))
        ' The base copies the first six values, then Seventh is assigned as it is. A
        ' reference-type Seventh is therefore shared with copy, not cloned. copy must not be
        ' Nothing.
        MyBase.New(copy)
        Me.Seventh = copy.Seventh
    End Sub

    ''' <summary>
    ''' Sixth copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6 ' 6th Type
    ))
        ' Copies the first six values and leaves Seventh at its default. A seven-value
        ' argument picks the full copy constructor instead, because that overload is more
        ' specific.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 5th copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5 ' 5th Type
    ))
        ' Copies the first five values. Sixth and Seventh stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 4th copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4 ' 4th Type
    ))
        ' Copies the first four values. Fifth through Seventh stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 3rd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3 ' 3rd Type
    ))
        ' Copies the first three values. Fourth through Seventh stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 2nd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2 ' 2nd Type
    ))
        ' Copies First and Second. Third through Seventh stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 1st copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1 ' 1st Type
    ))
        ' Copies First only. Second through Seventh stay at their defaults.
        MyBase.New(copy)
    End Sub
End Class

''' <summary>
''' Orders records by their seventh value alone. This also applies to eight- and nine-value
''' records, which derive from the seven-value type.
''' </summary>
<Serializable()>
Public Class TupleSeventhComparer(Of
    T1, ' 1stType
    T2, ' 2ndType
    T3, ' 3rdType
    T4, ' 4thType
    T5, ' 5thType
    T6, ' 6thType
    T7 As IComparable(Of T7), ' 7thType
    TupleT As Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7 ' 7th Type
    )
)
    Inherits TupleComparerBase
    Implements IComparer(Of TupleT), System.Collections.IComparer

    Public Function Compare(x As TupleT, y As TupleT) As Integer Implements IComparer(Of TupleT).Compare
        ' Swap first so the result below is reversed for Descending. Neither record may be
        ' Nothing.
        MyBase.Arrange(x, y)
        ' For a reference type, the left value after any swap must not be Nothing. Equal
        ' seventh values return zero.
        Return x.Seventh.CompareTo(y.Seventh)
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException for a non-TupleT argument.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return Compare(DirectCast(x, TupleT), DirectCast(y, TupleT))
    End Function

    Public Sub New(Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Adds a comparer for the seventh value to the six-value wrap it inherits.
''' </summary>
<Serializable()>
Public Class TupleEqualityComparerWrap(Of
T1, ' 1st Type
T2, ' 2nd Type
T3, ' 3rd Type
T4, ' 4th Type
T5, ' 5th Type
T6, ' 6th Type
T7 ' 7th Type
)
    Inherits TupleEqualityComparerWrap(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6 ' 6th Type
    )
    Implements IEqualityComparer(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7 ' 7th Type
    ))

    ''' <summary>
    ''' Never Nothing after construction, because the constructor assigns it through T7Comparer.
    ''' </summary>
    Private _t7Comp As IEqualityComparer(Of T7)

    Public Property T7Comparer As IEqualityComparer(Of T7)
        Get
            Return _t7Comp
        End Get
        Set(ByVal value As IEqualityComparer(Of T7))
            _t7Comp = value
            ' Assigning Nothing restores the default comparer for T7.
            If _t7Comp Is Nothing Then _t7Comp = EqualityComparer(Of T7).Default
        End Set
    End Property
    Public Overridable Overloads Function Equals(ByVal x As Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7 ' 7th Type
        ),
                                      ByVal y As Tuple(Of
                                          T1, ' 1st Type
                                          T2, ' 2nd Type
                                          T3, ' 3rd Type
                                          T4, ' 4th Type
                                          T5, ' 5th Type
                                          T6, ' 6th Type
                                          T7 ' 7th Type
                                                       )
                                          ) As Boolean Implements IEqualityComparer(Of Tuple(Of
                                                                                            T1, ' 1st Type
                                                                                            T2, ' 2nd Type
                                                                                            T3, ' 3rd Type
                                                                                            T4, ' 4th Type
                                                                                            T5, ' 5th Type
                                                                                            T6, ' 6th Type
                                                                                            T7 ' 7th Type
                                            )
                                            ).Equals
        ' The seventh value is tested first, then the first six by the base. x and y must not
        ' be Nothing.
        Return _t7Comp.Equals(x.Seventh, y.Seventh) AndAlso MyBase.Equals(x, y)
    End Function

    Public Overridable Overloads Function GetHashCode(ByVal obj As Tuple(Of
                                           T1, ' 1st Type
                                           T2, ' 2nd Type
                                           T3, ' 3rd Type
                                           T4, ' 4th Type
                                           T5, ' 5th Type
                                           T6, ' 6th Type
                                           T7 ' 7th Type
    )
    ) As Integer Implements IEqualityComparer(Of Tuple(Of
                                                       T1, ' 1st Type
                                                       T2, ' 2nd Type
                                                       T3, ' 3rd Type
                                                       T4, ' 4th Type
                                                       T5, ' 5th Type
                                                       T6, ' 6th Type
                                                       T7 ' 7th Type
    )
).GetHashCode
        ' The seventh value is hashed with the same comparer Equals uses, then combined with
        ' the base hash of the first six values.
        Return UtilOut.HashCombine(_t7Comp.GetHashCode(obj.Seventh), MyBase.GetHashCode(obj))
    End Function

    Public Sub New(Optional ByVal t1Comp As IEqualityComparer(Of T1) = Nothing,
                   Optional ByVal t2Comp As IEqualityComparer(Of T2) = Nothing,
                   Optional ByVal t3Comp As IEqualityComparer(Of T3) = Nothing,
                   Optional ByVal t4Comp As IEqualityComparer(Of T4) = Nothing,
                   Optional ByVal t5Comp As IEqualityComparer(Of T5) = Nothing,
                   Optional ByVal t6Comp As IEqualityComparer(Of T6) = Nothing,
                   Optional ByVal t7Comp As IEqualityComparer(Of T7) = Nothing
    )
        MyBase.New(t1Comp, t2Comp, t3Comp, t4Comp, t5Comp, t6Comp)
        ' Set through the property after the base is built, so a Nothing argument becomes the
        ' default comparer.
        Me.T7Comparer = t7Comp
    End Sub
End Class
#End Region

#Region "Eighth"
''' <summary>
''' Eight-value record made by adding Eighth to the seven-value record.
''' </summary>
<Serializable()>
Public Class Tuple(Of
T1, ' 1st Type
T2, ' 2nd Type
T3, ' 3rd Type
T4, ' 4th Type
T5, ' 5th Type
T6, ' 6th Type
T7, ' 7th Type
T8 ' 8th Type
)
    Inherits Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7 ' 7th Type
    )
    Implements IEquatable(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8 ' 8th Type
    ))

    Public Property Eighth As T8

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' A longer nine-value record also passes this cast, and then only eight values are
        ' compared. Nothing or any other type gives False.
        Dim other = TryCast(obj, Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7, ' 7th Type
                                      T8 ' 8th Type
        ))
        If other Is Nothing Then
            Return False
        Else
            Return Equals(other)
        End If
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8 ' 8th Type
    )
    ) As Boolean Implements IEquatable(Of Tuple(Of
                                               T1, ' 1st Type
                                               T2, ' 2nd Type
                                               T3, ' 3rd Type
                                               T4, ' 4th Type
                                               T5, ' 5th Type
                                               T6, ' 6th Type
                                               T7, ' 7th Type
                                               T8 ' 8th Type
                )
           ).Equals
        ' The first seven values are compared by the base before the eighth.
        Return MyBase.Equals(other) AndAlso
               EqualityComparer(Of T8).Default.Equals(Me.Eighth, other.Eighth)
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8 ' 8th Type
    ),
                                     ByVal comparer As IEqualityComparer(Of Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8 ' 8th Type
                                       )
                                                                         )
                                     ) As Boolean
        ' Nothing falls back to the default comparer, which uses the IEquatable Equals above.
        If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of
                                                                        T1, ' 1st Type
                                                                        T2, ' 2nd Type
                                                                        T3, ' 3rd Type
                                                                        T4, ' 4th Type
                                                                        T5, ' 5th Type
                                                                        T6, ' 6th Type
                                                                        T7, ' 7th Type
                                                                        T8 ' 8th Type
                                                                          )
                                                                ).Default
        ' other goes first, so with a wrap comparer it must not be Nothing.
        Return comparer.Equals(other, Me)
    End Function

    ''' <summary>
    ''' Same bracketed, comma-separated layout as the shorter records, with Eighth last.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "[" + WriteValue(First) + ", " +
                     WriteValue(Second) + ", " +
                     WriteValue(Third) + ", " +
                     WriteValue(Fourth) + ", " +
                     WriteValue(Fifth) + ", " +
                     WriteValue(Sixth) + ", " +
                     WriteValue(Seventh) + ", " +
                     WriteValue(Eighth) + "]"
    End Function

    Public Sub New()
    End Sub

    Public Sub New(
        ByVal first As T1,
        ByVal second As T2,
        ByVal third As T3,
        ByVal fourth As T4,
        ByVal fifth As T5,
        ByVal sixth As T6,
        ByVal seventh As T7,
        ByVal eighth As T8
    )
        ' The first seven values are set by the base constructors before Eighth.
        MyBase.New(first, second, third, fourth, fifth, sixth, seventh)
        Me.Eighth = eighth
    End Sub

    ''' <summary>
    ''' Full copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7, ' 7th Type
                   T8 ' 8th Type
    ))
        MyBase.New(copy)
        ' Eighth is assigned as it is, so a reference value is shared with copy. copy must not
        ' be Nothing.
        Me.Eighth = copy.Eighth
    End Sub

    ''' <summary>
    ''' Seventh copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7 ' 7th Type
    ))
        ' Copies seven values and leaves Eighth at its default. An eight-value argument picks
        ' the full copy constructor instead.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' Sixth copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6 ' 6th Type
    ))
        ' Copies six values. Seventh and Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 5th copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5 ' 5th Type
    ))
        ' Copies five values. Sixth through Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 4th copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4 ' 4th Type
    ))
        ' Copies four values. Fifth through Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 3rd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3 ' 3rd Type
    ))
        ' Copies three values. Fourth through Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 2nd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2 ' 2nd Type
    ))
        ' Copies two values. Third through Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 1st copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1 ' 1st Type
    ))
        ' Copies First only. Second through Eighth stay at their defaults.
        MyBase.New(copy)
    End Sub
End Class

''' <summary>
''' Orders records by their eighth value alone. This includes nine-value records, which derive
''' from this type.
''' </summary>
<Serializable()>
Public Class TupleEighthComparer(Of
T1, ' 1stType
T2, ' 2ndType
T3, ' 3rdType
T4, ' 4thType
T5, ' 5thType
T6, ' 6thType
T7, ' 7thType
T8 As IComparable(Of T8), ' 8thType
TupleT As Tuple(Of
    T1, ' 1st Type
    T2, ' 2nd Type
    T3, ' 3rd Type
    T4, ' 4th Type
    T5, ' 5th Type
    T6, ' 6th Type
    T7, ' 7th Type
    T8 ' 8th Type
)
)
    Inherits TupleComparerBase
    Implements IComparer(Of TupleT), System.Collections.IComparer

    Public Function Compare(x As TupleT, y As TupleT) As Integer Implements IComparer(Of TupleT).Compare
        ' Swap first so the result below is reversed for Descending. Neither record may be
        ' Nothing.
        MyBase.Arrange(x, y)
        ' For a reference type, the left value after any swap must not be Nothing.
        Return x.Eighth.CompareTo(y.Eighth)
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException for a non-TupleT argument.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return Compare(DirectCast(x, TupleT), DirectCast(y, TupleT))
    End Function

    Public Sub New(Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Adds a comparer for the eighth value to the seven-value wrap it inherits.
''' </summary>
<Serializable()>
Public Class TupleEqualityComparerWrap(Of
T1, ' 1st Type
T2, ' 2nd Type
T3, ' 3rd Type
T4, ' 4th Type
T5, ' 5th Type
T6, ' 6th Type
T7, ' 7th Type
T8 ' 8th Type
)
    Inherits TupleEqualityComparerWrap(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7 ' 7th Type
    )
    Implements IEqualityComparer(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8 ' 8th Type
    ))

    Private _t8Comp As IEqualityComparer(Of T8)

    Public Property T8Comparer As IEqualityComparer(Of T8)
        Get
            Return _t8Comp
        End Get
        Set(ByVal value As IEqualityComparer(Of T8))
            _t8Comp = value
            ' Assigning Nothing restores the default comparer for T8, so Equals and
            ' GetHashCode always have one.
            If _t8Comp Is Nothing Then _t8Comp = EqualityComparer(Of T8).Default
        End Set
    End Property
    Public Overridable Overloads Function Equals(ByVal x As Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7, ' 7th Type
                                      T8 ' 8th Type
        ),
                                      ByVal y As Tuple(Of
                                          T1, ' 1st Type
                                          T2, ' 2nd Type
                                          T3, ' 3rd Type
                                          T4, ' 4th Type
                                          T5, ' 5th Type
                                          T6, ' 6th Type
                                          T7, ' 7th Type
                                          T8 ' 8th Type
                                                       )
                                          ) As Boolean Implements IEqualityComparer(Of Tuple(Of
                                                                                            T1, ' 1st Type
                                                                                            T2, ' 2nd Type
                                                                                            T3, ' 3rd Type
                                                                                            T4, ' 4th Type
                                                                                            T5, ' 5th Type
                                                                                            T6, ' 6th Type
                                                                                            T7, ' 7th Type
                                                                                            T8 ' 8th Type
                                            )
                                            ).Equals
        ' The eighth value is tested first, then the first seven by the base. x and y must not
        ' be Nothing.
        Return _t8Comp.Equals(x.Eighth, y.Eighth) AndAlso MyBase.Equals(x, y)
    End Function

    Public Overridable Overloads Function GetHashCode(ByVal obj As Tuple(Of
                                           T1, ' 1st Type
                                           T2, ' 2nd Type
                                           T3, ' 3rd Type
                                           T4, ' 4th Type
                                           T5, ' 5th Type
                                           T6, ' 6th Type
                                           T7, ' 7th Type
                                           T8 ' 8th Type
    )
    ) As Integer Implements IEqualityComparer(Of Tuple(Of
                                                       T1, ' 1st Type
                                                       T2, ' 2nd Type
                                                       T3, ' 3rd Type
                                                       T4, ' 4th Type
                                                       T5, ' 5th Type
                                                       T6, ' 6th Type
                                                       T7, ' 7th Type
                                                       T8 ' 8th Type
    )
).GetHashCode
        ' Uses the same comparer for the eighth value as Equals, combined with the base hash
        ' of the first seven values.
        Return UtilOut.HashCombine(_t8Comp.GetHashCode(obj.Eighth), MyBase.GetHashCode(obj))
    End Function

    Public Sub New(Optional ByVal t1Comp As IEqualityComparer(Of T1) = Nothing,
                   Optional ByVal t2Comp As IEqualityComparer(Of T2) = Nothing,
                   Optional ByVal t3Comp As IEqualityComparer(Of T3) = Nothing,
                   Optional ByVal t4Comp As IEqualityComparer(Of T4) = Nothing,
                   Optional ByVal t5Comp As IEqualityComparer(Of T5) = Nothing,
                   Optional ByVal t6Comp As IEqualityComparer(Of T6) = Nothing,
                   Optional ByVal t7Comp As IEqualityComparer(Of T7) = Nothing,
                   Optional ByVal t8Comp As IEqualityComparer(Of T8) = Nothing
    )
        MyBase.New(t1Comp, t2Comp, t3Comp, t4Comp, t5Comp, t6Comp, t7Comp)
        ' Set through the property after the base is built, so Nothing becomes the default
        ' comparer.
        Me.T8Comparer = t8Comp
    End Sub
End Class
#End Region

#Region "Ninth"
''' <summary>
''' Nine-value record, the longest here. It adds Ninth to the eight-value record.
''' </summary>
<Serializable()>
Public Class Tuple(Of
T1, ' 1st Type
T2, ' 2nd Type
T3, ' 3rd Type
T4, ' 4th Type
T5, ' 5th Type
T6, ' 6th Type
T7, ' 7th Type
T8, ' 8th Type
T9 ' 9th Type
)
    Inherits Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8 ' 8th Type
    )
    Implements IEquatable(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8, ' 8th Type
        T9 ' 9th Type
    ))

    Public Property Ninth As T9

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Only a nine-value record or a type derived from it passes this cast. Anything else,
        ' including Nothing, gives False.
        Dim other = TryCast(obj, Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7, ' 7th Type
                                      T8, ' 8th Type
                                      T9 ' 9th Type
        ))
        If other Is Nothing Then
            Return False
        Else
            Return Equals(other)
        End If
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8, ' 8th Type
                                     T9 ' 9th Type
    )
    ) As Boolean Implements IEquatable(Of Tuple(Of
                                               T1, ' 1st Type
                                               T2, ' 2nd Type
                                               T3, ' 3rd Type
                                               T4, ' 4th Type
                                               T5, ' 5th Type
                                               T6, ' 6th Type
                                               T7, ' 7th Type
                                               T8, ' 8th Type
                                               T9 ' 9th Type
                )
           ).Equals
        ' The first eight values are compared by the base before the ninth, which uses the
        ' default comparer for T9.
        Return MyBase.Equals(other) AndAlso
               EqualityComparer(Of T9).Default.Equals(Me.Ninth, other.Ninth)
    End Function

    Public Overloads Function Equals(ByVal other As Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8, ' 8th Type
                                     T9 ' 9th Type
    ),
                                     ByVal comparer As IEqualityComparer(Of Tuple(Of
                                     T1, ' 1st Type
                                     T2, ' 2nd Type
                                     T3, ' 3rd Type
                                     T4, ' 4th Type
                                     T5, ' 5th Type
                                     T6, ' 6th Type
                                     T7, ' 7th Type
                                     T8, ' 8th Type
                                     T9 ' 9th Type
                                       )
                                                                         )
                                     ) As Boolean
        ' Nothing falls back to the default comparer, which uses the IEquatable Equals above.
        If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of
                                                                        T1, ' 1st Type
                                                                        T2, ' 2nd Type
                                                                        T3, ' 3rd Type
                                                                        T4, ' 4th Type
                                                                        T5, ' 5th Type
                                                                        T6, ' 6th Type
                                                                        T7, ' 7th Type
                                                                        T8, ' 8th Type
                                                                        T9 ' 9th Type
                                                                          )
                                                                ).Default
        ' other goes first, so with a wrap comparer it must not be Nothing.
        Return comparer.Equals(other, Me)
    End Function

    ''' <summary>
    ''' Nine values in order inside square brackets, separated by a comma and a space.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "[" + WriteValue(First) + ", " +
                     WriteValue(Second) + ", " +
                     WriteValue(Third) + ", " +
                     WriteValue(Fourth) + ", " +
                     WriteValue(Fifth) + ", " +
                     WriteValue(Sixth) + ", " +
                     WriteValue(Seventh) + ", " +
                     WriteValue(Eighth) + ", " +
                     WriteValue(Ninth) + "]"
    End Function

    Public Sub New()
    End Sub

    Public Sub New(
        ByVal first As T1,
        ByVal second As T2,
        ByVal third As T3,
        ByVal fourth As T4,
        ByVal fifth As T5,
        ByVal sixth As T6,
        ByVal seventh As T7,
        ByVal eighth As T8,
        ByVal ninth As T9
    )
        ' The first eight values are set by the base constructors before Ninth.
        MyBase.New(first, second, third, fourth, fifth, sixth, seventh, eighth)
        Me.Ninth = ninth
    End Sub

    ''' <summary>
    ''' Full copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7, ' 7th Type
                   T8, ' 8th Type
                   T9 ' 9th Type
    ))
        MyBase.New(copy)
        ' Ninth is assigned as it is, so a reference value is shared with copy. copy must not
        ' be Nothing.
        Me.Ninth = copy.Ninth
    End Sub

    ''' <summary>
    ''' Eighth copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7, ' 7th Type
                   T8 ' 8th Type
    ))
        ' Copies eight values and leaves Ninth at its default. A nine-value argument picks the
        ' full copy constructor instead.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' Seventh copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6, ' 6th Type
                   T7 ' 7th Type
    ))
        ' Copies seven values. Eighth and Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' Sixth copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5, ' 5th Type
                   T6 ' 6th Type
    ))
        ' Copies six values. Seventh through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 5th copy constructor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4, ' 4th Type
                   T5 ' 5th Type
    ))
        ' Copies five values. Sixth through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 4th copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3, ' 3rd Type
                   T4 ' 4th Type
    ))
        ' Copies four values. Fifth through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 3rd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2, ' 2nd Type
                   T3 ' 3rd Type
    ))
        ' Copies three values. Fourth through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 2nd copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1, ' 1st Type
                   T2 ' 2nd Type
    ))
        ' Copies two values. Third through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' 1st copy ctor
    ''' </summary>
    Public Sub New(ByVal copy As Tuple(Of
                   T1 ' 1st Type
    ))
        ' Copies First only. Second through Ninth stay at their defaults.
        MyBase.New(copy)
    End Sub
End Class

''' <summary>
''' Orders nine-value records by their ninth value alone.
''' </summary>
<Serializable()>
Public Class TupleNinthComparer(Of
T1, ' 1stType
T2, ' 2ndType
T3, ' 3rdType
T4, ' 4thType
T5, ' 5thType
T6, ' 6thType
T7, ' 7thType
T8, ' 8thType
T9 As IComparable(Of T9), ' 9thType
TupleT As Tuple(Of
    T1, ' 1st Type
    T2, ' 2nd Type
    T3, ' 3rd Type
    T4, ' 4th Type
    T5, ' 5th Type
    T6, ' 6th Type
    T7, ' 7th Type
    T8, ' 8th Type
    T9 ' 9th Type
)
)
    Inherits TupleComparerBase
    Implements IComparer(Of TupleT), System.Collections.IComparer

    Public Function Compare(x As TupleT, y As TupleT) As Integer Implements IComparer(Of TupleT).Compare
        ' Swap first so the result below is reversed for Descending. Neither record may be
        ' Nothing.
        MyBase.Arrange(x, y)
        ' For a reference type, the left value after any swap must not be Nothing. Equal ninth
        ' values return zero.
        Return x.Ninth.CompareTo(y.Ninth)
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException for a non-TupleT argument.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return Compare(DirectCast(x, TupleT), DirectCast(y, TupleT))
    End Function

    Public Sub New(Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending)
        MyBase.New(sortDir)
    End Sub
End Class

''' <summary>
''' Adds a comparer for the ninth value to the eight-value wrap it inherits.
''' </summary>
<Serializable()>
Public Class TupleEqualityComparerWrap(Of
T1, ' 1st Type
T2, ' 2nd Type
T3, ' 3rd Type
T4, ' 4th Type
T5, ' 5th Type
T6, ' 6th Type
T7, ' 7th Type
T8, ' 8th Type
T9 ' 9th Type
)
    Inherits TupleEqualityComparerWrap(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8 ' 8th Type
    )
    Implements IEqualityComparer(Of Tuple(Of
        T1, ' 1st Type
        T2, ' 2nd Type
        T3, ' 3rd Type
        T4, ' 4th Type
        T5, ' 5th Type
        T6, ' 6th Type
        T7, ' 7th Type
        T8, ' 8th Type
        T9 ' 9th Type
    ))

    Private _t9Comp As IEqualityComparer(Of T9)

    Public Property T9Comparer As IEqualityComparer(Of T9)
        Get
            Return _t9Comp
        End Get
        Set(ByVal value As IEqualityComparer(Of T9))
            _t9Comp = value
            ' Assigning Nothing restores the default comparer for T9.
            If _t9Comp Is Nothing Then _t9Comp = EqualityComparer(Of T9).Default
        End Set
    End Property
    Public Overridable Overloads Function Equals(ByVal x As Tuple(Of
                                      T1, ' 1st Type
                                      T2, ' 2nd Type
                                      T3, ' 3rd Type
                                      T4, ' 4th Type
                                      T5, ' 5th Type
                                      T6, ' 6th Type
                                      T7, ' 7th Type
                                      T8, ' 8th Type
                                      T9 ' 9th Type
        ),
                                      ByVal y As Tuple(Of
                                          T1, ' 1st Type
                                          T2, ' 2nd Type
                                          T3, ' 3rd Type
                                          T4, ' 4th Type
                                          T5, ' 5th Type
                                          T6, ' 6th Type
                                          T7, ' 7th Type
                                          T8, ' 8th Type
                                          T9 ' 9th Type
                                                       )
                                          ) As Boolean Implements IEqualityComparer(Of Tuple(Of
                                                                                            T1, ' 1st Type
                                                                                            T2, ' 2nd Type
                                                                                            T3, ' 3rd Type
                                                                                            T4, ' 4th Type
                                                                                            T5, ' 5th Type
                                                                                            T6, ' 6th Type
                                                                                            T7, ' 7th Type
                                                                                            T8, ' 8th Type
                                                                                            T9 ' 9th Type
                                            )
                                            ).Equals
        ' The ninth value is tested first, then the first eight by the base. x and y must not
        ' be Nothing.
        Return _t9Comp.Equals(x.Ninth, y.Ninth) AndAlso MyBase.Equals(x, y)
    End Function

    Public Overridable Overloads Function GetHashCode(ByVal obj As Tuple(Of
                                           T1, ' 1st Type
                                           T2, ' 2nd Type
                                           T3, ' 3rd Type
                                           T4, ' 4th Type
                                           T5, ' 5th Type
                                           T6, ' 6th Type
                                           T7, ' 7th Type
                                           T8, ' 8th Type
                                           T9 ' 9th Type
    )
    ) As Integer Implements IEqualityComparer(Of Tuple(Of
                                                       T1, ' 1st Type
                                                       T2, ' 2nd Type
                                                       T3, ' 3rd Type
                                                       T4, ' 4th Type
                                                       T5, ' 5th Type
                                                       T6, ' 6th Type
                                                       T7, ' 7th Type
                                                       T8, ' 8th Type
                                                       T9 ' 9th Type
    )
).GetHashCode
        ' Uses the same comparer for the ninth value as Equals, combined with the base hash of
        ' the first eight values.
        Return UtilOut.HashCombine(_t9Comp.GetHashCode(obj.Ninth), MyBase.GetHashCode(obj))
    End Function

    Public Sub New(Optional ByVal t1Comp As IEqualityComparer(Of T1) = Nothing,
                   Optional ByVal t2Comp As IEqualityComparer(Of T2) = Nothing,
                   Optional ByVal t3Comp As IEqualityComparer(Of T3) = Nothing,
                   Optional ByVal t4Comp As IEqualityComparer(Of T4) = Nothing,
                   Optional ByVal t5Comp As IEqualityComparer(Of T5) = Nothing,
                   Optional ByVal t6Comp As IEqualityComparer(Of T6) = Nothing,
                   Optional ByVal t7Comp As IEqualityComparer(Of T7) = Nothing,
                   Optional ByVal t8Comp As IEqualityComparer(Of T8) = Nothing,
                   Optional ByVal t9Comp As IEqualityComparer(Of T9) = Nothing
    )
        MyBase.New(t1Comp, t2Comp, t3Comp, t4Comp, t5Comp, t6Comp, t7Comp, t8Comp)
        ' Set through the property after the base is built, so Nothing becomes the default
        ' comparer.
        Me.T9Comparer = t9Comp
    End Sub
End Class
#End Region

' Common definitions shared by all Tuples

<Serializable()>
Public Class TupleComparerBase

    ''' <summary>
    ''' Set only by the constructor, so a comparer's direction never changes after it is
    ''' created. Any value other than Descending sorts ascending.
    ''' </summary>
    Private _sortDir As ListSortDirection

    Public ReadOnly Property SortDirection() As ListSortDirection
        Get
            Return Me._sortDir
        End Get
    End Property

    ''' <summary>
    ''' Swaps the two arguments in place when the direction is Descending, so the caller's next
    ''' comparison runs reversed. Example: with values 3 and 5, Ascending compares 3 to 5 and
    ''' gives a negative result, while Descending compares 5 to 3 and gives a positive one. The
    ''' parameters must stay ByRef, or the caller's variables would not be swapped and the
    ''' direction would be ignored.
    ''' </summary>
    Protected Sub Arrange(Of WhichT)(ByRef x As WhichT, ByRef y As WhichT)
        If Me._sortDir = ListSortDirection.Descending Then
            Dim temp = x
            x = y
            y = temp
        End If
    End Sub

    Public Sub New(ByVal sortDir As ListSortDirection)
        Me._sortDir = sortDir
    End Sub
End Class
