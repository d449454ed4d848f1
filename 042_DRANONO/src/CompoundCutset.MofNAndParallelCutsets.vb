Imports System.Reflection
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util


''' <summary>An M of N cutset.</summary>
<TypeName("M of N cutset")>
Public Class MofNCutset
  Inherits CompoundCutset


#Region "Type Name Override"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of MofNCutset)(Me, "Name")
    End Get
  End Property

#End Region

#Region "M Property"

  ''' <summary>Occurs when changing the value of <see cref="M">M</see>.</summary>
  ''' <remarks>Invoked before <see cref="AfterChangingM"/> and before the value has been changed.</remarks>
  Public Event ChangingM As Events.UtilFuncs.EventHandler(Of MofNCutset, ModifyingValueEventArgs(Of Integer))

  ''' <summary>Occurs after changing the value of <see cref="M">M</see>.</summary>
  ''' <remarks>Invoked after <see cref="ChangingM"/> and before <see cref="ChangedM"/> if not cancelled and not unchanged.</remarks>
  Public Event AfterChangingM As Events.UtilFuncs.EventHandler(Of MofNCutset, ModifyingValueEventArgs(Of Integer))

  ''' <summary>Occurs after changing the value of <see cref="M">M</see>.</summary>
  ''' <remarks>Invoked after <see cref="AfterChangingM"/> and <see cref="UndoManager.PersistentUndoablePerformed">PersistentUndoablePerformed</see>.</remarks>
  Public Event ChangedM As Events.UtilFuncs.EventHandler(Of MofNCutset, ModifiedValueWithUndoEventArgs(Of Integer))

  ''' <summary>Occurs after an attempt to change the value of <see cref="M">M</see> is cancelled.</summary>
  ''' <remarks>Invoked only after <see cref="ChangingM"/> when cancelled.
  ''' But note that an attempt to set a new value, but which ends up being the current value without cancel, will not invoke this event.</remarks>
  Public Event ChangeMCanceled As Events.UtilFuncs.EventHandler(Of MofNCutset, ModifyValueCanceledEventArgs(Of Integer))

  ''' <summary>Value of the M variable in an M of N cutset.</summary>
  Public Property M As Integer
    Get
      Return _m
    End Get
    Set(potential As Integer)
      ' Builds a Normal undo pack and routes through the indexed setter, so both setters raise the
      ' same events and record undo the same way.
      Me.M(Entities.UtilFuncs.BuildChangeUndoPack("M", Me, _m, potential, ICompoundUndoable.BehaviorType.Sequential)) = potential
    End Set
  End Property
  Private _m As Integer

  ''' <summary>Value of the M variable in an M of N cutset.</summary>
  Public WriteOnly Property M(undos As IUndoPack) As Integer
    Set(value As Integer)
      ' ChangingM is handled in this class by running TestM, so a value that TestM reports errors
      ' for is cancelled before it is stored.
      UndoManager.ExecuteUndoablePropertyChange(Of MofNCutset, Integer)(Me, "M", _m, value,
                                                                        ChangingMEvent, AfterChangingMEvent, ChangedMEvent, ChangeMCanceledEvent,
                                                                        New Util.UtilFuncs.UnarySub(Of String)(Sub(s) RaisePropertyChanged(s)),
                                                                        M_PROP, "M change", String.Empty, undos, Nothing, True)
    End Set
  End Property
  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless M. M is overloaded by the indexed M(undos), and a
  ''' lookup by name alone would find two properties and throw AmbiguousMatchException.
  ''' </summary>
  Private Shared ReadOnly M_PROP As PropertyInfo = GetType(MofNCutset).GetProperty("M", Type.EmptyTypes)

#End Region


