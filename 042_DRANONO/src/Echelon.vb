Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Util
Imports Common.Serialization

''' <remarks>
''' When adding a new prototype, you will need to 
''' update the initializer and
''' </remarks>
<TypeName("echelon")>
Public Class Echelon
    Inherits StructureNode

#Region "Constraint Prototypes"

    ''' <summary>
    ''' Type for prototypes of echelon (or echelon-related?) constraints.
    ''' </summary>
    Public Class ConstraintPrototype
        Inherits DRANONO.ConstraintPrototype(Of EchelonConstraint, Echelon)

        ''' <param name="implType">The concrete Type of the constraint.</param>
        ''' <param name="implName">The name of the constraint.</param>
        ''' <param name="units">The units in which the response of the new constraint is expressed.</param>
        ''' <param name="impType">The <see cref="TMO.ImprovementType"/> of the constraint's response.</param>
        ''' <param name="evalMode">The <see cref="TMO.ResponseFunction.EvaluationModeEnum"/> of the constraint.
        ''' </param>
        Public Sub New(ByVal implType As System.Type,
                       ByVal implName As String,
                       Optional ByVal units As String = "",
                       Optional ByVal impType As DRANONO.ImprovementType = DRANONO.ImprovementType.MAXIMIZE,
                       Optional ByVal evalMode As DRANONO.ResponseFunction.EvaluationModeEnum = DRANONO.ResponseFunction.EvaluationModeEnum.Internal)
            MyBase.New(implType, implName, units, impType, evalMode)
        End Sub

    End Class 'class ConstraintPrototype

    ''' <summary>
    ''' Defines the prototype constraint for the echelon cost constraint.
    ''' </summary>
    Public Shared ReadOnly Property CostConstraintPrototype() As ConstraintPrototype
        Get
            Return COST_CON_PROTO
        End Get
    End Property
    ''' <summary>
    ''' In VB, shared field initializers run before Shared Sub New, so both prototypes and
    ''' CON_PROTOS already exist when the constructor registers them.
    ''' </summary>
    Private Shared ReadOnly COST_CON_PROTO As ConstraintPrototype =
        New ConstraintPrototype(GetType(EchelonCostConstraint), "Cost", "", ImprovementType.MINIMIZE,
                                ResponseFunction.EvaluationModeEnum.Internal)

    ''' <summary>
    ''' Defines the prototype constraint for the echelon probability constraint.
    ''' </summary>
    Public Shared ReadOnly Property ProbabilityConstraintPrototype() As ConstraintPrototype
        Get
            Return PROB_CON_PROTO
        End Get
    End Property
    Private Shared ReadOnly PROB_CON_PROTO As ConstraintPrototype =
        New ConstraintPrototype(GetType(EchelonProbabilityConstraint), "Total Probability", "% (Fraction)",
                                ImprovementType.MAXIMIZE, ResponseFunction.EvaluationModeEnum.Internal)

    ''' <summary>
    ''' Holds the single referenced instance of the prototype used to create pre-defined
    ''' constraint instances in the echelon.  Do not modify this prototype on the fly,
    ''' otherwise you will invalidate the is-prototypical-of relationship which will 
    ''' throw errors such as when matching derivative pre-defined constraints to this
    ''' list.
    ''' </summary>
    Public Shared ReadOnly Property ConstraintPrototypes() As IReadOnlyKeyedCollection(Of String, ConstraintPrototype)
        Get
            Return CON_PROTOS
        End Get
    End Property
    ''' <summary>
    ''' The list is keyed and compared by StringID, which is why prototype names are kept from
    ''' changing.
    ''' </summary>
    Private Shared ReadOnly CON_PROTOS As StringIDObservableKeyedBindingList(Of ConstraintPrototype) =
        New StringIDObservableKeyedBindingList(Of ConstraintPrototype)(
            StringIdentifiedComparer(Of ConstraintPrototype).INSTANCE,
            0,
            Common.Collections.SortType.Default)

    ''' <summary>
    ''' Returns the directory of log entry prototype identified by the specific
    ''' constant, int-based keys.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As _
        LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Echelon), False)

    ''' <inheritdoc/>
    Private Enum ERRS
        NO_COST_CONSTRAINT
    End Enum

    ''' <summary>
    ''' Registers the prototypes and the log entries of this class.
    ''' </summary>
    Shared Sub New()
        CON_PROTOS.Add(COST_CON_PROTO)
        CON_PROTOS.Add(PROB_CON_PROTO)
        ' Every prototype rename is cancelled. The keyed list is indexed by StringID, and derived
        ' pre-defined constraints are matched against these prototypes.
        AddHandler COST_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID
        AddHandler PROB_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID

        ' The prototype takes one format argument, the type and name of the echelon, as listed in
        ' the last parameter.
        LOGENTMGR.Prototype(ERRS.NO_COST_CONSTRAINT) =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} does not have a cost constraint or it is not selected.  This will result in a total disregard for echelon level cost in an optimization.",
                "The echelon is not using the pre-defined cost constraint.  This is not required but is recommended since cost is so ubiquitous as an objective in the optimization problems solved by TMO.",
                New String() {"The type and name of the echelon."})

        ' This runs after every prototype has been registered, and checks the manager against the
        ' Echelon type.
        LOGENTMGR.AssertEntityType(GetType(Echelon))
    End Sub

#End Region 'Constraint Prototypes

#Region "Events"

#Region "Constraint List"

    ''' <summary>
    ''' Event raised before a constraint is going to be added the list of constraints
    ''' </summary>
    Public Shadows Event AddingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyingListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AfterAddingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyingListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AddedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListWithUndoEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AddConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyListCanceledEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event RemovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyingListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AfterRemovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyingListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event RemovedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListWithUndoEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event RemoveConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifyListCanceledEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AfterMovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovedListItemWithUndoEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MoveConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Echelon, MoveListItemCanceledEventArgs(Of EchelonConstraint))

