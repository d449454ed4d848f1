Imports Common
Imports Common.Collections

''' <summary>
''' A function within the MOC.
''' </summary>
<TypeNameAttribute("function")> _
Public MustInherit Class [Function]
    Inherits Entities.Entity
    Implements IEquationTerm

#Region " LOGENTRIES "

    ''' <summary>
    ''' Each member's integer value is the key its prototype is stored under in LOGENTMGR, and the
    ''' bracketed indices in the shared constructor follow this order. Inserting or reordering
    ''' members changes the keys of every later entry.
    ''' </summary>
    Private Enum ERRS
        EMPTY_MOP_UNITS

        BASE_MOP_EQ_0

        EQ_TERM_FR_EQ_0

        EQ_TERM_DT_EQ_0

        DUPLICATE_CUTSETS

        CS_CONSUMES_OTHER

        NO_CUTSETS

        COMPOUND_CONTAINS_SIMPLE
    End Enum

    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType([Function]), False)

    ''' <summary>
    ''' Every prototype is built here, so all eight exist before any instance can log against this
    ''' type.
    ''' </summary>
    Shared Sub New()
        ' [0] EMPTY_MOP_UNITS
        LOGENTMGR.Prototype(ERRS.EMPTY_MOP_UNITS) = MakePrototype(Logging.LogCategories.Error, _
                                                    "The measure of performance (MOP) units for {0} of {1} should not be an empty string.", _
                                        "Providing units for MOP values can help prevent errors in data entry.  Other than that, there is no algorithmic reason that units " & _
                                        "have to be provided.", _
                                                    "The type and name of the function.", "The type and name of the owner of the function.")

        ' [1] BASE_MOP_EQ_0
        LOGENTMGR.Prototype(ERRS.BASE_MOP_EQ_0) = MakePrototype(Logging.LogCategories.WARNING, _
                                                    "{0} of {1} should not have a baseline MOP value of 0.  This will result in an inability to affect this functions performance via MOP multipliers.", _
                                        "The way that technology upgrades may effect the MOP value of a function is by multipliers.  So for example, " & _
                                        "a change of some technology may double the MOP value of some function by applying a multiplier of 2.0.  If " & _
                                        "the baseline MOP value for the function is 0, then it will be impossible to change in this manner.  If that " & _
                                        "is desired, then you can safely ignore this message.", _
                                                    "The type and name of the function.", "The type and name of the owner of the function.")

        ' [2] EQ_TERM_FR_EQ_0
        LOGENTMGR.Prototype(ERRS.EQ_TERM_FR_EQ_0) = MakePrototype(Logging.LogCategories.ERROR, _
                                                    "{0} contains equation term ""{1}"" which has a failure rate of 0.  This will cause numerical errors when computing reliability measure " & _
                                                    "and contribution values.", _
                                        "The algorithm used internally is unable to deal with failure rate values equal to 0.", _
                                                    "The type and name of the cutset.", "The name of the equation term with the 0 failure rate.")

        ' [3] EQ_TERM_DT_EQ_0
        LOGENTMGR.Prototype(ERRS.EQ_TERM_DT_EQ_0) = MakePrototype(Logging.LogCategories.ERROR, _
                                                    "{0} contains equation term ""{1}"" which has a downtime of 0.  This will cause numerical errors when computing reliability measure " & _
                                                    "and contribution values.", _
                                        "The algorithm used internally is unable to deal with downtime values equal to 0.", _
                                                    "The type and name of the cutset.", "The name of the equation term with the 0 downtime.")

        ' [4] DUPLICATE_CUTSETS
        LOGENTMGR.Prototype(ERRS.DUPLICATE_CUTSETS) = MakePrototype(Logging.LogCategories.ERROR, _
                                                    "{0} duplicates {1}{2}.", _
                                        "Two cutsets in an equation are identical.  Since cutsets are joined together conjunctively in a failure equation, only one needs " & _
                                        "to be unsatisfied for the equation to fail.  Therefore, having duplicates only serves to increase the amount of work needed to evaluate the equation and " & _
                                        "does not contribute to the results.", _
                                                    "The type and name of the cutset.", "The word ""potential"" if {0} duplicates a potential cutset or nothing if it duplicates a current cutset.", _
                                                        "The type and name of the duplicate cutset.")

        ' [5] CS_CONSUMES_OTHER
        LOGENTMGR.Prototype(ERRS.CS_CONSUMES_OTHER) = MakePrototype(Logging.LogCategories.ERROR, _
                                                        "{0} is consumed by {1}{2}.", _
                                                        "A cutset in an equation consumes another.  In this context, to consume is to render useless.  " & _
                                                        "For example, for a parallel cutset to consume another, the other must contain all the terms in it and more.  " & _
                                                        "If that is the case, then it cannot fail without the other also failing.  Consider the following parallel cutset " & _
                                                        "example:" & _
                                                        Environment.NewLine & _
                                                        Environment.NewLine & _
                                                        vbTab & "A := T1 T2 T3" & _
                                                        Environment.NewLine & _
                                                        vbTab & "B := T1 T2 T3 T4" & _
                                                        Environment.NewLine & _
                                                        Environment.NewLine & _
                                                        "In order for B to be False, all T's must be false.  If that is the case, then A is also false.  " & _
                                                        "Stated another way, it is impossible for B to be false without A being False too but the opposite is not true.  A can be False " & _
                                                        "with B True (T1-T3 False and T4 True).  For the purposes of these functions, only the more restrictive one (A) is of interest " & _
                                                        "because only 1 term must be false for the entire equation to be false." & _
                                                        Environment.NewLine & _
                                                        Environment.NewLine & _
                                                        "The logic for M of N terms is a bit more complicated but is conceptually the same.  If one renders the other useless, " & _
                                                        "the useless one must be deleted.", _
                                                        "The type and name of the consumed cutset.", _
                                                        "The word ""potential"" if {0} duplicates a potential cutset or nothing if it consumes a current cutset.", _
                                                        "The type and name of the cutset that consumes the other.")

        ' [6] NO_CUTSETS
        LOGENTMGR.Prototype(ERRS.NO_CUTSETS) = MakePrototype(Logging.LogCategories.ERROR, _
                                                "{0} of {1} has no cutsets of any type defined.", _
                                    "A function exists for which there is effectively no equation. To fix this error, create cutsets for the function.  " & _
                                    "Subclasses may not issue this error under certain circumstances.  For example, if reliability is not being used in which case the function exists solely for the " & _
                                    "purpose of performance.", _
                                                "The type and name of the function.", "The type and name of the owner of the function.")

        ' [7] COMPOUND_CONTAINS_SIMPLE
        LOGENTMGR.Prototype(ERRS.COMPOUND_CONTAINS_SIMPLE) = MakePrototype(Logging.LogCategories.ERROR, _
                                                    "{0} contains a reference to equation term ""{1}"" also contained by {2}{3}.", _
                                        "A compound cutset (parallel or M of N) contains a reference to the same equation term as an existing simple cutset.  " & _
                                        "If that term fails, then the equation is failed via the simple term.  As such, it cannot contribute via the compound cutset and is useless there. " & _
                                        "This does not mean that the compound term will not make sense without the reference to that term and thus this is not consumption.  Remove " & _
                                        "the term from the compound cutset to eliminate this error.", _
                                                    "The type and name of the compound cutset.", _
                                                    "The name of the offending equation term.", _
                                                    "The word ""potential"" if the simple cutset is a potential cutset or nothing if it is a current cutset.", "The type and name of the simple cutset.")

        LOGENTMGR.AssertEntityType(GetType([Function]))

    End Sub

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        ' Base-class prototypes are listed before this type's own.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As Logging.LogEntryRegistry(Of Integer, String))
        ' Shared methods are not inherited polymorphically, so Entity's entries are registered
        ' explicitly before this type's.
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region ' LOGENTRIES

