' Defines mutable generic tuples of one to six elements. Each arity above one inherits the one
' below it and adds a single property, so a longer tuple can be passed wherever a shorter one is
' expected. Typed equality walks that chain: each level above one asks its parent through MyBase
' to compare the earlier elements, then checks its own element with the default comparer for its
' type. For positions one to five there is a comparer that orders by that position and hands a
' sort direction to TupleComparerBase. There is also an equality wrapper whose per-position
' comparers chain the same way, folding each position's hash onto the parent's with
' UtilOut.HashCombine.
Imports Common.Util

''' <summary>
''' Root of the chain. It holds First and implements equality both against another tuple and against
''' a bare T1, so a one-element tuple can be compared directly with the value it wraps.
''' </summary>
<Serializable>
Public Class Tuple(Of T1)
	Implements IEquatable(Of Tuple(Of T1))
	Implements IEquatable(Of T1)

	Public Property First As T1

	''' <summary>
	''' Accepts either a tuple or a bare T1, so a Tuple(Of Integer) holding 5 equals both another
	''' tuple holding 5 and the boxed Integer 5. A longer tuple also passes the TryCast, since every
	''' arity derives from this class, and is then compared on First alone. Anything else, including
	''' Nothing, gives False.
	''' </summary>
	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1))

		If asTuple IsNot Nothing Then
			Return Me.Equals(asTuple)
		ElseIf TypeOf obj Is T1 Then
			Return Me.Equals(CType(obj, T1))
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Both typed overloads funnel into the comparer overload with Nothing, so the T1 comparison is
	''' made in one place.
	''' </summary>
	Public Overloads Function Equals(other As T1) As Boolean Implements IEquatable(Of T1).Equals
		Return Me.Equals(other, Nothing)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1)) As Boolean Implements IEquatable(Of Tuple(Of T1)).Equals
		Return Me.Equals(other.First, Nothing)
	End Function

	''' <summary>
	''' Accepts a tuple whose element type derives from T1; its First is widened to T1 and compared
	''' like the non-generic overload.
	''' </summary>
	Public Overloads Function Equals(Of T As T1)(other As Tuple(Of T)) As Boolean
		Return Me.Equals(CType(other.First, T1), Nothing)
	End Function

	''' <summary>
	''' Nothing selects EqualityComparer(Of T1).Default, which treats two Nothing references as
	''' equal. The incoming value is the first argument and First is the second, which matters only
	''' for an asymmetric comparer.
	''' </summary>
	Public Overloads Function Equals(other As T1, comparer As IEqualityComparer(Of T1)) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of T1).Default
		Return comparer.Equals(other, Me.First)
	End Function

	''' <summary>
	''' With Nothing, the default comparer for Tuple(Of T1) routes through this class's IEquatable
	''' implementation and so compares First.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1), comparer As IEqualityComparer(Of Tuple(Of T1))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		' A Tuple(Of Integer) holding 7 gives "[7]"; a Nothing element gives "[Nothing]".
		Return "[" + WriteValue(Me.First) + "]"
	End Function

	''' <summary>
	''' Shared by every arity's ToString. Value types always go straight to their own ToString; a
	''' reference that is Nothing becomes the text Nothing instead of raising
	''' NullReferenceException.
	''' </summary>
	Protected Shared Function WriteValue(Of T)(val As T) As String
		If (GetType(T).IsValueType OrElse val Is Nothing = False) Then
			Return val.ToString()
		Else
			Return ("Nothing")
		End If
	End Function

	''' <summary>
	''' Leaves First at the default of T1, for example 0 for Integer or Nothing for a class.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(first As T1)
		Me.First = first
	End Sub

	''' <summary>
	''' Copies First only, so a longer source yields a one-element tuple. A reference-type element
	''' is shared with the source, not cloned.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1))
		Me.First = copy.First
	End Sub