#End Region 'Constraint List

#Region "Pre-Defined Constraint List"

    ''' <inheritdoc/>
    Public Shadows Event AddedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event RemovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AfterMovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovedListItemWithUndoEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovePreDefinedConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Echelon, MoveListItemCanceledEventArgs(Of EchelonConstraint))

#End Region 'Pre-Defined Constraint List

#Region "User-Defined Constraint List"

    ''' <inheritdoc/>
    Public Shadows Event AddedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event RemovedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, ModifiedListEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovingUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event AfterMovingUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovingListItemEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MovedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Echelon, MovedListItemWithUndoEventArgs(Of EchelonConstraint))

    ''' <inheritdoc/>
    Public Shadows Event MoveUserDefinedConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Echelon, MoveListItemCanceledEventArgs(Of EchelonConstraint))

#End Region 'User-Defined Constraint List

#End Region 'Events

#Region "Fields"

    ''' <summary>
    ''' Holds a local reference to all constraints of this échelon, both pre-defined
    ''' and user-defined, so that masked operations can preserve the hierarchical view
    ''' while acting on this single list member.
    ''' </summary>
    Private WithEvents myCons As UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)

    ''' <summary>
    ''' Holds a local list of user-defined constraints that is a parent of the 
    ''' <see cref="myCons">full list of constraints</see>.
    ''' </summary>
    ''' <remarks>
    ''' All user-defined constraints are cost factors in the model, not of utility, of 
    ''' the echelon they are a member of.
    ''' </remarks>
    Private WithEvents myUserDefCons As UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)

    ''' <summary>
    ''' Holds a local list of pre-defined constraints that is a parent of the 
    ''' <see cref="myCons">full list of constraints</see>.
    ''' </summary>
    ''' <remarks>
    ''' Each pre-defined constraint is derived from a prototypical constraint
    ''' (e.g., <see cref="EchelonCostConstraint"/>) meaning it is recognized by the
    ''' code and is processed according to a specific logic (as a cost constraint,
    ''' it would be treated as a cost for the échelon in the larger model framework).
    ''' Only one constraint can exist for each prototype within an échelon <i>e</i>.
    ''' Whether the constraints come from a prototype is defined in the constraint
    ''' implementation class's type, so it is checked on instance creation and not
    ''' alterable thereafter.
    ''' </remarks>
    Private WithEvents myPreDefCons As UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)

    ''' <summary>
    ''' Holds the "primary key" value of the <see cref="Constraints"/> STR-pre-defined constraint that
    ''' represents the cost assessed to this echelon in a TMO optimization model problem
    ''' </summary>
    ''' <remarks>
    ''' This value is serialized so that code and GUI users can easily access this
    ''' constraint.
    ''' </remarks>
    Private _costConID As Guid

    ''' <summary>
    ''' Holds the "primary key" value of the <see cref="Constraints"/> STR-pre-defined constraint that
    ''' represents the probability of hitting this echelon in a TMO optimization model
    ''' problem
    ''' </summary>
    ''' <remarks>
    ''' This value is serialized so that code and GUI users can easily access this
    ''' constraint.
    ''' </remarks>
    Private _probConID As Guid

#End Region 'Fields

#Region "Properties"

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#Region "Log Entry Properties"

    ''' <inheritdoc/>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base class prototypes are listed ahead of this class's own.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <inheritdoc/>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        StructureNode.RegisterAllLogEntries(reg)
        ' Base class entries are registered before this class's own entries.
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'Log Entry Properties

#Region "Child Collection Properties"

    ''' <summary>
    ''' Returns true if there is one constraint that is a hard limit (i.e., the 
    ''' response of that constraint is limited to within the threshold of acceptability)
    ''' </summary>
    Public Overridable ReadOnly Property [HasHardLimits]() As Boolean
        Get
            ' All constraints are scanned, pre-defined and user-defined alike, stopping at the
            ' first with a hard limit.
            For Each con As EchelonConstraint In myCons
                If con.HasAnyHardLimits Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns true if there is at least one response (constraint or utility)
    ''' </summary>
    Public Overridable ReadOnly Property [HasResponses]() As Boolean
        Get
            ' The pre-defined constraints count too, so this is True whenever the cost or
            ' probability constraint is still present.
            If myCons.Count > 0 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this echelon (or optionally one of its subechelons) has an
    ''' indirectly evaluated response.
    ''' </summary>
    Public Overridable ReadOnly Property HasIndirectResponses(Optional ByVal checkSubechelons As Boolean = True) As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Indirect, checkSubechelons)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this echelon (or optionally one of its subechelons) has a
    ''' directly evaluated response.
    ''' </summary>
    Public Overridable ReadOnly Property HasDirectResponses(Optional ByVal checkSubechelons As Boolean = True) As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Direct, checkSubechelons)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this echelon (or optionally one of its subechelons) has an
    ''' internally evaluated response.
    ''' </summary>
    Public Overridable ReadOnly Property HasInternalResponses(Optional ByVal checkSubechelons As Boolean = True) As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Internal, checkSubechelons)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this echelon (or optionally one of its subechelons) has a
    ''' response of the given evaluation mode.
    ''' </summary>
    Public Overridable ReadOnly Property HasResponsesOfType(ByVal rType As ResponseFunction.EvaluationModeEnum,
                                                          Optional ByVal checkSubechelons As Boolean = True) As Boolean
        Get
            ' A match anywhere in this echelon's own constraints returns before any subechelon is
            ' visited.
            For Each con As EchelonConstraint In Constraints
                If con.EvaluationMode = rType Then Return True
            Next
            If checkSubechelons Then
                For Each subEch As Echelon In Subechelons
                    ' True is passed down, so the whole subtree is searched once the caller asks
                    ' for subechelons.
                    If subEch.HasResponsesOfType(rType, True) Then Return True
                Next
            End If
            Return False
        End Get
    End Property

#End Region 'Child Collection Properties

#Region "Member Properties"

    ''' <inheritdoc/>
    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()
        ' The ID maps are cleared for every constraint through myCons, which covers both
        ' sub-lists.
        ClearAllIDMaps(myCons)
    End Sub

    ''' <inheritdoc/>
    Public Overridable Function CheckEchelonNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                          Optional ByVal ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <inheritdoc/>
    Public Overridable Function CheckConstraintNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                          Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myCons, toDoLog, ignoreCase)
    End Function

    ''' <inheritdoc/>
    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                 Optional ByVal ignoreCase As Boolean = True) As Log
        ' The log returned by the base call is reused, so constraint to-dos are added to the same
        ' log even if the caller passed none.
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        CheckConstraintNotesForToDos(toDoLog, ignoreCase)
        Return toDoLog
    End Function

