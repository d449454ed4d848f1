' Builds tuples of one to nine items and creates element-keyed comparers for them, all through
' shared factory functions. The MakeTuple overloads pass their arguments straight to the
' constructor of the Tuple type of matching arity. The comparer factories come in pairs for each
' position from first to ninth and pass a sort direction to a comparer class named after that
' position. In every factory the tuple argument is used only to infer type arguments; its value is
' never read. No state is kept between calls, so the functions can be called in any order.
Imports System.ComponentModel

''' <summary>
''' NotInheritable together with the private constructor at the end means the class is only a holder
''' for shared functions; it cannot be instantiated or derived from.
''' </summary>
Public NotInheritable Class UtilFuncs
    ''' <summary>
    ''' Each MakeTuple overload lets type inference pick T1..Tn from the arguments, so
    ''' MakeTuple("a", 3, 2.5) yields a Tuple(Of String, Integer, Double) without spelling out the
    ''' types. Arguments are stored in the order given, with no checks, so Nothing is passed on
    ''' unchanged for reference types.
    ''' </summary>
    Public Shared Function MakeTuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3, ByVal fourth As T4, ByVal fifth As T5,
        ByVal sixth As T6, ByVal seventh As T7, ByVal eighth As T8, ByVal ninth As T9) As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9)
        Return New Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9)(first, second, third, fourth, fifth, sixth, seventh, eighth, ninth)
    End Function

    ''' <summary>
    ''' The eighth argument is typed plainly as T8 and passed as the eighth constructor argument, so
    ''' any restriction on what that slot may hold comes from the Tuple constructor, not from this
    ''' function.
    ''' </summary>
    Public Shared Function MakeTuple(Of T1, T2, T3, T4, T5, T6, T7, T8)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3, ByVal fourth As T4, ByVal fifth As T5,
        ByVal sixth As T6, ByVal seventh As T7, ByVal eighth As T8) As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8)
        Return New Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8)(first, second, third, fourth, fifth, sixth, seventh, eighth)
    End Function

    Public Shared Function MakeTuple(Of T1, T2, T3, T4, T5, T6, T7)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3, ByVal fourth As T4, ByVal fifth As T5,
        ByVal sixth As T6, ByVal seventh As T7) As Tuple(Of T1, T2, T3, T4, T5, T6, T7)
        Return New Tuple(Of T1, T2, T3, T4, T5, T6, T7)(first, second, third, fourth, fifth, sixth, seventh)
    End Function

    Public Shared Function MakeTuple(Of T1, T2, T3, T4, T5, T6)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3, ByVal fourth As T4, ByVal fifth As T5,
        ByVal sixth As T6) As Tuple(Of T1, T2, T3, T4, T5, T6)
        Return New Tuple(Of T1, T2, T3, T4, T5, T6)(first, second, third, fourth, fifth, sixth)
    End Function

    Public Shared Function MakeTuple(Of T1, T2, T3, T4, T5)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3, ByVal fourth As T4,
        ByVal fifth As T5) As Tuple(Of T1, T2, T3, T4, T5)
        Return New Tuple(Of T1, T2, T3, T4, T5)(first, second, third, fourth, fifth)
    End Function

    Public Shared Function MakeTuple(Of T1, T2, T3, T4)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3,
        ByVal fourth As T4) As Tuple(Of T1, T2, T3, T4)
        Return New Tuple(Of T1, T2, T3, T4)(first, second, third, fourth)
    End Function

    Public Shared Function MakeTuple(Of T1, T2, T3)(
        ByVal first As T1, ByVal second As T2, ByVal third As T3) As Tuple(Of T1, T2, T3)
        Return New Tuple(Of T1, T2, T3)(first, second, third)
    End Function

    Public Shared Function MakeTuple(Of T1, T2)(ByVal first As T1, ByVal second As T2) As Tuple(Of T1, T2)
        Return New Tuple(Of T1, T2)(first, second)
    End Function

    ''' <summary>
    ''' A single-item overload keeps the family complete from one to nine items, so callers can
    ''' switch arity without changing the call style.
    ''' </summary>
    Public Shared Function MakeTuple(Of T1)(ByVal first As T1) As Tuple(Of T1)
        Return New Tuple(Of T1)(first)
    End Function

    ''' <summary>
    ''' The TupleT form types the comparer to TupleT, which may be any type derived from the
    ''' nine-item Tuple, so a comparer for a derived tuple class is typed to that class. T9 must
    ''' implement IComparable(Of T9) because the ninth item is the one the comparer class is named
    ''' for. forTupleType is never dereferenced, so Nothing is accepted here.
    ''' </summary>
    Public Shared Function MakeTupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9 As IComparable(Of T9), TupleT As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, TupleT)
        Return New TupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, TupleT)(sortDir)
    End Function

    ''' <summary>
    ''' This overload fixes TupleT to the nine-item Tuple itself, so a call such as
    ''' MakeTupleNinthComparer(sample) can infer all nine item types from sample alone. The result
    ''' has the same comparer type that the TupleT overload would give with TupleT set to that
    ''' Tuple.
    ''' </summary>
    Public Shared Function MakeTupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9 As IComparable(Of T9))(
    ByVal forTupleType As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9))
        Return New TupleNinthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, T9, Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8, T9))(sortDir)
    End Function

    ''' <summary>
    ''' The same pattern applies for the eighth position: only T8 carries the IComparable(Of T8)
    ''' constraint, and the other item types are unconstrained.
    ''' </summary>
    Public Shared Function MakeTupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8 As IComparable(Of T8), TupleT As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, TupleT)
        Return New TupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8 As IComparable(Of T8))(
    ByVal forTupleType As Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8))
        Return New TupleEighthComparer(Of T1, T2, T3, T4, T5, T6, T7, T8, Tuple(Of T1, T2, T3, T4, T5, T6, T7, T8))(sortDir)
    End Function

    Public Shared Function MakeTupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7 As IComparable(Of T7), TupleT As Tuple(Of T1, T2, T3, T4, T5, T6, T7))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7, TupleT)
        Return New TupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7 As IComparable(Of T7))(
    ByVal forTupleType As Tuple(Of T1, T2, T3, T4, T5, T6, T7), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7, Tuple(Of T1, T2, T3, T4, T5, T6, T7))
        Return New TupleSeventhComparer(Of T1, T2, T3, T4, T5, T6, T7, Tuple(Of T1, T2, T3, T4, T5, T6, T7))(sortDir)
    End Function

    ''' <summary>
    ''' If sortDir is left out, the comparer is built with ListSortDirection.Ascending. Any other
    ''' value is passed to the constructor unchanged and is not checked here.
    ''' </summary>
    Public Shared Function MakeTupleSixthComparer(Of T1, T2, T3, T4, T5, T6 As IComparable(Of T6), TupleT As Tuple(Of T1, T2, T3, T4, T5, T6))(
        ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSixthComparer(Of T1, T2, T3, T4, T5, T6, TupleT)
        Return New TupleSixthComparer(Of T1, T2, T3, T4, T5, T6, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleSixthComparer(Of T1, T2, T3, T4, T5, T6 As IComparable(Of T6))(
        ByVal forTupleType As Tuple(Of T1, T2, T3, T4, T5, T6), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSixthComparer(Of T1, T2, T3, T4, T5, T6, Tuple(Of T1, T2, T3, T4, T5, T6))
        Return New TupleSixthComparer(Of T1, T2, T3, T4, T5, T6, Tuple(Of T1, T2, T3, T4, T5, T6))(sortDir)
    End Function

    ''' <summary>
    ''' The fifth-item pair follows the same pattern: the TupleT form is for derived tuple types and
    ''' the plain form is for the base Tuple(Of T1..T5).
    ''' </summary>
    Public Shared Function MakeTupleFifthComparer(Of T1, T2, T3, T4, T5 As IComparable(Of T5), TupleT As Tuple(Of T1, T2, T3, T4, T5))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFifthComparer(Of T1, T2, T3, T4, T5, TupleT)
        Return New TupleFifthComparer(Of T1, T2, T3, T4, T5, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleFifthComparer(Of T1, T2, T3, T4, T5 As IComparable(Of T5))(
    ByVal forTupleType As Tuple(Of T1, T2, T3, T4, T5), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFifthComparer(Of T1, T2, T3, T4, T5, Tuple(Of T1, T2, T3, T4, T5))
        Return New TupleFifthComparer(Of T1, T2, T3, T4, T5, Tuple(Of T1, T2, T3, T4, T5))(sortDir)
    End Function

    Public Shared Function MakeTupleFourthComparer(Of T1, T2, T3, T4 As IComparable(Of T4), TupleT As Tuple(Of T1, T2, T3, T4))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFourthComparer(Of T1, T2, T3, T4, TupleT)
        Return New TupleFourthComparer(Of T1, T2, T3, T4, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleFourthComparer(Of T1, T2, T3, T4 As IComparable(Of T4))(
    ByVal forTupleType As Tuple(Of T1, T2, T3, T4), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFourthComparer(Of T1, T2, T3, T4, Tuple(Of T1, T2, T3, T4))
        Return New TupleFourthComparer(Of T1, T2, T3, T4, Tuple(Of T1, T2, T3, T4))(sortDir)
    End Function

    Public Shared Function MakeTupleThirdComparer(Of T1, T2, T3 As IComparable(Of T3), TupleT As Tuple(Of T1, T2, T3))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleThirdComparer(Of T1, T2, T3, TupleT)
        Return New TupleThirdComparer(Of T1, T2, T3, TupleT)(sortDir)
    End Function

    Public Shared Function MakeTupleThirdComparer(Of T1, T2, T3 As IComparable(Of T3))(
    ByVal forTupleType As Tuple(Of T1, T2, T3), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleThirdComparer(Of T1, T2, T3, Tuple(Of T1, T2, T3))
        Return New TupleThirdComparer(Of T1, T2, T3, Tuple(Of T1, T2, T3))(sortDir)
    End Function

    ''' <summary>
    ''' Example: MakeTupleSecondComparer(MakeTuple("x", 7), ListSortDirection.Descending) infers T1
    ''' = String and T2 = Integer. Integer satisfies IComparable(Of Integer), so the call returns a
    ''' new TupleSecondComparer(Of String, Integer, Tuple(Of String, Integer)) built with
    ''' Descending.
    ''' </summary>
    Public Shared Function MakeTupleSecondComparer(Of T1, T2 As IComparable(Of T2), TupleT As Tuple(Of T1, T2))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSecondComparer(Of T1, T2, TupleT)
        Return New TupleSecondComparer(Of T1, T2, TupleT)(sortDir)
    End Function

    ''' <summary>
    ''' Here the argument must be exactly Tuple(Of T1, T2), or convert to it, for inference to
    ''' succeed. A value of a derived type is typed by the TupleT overload instead.
    ''' </summary>
    Public Shared Function MakeTupleSecondComparer(Of T1, T2 As IComparable(Of T2))(
    ByVal forTupleType As Tuple(Of T1, T2), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleSecondComparer(Of T1, T2, Tuple(Of T1, T2))
        Return New TupleSecondComparer(Of T1, T2, Tuple(Of T1, T2))(sortDir)
    End Function

    ''' <summary>
    ''' For the single-item case, the constraint is placed on T1 itself, since the first item is the
    ''' only one that can be keyed.
    ''' </summary>
    Public Shared Function MakeTupleFirstComparer(Of T1 As IComparable(Of T1), TupleT As Tuple(Of T1))(
    ByVal forTupleType As TupleT, Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFirstComparer(Of T1, TupleT)
        Return New TupleFirstComparer(Of T1, TupleT)(sortDir)
    End Function

    ''' <summary>
    ''' Each call returns a new comparer, so separate callers never share one instance.
    ''' </summary>
    Public Shared Function MakeTupleFirstComparer(Of T1 As IComparable(Of T1))(
    ByVal forTupleType As Tuple(Of T1), Optional ByVal sortDir As ListSortDirection = ListSortDirection.Ascending) _
    As TupleFirstComparer(Of T1, Tuple(Of T1))
        Return New TupleFirstComparer(Of T1, Tuple(Of T1))(sortDir)
    End Function

    ''' <summary>
    ''' This private, empty constructor blocks New UtilFuncs() from outside the class, which leaves
    ''' only the shared functions usable.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