End Class

 ''' <summary>
 ''' Orders tuples by First through T's CompareTo. Because every longer tuple with T first derives
 ''' from Tuple(Of T), TupleT can be any arity.
 ''' </summary>
 <Serializable>
 Public Class TupleFirstComparer(Of T As IComparable(Of T), TupleT As Tuple(Of T)) : Inherits TupleComparerBase
   Implements IComparer(Of TupleT), IComparer

   Public Overloads Function Compare(x As TupleT, y As TupleT) As Integer _
     Implements IComparer(Of TupleT).Compare
     ' This method never reads the sort direction itself. Arrange from TupleComparerBase is called
     ' on the pair first, and the result is First of x compared with First of y.
     Me.Arrange(x, y)
     Return x.First.CompareTo(y.First)
   End Function

   Public Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
     ' Untyped sorts come in here; CType raises InvalidCastException for an argument that is not a
     ' TupleT.
     Return Compare(CType(x, TupleT), CType(y, TupleT))
   End Function

   Public Sub New(Optional sortDir As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
     MyBase.New(sortDir)
   End Sub
 End Class

 ''' <summary>
 ''' Compares and hashes First with a chosen IEqualityComparer(Of T1). For example,
 ''' StringComparer.OrdinalIgnoreCase makes tuples holding "a" and "A" equal. Longer wrappers
 ''' inherit from it and add one comparer per position.
 ''' </summary>
 <Serializable>
 Public Class TupleEqualityComparerWrap(Of T1) : Implements IEqualityComparer(Of Tuple(Of T1))

   ''' <summary>
   ''' Never Nothing after construction, because the constructor assigns through T1Comparer and its
   ''' setter substitutes the default comparer. Equals and GetHashCode therefore call it without a
   ''' check.
   ''' </summary>
   Private _t1Comp As IEqualityComparer(Of T1)
   Public Property T1Comparer As IEqualityComparer(Of T1)
     Get
       Return _t1Comp
     End Get
     Set(value As IEqualityComparer(Of T1))
       _t1Comp = value
       If _t1Comp Is Nothing Then _t1Comp = EqualityComparer(Of T1).Default
     End Set
   End Property

   Public Overridable Overloads Function Equals(x As Tuple(Of T1), y As Tuple(Of T1)) As Boolean Implements IEqualityComparer(Of Tuple(Of T1)).Equals
     Return _t1Comp.Equals(x.First, y.First)
   End Function

   Public Overridable Overloads Function GetHashCode(obj As Tuple(Of T1)) As Integer Implements IEqualityComparer(Of Tuple(Of T1)).GetHashCode
     ' Uses the same comparer as Equals, so tuples this wrapper calls equal always get equal
     ' hashes.
     Return _t1Comp.GetHashCode(obj.First)
   End Function

   Public Sub New(Optional t1Comp As IEqualityComparer(Of T1) = Nothing)
     Me.T1Comparer = t1Comp
   End Sub

 End Class

 ''' <summary>
 ''' Adds Second on top of Tuple(Of T1). Code typed to the shorter tuple sees only First.
 ''' </summary>
 <Serializable>
 Public Class Tuple(Of T1, T2)
	Inherits Tuple(Of T1)
	Implements IEquatable(Of Tuple(Of T1, T2))

	Public Property Second As T2

	''' <summary>
	''' Only a Tuple(Of T1, T2), or a longer tuple deriving from it, can match here. A bare T1 or a
	''' Tuple(Of T1) gives False.
	''' </summary>
	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1, T2))
		If asTuple Is Nothing Then Return False
		Return Me.Equals(asTuple)
	End Function

	''' <summary>
	''' MyBase.Equals checks First, and only if it matches is Second compared. For (1, "x") against
	''' (1, "y"), First matches and Second decides False.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1, T2)) As Boolean Implements IEquatable(Of Tuple(Of T1, T2)).Equals
		Return MyBase.Equals(other) _
            AndAlso Collections.Generic.EqualityComparer(Of T2).Default.Equals(Me.Second, other.Second)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1, T2), comparer As IEqualityComparer(Of Tuple(Of T1, T2))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1, T2)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		' An Integer 1 with a String that is Nothing prints "[1, Nothing]".
		Return "[" + WriteValue(Me.First) + ", " + WriteValue(Me.Second) + "]"
	End Function

	Public Sub New()
	End Sub

	Public Sub New(first As T1, second As T2)
		MyBase.New(first)
		Me.Second = second
	End Sub

	''' <summary>
	''' The parent copy constructor copies First before Second is copied here. A longer source is
	''' cut down to its first two elements.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1, T2))
		MyBase.New(copy)
		Me.Second = copy.Second
	End Sub

	''' <summary>
	''' Widens a one-element tuple, leaving Second at the default of T2.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1))
		MyBase.New(copy)
	End Sub

   ''' <summary>
   ''' Reads First and Second from Util.Pair, whose element types must be exactly T1 and T2.
   ''' </summary>
   Public Sub New(copy As Util.Pair(Of T1, T2))
     MyBase.New(copy.First)
     Me.Second = copy.Second
   End Sub

 End Class

 ''' <summary>
 ''' Orders by Second; T1 is unconstrained, and TupleT accepts any tuple deriving from Tuple(Of T1,
 ''' T2).
 ''' </summary>
 <Serializable>
 Public Class TupleSecondComparer(Of T1, T2 As IComparable(Of T2), TupleT As Tuple(Of T1, T2)) : Inherits TupleComparerBase
   Implements IComparer(Of TupleT), IComparer

   Public Overloads Function Compare(x As TupleT, y As TupleT) As Integer _
     Implements IComparer(Of TupleT).Compare
     Me.Arrange(x, y)
     ' Equal Second values return 0 whatever First holds; List(Of T).Sort is not stable, so such
     ' ties may come out in any order.
     Return x.Second.CompareTo(y.Second)
   End Function

   Public Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
     Return Compare(CType(x, TupleT), CType(y, TupleT))
   End Function

   ''' <summary>
   ''' Ascending by default; the direction goes to TupleComparerBase and is not read by this class.
   ''' </summary>
   Public Sub New(Optional sortDir As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
     MyBase.New(sortDir)
   End Sub
 End Class

 ''' <summary>
 ''' Adds a comparer for Second; leaving either comparer as Nothing keeps the default for that
 ''' position.
 ''' </summary>
 <Serializable>
 Public Class TupleEqualityComparerWrap(Of T1, T2) : Inherits TupleEqualityComparerWrap(Of T1)
   Implements IEqualityComparer(Of Tuple(Of T1, T2))

   Private _t2Comp As IEqualityComparer(Of T2)
   Public Property T2Comparer As IEqualityComparer(Of T2)
     Get
       Return _t2Comp
     End Get
     Set(value As IEqualityComparer(Of T2))
       _t2Comp = value
       If _t2Comp Is Nothing Then _t2Comp = EqualityComparer(Of T2).Default
     End Set
   End Property

   Public Overridable Overloads Function Equals(x As Tuple(Of T1, T2), y As Tuple(Of T1, T2)) As Boolean Implements IEqualityComparer(Of Tuple(Of T1, T2)).Equals
     ' Second is checked before First, and MyBase makes the call reach the one-element
     ' implementation rather than any override.
     Return _t2Comp.Equals(x.Second, y.Second) AndAlso MyBase.Equals(x, y)
   End Function

   Public Overridable Overloads Function GetHashCode(obj As Tuple(Of T1, T2)) As Integer Implements IEqualityComparer(Of Tuple(Of T1, T2)).GetHashCode
     ' Folds Second's hash onto First's hash. Each longer wrapper repeats this, adding its own
     ' element on top.
     Return UtilOut.HashCombine(_t2Comp.GetHashCode(obj.Second), MyBase.GetHashCode(obj))
   End Function

   ''' <summary>
   ''' Both fields hold a comparer before any Equals call, since each is set through its defaulting
   ''' setter.
   ''' </summary>
   Public Sub New(Optional t1Comp As IEqualityComparer(Of T1) = Nothing, Optional t2Comp As IEqualityComparer(Of T2) = Nothing)
     MyBase.New(t1Comp)
     Me.T2Comparer = t2Comp
   End Sub

 End Class

 <Serializable>
 Public Class Tuple(Of T1, T2, T3)
	Inherits Tuple(Of T1, T2)
	Implements IEquatable(Of Tuple(Of T1, T2, T3))

	Public Property Third As T3

	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1, T2, T3))
		If asTuple Is Nothing Then Return False
		Return Me.Equals(asTuple)
	End Function

	''' <summary>
	''' Stops at the first mismatch: First, then Second through the parent chain, then Third.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3)) As Boolean Implements IEquatable(Of Tuple(Of T1, T2, T3)).Equals
		Return MyBase.Equals(other) _
            AndAlso Collections.Generic.EqualityComparer(Of T3).Default.Equals(Me.Third, other.Third)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3), comparer As IEqualityComparer(Of Tuple(Of T1, T2, T3))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1, T2, T3)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		' (1, 2.5, Nothing) gives "[1, 2.5, Nothing]"; the Double text follows current culture
		' formatting.
		Return "[" + WriteValue(Me.First) + ", " + WriteValue(Me.Second) + ", " + WriteValue(Me.Third) + "]"
	End Function

	Public Sub New()
	End Sub

	Public Sub New(first As T1, second As T2, third As T3)
		MyBase.New(first, second)
		Me.Third = third
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3))
		MyBase.New(copy)
		Me.Third = copy.Third
	End Sub

	''' <summary>
	''' Copies First and Second and leaves Third at its default; the one-element overload leaves
	''' both Second and Third at defaults.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1, T2))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1))
		MyBase.New(copy)
	End Sub