#Region "Constraints"

    ''' <summary>
    ''' Returns a reference to the list of ALL the constraints of this echelon.
    ''' </summary>
    ''' <remarks>
    ''' Any member can be modified in the list.  Any object other than 
    ''' <see cref="EchelonConstraint"/> will result in an error.  Likewise, values set
    ''' for GUIDs that are not suitable for an <see cref="EchelonConstraint"/> will
    ''' result in an error.  Structure of the list will be enforced (i.e., prototypical
    ''' cost and proability constraints must be first, in that order, and they cannot
    ''' be removed.
    ''' </remarks>
    Public ReadOnly Property [Constraints]() As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint)
        Get
            Return myCons
        End Get
    End Property

    ''' <summary>
    ''' Returns the list of the pre-defined constraints of this échelon.
    ''' </summary>
    Public ReadOnly Property [PreDefinedConstraints]() As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint)
        Get
            Return myPreDefCons
        End Get
    End Property

    ''' <summary>
    ''' Returns the user defined constraints of this échelon
    ''' </summary>
    ''' <remarks>
    ''' These are all cost constraints for the echelon, not utility constraints.
    ''' </remarks>
    Public ReadOnly Property [UserDefinedConstraints]() As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint)
        Get
            Return myUserDefCons
        End Get
    End Property

    ''' <summary>
    ''' Checks the validity of the data in all constraints of this echelon
    ''' </summary>
    Public Overridable Function CheckConstraints(
                                Optional ByVal errLog As Log = Nothing) _
                            As Log
        ' The log from CheckHasConstraints is used, so VerifyEntities always has a log to write
        ' to.
        errLog = Me.CheckHasConstraints(errLog)

        VerifyEntities(myCons, errLog, Nothing)

        Return errLog
    End Function

    ''' <summary>
    ''' Checks the validity of the data in all constraints of this échelon
    ''' </summary>
    Public Overridable Function CheckHasConstraints(
                                Optional ByVal errLog As Log = Nothing) _
                            As Log

        'ensure the error Log is ready to recieve messages
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Ensures the Constraint list has the requisite prototypical cost constraint in it
    ''' </summary>
    Public Overridable Function CheckHasCostConstraint(
                                                Optional ByVal errLog As Log = Nothing) _
                                            As Log
        'ensure the error Log is ready to recieve messages
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' OrElse stops before IsSelected is read when there is no cost constraint. A missing
        ' constraint and an unselected one both give the same warning.
        If Me.CostConstraint Is Nothing OrElse Not CostConstraint.IsSelected Then
            ' The single format argument fills {0} of the prototype message with the echelon's
            ' type and ID, first letter upper-cased.
            LOGENTMGR.AddEntryIf(ERRS.NO_COST_CONSTRAINT, errLog, Me, TMODriver.LogEntryRegistry,
                                 Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Ensures the Constraint list has the requisite prototypical probability constraint in it
    ''' </summary>
    Public Overridable Function CheckHasProbabilityConstraint(
                                                Optional ByVal errLog As Log = Nothing) _
                                            As Log
        'ensure the error Log is ready to recieve messages
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog
    End Function

#End Region

#Region "User Defined Constraints"

    ''' <summary>
    ''' Checks the validity of the data in the User Defined Constraints list of this echelon
    ''' </summary>
    Public Overridable Function CheckUserDefinedConstraints(
                                           Optional ByVal errLog As Log = Nothing) _
                                       As Log

        Return VerifyEntities(myUserDefCons, errLog, Nothing)

    End Function

#End Region

#Region "Pre Defined Constraints"

    ''' <summary>
    ''' Checks the validity of the data in the Pre-Defined Constraint list of this echelon
    ''' </summary>
    Public Overridable Function CheckPreDefinedConstraints(
                                           Optional ByVal errLog As Log = Nothing) _
                                       As Log

        Return VerifyEntities(myPreDefCons, errLog, Nothing)

    End Function

#End Region

#Region "Cost and Probability Constraints"

    ''' <summary>
    ''' Return's this echelon's cost constraint if it exists.  Null otherwise.
    ''' </summary>
    Public ReadOnly Property [CostConstraint]() As EchelonCostConstraint
        Get
            Dim con As EchelonConstraint = Nothing
            myCons.TryGetItem(_costConID, con)
            ' CType of Nothing gives Nothing, so a key that has been cleared or is not found
            ' returns Nothing rather than throwing.
            Return CType(con, EchelonCostConstraint)
        End Get
    End Property
    ''' <summary>
    ''' Return's this echelon's probability constraint if it exists.  Null otherwise.
    ''' </summary>
    Public ReadOnly Property [ProbabilityConstraint]() As EchelonProbabilityConstraint
        Get
            Dim con As EchelonConstraint = Nothing
            myCons.TryGetItem(_probConID, con)
            ' As with CostConstraint, a cleared or unknown key returns Nothing.
            Return CType(con, EchelonProbabilityConstraint)
        End Get
    End Property

#End Region

#End Region 'Member Properties

#End Region 'Properties