#Region " TYPE "

    Public MustOverride ReadOnly Property TimeframeProvider() As ITimeframeProvider

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#End Region ' TYPE

#Region " CHECKING "

    Public Overridable Function CheckFunctionNotesForToDos(ByVal Optional toDoLog As Log = Nothing, _
                                                           ByVal Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Scans the "To Do" elements of this function's notes and returns them in 
    ''' the given log.
    ''' </summary>
    ''' <returns>The given log or a new log if one was not provided.</returns>
    Public Overrides Function CheckNotesForToDos(ByVal Optional toDoLog As Log = Nothing, _
                                                 ByVal Optional ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Return toDoLog
    End Function

    ''' <summary>
    ''' Inspects this function to see if it is in a usable state; sees if there are problems with it or
    ''' any children it might have that requires attention.  This function does not check notes for To Dos.
    ''' </summary>
    ''' <param name="errLog">The log of errors to add to.</param>
    ''' <returns>The given log or a new log if one was not provided.</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        Return errLog
    End Function

#End Region ' CHECKING

#Region " DATA MANAGEMENT "

    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()
    End Sub

#End Region ' DATA MANAGEMENT

#Region " OWNERSHIP "

    ''' <summary>
    ''' Declared WithEvents, so Handles clauses on the owner's events stay bound to whatever is
    ''' assigned here. Setting it to Nothing unhooks them.
    ''' </summary>
    Protected WithEvents myOwner As Common.Entities.IEntity

    ''' <summary>
    ''' Indicates the entity that is this function's owner.
    ''' </summary>
    Public ReadOnly Property Owner() As Common.Entities.IEntity
        Get
            Return myOwner
        End Get
    End Property

    Public Overrides Sub Detach()
        ' The owner link is cleared before the base class detaches.
        myOwner = Nothing
        MyBase.Detach()
    End Sub


#End Region ' OWNERSHIP

#Region " MEASURE OF PERFORMANCE "

    Private _baselineMOP As Double
    Private _mopUnits As String = ""

    ''' <summary>The baseline measure of performance (MOP) value that MOP multipliers scale.</summary>
    Public Property BaselineMOP As Double
        Get
            Return _baselineMOP
        End Get
        Set(ByVal value As Double)
            _baselineMOP = value
            RaisePropertyChanged(NameOf(BaselineMOP))
        End Set
    End Property

    ''' <summary>The units of the measure of performance (MOP) values.</summary>
    Public Property MOPUnits As String
        Get
            Return _mopUnits
        End Get
        Set(ByVal value As String)
            _mopUnits = value
            RaisePropertyChanged(NameOf(MOPUnits))
        End Set
    End Property

#End Region ' MEASURE OF PERFORMANCE

#Region " CONSTRUCTION "

    Protected Sub New(ByVal forOwner As Common.Entities.IEntity)
        ' Starts with an empty name, a baseline of 0 and empty units.
        Me.New(forOwner, String.Empty, 0, "")
    End Sub

    Protected Sub New(ByVal forOwner As Common.Entities.IEntity, ByVal name As String, _
                      Optional ByVal baseline As Double = 0.0, _
                      Optional ByVal mopUnits As String = "")
        MyBase.New(name, True, True)

        Me.myOwner = forOwner
        _baselineMOP = baseline
        _mopUnits = mopUnits
    End Sub

    Protected Sub New(ByVal copy As [Function], ByVal forOwner As Common.Entities.IEntity, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, copyUID)
        _baselineMOP = copy.BaselineMOP
        _mopUnits = copy.MOPUnits

        ' The owner comes from the argument rather than from the copy, so a copy can be attached
        ' to a different owner.
        Me.myOwner = forOwner
    End Sub

    Protected Sub New(ByVal copy As [Function], Optional ByVal copyUID As Boolean = True)
        ' Keeps the source function's owner.
        MyClass.New(copy, copy.Owner, copyUID)
    End Sub

    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()
    End Sub


#End Region ' CONSTRUCTION

#Region " EQUALITY "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' The reference check avoids the full comparison when an object is compared with itself.
        If obj Is Me Then Return True

        Dim other As [Function] = TryCast(obj, [Function])
        ' Anything that is not a Function, including Nothing, is unequal. Otherwise the overloaded
        ' = operator below decides.
        Return ((Not other Is Nothing) AndAlso Me = other)
    End Function

    Public Overloads Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' The base comparison runs first; the type check only narrows that result to Functions.
        If Not MyBase.Equals(other, idMap) Then Return False

        Dim func As [Function] = TryCast(other, [Function])
        If func Is Nothing Then Return False

        Return True
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim func As [Function] = TryCast(other, [Function])
        If func Is Nothing Then Return False

        Return True
    End Function

    Overloads Public Shared Operator =(ByVal o1 As [Function], ByVal o2 As [Function]) As Boolean
        ' This also makes two Nothing values equal.
        If o1 Is o2 Then Return True
        ' The casts select Entity's = operator. Comparing as Function here would call this
        ' operator again without end.
        If Not (CType(o1, Entities.Entity) = CType(o2, Entities.Entity)) Then Return False

        Return True
    End Operator

    Overloads Public Shared Operator <>(ByVal o1 As [Function], ByVal o2 As [Function]) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region ' EQUALITY

#Region " SERIALIZATION "

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        ' Existing data is cleared first, so the loaded state does not merge with values already
        ' held.
        ClearAllData()
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Return errLog
    End Function

#End Region ' SERIALIZATION

#Region " COLLECTING "

    ''' <summary>
    ''' Verifies that the operation of changing the name of ''who'' in ''inCol'' can succeed and if not, 
    ''' specifies why in the given event arguments.
    ''' </summary>
    ''' <typeparam name="KeyT">The String.</typeparam>
    ''' <typeparam name="T">The stringed-ID Entity.</typeparam>
    ''' <param name="who">The guy whose name is being changed.</param>
    ''' <param name="inCol">The list in which the guy lives.</param>
    ''' <param name="tag">The string to tag the context and be pre-appended to the error message.</param>
    ''' <param name="args">The event regarding the change being made.</param>
    Protected Sub VerifyChangingStringID(Of KeyT, T As {Class, Identified.IStringIdentified})(ByVal who As T, _
                                                                                    ByVal inCol As IReadOnlyKeyedCollection(Of KeyT, T), _
                                                                                    ByVal tag As String, _
                                                                                    ByVal args As ModifyingValueEventArgs(Of String))
        ' The context is set before the check so a cancellation reason is reported with it.
        args.Context = tag & " name change"
        If Not Identified.UtilFuncs.CheckIDUniqueness(args.NewValue, who, inCol) Then _
            args.CancelWithReason(tag & " names must be unique and one with the name """ & args.NewValue & """ already exists in " & GetTypeAndIDString() & ".", Logging.LogCategories.ERROR)
    End Sub

    Protected Sub DuplicateAll(Of CutsetT As Cutset)(ByVal from As IReadOnlyCollection(Of CutsetT), _
                                                            ByVal into As IKeyedCollection(Of Guid, CutsetT), _
                                                            ByVal copyUID As Boolean)
        For Each csFrom In from
            ' Each clone is created with this function as its owner.
            Dim csInto As CutsetT = csFrom.Clone(Me, copyUID)
            into.Add(csInto)
            ' When new UIDs are given, the clone's ID map is absorbed and the source cutset is
            ' mapped to the clone's new GUID. This lets later references to the source be
            ' redirected to the copy.
            If Not copyUID Then
                IDMapManager.AbsorbFrom(csInto)
                IDMapManager(csFrom) = csInto.GUID
            End If
        Next
    End Sub

#End Region ' COLLECTING

#Region "HELPERS"

    ''' <summary>
    ''' Creates or updates the given dictionary mapping the GUID of a cutset (parameter 
    ''' ''key'') to the @EquationModification (parameter ''eqMod'').
    ''' </summary>
    ''' <param name="key">The primary key to add information to or create an entry for.</param>
    ''' <param name="eqMod">The information to bind to the given primary key ''key''.</param>
    ''' <param name="into">The dictionary to check or create and add the information to.</param>
    Private Shared Sub LoadDictionaryItem(ByVal key As Guid, _
                                    ByVal eqMod As EquationModification, _
                                    ByRef into As Dictionary(Of Guid, LinkedList(Of EquationModification)))
        ' Create the dictionary if necessary.
        If into Is Nothing Then
            ' into is ByRef, so a dictionary created here reaches the caller.
            into = New Dictionary(Of Guid, LinkedList(Of EquationModification))
        End If

        ' Create the linked list if necessary.
        Dim eqModList As LinkedList(Of EquationModification) = Nothing
        ' There is one list per cutset GUID, and modifications are appended in call order.
        If Not into.TryGetValue(key, eqModList) Then
            eqModList = New LinkedList(Of EquationModification)
            into(key) = eqModList
        End If

        ' Add the eq mod to the given list.
        eqModList.AddLast(eqMod)
    End Sub

    ''' <summary>
    ''' Tests to see if the given cutset ''sc'' duplicates any other cutset in the given 
    ''' set of cutsets, ''against''.  If so, it records an error in the given log, ''errLog''.
    ''' </summary>
    ''' <param name="sc">The cutset to test.</param>
    ''' <param name="against">The cutsets to test against.</param>
    ''' <param name="errLog">The log to record the errors in.</param>
    ''' <returns>The given log.</returns>
    Private Function TestSimpleCutsetForDuplicates(ByVal sc As SimpleCutset, _
                                                   ByVal against As IEnumerable(Of SimpleCutset), _
                                                   Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' The cutset is skipped by reference, so an identical but separate cutset in the same set
        ' is still reported.
        For Each sc2 In against
            If sc2 Is sc Then Continue For

            ' Is sc a subset of sc2?
            If sc.IsSubsetOf(sc2) Then
                ' sc's string opens the message, hence the capital first letter. The empty second
                ' argument marks sc2 as a current cutset rather than a potential one.
                LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_CUTSETS, errLog, Me, _
                                        TMODriver.LogEntryRegistry, _
                                        FirstCharUpper(sc.GetTypeAndIDString), _
                                        String.Empty, sc2.GetTypeAndIDString)
            End If
        Next

        Return errLog
    End Function


    ''' <summary>Has as its input meta descriptions of the operation (add, remove) of equation terms
    ''' against a cutset of the form embodied by ''onto''.  This ensures that the 
    ''' equation modification makes sense.  That is, a term count never drops below zero.</summary>
    ''' <param name="eqMod">The equation modification information.</param>
    ''' <param name="onto">The cutset being modified; the memento.</param>
    Private Shared Sub EffectModification(ByVal eqMod As EquationModification, ByVal onto As Cutset)
        ' The quantity is scaled by the operation's numeric value, and the result is clamped at 0.
        ' Example: taking 3 from a count of 2 gives 0, not -1.
        Dim inc As Integer = eqMod.Operation * eqMod.Quantity
        Dim newValue As Integer = Math.Max(0, onto(eqMod.EquationTerm) + inc)
        onto(eqMod.EquationTerm) = newValue
    End Sub

    ''' <summary>Indicates whether the given modification is one that represents the removal of a
    ''' cutset (no equation term is specified).</summary>
    ''' <param name="eqMod">The cutset modification being queried.</param>
    Private Shared Function IsCompleteRemoveOp(ByVal eqMod As EquationModification) As Boolean
        ' A remove with no equation term removes the whole cutset rather than a term.
        Return eqMod.Operation = EquationModification.OperationType.Remove AndAlso eqMod.EquationTerm Is Nothing
    End Function

    ''' <summary>Indicates whether the given modification is one that represents the addition of a
    ''' cutset (no equation term is specified).</summary>
    ''' <param name="eqMod">The cutset modification being queried.</param>
    Private Shared Function IsCompleteAddOp(ByVal eqMod As EquationModification) As Boolean
        ' An add with no equation term adds a whole cutset rather than a term.
        Return eqMod.Operation = EquationModification.OperationType.Add AndAlso eqMod.EquationTerm Is Nothing
    End Function

    ''' <summary>
    ''' This one empty list is shared by every instance, so anything added to it would be seen by
    ''' all users.
    ''' </summary>
    Private Shared ReadOnly EMPTY_EQMOD_LIST As New LinkedList(Of EquationModification)

#End Region ' Helpers

End Class