#Region "M/N Relation"

  ''' <summary>Value of the N variable in an M of N cutset.</summary>
  Public ReadOnly Property N As Integer
    Get
      ' N is not stored. It always equals the current term count, so adding or removing terms can
      ' push M out of range until the term handlers below adjust it.
      Return TotalTermCount
    End Get
  End Property

#End Region


#Region "Value Verification"

  ''' <summary>Check that the M value is valid.</summary>
  ''' <param name="errLog">Log to place errors in.</param>
  ''' <returns>Log with any errors identified with this check.  If it is Nothing on input, it will be nothing on return unless an error occurs with creating the Log itself.</returns>
  Public Overridable Function CheckM(Optional errLog As Log = Nothing) As Log
    Return TestM(M, errLog)
  End Function

  ''' <summary>Test if a value would be valid for <see cref="M">M</see>.</summary>
  ''' <param name="potential">Potential <see cref="M">M</see> value.</param>
  ''' <param name="errLog">Log to place errors in.</param>
  ''' <returns>Log with any errors identified with this check.  If it is Nothing on input, it will be nothing on return unless an error occurs with creating the Log itself.</returns>
  Public Overridable Function TestM(potential As Integer, Optional errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)

    If potential < 0 Then errLog.AddEntry(LogCategories.Critical, """M"" in an M of N term must be a non-negative number.", Nothing)
    ' Zero is only a warning here. CheckMToNRelationship reports it as critical whenever N > 0.
    If potential = 0 Then errLog.AddEntry(LogCategories.Warning, """M"" in an M of N term should be greater than 0.", Nothing)

    Return errLog
  End Function

#End Region


#Region "Subset and Consumption"

  ''' <inheritdoc cref="Cutset.IsSubsetOf"/>
  Public Overrides Function IsSubsetOf(other As Cutset) As Boolean
    Dim m2 As MofNCutset

    'Is other am M of N
    m2 = TryCast(other, MofNCutset)
    ' Only another M of N cutset can contain this one. A parallel or any other cutset type always
    ' returns False here.
    If m2 Is Nothing Then Return False

    'other's M must be strictly greater than mine
    If Me._m >= m2._m Then Return False

    'other cannot contain more components on top of my
    '  otherwise if other has additional components, then other cannot occur such that it guarantees my would occur
    'so, if I check that there aren't too many components in 'other' relative to my, that would satisfy this requirement
    '  it is also like "other cannot contain fewer components than mine"
    '  that is the important subtlty that separates this being deemed a subset
    'so, first determine the number of components other can possess on top of mine before it "violates this subset requirement"
    '  it can only contain as many as I have (which must also be a minimum of the other M
    '  it can have more as long as those additional components (i.e., not the same components as mine)
    '    guarantee my MofN will be satisfied.  for this, they must sum to more than that M
    'for example, consider A>3 of B, C, D, E 
    '  with M=3 and N = 4.
    '  since it has a (M=4 - 3 = 1) additional components, other cannot be equal to or superset of:
    '    A, B, C, D
    '    A, B, C, D, E
    '  but can be superset of (as it doesn't violate the else condition below):
    '    A, B, C, D, F
    Dim disallowed As Integer = m2._m - Me._m

    ' Worked example: this M=3 and other M=4, so the allowance is 1. One foreign term in other
    ' whose value from m2(t) is 1 gives 1, which still passes. A second such term makes it 2 and
    ' fails.
    Dim dis As Integer = 0
    For Each t In m2.Terms
      ' Membership is decided by term GUID, not by comparing term contents.
      If Not Terms.ContainsKey(t.GUID) Then
        'not in this, so needs to be contributed by other such that the sum is superset of this one
        dis += m2(t)
        ' Returns as soon as the running sum exceeds the allowance, so the remaining terms are not
        ' visited.
        If dis > disallowed Then Return False
      End If
    Next

    ' Also reached when every term of other is also in this one, so nothing is summed.
    Return True
  End Function

  ''' <inheritdoc cref="Cutset.Consumes"/>
  Public Overrides Function Consumes(other As Cutset) As Boolean
    ' Consumes is defined as the reverse of IsSubsetOf, so changing either one changes both. other
    ' is dereferenced and must not be Nothing.
    Return other.IsSubsetOf(Me)
  End Function

#End Region


  Public Overridable Function CheckMToNRelationship(Optional errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)

    Dim nn As Integer = N
    Dim mm As Integer = M

    If mm > nn Then errLog.AddEntry(LogCategories.Critical, """M"" in an M of N term must be less than ""N"".", Nothing)
    ' N of 1 or 2 is critical. N = 0, an empty cutset, passes this check.
    If nn > 0 AndAlso nn < 3 Then errLog.AddEntry(LogCategories.Critical, """N"" in an M of N term must be greater than 2.  0 is also acceptable under special circumstances.", Nothing)
    If mm = 0 AndAlso nn > 0 Then errLog.AddEntry(LogCategories.Critical, """M"" in an M of N term must be greater than or equal to 1 so long as N is.", Nothing)
    ' With N > 0, both 0 and 1 are rejected for M, so the smallest accepted pair is M=2, N=3.
    If mm = 1 AndAlso nn > 0 Then errLog.AddEntry(LogCategories.Critical, """M"" in an M of N term must be greater than 1.  If 1 is desired, a parallel term is a better representation.", Nothing)
    ' Rejects M = N for a nonzero N. For example, M=3 and N=3 is critical while M=2 and N=3
    ' passes.
    If nn <> 0 AndAlso mm = nn Then errLog.AddEntry(LogCategories.Critical, """M"" in an M of N term must be strictly less than ""N"" unless N is 0.  Otherwise, a collection of simple terms is a better representation.", Nothing)

    ' With M = N = 0, these two warnings are the only entries this method adds.
    If mm = 0 AndAlso nn = 0 Then errLog.AddEntry(LogCategories.Warning, """M"" and ""N"" in and M of N term should both be greater than 0.", Nothing)
    If Me.M = nn Then errLog.AddEntry(LogCategories.Warning, """M"" in an M of N term should be strictly less than ""N"". Otherwise, a collection of simple terms is a better representation.", Nothing)

    Return errLog
  End Function

  Public Overrides Function VerifyUsability(Optional errLog As Logging.Log = Nothing) As Logging.Log
    'track down the log
    errLog = MyBase.VerifyUsability(errLog)

    'check the children
    CheckM(errLog)
    ' Runs after CheckM so that range errors on M are logged before the M/N relationship errors.
    ' Both go into the same log.
    CheckMToNRelationship(errLog)

    'done
    Return errLog
  End Function


  Private Sub me_ChangingM(who As MofNCutset, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingM
    ' A negative M is cancelled here. Zero is allowed through because TestM only warns about it.
    args.CancelIfErrors(TestM(args.NewValue))
  End Sub

  ''' <summary>Handle changing the term count to ensure potential overage at the MofN is accounted for.</summary>
  Private Sub me_ChangedTermCount(sender As Cutset, args As ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer)) Handles Me.ChangedTermCount
    Dim newN As Integer
    'need to shift M down if it is larger than the max value due to term count change (type of change shouldn't matter - only final value passed/analyzed)
    newN = N
    ' Uses the pack from the term change, so undoing that change also restores M. For example,
    ' removing a term from N=3 with M=3 sets M=2. Removing the last term sets M=0.
    If Me.M > newN Then Me.M(args.UndoPack) = newN
    ' This runs after the downward clamp. It raises M from 0 to 1 once terms exist, for example
    ' after the first term is added to an empty cutset.
    If newN >= 1 AndAlso Me.M < 1 Then Me.M(args.UndoPack) = 1
  End Sub

  ''' <summary>Handle changing the term set to ensure potential overage at the MofN is accounted for.</summary>
  Private Sub me_ChangedTerms(sender As CompoundCutset, args As ModifiedListWithUndoEventArgs(Of IEquationTerm)) Handles Me.AddedTerm, Me.RemovedTerm
    Dim newN As Integer
    'need to shift M down if it is larger than the max value due to term count change (type of change shouldn't matter - only final value passed/analyzed)
    newN = Me.N
    ' Same rule as the term count handler. Neither handler sets M when it is already within 1..N,
    ' or already at 0 when N is 0.
    If Me.M > newN Then Me.M(args.UndoPack) = newN
    'be sure it isn't less than 1 if it can be 1
    If newN >= 1 AndAlso Me.M < 1 Then Me.M(args.UndoPack) = 1
  End Sub


#Region "Cloning"

#Region "Copy Constructors"

  ''' <summary>Construct a new M of N term.</summary>
  ''' <param name="forFunc">Function to associate as parent.</param>
  Public Sub New(forFunc As [Function])
    ' The default M is 1.
    Me.New(forFunc, String.Empty, 1)
  End Sub

  ''' <summary>New M of N cutset.</summary>
  ''' <param name="forFunc">Function to associate as parent.</param>
  ''' <param name="name">Name of the cutset.</param>
  ''' <param name="m">Initial value for M.</param>
  Public Sub New(forFunc As [Function], name As String, Optional m As Integer = 1)
    MyBase.New(forFunc, name)
    _m = 1
    ' _m is assigned directly, so construction raises no change events, records no undo, and does
    ' not run TestM. Call CheckM to validate the value.
    _m = m
  End Sub

  ''' <summary>Copy constructor.  Performs a deep copy.</summary>
  ''' <param name="copy">Source to copy from.</param>
  ''' <param name="copyUID">True to copy the <paramref name="copy">copy</paramref>'s UID (default - normal deep copy, no UID), False to assign a new UID.</param>
  Public Sub New(copy As MofNCutset, Optional copyUID As Boolean = False)
    Me.New(copy, copy.[Function], copyUID)
  End Sub

  ''' <summary>Copy constructor.  Performs a deep copy.</summary>
  ''' <param name="forFunc">Function to assign as parent to this new object.</param>
  ''' <param name="copy">Source to copy from.</param>
  ''' <param name="copyUID">True to copy the <paramref name="copy">copy</paramref>'s UID (default - normal deep copy, no UID), False to assign a new UID.</param>
  Public Sub New(copy As MofNCutset, forFunc As [Function], Optional copyUID As Boolean = False)
    MyBase.New(copy, forFunc, copyUID)
    _m = 1
    ' M is copied directly, bypassing events and undo, in the same way as the other constructor.
    _m = copy._m
  End Sub

#End Region

  ''' <inheritdoc cref="CompoundCutset.Clone(bool)"/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Entities.IEntity
    Return New MofNCutset(Me, copyUID)
  End Function

  ''' <inheritdoc cref="CompoundCutset.Clone(Function, bool)"/>
  Public Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As Cutset
    Return New MofNCutset(Me, forFunc, copyUID)
  End Function

#End Region


#Region "Equality"

  ''' <inheritdoc cref="Cutset.Equals(Object)"/>
  Public Overrides Function Equals(obj As Object) As Boolean
    Dim tmp As MofNCutset

    If obj Is Me Then Return True

    tmp = TryCast(obj, MofNCutset)
    If tmp Is Nothing Then Return False

    ' Uses the typed operator below, which compares M first and then the compound content.
    Return (Me = tmp)
  End Function

  ''' <inheritdoc cref="ScrambledEquatable(Of IEntity)"/>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    Dim otherMN As MofNCutset

    If other Is Me Then Return True

    otherMN = TryCast(other, MofNCutset)
    If otherMN Is Nothing Then Return False

    'check directly comparing members
    If Me._m <> otherMN._m Then Return False

    ' The base comparison matches terms through idMap, so cutsets whose GUIDs differ can still
    ' compare equal.
    Return MyBase.Equals(other, idMap)
  End Function

  ''' <inheritdoc cref="UniquelyIDedEquatable(Of IUniquelyIdentified)"/>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    Dim otherMN As MofNCutset

    If other Is Me Then Return True

    otherMN = TryCast(other, MofNCutset)
    If otherMN Is Nothing Then Return False

    'check directly comparing members
    If Me._m <> otherMN._m Then Return False

    Return MyBase.NonGUIDEquals(otherMN)
  End Function

  ''' <summary>Check equality.</summary>
  ''' <param name="o1">First object.</param>
  ''' <param name="o2">Second object.</param>
  ''' <returns>True if they are considered equal, false if not.</returns>
  ''' <remarks>This is a handled as a direct check in the derived object given how the comparison will be made in derived members.</remarks>
  Public Overloads Shared Operator =(o1 As MofNCutset, o2 As MofNCutset) As Boolean
    ' Both operands are dereferenced, so neither may be Nothing. The casts select the
    ' CompoundCutset operator and keep this operator from calling itself.
    Return _
      o1._m = o2._m AndAlso
      DirectCast(o1, CompoundCutset) = DirectCast(o2, CompoundCutset)
  End Operator

  ''' <inheritdoc cref="op_Equality(CompoundCutset, CompoundCutset)"/>
  Public Shared Operator <>(o1 As MofNCutset, o2 As MofNCutset) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region


#Region "Serialization"

  ''' <inheritdoc />
  Public Overrides Function Serialize(typeTag As Object, into As Serialization.IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    'store properties
    into.AddInt32("M", Me.M)

    ' M is written before the base content.
    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
  End Function

  ''' <inheritdoc />
  Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    ' Clears existing state first, so nothing from the current object survives into the loaded
    ' one.
    ClearAllData()

    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' _m is set directly, so loading raises no M change events, records no undo, and does not run
    ' TestM on the stored value.
    _m = Serialization.UtilFuncs.ExtractInt32(from, "M", 1, errLog, StringID, "")

    Return errLog
  End Function

#End Region

End Class

''' <summary>Comparer for <see cref="MofNCutset"/> entities.</summary>
Public Class MofNCutsetComparer
  Implements IComparer(Of MofNCutset)
  Implements IEqualityComparer(Of MofNCutset)

  Public Shared ReadOnly INSTANCE As New MofNCutsetComparer()

  Public Function Compare(x As MofNCutset, y As MofNCutset) As Integer Implements IComparer(Of MofNCutset).Compare
    Dim res As Integer

    'compare lowest level members
    res = x.M.CompareTo(y.M)
    ' Cutsets are ordered by M first. For example, M=2 sorts before M=3 regardless of terms. The
    ' helper only breaks ties.
    If res <> 0 Then Return res

    'ok, then compare lower levels
    Return CompoundCutsetComparerHelper.Compare(x, y)
  End Function

  Public Shadows Function Equals(x As MofNCutset, y As MofNCutset) As Boolean Implements IEqualityComparer(Of MofNCutset).Equals
    Return SharedEquals(x, y)
  End Function

  Public Shared Shadows Function SharedEquals(x As MofNCutset, y As MofNCutset) As Boolean
    Return _
      x.M = y.M AndAlso
      CompoundCutsetComparerHelper.Equals(x, y)
  End Function

  Public Overloads Function GetHashCode(obj As MofNCutset) As Integer Implements IEqualityComparer(Of MofNCutset).GetHashCode
    Return SharedGetHashCode(obj)
  End Function

  Public Overloads Shared Function SharedGetHashCode(obj As MofNCutset) As Integer
    ' The hash comes from the cutset's own GetHashCode, not from M and the helper that
    ' SharedEquals uses.
    Return obj.GetHashCode()
  End Function
End Class


''' <summary>A parallel cutset.</summary>
<TypeName("parallel cutset")>
Public Class ParallelCutset
  Inherits CompoundCutset


#Region "Type Name Override"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of ParallelCutset)(Me, "Name")
    End Get
  End Property

#End Region


#Region "Subset and Consumption"

  ''' <inheritdoc cref="Cutset.IsSubsetOf"/>
  Public Overrides Function IsSubsetOf(other As Cutset) As Boolean
    Dim cs As ParallelCutset

    cs = TryCast(other, ParallelCutset)
    If cs Is Nothing Then Return False

    'if other does not have more components than this one, this one cannot be a subset of it
    If cs.TermSet.Count <= Me.Terms.Count Then Return False

    'other must contain all of the components in this one (subset) 
    'this check ensures that this one cannot be a subset of other if this one represents the "empty" cutset (no components)
    If Me.TermSet.Count = 0 Then Return False

    'ensure each component in this one is also in other
    For Each t In Me.Terms
      ' Membership is decided by term GUID, not by comparing term contents.
      If Not other.TermSet.ContainsKey(t.GUID) Then Return False
    Next

    'ok
    Return True
  End Function

#End Region


#Region "Cloning"

#Region "Copy Constructors"

  ''' <summary>Construct a new parallel term.</summary>
  ''' <param name="forFunc">Function to associate as parent.</param>
  Public Sub New(forFunc As [Function])
    Me.New(forFunc, String.Empty)
  End Sub

  ''' <summary>Construct a new parallel term.</summary>
  ''' <param name="forFunc">Function to associate as parent.</param>
  ''' <param name="name">Intitial name.</param>
  Public Sub New(forFunc As [Function], name As String)
    MyBase.New(forFunc, name)
  End Sub

  ''' <summary>Copy constructor.  Performs a deep copy.</summary>
  ''' <param name="copy">Source to copy from.</param>
  ''' <param name="copyUID">True to copy the <paramref name="copy">copy</paramref>'s UID (default - normal deep copy, no UID), False to assign a new UID.</param>
  Public Sub New(copy As ParallelCutset, Optional copyUID As Boolean = False)
    Me.New(copy, copy.[Function], copyUID)
  End Sub

  ''' <summary>Copy constructor.  Performs a deep copy.</summary>
  ''' <param name="forFunc">Function to assign as parent to this new object.</param>
  ''' <param name="copy">Source to copy from.</param>
  ''' <param name="copyUID">True to copy the <paramref name="copy">copy</paramref>'s UID (default - normal deep copy, no UID), False to assign a new UID.</param>
  Public Sub New(copy As ParallelCutset, forFunc As [Function], Optional copyUID As Boolean = False)
    MyBase.New(copy, forFunc, copyUID)
  End Sub

#End Region

  ''' <inheritdoc cref="CompoundCutset.Clone(bool)"/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Entities.IEntity
    Return New ParallelCutset(Me, copyUID)
  End Function

  ''' <inheritdoc cref="Cloneable(Of Cutset)"/>
  Public Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As Cutset
    Return New ParallelCutset(Me, forFunc, copyUID)
  End Function

#End Region


#Region "Equality"

  ''' <inheritdoc cref="Cutset.Equals(Object)"/>
  Public Overrides Function Equals(obj As Object) As Boolean
    Dim tmp As ParallelCutset

    If obj Is Me Then Return True

    tmp = TryCast(obj, ParallelCutset)
    If tmp Is Nothing Then Return False

    ' The cast selects the CompoundCutset operator, because ParallelCutset adds no fields of its
    ' own to compare.
    Return (DirectCast(Me, CompoundCutset) = DirectCast(tmp, CompoundCutset))
  End Function

  ''' <inheritdoc cref="ScrambledEquatable(Of IEntity)"/>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The type check comes before the base comparison, so a parallel cutset never equals an M of N
    ' cutset that has the same terms.
    If TryCast(other, ParallelCutset) Is Nothing Then Return False
    Return MyBase.Equals(other, idMap)
  End Function

  ''' <inheritdoc cref="UniquelyIDedEquatable(Of IUniquelyIdentified)"/>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If TryCast(other, ParallelCutset) Is Nothing Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function

#End Region

End Class

''' <summary>Comparer for <see cref="ParallelCutset"/> entities.</summary>
Public Class ParallelCutsetComparer
  Implements IComparer(Of ParallelCutset)
  Implements IEqualityComparer(Of ParallelCutset)

  Public Shared ReadOnly INSTANCE As New ParallelCutsetComparer()

  Public Shadows Function Compare(x As ParallelCutset, y As ParallelCutset) As Integer Implements IComparer(Of ParallelCutset).Compare
    ' There is no type-specific key, so ordering comes entirely from the helper.
    Return CompoundCutsetComparerHelper.Compare(x, y)
  End Function

  Public Shadows Function Equals(x As ParallelCutset, y As ParallelCutset) As Boolean Implements IEqualityComparer(Of ParallelCutset).Equals
    Return CompoundCutsetComparerHelper.Equals(x, y)
  End Function

  Public Shared Shadows Function SharedEquals(x As ParallelCutset, y As ParallelCutset) As Boolean
    Return CompoundCutsetComparerHelper.Equals(x, y)
  End Function

  Public Overloads Function GetHashCode(obj As ParallelCutset) As Integer Implements IEqualityComparer(Of ParallelCutset).GetHashCode
    Return SharedGetHashCode(obj)
  End Function

  Public Overloads Shared Function SharedGetHashCode(obj As ParallelCutset) As Integer
    Return obj.GetHashCode()
  End Function
End Class