#Region "Construction and Cloning"

    ''' <summary>
    ''' Initializing constructor.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems)
        'this constructor is used for the top-level echelon (the SOS), and must 
        'provide the special value for the name that is used for it.
        Me.New(sos, String.Empty)
    End Sub

    ''' <summary>
    ''' Initializing constructor.
    ''' </summary>
    ''' <remarks>
    ''' For sub-echelons contained within a parent echelon <i>p</i> specified by 
    ''' <paramref name="forParent"/>, the 
    ''' <see cref="IStringIdentified.StringID"/> of the new echelon must be unique
    ''' among the all the subechelons of its parent.
    ''' </remarks>
    Public Sub New(ByVal forParent As StructureNode, ByVal name As String)
        MyBase.New(forParent, name)

        'Constraints
        myCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        myUserDefCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        myPreDefCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        ' The collections must be tied before the two pre-defined constraints are added below.
        ' Otherwise the adds would not raise AddedConstraint and the sub-lists would stay empty.
        TieAllCollections()

        'now add the two pre-definied constraints
        Dim costCon As New EchelonCostConstraint(Me)
        _costConID = costCon.GUID
        Me.myCons.Add(costCon)

        Dim probCon As New EchelonProbabilityConstraint(Me)
        _probConID = probCon.GUID
        Me.myCons.Add(probCon)

    End Sub

    ''' <summary>
    ''' Copy constructor with parent specification.
    ''' </summary>
    Public Sub New(ByVal copy As Echelon, ByVal forParent As StructureNode, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forParent, copyUID)

        'createy empty, yet fully-hooked-up collections
        myCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        myUserDefCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        myPreDefCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint) _
                       (8, Common.Collections.SortType.Default)
        TieAllCollections()

        'echelon list needs its own method to duplicate all  
        'remove adding listener so easier setup for constraints 
        RemoveHandler AddingConstraint, AddressOf me_AddingConstraint
        ' Each clone added to myCons is sorted into the pre-defined or user-defined list by
        ' me_AddedConstraint, in myCons order. MatchOrder below then restores each sub-list's own
        ' order from the copy.
        DuplicateAll(Of EchelonConstraint)(copy.myCons, Me.myCons, copyUID)
        'add back in
        AddHandler AddingConstraint, AddressOf me_AddingConstraint

        'Tie up the user defined and global constaints
        '   Determine equality comparer type
        Dim comparer As IEqualityComparer(Of EchelonConstraint) =
            Common.Util.UtilFuncs.IIf(Of IEqualityComparer(Of EchelonConstraint))(copyUID,
                UniquelyIdentifiedComparer(Of EchelonConstraint).INSTANCE,
                StringIdentifiedComparer(Of EchelonConstraint).INSTANCE)
        ' Passing the RemovingItem handler lets MatchOrder detach it while it reorders. If it
        ' stayed attached, any removal MatchOrder makes would be turned into a removal from myCons
        ' and delete the constraint.
        MatchOrder(copy.myUserDefCons, Me.myUserDefCons, AddressOf myUserDefCons_RemovingItem, comparer)
        MatchOrder(copy.myPreDefCons, Me.myPreDefCons, AddressOf myPreDefCons_RemovingItem, comparer)

        'defs are stll proper if the original copy's defs are proper since the 
        'cost and probability constraints will be prototypical in nature
    End Sub

    ''' <summary>
    ''' Copy constructor without parent specification.
    ''' </summary>
    ''' <remarks>
    ''' The copied object will reference the same parent as <paramref name="copy"/>.
    ''' </remarks>
    Public Sub New(ByVal copy As Echelon, Optional ByVal copyUID As Boolean = False)
        ' The copy keeps the source's parent. Unlike the overload that takes a parent, copyUID
        ' defaults to False here.
        Me.New(copy, copy.myParentNode, copyUID)
    End Sub

#End Region 'Construction and Cloning