End Class

 ''' <summary>
 ''' Orders by Third alone; T1 and T2 only fix which tuple shape is accepted.
 ''' </summary>
 <Serializable>
 Public Class TupleThirdComparer(Of T1, T2, T3 As IComparable(Of T3), TupleT As Tuple(Of T1, T2, T3)) : Inherits TupleComparerBase
   Implements IComparer(Of TupleT), IComparer

   Public Overloads Function Compare(x As TupleT, y As TupleT) As Integer _
     Implements IComparer(Of TupleT).Compare
     Me.Arrange(x, y)
     ' Third values 3 and 8 give a negative result from Integer.CompareTo.
     Return x.Third.CompareTo(y.Third)
   End Function

   Public Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
     Return Compare(CType(x, TupleT), CType(y, TupleT))
   End Function

   Public Sub New(Optional sortDir As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
     MyBase.New(sortDir)
   End Sub
 End Class

 <Serializable>
 Public Class TupleEqualityComparerWrap(Of T1, T2, T3) : Inherits TupleEqualityComparerWrap(Of T1, T2)
   Implements IEqualityComparer(Of Tuple(Of T1, T2, T3))

   Private _t3Comp As IEqualityComparer(Of T3)
   Public Property T3Comparer As IEqualityComparer(Of T3)
     Get
       Return _t3Comp
     End Get
     Set(value As IEqualityComparer(Of T3))
       _t3Comp = value
       If _t3Comp Is Nothing Then _t3Comp = EqualityComparer(Of T3).Default
     End Set
   End Property

   Public Overridable Overloads Function Equals(x As Tuple(Of T1, T2, T3), y As Tuple(Of T1, T2, T3)) As Boolean Implements IEqualityComparer(Of Tuple(Of T1, T2, T3)).Equals
     ' Checks Third, then hands the pair to the two-element wrapper, so comparison runs from the
     ' last element back to the first.
     Return _t3Comp.Equals(x.Third, y.Third) AndAlso MyBase.Equals(x, y)
   End Function

   Public Overridable Overloads Function GetHashCode(obj As Tuple(Of T1, T2, T3)) As Integer Implements IEqualityComparer(Of Tuple(Of T1, T2, T3)).GetHashCode
     ' The result nests as HashCombine(hash of Third, HashCombine(hash of Second, hash of First)).
     Return UtilOut.HashCombine(_t3Comp.GetHashCode(obj.Third), MyBase.GetHashCode(obj))
   End Function

   ''' <summary>
   ''' Omitted comparers arrive as Nothing and become defaults once each property setter runs.
   ''' </summary>
   Public Sub New(Optional t1Comp As IEqualityComparer(Of T1) = Nothing, Optional t2Comp As IEqualityComparer(Of T2) = Nothing, Optional t3Comp As IEqualityComparer(Of T3) = Nothing)
     MyBase.New(t1Comp, t2Comp)
     Me.T3Comparer = t3Comp
   End Sub

 End Class

 <Serializable>
 Public Class Tuple(Of T1, T2, T3, T4)
	Inherits Tuple(Of T1, T2, T3)
	Implements IEquatable(Of Tuple(Of T1, T2, T3, T4))

	Public Property Fourth As T4

	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1, T2, T3, T4))
		If asTuple Is Nothing Then Return False
		Return Me.Equals(asTuple)
	End Function

	''' <summary>
	''' For a class T4 without its own Equals, the default comparer falls back to reference
	''' equality.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4)) As Boolean Implements IEquatable(Of Tuple(Of T1, T2, T3, T4)).Equals
		Return MyBase.Equals(other) _
            AndAlso Collections.Generic.EqualityComparer(Of T4).Default.Equals(Me.Fourth, other.Fourth)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4), comparer As IEqualityComparer(Of Tuple(Of T1, T2, T3, T4))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1, T2, T3, T4)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		Return "[" + WriteValue(Me.First) + ", " + WriteValue(Me.Second) + ", " + WriteValue(Me.Third) + ", " + WriteValue(Me.Fourth) + "]"
	End Function

	Public Sub New()
	End Sub

	Public Sub New(first As T1, second As T2, third As T3, fourth As T4)
		MyBase.New(first, second, third)
		Me.Fourth = fourth
	End Sub

	''' <summary>
	''' Each parent copy constructor copies one more element on the way up; Fourth is copied last.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1, T2, T3, T4))
		MyBase.New(copy)
		Me.Fourth = copy.Fourth
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1))
		MyBase.New(copy)
	End Sub

End Class

 ''' <summary>
 ''' Also orders five- and six-element tuples, since they derive from the four-element one.
 ''' </summary>
 <Serializable>
 Public Class TupleFourthComparer(Of T1, T2, T3, T4 As IComparable(Of T4), TupleT As Tuple(Of T1, T2, T3, T4)) : Inherits TupleComparerBase
   Implements IComparer(Of TupleT), IComparer

   Public Overloads Function Compare(x As TupleT, y As TupleT) As Integer _
     Implements IComparer(Of TupleT).Compare
     Me.Arrange(x, y)
     Return x.Fourth.CompareTo(y.Fourth)
   End Function

   Public Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
     Return Compare(CType(x, TupleT), CType(y, TupleT))
   End Function

   Public Sub New(Optional sortDir As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
     MyBase.New(sortDir)
   End Sub
 End Class

 ''' <summary>
 ''' Comparers are positional, so to customise only Fourth pass Nothing for the first three or use
 ''' t4Comp:= by name.
 ''' </summary>
 <Serializable>
 Public Class TupleEqualityComparerWrap(Of T1, T2, T3, T4) : Inherits TupleEqualityComparerWrap(Of T1, T2, T3)
   Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4))

   Private _t4Comp As IEqualityComparer(Of T4)
   Public Property T4Comparer As IEqualityComparer(Of T4)
     Get
       Return _t4Comp
     End Get
     Set(value As IEqualityComparer(Of T4))
       _t4Comp = value
       If _t4Comp Is Nothing Then _t4Comp = EqualityComparer(Of T4).Default
     End Set
   End Property

   Public Overridable Overloads Function Equals(x As Tuple(Of T1, T2, T3, T4), y As Tuple(Of T1, T2, T3, T4)) As Boolean Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4)).Equals
     Return _t4Comp.Equals(x.Fourth, y.Fourth) AndAlso MyBase.Equals(x, y)
   End Function

   Public Overridable Overloads Function GetHashCode(obj As Tuple(Of T1, T2, T3, T4)) As Integer Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4)).GetHashCode
     Return UtilOut.HashCombine(_t4Comp.GetHashCode(obj.Fourth), MyBase.GetHashCode(obj))
   End Function

   Public Sub New(Optional t1Comp As IEqualityComparer(Of T1) = Nothing, Optional t2Comp As IEqualityComparer(Of T2) = Nothing, Optional t3Comp As IEqualityComparer(Of T3) = Nothing, Optional t4Comp As IEqualityComparer(Of T4) = Nothing)
     MyBase.New(t1Comp, t2Comp, t3Comp)
     Me.T4Comparer = t4Comp
   End Sub

 End Class

 <Serializable>
 Public Class Tuple(Of T1, T2, T3, T4, T5)
	Inherits Tuple(Of T1, T2, T3, T4)
	Implements IEquatable(Of Tuple(Of T1, T2, T3, T4, T5))

	Public Property Fifth As T5

	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1, T2, T3, T4, T5))
		If asTuple Is Nothing Then Return False
		Return Me.Equals(asTuple)
	End Function

	''' <summary>
	''' Four MyBase hops reach the one-element tuple, with one element comparison per level up to
	''' the first mismatch.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4, T5)) As Boolean Implements IEquatable(Of Tuple(Of T1, T2, T3, T4, T5)).Equals
		Return MyBase.Equals(other) _
            AndAlso Collections.Generic.EqualityComparer(Of T5).Default.Equals(Me.Fifth, other.Fifth)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4, T5), comparer As IEqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		' Five Integers 1 to 5 print "[1, 2, 3, 4, 5]".
		Return "[" + WriteValue(Me.First) + ", " + WriteValue(Me.Second) + ", " + WriteValue(Me.Third) + ", " + WriteValue(Me.Fourth) + ", " + WriteValue(Me.Fifth) + "]"
	End Function

	Public Sub New()
	End Sub

	Public Sub New(first As T1, second As T2, third As T3, fourth As T4, fifth As T5)
		MyBase.New(first, second, third, fourth)
		Me.Fifth = fifth
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3, T4, T5))
		MyBase.New(copy)
		Me.Fifth = copy.Fifth
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3, T4))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1))
		MyBase.New(copy)
	End Sub

End Class

 ''' <summary>
 ''' Accepts six-element tuples too, which derive from the five-element one.
 ''' </summary>
 <Serializable>
 Public Class TupleFifthComparer(Of T1, T2, T3, T4, T5 As IComparable(Of T5), TupleT As Tuple(Of T1, T2, T3, T4, T5)) : Inherits TupleComparerBase
   Implements IComparer(Of TupleT), IComparer

   Public Overloads Function Compare(x As TupleT, y As TupleT) As Integer _
     Implements IComparer(Of TupleT).Compare
     Me.Arrange(x, y)
     Return x.Fifth.CompareTo(y.Fifth)
   End Function

   Public Overloads Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
     Return Compare(CType(x, TupleT), CType(y, TupleT))
   End Function

   Public Sub New(Optional sortDir As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
     MyBase.New(sortDir)
   End Sub
 End Class

 ''' <summary>
 ''' Because IEqualityComparer is contravariant, this wrapper can also serve six-element tuples,
 ''' ignoring Sixth.
 ''' </summary>
 <Serializable>
 Public Class TupleEqualityComparerWrap(Of T1, T2, T3, T4, T5) : Inherits TupleEqualityComparerWrap(Of T1, T2, T3, T4)
   Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5))

   Private _t5Comp As IEqualityComparer(Of T5)
   Public Property T5Comparer As IEqualityComparer(Of T5)
     Get
       Return _t5Comp
     End Get
     Set(value As IEqualityComparer(Of T5))
       _t5Comp = value
       If _t5Comp Is Nothing Then _t5Comp = EqualityComparer(Of T5).Default
     End Set
   End Property

   Public Overridable Overloads Function Equals(x As Tuple(Of T1, T2, T3, T4, T5), y As Tuple(Of T1, T2, T3, T4, T5)) As Boolean Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5)).Equals
     ' Fifth is checked first; the other four positions follow through the inherited chain in
     ' descending order.
     Return _t5Comp.Equals(x.Fifth, y.Fifth) AndAlso MyBase.Equals(x, y)
   End Function

   Public Overridable Overloads Function GetHashCode(obj As Tuple(Of T1, T2, T3, T4, T5)) As Integer Implements IEqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5)).GetHashCode
     Return UtilOut.HashCombine(_t5Comp.GetHashCode(obj.Fifth), MyBase.GetHashCode(obj))
   End Function

   ''' <summary>
   ''' Passing only StringComparer.Ordinal with T1 as String customises First and leaves the rest at
   ''' defaults.
   ''' </summary>
   Public Sub New(Optional t1Comp As IEqualityComparer(Of T1) = Nothing, Optional t2Comp As IEqualityComparer(Of T2) = Nothing, Optional t3Comp As IEqualityComparer(Of T3) = Nothing, Optional t4Comp As IEqualityComparer(Of T4) = Nothing, Optional t5Comp As IEqualityComparer(Of T5) = Nothing)
     MyBase.New(t1Comp, t2Comp, t3Comp, t4Comp)
     Me.T5Comparer = t5Comp
   End Sub

 End Class

 ''' <summary>
 ''' Extends the five-element tuple with Sixth, following the same per-level equality, copying and
 ''' formatting pattern.
 ''' </summary>
 <Serializable>
 Public Class Tuple(Of T1, T2, T3, T4, T5, T6)
	Inherits Tuple(Of T1, T2, T3, T4, T5)
	Implements IEquatable(Of Tuple(Of T1, T2, T3, T4, T5, T6))

	Public Property Sixth As T6

	''' <summary>
	''' A five-element tuple passed as Object fails this TryCast and yields False even if its five
	''' elements match.
	''' </summary>
	Public Overloads Overrides Function Equals(obj As Object) As Boolean
		Dim asTuple = TryCast(obj, Tuple(Of T1, T2, T3, T4, T5, T6))
		If asTuple Is Nothing Then Return False
		Return Me.Equals(asTuple)
	End Function

	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4, T5, T6)) As Boolean Implements IEquatable(Of Tuple(Of T1, T2, T3, T4, T5, T6)).Equals
		' Sixth is compared only after all five inherited elements match.
		Return MyBase.Equals(other) _
            AndAlso Collections.Generic.EqualityComparer(Of T6).Default.Equals(Me.Sixth, other.Sixth)
	End Function

	''' <summary>
	''' A supplied comparer receives other first and this tuple second.
	''' </summary>
	Public Overloads Function Equals(other As Tuple(Of T1, T2, T3, T4, T5, T6), comparer As IEqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5, T6))) As Boolean
		If comparer Is Nothing Then comparer = EqualityComparer(Of Tuple(Of T1, T2, T3, T4, T5, T6)).Default
		Return comparer.Equals(other, Me)
	End Function

	Public Overrides Function ToString() As String
		' Six Nothing references print "[Nothing, Nothing, Nothing, Nothing, Nothing, Nothing]".
		Return "[" + WriteValue(Me.First) + ", " + WriteValue(Me.Second) + ", " + WriteValue(Me.Third) + ", " + WriteValue(Me.Fourth) + ", " + WriteValue(Me.Fifth) + ", " + WriteValue(Me.Sixth) + "]"
	End Function

	Public Sub New()
	End Sub

	''' <summary>
	''' The parent constructors store First through Fifth before Sixth is set here.
	''' </summary>
	Public Sub New(first As T1, second As T2, third As T3, fourth As T4, fifth As T5, sixth As T6)
		MyBase.New(first, second, third, fourth, fifth)
		Me.Sixth = sixth
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3, T4, T5, T6))
		MyBase.New(copy)
		Me.Sixth = copy.Sixth
	End Sub

	''' <summary>
	''' The shorter the source, the more trailing elements stay at their type defaults; from a
	''' Tuple(Of T1) only First is set.
	''' </summary>
	Public Sub New(copy As Tuple(Of T1, T2, T3, T4, T5))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3, T4))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2, T3))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1, T2))
		MyBase.New(copy)
	End Sub

	Public Sub New(copy As Tuple(Of T1))
		MyBase.New(copy)
	End Sub

End Class