#Region "Implementation"

    ''' <summary>
    ''' Event calls on the adding and removal of a constraint
    ''' </summary>
    Private Sub me_AddedConstraint(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
        Handles Me.AddedConstraint
        'Listen to String ID changes i.e. for renaming of the Constraints
        AddHandler DirectCast(args.Item, BasicStringIdentified).ChangingStringID, AddressOf echCon_ChangingStringID
    End Sub
    ''' <summary>
    ''' This overload and the other me_RemovedConstraint both handle RemovedConstraint. This one
    ''' only drops the rename listener attached when the item was added.
    ''' </summary>
    Private Sub me_RemovedConstraint(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
        Handles Me.RemovedConstraint
        'stop listening to String ID changes
        RemoveHandler DirectCast(args.Item, BasicStringIdentified).ChangingStringID, AddressOf echCon_ChangingStringID
    End Sub

#Region "user defined constraint listeners"

    Private Sub myUserDefCons_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.AddingItem
        'in case it doesn’t already exist add it to the list of constraints
        If Not Me.myCons.ContainsKey(args.Item.GUID) Then
            ' Cancelling this add and adding to myCons instead makes myCons the one entry point
            ' for every constraint. The item reaches this list only through me_AddedConstraint,
            ' once myCons already holds its key, and then this check lets the add through. The
            ' undo pack of the cancelled add is handed on so one undo step covers both lists.
            args.Cancel = True
            'Add the global constraint first, temporarily hold the assigned undopack until after the addition to myUserDefCons
            Me.myCons.Add(args.Item, myUserDefCons.LastUndoPack)
        End If
    End Sub
    Private Sub myUserDefCons_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.AddedItem
        'let the outside world know
        RaiseEvent AddedUserDefinedConstraint(Me, New ModifiedListEventArgs(Of EchelonConstraint)(args))
    End Sub
    Private Sub myUserDefCons_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.RemovingItem
        'in case it still exists remove it from the list of constraints
        If Me.myCons.ContainsKey(args.Item.GUID) Then
            ' Removal is redirected the same way: cancel here and remove from myCons.
            ' me_RemovedConstraint then removes the item from this list once myCons no longer
            ' holds its key, so the constraint never sits in a sub-list without also being in
            ' myCons.
            args.Cancel = True
            Me.myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myUserDefCons_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.RemovedItem
        'let the outside world know
        RaiseEvent RemovedUserDefinedConstraint(Me, New ModifiedListEventArgs(Of EchelonConstraint)(args))
    End Sub
    Private Sub myUserDefCons_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.MovingItem
        ' VB exposes the event's handler field as MovingUserDefinedConstraintEvent. With no
        ' subscribers, building the context string is skipped.
        If MovingUserDefinedConstraintEvent Is Nothing Then Return
        args.Context = "Move of user defined " & args.Item.GetTypeAndIDString & _
                      " in " & Me.GetTypeAndIDString & " from index " & args.Index & _
                      " to " & args.NewIndex & "."
        RaiseEvent MovingUserDefinedConstraint(Me, args)
    End Sub
    Private Sub myUserDefCons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.AfterMovingItem
        RaiseEvent AfterMovingUserDefinedConstraint(Me, args)
    End Sub
    Private Sub myUserDefCons_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.MovedItem
        ' The property change is raised before the subscriber check, so bindings refresh even when
        ' nobody listens to MovedUserDefinedConstraint. The complementary undo pack is built only
        ' when somebody does.
        RaisePropertyChanged("UserDefinedConstraints")
        If MovedUserDefinedConstraintEvent Is Nothing Then Return
        Dim undo As IUndoPack =
            CreateComplementaryMethodUndoForMove(Of EchelonConstraint)(Me, myUserDefCons, args)
        RaiseEvent MovedUserDefinedConstraint(Me, New MovedListItemWithUndoEventArgs(Of EchelonConstraint)(args, undo))
    End Sub
    Private Sub myUserDefCons_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of EchelonConstraint)) _
        Handles myUserDefCons.MoveItemCanceled
        RaiseEvent MoveUserDefinedConstraintCanceled(Me, args)
    End Sub
    Private Sub myUserDefCons_CreateNewItem(ByVal forList As Object, ByRef item As EchelonConstraint) _
        Handles myUserDefCons.CreateNewItem
        'the user-defined constraint list in the model is not editable
        Throw New ApplicationError("The echelon class does not allow creation of " &
                                   "new constraints via the user defined constraints " &
                                   "list.  This is a restriction imposed due to the " &
                                   "inner workings of the class.")
    End Sub

#End Region 'user defined constraint listeners

#Region "pre-defined constraint listeners"

    Private Sub myPreDefCons_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.AddingItem
        'in case it doesn’t already exist add it to the list of constraints
        If Not Me.myCons.ContainsKey(args.Item.GUID) Then
            ' Same routing as the user-defined list: the item goes into myCons first, with this
            ' list's pending undo pack, and comes back here through me_AddedConstraint.
            args.Cancel = True
            'Add the global constraint first, temporarily hold the assigned undopack until after the addition to myPreDefCons
            Me.myCons.Add(args.Item, myPreDefCons.LastUndoPack)
        End If
    End Sub
    Private Sub myPreDefCons_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.AddedItem
        'let the outside world know
        RaiseEvent AddedPreDefinedConstraint(Me, New ModifiedListEventArgs(Of EchelonConstraint)(args))
    End Sub
    Private Sub myPreDefCons_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.RemovingItem
        'in case it still exists remove it from the list of constraints
        If Me.myCons.ContainsKey(args.Item.GUID) Then
            ' Cancel and remove from myCons instead, so all three lists drop the item together.
            args.Cancel = True
            Me.myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myPreDefCons_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.RemovedItem
        'let the outside world know
        RaiseEvent RemovedPreDefinedConstraint(Me, New ModifiedListEventArgs(Of EchelonConstraint)(args))
    End Sub
    Private Sub myPreDefCons_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.MovingItem
        ' With no subscribers, building the context string is skipped.
        If MovingPreDefinedConstraintEvent Is Nothing Then Return
        args.Context = "Move of pre-defined " & args.Item.GetTypeAndIDString & _
                      " in " & Me.GetTypeAndIDString & " from index " & args.Index & _
                      " to " & args.NewIndex & "."
        RaiseEvent MovingPreDefinedConstraint(Me, args)
    End Sub
    Private Sub myPreDefCons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.AfterMovingItem
        RaiseEvent AfterMovingPreDefinedConstraint(Me, args)
    End Sub
    Private Sub myPreDefCons_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.MovedItem
        ' As with the user-defined list, bindings are refreshed first, and the undo pack is built
        ' only for subscribers.
        RaisePropertyChanged("PreDefinedConstraints")
        If MovedPreDefinedConstraintEvent Is Nothing Then Return
        Dim undo As IUndoPack =
            CreateComplementaryMethodUndoForMove(Of EchelonConstraint)(Me, myPreDefCons, args)
        RaiseEvent MovedPreDefinedConstraint(Me, New MovedListItemWithUndoEventArgs(Of EchelonConstraint)(args, undo))
    End Sub
    Private Sub myPreDefCons_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of EchelonConstraint)) _
        Handles myPreDefCons.MoveItemCanceled
        RaiseEvent MovePreDefinedConstraintCanceled(Me, args)
    End Sub
    Private Sub myPreDefCons_CreateNewItem(ByVal forList As Object, ByRef item As EchelonConstraint) _
        Handles myPreDefCons.CreateNewItem
        'the pre-defined constraint list in the model is not editable
        Throw New ApplicationError("The model class does not allow creation of " &
                                   "new constraints via the pre-defined constraints " &
                                   "list.  This is a restriction imposed due to the " &
                                   "inner workings of the class.")
    End Sub

#End Region 'pre-defined constraint listeners

    ''' <summary>
    ''' Ties all the child collections to the events of this object upon construction
    ''' </summary>
    Private Sub TieAllCollections()

        'Tie myCons collection
        TieObservableCollectionOfEntityWithUndo(Of Guid, Echelon, EchelonConstraint) _
            (Me, myCons, NameOf(Constraints), "Constraint",
             Function()
                 'Create temporary, default, name for the newly added constraint
                 Dim i As Integer = 1
                 ' Blank constraints created through the Constraints list get a generated
                 ' temporary name from the "Constraint" base, produced by GenerateTempName against
                 ' myCons.
                 Return New EchelonConstraint(Me,
                                      GenerateTempName(Of EchelonConstraint) _
                                          ("Constraint", i, myCons, False, False),
                                      "", Nothing, True, True, False, Nothing)
             End Function)

    End Sub

    ''' <summary>
    ''' Handles the adding of the two pre-defined constraints to the appropriate list
    ''' </summary>
    Private Sub me_AddedConstraint(ByVal who As Echelon, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
        Handles Me.AddedConstraint

        'track the two pre-defined constraints
        If TypeOf args.Item Is EchelonCostConstraint Then
            Me.myPreDefCons.Add(args.Item)
            ' Each added EchelonCostConstraint repoints _costConID to itself. An earlier one stays
            ' in the pre-defined list, but CostConstraint no longer returns it.
            _costConID = args.Item.GUID
        ElseIf TypeOf args.Item Is EchelonProbabilityConstraint Then
            Me.myPreDefCons.Add(args.Item)
            _probConID = args.Item.GUID
        Else
            ' Every constraint that is neither a cost nor a probability constraint counts as
            ' user-defined.
            Me.myUserDefCons.Add(args.Item)
        End If
    End Sub

    ''' <summary>
    ''' Handles the removal of a constraint from the main list 
    ''' </summary>
    Private Sub me_RemovedConstraint(ByVal who As Echelon, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
        Handles Me.RemovedConstraint
        Dim key As Guid = args.Item.GUID
        'remove from the selected list
        Me.myPreDefCons.Remove(key)
        Me.myUserDefCons.Remove(key)
        'safety if user tries to delete one of the two required constraints.
        If TypeOf args.Item Is EchelonCostConstraint Then
            ' Clearing the key means CostConstraint no longer resolves to the removed item.
            _costConID = Guid.Empty
        ElseIf TypeOf args.Item Is EchelonProbabilityConstraint Then
            _probConID = Guid.Empty
        End If
    End Sub

    ''' <summary>
    ''' Matches the order of the the entries of collection two without firing of Remove events
    ''' </summary>
    ''' <typeparam name="T">The type of the items in the two lists.</typeparam>
    ''' <param name="order">Collection one containing the keys in the proper order.</param>
    ''' <param name="l2">List two who's order is noted in the keys of collection one.</param>
    ''' <param name="hMeth">The remove event handler to be removed if a match is achieved.</param>
    ''' <param name="comparer">An optional comparer to be used when comparing entries.
    ''' If nothing is passed then an <see cref="EqualityComparer(Of T)"/> will be 
    ''' used.</param>
    ''' <remarks>
    ''' This method is needed to circumvent the default ObservableCollection behavior of always 
    ''' firing the Remove and Add events when constraints change order in the list.
    ''' (No Add event is raised here)
    ''' </remarks>
    Private Shared Sub MatchOrder(Of T As IUniquelyIdentified)(
            ByVal order As IReadOnlyKeyedCollection(Of Guid, T),
            ByVal l2 As ObservableKeyedBindingList(Of Guid, T),
            Optional ByVal hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing,
            Optional ByVal comparer As IEqualityComparer(Of T) = Nothing)
        Dim compIsNull As Boolean = comparer Is Nothing
        ' With no comparer given, items are matched by the default equality of T.
        If compIsNull Then _
            comparer = EqualityComparer(Of T).Default
        ' The handler is detached only for the reorder and attached again afterwards, so normal
        ' removals keep their routing into myCons.
        If hMeth IsNot Nothing Then RemoveHandler l2.RemovingItem, hMeth
        Common.Collections.UtilFuncs.MatchOrder(order, l2, comparer)
        If hMeth IsNot Nothing Then AddHandler l2.RemovingItem, hMeth
    End Sub

    ''' <summary>
    ''' Matches the order of the the entries of collection two without firing of Remove events
    ''' </summary>
    ''' <typeparam name="T">The type of the items in the two lists.</typeparam>
    ''' <param name="order">Collection one containing the keys in the proper order.</param>
    ''' <param name="l2">List two who's order is noted in the keys of collection one.</param>
    ''' <param name="hMeth">The remove event handler to be removed if a match is achieved.</param>
    ''' <remarks>
    ''' This method is needed to circumvent the default ObservableCollection behavior of always 
    ''' firing the Remove and Add events when constraints change order in the list.
    ''' (No Add event is raised here)
    ''' </remarks>
    Private Shared Sub MatchOrder(Of T As IUniquelyIdentified) _
        (ByVal order As IEnumerable(Of Guid),
         ByVal l2 As ObservableKeyedBindingList(Of Guid, T),
         Optional ByVal hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing)
        If hMeth IsNot Nothing Then RemoveHandler l2.RemovingItem, hMeth
        UtilFuncs.MatchOrder(Of T)(order, l2)
        If hMeth IsNot Nothing Then AddHandler l2.RemovingItem, hMeth
    End Sub

    ''' <summary>
    ''' Listens for the renaming of an Echelon Constraint
    ''' </summary>
    Private Sub echCon_ChangingStringID(ByVal who As IStringIdentified,
                                        ByVal args As ModifyingValueEventArgs(Of String))
        ' Renames are checked against myCons, so a constraint's name is checked against all
        ' constraints of the echelon, pre-defined and user-defined alike.
        Me.entity_ChangingStringID(who, myCons, "Constraint", args)
    End Sub


    ''' <summary>
    ''' Listens for the renaming of an Echelon Constraint Prototype
    ''' </summary>
    Private Shared Sub prototype_ChangingStringID(ByVal proto As IStringIdentified,
                                        ByVal args As ModifyingValueEventArgs(Of String))
        ' Cancelling with a reason raises the rejection as an essential error rather than ignoring
        ' it.
        args.CancelWithReason("Echelon prototypes cannot be renamed.", LogCategories.Error)
    End Sub


    ''' <summary>
    ''' Listens for the addition of an Echelon Constraint
    ''' </summary>
    Private Sub me_AddingConstraint(ByVal who As Echelon, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) _
        Handles Me.AddingConstraint
        ' Every add to myCons, including those redirected from the sub-lists, goes through
        ' me_AddingEntity with myCons as the list checked.
        Me.me_AddingEntity(args.Item, myCons, args)
    End Sub

#Region "Duplication Methods"

    ''' <summary>
    ''' Duplicates all entities from one list to another
    ''' </summary>
    ''' <typeparam name="ET">All entities making up the from list must be of type
    ''' ET.  ET must be an Entity and implement IEchelonEntity.
    ''' </typeparam>
    ''' <param name="from">The list to copy from.  Each entry of from will be 
    ''' cloned.</param>
    ''' <param name="into">The list to copy cloned items into.</param>
    Private Sub DuplicateAll(Of ET As {Entity, IEchelonEntity})(ByVal from As Common.Collections.IReadOnlyCollection(Of ET),
                                                                ByVal into As IKeyedCollection(Of Guid, ET),
                                                                ByVal copyUID As Boolean)
        'Duplicate each entry of from into into
        For Each valFrom As ET In from
            'Create an item copy and add it to the into list
            Dim valTo As ET = CType(CType(valFrom, IEchelonEntity).Clone(Me, copyUID), ET)
            into.Add(valTo)

            If Not copyUID Then
                ' Without copyUID the clone gets a new GUID. The map records source-to-clone GUIDs
                ' so that ResolveAllReferences can redirect references to the clone.
                IDMapManager.AbsorbFrom(valTo)
                IDMapManager(valFrom) = valTo.GUID
            End If
        Next 'valFrom
    End Sub

#End Region 'Duplication Methods

#Region "Cloning"

#Region "IEntity Cloning"

    ''' <inheritdoc/>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Cloning through IEntity keeps the same parent node.
        Return New Echelon(Me, myParentNode, copyUID)
    End Function

#End Region 'IEntity Cloning

#Region "ISOSEntity Cloning"

    ''' <inheritdoc/>
    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems,
                                    Optional ByVal copyUID As Boolean = False) As ISOSEntity
        ' The SystemOfSystems is passed as the parent of the clone.
        Return New Echelon(Me, forSOS, copyUID)
    End Function

#End Region 'ISOSEntity Cloning

#Region "Non-Interface Cloning"

    ''' <inheritdoc/>
    Public Overridable Overloads Function Clone(ByVal forParent As StructureNode,
                                                Optional ByVal copyUID As Boolean = False) _
                                            As Echelon
        ' This creates a copy attached to forParent. Without copyUID it gets a new GUID and new
        ' constraint GUIDs.
        Return New Echelon(Me, forParent, copyUID)
    End Function

#End Region 'Non-Interface Cloning

#End Region 'Cloning

#End Region 'Implementation

#Region "Update Methods"

    ''' <inheritdoc/>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        'resolve references of the constraints
        Common.Entities.UtilFuncs.ResolveAllReferences(myCons)

        ' The stored keys are sent through the same ID map as the constraints, so they keep
        ' pointing at the right constraint after GUIDs are remapped.
        _costConID = ResolveID(_costConID)
        _probConID = ResolveID(_probConID)
    End Sub

#End Region 'Update Methods

#Region "Verification Methods"

    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' CheckConstraints writes into the log already returned by the base check, so all findings
        ' end up in one log.
        CheckConstraints(errLog)

        Return errLog
    End Function

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' Reference checks cover myCons, which holds every constraint, so the two sub-lists need
        ' no separate pass.
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myCons, errLog)

        Return errLog
    End Function

    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()

        'suspend events on all 
        myCons.SuspendEvents()
        myPreDefCons.SuspendEvents()
        myUserDefCons.SuspendEvents()

        'Clear each keyed list
        DetachEntities(myCons, myPreDefCons, myUserDefCons)
        myCons.Clear()
        myPreDefCons.Clear()
        myUserDefCons.Clear()

        'resume events
        myCons.ResumeEvents()
        ' Events resume only after all three lists are empty, so listeners never see the lists out
        ' of step.
        myPreDefCons.ResumeEvents()
        myUserDefCons.ResumeEvents()
    End Sub

#End Region 'Verification Methods

#Region "Structural Equality Methods"

    ''' <inheritdoc/>
    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(obj, Me) Then Return True
        Dim other As Echelon = TryCast(obj, Echelon)
        If other Is Nothing Then Return False
        ' Value equality is delegated to the = operator.
        Return (Me = other)
    End Function

    ''' <inheritdoc/>
    Public Overrides Overloads Function Equals(ByVal other As IEntity,
                                      ByVal idMap As GUIDMapManager) As Boolean
        If ReferenceEquals(Me, other) Then Return True
        Dim o As Echelon = TryCast(other, Echelon)
        If o Is Nothing Then Return False
        ' The cheaper reference and type checks run before the base comparison and the list walks.
        If Not MyBase.Equals(other, idMap) Then Return False

        'Check constraint list counts
        If myCons.Count <> o.myCons.Count OrElse
           myPreDefCons.Count <> o.myPreDefCons.Count OrElse
           myUserDefCons.Count <> o.myUserDefCons.Count Then Return False

        'Check values
        If Not Common.Entities.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint)(myCons, o.myCons, idMap, True) Then Return False

        'check the differentiated lists
        If Not IDListEquality(Of EchelonConstraint, EchelonConstraint)(myPreDefCons, o.myPreDefCons, idMap) Then Return False
        If Not IDListEquality(Of EchelonConstraint, EchelonConstraint)(myUserDefCons, o.myUserDefCons, idMap) Then Return False

        'check pre-defined constraint indices
        'cost
        If Not idMap(Me._costConID) = o._costConID OrElse
            Not idMap(Me._probConID) = o._probConID Then
            Return False
        End If

        Return True
    End Function

    ''' <inheritdoc/>
    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If ReferenceEquals(Me, other) Then Return True
        Dim o As Echelon = TryCast(other, Echelon)
        If o Is Nothing Then Return False
        ' The base comparison, which also ignores GUIDs, runs before the constraint lists are
        ' walked.
        If Not MyBase.NonGUIDEquals(other) Then Return False

        'Check constraint list counts
        If myCons.Count <> o.myCons.Count OrElse
           myPreDefCons.Count <> o.myPreDefCons.Count OrElse
           myUserDefCons.Count <> o.myUserDefCons.Count Then Return False

        'Check values
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint)(myCons, o.myCons, IUniquelyIdentified.NonGUIDComparer(Of EchelonConstraint).INSTANCE) Then Return False

        'check the differentiated lists
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint)(myPreDefCons, o.myPreDefCons, IUniquelyIdentified.NonGUIDComparer(Of EchelonConstraint).INSTANCE) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint)(myUserDefCons, o.myUserDefCons, IUniquelyIdentified.NonGUIDComparer(Of EchelonConstraint).INSTANCE) Then Return False

        'check pre-defined constraint indices
        'cost
        If (Me.CostConstraint Is Nothing) <> (o.CostConstraint Is Nothing) Then Return False
        ' The first check has ruled out a missing constraint on either side, so o.CostConstraint
        ' is not Nothing here.
        If Me.CostConstraint IsNot Nothing AndAlso Not Me.CostConstraint.NonGUIDEquals(o.CostConstraint) Then Return False
        'probability
        If (Me.ProbabilityConstraint Is Nothing) <> (o.ProbabilityConstraint Is Nothing) Then Return False
        ' The probability constraint is checked the same way as the cost constraint: same
        ' presence, then equal apart from the GUID.
        If Me.ProbabilityConstraint IsNot Nothing AndAlso Not Me.ProbabilityConstraint.NonGUIDEquals(o.ProbabilityConstraint) Then Return False

        Return True

    End Function

    ''' <inheritdoc/>
    Public Shared Overloads Operator =(ByVal o1 As Echelon, ByVal o2 As Echelon) As Boolean
        If ReferenceEquals(o1, o2) Then Return True
        ' The cast to StructureNode calls the base class operator and compares the inherited
        ' state. Comparing the two Echelons directly would recurse into this operator.
        If (CType(o1, StructureNode) = CType(o2, StructureNode)) = False Then Return False

        'Check constraint list counts
        If o1.myCons.Count <> o2.myCons.Count OrElse
           o1.myPreDefCons.Count <> o2.myPreDefCons.Count OrElse
           o1.myUserDefCons.Count <> o2.myUserDefCons.Count Then Return False

        'Check values of global list
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint) _
                                (o1.myCons, o2.myCons, Nothing) Then Return False

        ' The sub-lists are compared with the GUID comparer, so both operands must hold the same
        ' constraints by GUID in the same order.
        Dim compare As UniquelyIdentifiedComparer(Of EchelonConstraint) = UniquelyIdentifiedComparer(Of EchelonConstraint).INSTANCE

        'check the differentiated lists
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint) _
                                (o1.myPreDefCons, o2.myPreDefCons, compare) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint) _
                                (o1.myUserDefCons, o2.myUserDefCons, compare) Then Return False

        'all checks passed
        Return True
    End Operator

    ''' <inheritdoc/>
    Public Shared Overloads Operator <>(ByVal o1 As Echelon,
                                        ByVal o2 As Echelon) As Boolean
        'simple flipper
        Return Not (o1 = o2)
    End Operator

#End Region 'Structural Equality Methods

#Region "Serialization Methods"

    Public Overrides Function Serialize(ByVal typeTag As Object,
                                        ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Log = Nothing) As Log

        ' Base data is written first, then the constraints. Deserialize reads them back in the
        ' same order.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        'Add all the child collections
        SerializeEntities(into, myCons, typeTag, errLog)

        'serialize the pre-defined list order
        If Not IsNullOrEmpty(myPreDefCons) Then
            ' The constraint entities are written once, through myCons. The sub-lists store only
            ' GUIDs, in their own order.
            into.AddObject("PreDefConOrder", ExtractUIDs(myPreDefCons, True))
        End If

        'serialize the user-defined list order.
        If Not IsNullOrEmpty(myUserDefCons) Then
            into.AddObject("UserDefConOrder", ExtractUIDs(myUserDefCons, True))
        End If

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object,
                                          ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As System.Version,
                                          Optional ByVal errLog As Log = Nothing) As Log
        'Clear all data of this object
        ClearAllData()

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Deserialize the constraint list
        DeserializeEntities(Of EchelonConstraint)(
            typeTag, from, errLog, myCons, False, Me)

        'deserialize the pre-defined list order
        Dim preDefClassIDs As System.Collections.Generic.ICollection(Of Guid) =
            UtilFuncs.ExtractIDList(from, "PreDefConOrder", StringID, Nothing, String.Empty)

        'deserialize the user-defined list order.
        Dim userDefClassIDs As System.Collections.Generic.ICollection(Of Guid) =
            UtilFuncs.ExtractIDList(from, "UserDefConOrder", StringID, Nothing, String.Empty)

        'Match up the order now confirming that the data was serialized properly
        'remove the removing listener so the constraint list is not altered
        MatchOrder(userDefClassIDs, myUserDefCons, AddressOf myUserDefCons_RemovingItem)
        MatchOrder(preDefClassIDs, myPreDefCons, AddressOf myPreDefCons_RemovingItem)

        Return errLog
    End Function

#End Region 'Serialization Methods

End Class 'Echelon
