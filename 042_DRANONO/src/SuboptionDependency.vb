Imports System.Text

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Logging
Imports Common.Util

''' <summary>
''' This is the base class for dependencies in which use of a target suboption depends on the
''' presence or absence of terms, evaluated per modeling period. Subclasses supply Describe and
''' Analyze. The target may be held only as a pending GUID until ResolveTermReferences runs.
''' </summary>
<Common.Util.TypeName("suboption dependency")>
Public MustInherit Class SuboptionDependency
    Inherits Dependency

#Region "Initializers"
    ''' <summary>Internal data constructor</summary>
    Protected Sub New(ByVal owner As IEntity, ByVal timeProvider As ITimeframeProvider)
        ' A dependency created with this constructor has an empty name, no evaluation mode,
        ' and all three response kinds enabled.
        Me.New(owner, timeProvider, String.Empty, Nothing, True, True, True, Nothing)
    End Sub
    ''' <summary>Internal data constructor with data</summary>
    Protected Sub New(ByVal owner As IEntity, ByVal timeProvider As ITimeframeProvider, ByVal name As String,
                      Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                      Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True,
                      Optional ByVal useSingleValResps As Boolean = True,
                      Optional ByVal evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        MyBase.New(owner, timeProvider, name, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
        ' Initial capacity is 8 terms.
        Me.myTerms = New UIDObservableKeyedBindingListWithUndo(Of SuboptionDependencyTerm)(8)
        ' This must run after myTerms is created, because it ties that list to this
        ' dependency. In the copy constructor it comes before the terms are copied in, so the
        ' copies are added to an already-tied list.
        TieAllCollections()
    End Sub
    ''' <summary>Copy constructor</summary>
    Protected Sub New(ByVal copy As SuboptionDependency, ByVal forOwner As IEntity, ByVal forTmProvider As ITimeframeProvider, Optional ByVal copyUID As Boolean = True)
        ' The copy takes the given owner and time provider instead of the source's.
        MyBase.New(copy, forOwner, forTmProvider, copyUID)
        Me.myTerms = New UIDObservableKeyedBindingListWithUndo(Of SuboptionDependencyTerm)(8)
        TieAllCollections()
        'NOTE:  can't set this._target because target suboption will be a variant loaded later
        '       so resolve reference is deferred to ResolveReferences()
        For Each copyTerm As SuboptionDependencyTerm In copy.myTerms
            ' Each term is cloned with this dependency as its owner.
            Me.myTerms.Add(DirectCast(copyTerm.Clone(Me, copyUID), SuboptionDependencyTerm))
        Next
        ' A copy whose target is resolved passes on that target's GUID. A copy still waiting
        ' on resolution passes on its pending ID. Either way, _target stays Nothing here until
        ' ResolveTermReferences runs.
        Me._targetID = If(copy._target Is Nothing, copy._targetID, copy._target.GUID)
    End Sub
    ''' <summary>Full copy constructor (clones all collections)</summary>
    Protected Sub New(ByVal copy As SuboptionDependency, Optional ByVal copyUID As Boolean = False)
        ' The full copy keeps the source's owner and time provider. copyUID defaults to False
        ' here.
        Me.New(copy, copy.myOwner, copy.myTimeProvider, copyUID)
    End Sub
#End Region 'Initializers

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SuboptionDependency)(Me, "Name")
        End Get
    End Property

#Region "Register Log"
    ''' <summary>
    ''' Each member keys a log entry and needs a prototype in the Shared Sub New below.
    ''' </summary>
    Private Enum ERRS
        MISSING_TARGET
        NO_TERMS
        SELF_DEP
        SAME_OPTION_DEP
        DUPLICATE_TERM
        CANT_RESOLVE_TARGET
        UNSELECTED_TARGET
        SAME_TECHS_SELECTED
        UNSATISFIABLE_PERIODS
        NO_APPLICABLE_TIMES
    End Enum
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    ''' <summary>
    ''' This shadows the base registration and also registers the ResponseFunction entries, so
    ''' both sets are available.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ResponseFunction.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
    ''' <summary>
    ''' Shared field initializers run before the Shared Sub New body, so the manager exists when
    ''' the prototypes are assigned.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SuboptionDependency))
    Shared Sub New()
        ' The number of placeholders in each message must match the number of arguments passed
        ' to AddEntryIf for that entry.
        LOGENTMGR.Prototype(ERRS.MISSING_TARGET) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                               "{0} of {1} has no target suboption.",
                                                                               "Every suboption dependency must have a target suboption.  It is the suboption for which allowed use depends on satisfaction of the terms.",
                                                                               "The type and name of the suboption dependency.",
                                                                               "The type and name of the owner of the suboption dependency.")
        LOGENTMGR.Prototype(ERRS.UNSELECTED_TARGET) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                                  "{0} has target {1} that is unselected either directly or because the option is unselected.",
                                                                                  "The target suboption of a suboption dependency must be selected and belong to a currently selected option.  To fix this error, either delete the entire suboption dependency or change the selection status of the suboption or option to selected.",
                                                                                  "The type and name of the suboption dependency.",
                                                                                  "The type, name, and option of the unselected target suboption.")
        LOGENTMGR.Prototype(ERRS.SAME_TECHS_SELECTED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.INFORMATION,
                                                                                  "{0} has target {1} that is unselected.  However, there are other suboptions that represent the same technology that are selected.  Therefore, the suboption dependency is still valid.",
                                                                                  "Typically, when a selected suboption dependency has an unselected target suboption, a warning is generated.  However, in this case, even though the dependency is selected and the target suboption is not, no warning is presented because there are other selected suboptions that represent the same technology as the target.  This can only happen if the target suboption is one of a set of suboption variants or is the source of a set of suboption variants (the parent of the variants).",
                                                                                  "The type and name of the suboption dependency.",
                                                                                  "The type, name, and option of the unselected target suboption.")
        LOGENTMGR.Prototype(ERRS.NO_TERMS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                         "There must be at least 1 term in {0}.",
                                                                         "Every suboption dependency must have at least 1 term specifying the requirements of use of the target suboption.",
                                                                         "The type and name of the suboption dependency.")
        LOGENTMGR.Prototype(ERRS.SELF_DEP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                         "{0} in {1} references the target suboption ""{2}"".  It is not possible for a suboption to have a dependency relationship with itself.",
                                                                         "A suboption cannot require the use of itself nor can it require the absence of itself.",
                                                                         "The type and name of the offending term.",
                                                                         "The type and name of the suboption dependency.",
                                                                         "The name of the target suboption.")
        LOGENTMGR.Prototype(ERRS.SAME_OPTION_DEP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                         "{0} in {1} references a suboption of the same option (""{2}"") as the target suboption ""{3}"".  It is not possible for a suboption to have a dependency relationship with another suboption of the same option.",
                                                                         "A suboption cannot require the use of another suboption of the same option nor can it explicitly require the absence of such a suboption.  By virtue of being in the same option, suboptions are mutually exclusive and thus automatically obviate each other.",
                                                                         "The type and name of the offending term.",
                                                                         "The type and name of the suboption dependency.",
                                                                         "The name of the option common to the suboptions in question.",
                                                                         "The name of the target suboption.")
        LOGENTMGR.Prototype(ERRS.DUPLICATE_TERM) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                               "{0} of {1} duplicates {2}.",
                                                                               "Two terms within the suboption dependency are the same and thus redundant.  This is explicitly forbidden because having such terms can effect the calculations done to decide how badly violated a suboption dependency is.",
                                                                               "The type and name of one of the offending terms.",
                                                                               "The type and name of the suboption dependency.",
                                                                               "The type and name of the other of the offending terms.")
        LOGENTMGR.Prototype(ERRS.CANT_RESOLVE_TARGET) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                                    "{0} failed to resolve its target suboption with id {1}.",
                                                                                    "When storing a suboption dependency, the target identifier is stored so that the target can be located when loading.  This typically occurs during serialization and deserialization but can occur at other times in the program as well.  When the stored identifier cannot be resolved to an actual suboption this error occurs.",
                                                                                    "The type and name of the suboption dependency.",
                                                                                    "The identifier stored to locate the correct target suboption.")
        LOGENTMGR.Prototype(ERRS.UNSATISFIABLE_PERIODS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                                      "{0} of {1} of {2} cannot be satisfied at time {3} because all referenced suboptions have 0% use probability or are deselected at that time.  The target suboption should therefore also have 0% use probability or be deselected in that period.{4}",
                                                                                      "This warning is telling of an input situation that will lead to less efficient solution times.  " +
                                                                                      "This dependency is requiring the presence of suboptions that cannot be present either because they have 0 use probability or because they have been deselected.  " +
                                                                                      "If the relationship indicated is indeed desired, then the target suboption should be given a 0% use probability in the offending periods as well.  That way, TMO will not have to ""learn"" not to try putting it on the map only to find that doing so leads to application of an impossible to satisfy requirement.",
                                                                                      "The type and name of the offending term.",
                                                                                      "The type and name of the suboption dependency.",
                                                                                      "The type and name of the owner of the suboption dependency.",
                                                                                      "The period in which it cannot be satisfied.",
                                                                                      "A note about the fact that this being a hard requirement makes matters that much worse.  This note only appears if the stiffness of this dependency is hard.")
        LOGENTMGR.Prototype(ERRS.NO_APPLICABLE_TIMES) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                                   "{0} has no times at which it is applicable.",
                                                                                   "This warning indicates that all modeling time periods have been removed from the list of times of applicability of this suboption dependency.  " +
                                                                                   "This effectively renders this dependency moot.  If that is the intent, then this warning can be safely ignored. ",
                                                                                   "The type and name of the suboption dependency.")
        'Make sure all entries registered into the log manager
        LOGENTMGR.AssertEntityType(GetType(SuboptionDependency))
    End Sub

#End Region 'Register Log

    ''' <summary>
    ''' These shared empty instances are handed back to callers, so they must never be modified.
    ''' </summary>
    Protected Shared ReadOnly EMPTY_VIOLATION_LIST As IReadOnlyCollection(Of Violation) = New List(Of Violation)
    Protected Shared ReadOnly EMPTY_ANALYSIS As ViolationAnalysis = New ViolationAnalysis(New DateRangeMap(Of IReadOnlyCollection(Of Violation))(True))
    ''' <summary>
    ''' Missing means a term's suboptions had to be present and were not. IncorrectlyPresent
    ''' means they had to be absent and were all present.
    ''' </summary>
    Public Enum ViolationType As Byte
        Missing
        IncorrectlyPresent
    End Enum

#Region "PropertyInfos"
    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless TargetSuboption. The name is overloaded by the
    ''' indexed, undoable write-only property.
    ''' </summary>
    Private Shared ReadOnly TRGT_SUBOPT_PROP As Reflection.PropertyInfo = GetType(SuboptionDependency).GetProperty("TargetSuboption", Type.EmptyTypes)
#End Region 'PropertyInfos

#Region "Properties"
#Region "Target Suboption"
#Region "Events"
    Public Event ChangingTargetSuboption As EventHandler(Of SuboptionDependency, ModifyingValueEventArgs(Of TechnologySuboption))
    Public Event AfterChangingTargetSuboption As EventHandler(Of SuboptionDependency, ModifyingValueEventArgs(Of TechnologySuboption))
    Public Event ChangedTargetSuboption As EventHandler(Of SuboptionDependency, ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
    Public Event ChangeTargetSuboptionCanceled As EventHandler(Of SuboptionDependency, ModifyValueCanceledEventArgs(Of TechnologySuboption))
#End Region 'Events

    Private _target As TechnologySuboption
    ''' <summary>Gets the target suboption of this dependency</summary>
    ''' <value>Settable and undoable</value>
    ''' <returns>A suboption, but not necessarily one for which this dependency is enabled.</returns>
    ''' <remarks>Generally, a link is created between a suboption and a dependency
    ''' from here and not the other way.  While it is possible to retrieve the link
    ''' from a suboption, it is not formally recorded there.</remarks>
    Public Property TargetSuboption As TechnologySuboption
        Get
            Return _target
        End Get
        Set(value As TechnologySuboption)
            Dim old As String = If(Me._target Is Nothing, "Nothing", Me._target.GetTypeAndIDString(True))
            Dim [new] As String = If(value Is Nothing, "Nothing", value.GetTypeAndIDString(True))
            ' This goes through the undoable TargetSuboption overload so that the change is undoable.
            ' The old and new values are described by type and ID, or as "Nothing".
            TargetSuboption(BuildChangeUndoPack("target suboption", Me, old, [new])) = value
        End Set
    End Property
    ''' <summary>Undoable set of suboption</summary>
    Public WriteOnly Property TargetSuboption(ByVal undos As IUndoPack) As TechnologySuboption
        Set(value As TechnologySuboption)
            MyBase.UndoManager.ExecuteUndoablePropertyChange(
                Me,
                "TargetSuboption",
                _target,
                value,
                ChangingTargetSuboptionEvent,
                AfterChangingTargetSuboptionEvent,
                ChangedTargetSuboptionEvent,
                ChangeTargetSuboptionCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged,
                TRGT_SUBOPT_PROP,
                "Target suboption change",
                String.Empty,
                undos)
        End Set
    End Property
    ''' <summary>Ensures target suboption of dependency is assigned</summary>
    ''' <param name="errLog">optional custom Log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds an error to the log if no target has been set.</remarks>
    Public Overridable Function CheckHasTarget(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me._target Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.MISSING_TARGET, errLog, Me, TMODriver.LogEntryRegistry,
                                     Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me.Owner.GetTypeAndIDString())
        End If
        Return errLog
    End Function
    ''' <summary>Ensures target is selected if it's option is selected</summary>
    ''' <param name="errLog">optional custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Does nothing if the dependency is not selected or the target is selected; otherwise:
    ''' If the target suboption's option is selected and another suboption of the same technology
    ''' is selected, then a note is generated.
    ''' Otherwise a warning is generated.</remarks>
    Public Overridable Function CheckTargetIsSelected(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The check runs only for a selected dependency whose target is set but unselected. An
        ' unselected option always produces the warning. A selected option with a selected
        ' variant of the same technology produces only the informational note. Otherwise the
        ' warning is produced.
        If Me.IsSelected AndAlso Me._target IsNot Nothing AndAlso Not _target.IsSelected Then
            Dim otherSelectedSubopts As Boolean = Me._target.Option.IsSelected
            If otherSelectedSubopts Then
                ' The flag is reused as "a variant is selected", so it starts false before the
                ' scan.
                otherSelectedSubopts = False
                ' When the target is a variant, its siblings are scanned through the parent's
                ' Variants. Otherwise the target's own variants are scanned. The parent
                ' suboption itself is not in either list.
                Dim suboptList As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) =
                                  If(Me._target.ParentSuboption Is Nothing, Me._target.Variants, Me._target.ParentSuboption.Variants)
                For Each subOpt As TechnologySuboption In suboptList
                    If subOpt.IsSelected Then
                        otherSelectedSubopts = True
                        Exit For
                    End If
                Next
            End If
            If Not Me._target.Option.IsSelected OrElse Not otherSelectedSubopts Then
                LOGENTMGR.AddEntryIf(ERRS.UNSELECTED_TARGET, errLog, Me, TMODriver.LogEntryRegistry,
                                         Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me._target.GetTypeAndIDString(True))
            End If
            If otherSelectedSubopts Then
                LOGENTMGR.AddEntryIf(ERRS.SAME_TECHS_SELECTED, errLog, Me, TMODriver.LogEntryRegistry,
                                         Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me._target.GetTypeAndIDString(True))
            End If
        End If
        Return errLog
    End Function
#End Region 'Target Suboption

#Region "Term List"
#Region "Events"
    Public Event AddingDependencyTerm As EventHandler(Of SuboptionDependency, ModifyingListEventArgs(Of SuboptionDependencyTerm))
    Public Event AfterAddingDependencyTerm As EventHandler(Of SuboptionDependency, ModifyingListEventArgs(Of SuboptionDependencyTerm))
    Public Event AddedDependencyTerm As EventHandler(Of SuboptionDependency, ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
    Public Event AddDependencyTermCanceled As EventHandler(Of SuboptionDependency, ModifyListCanceledEventArgs(Of SuboptionDependencyTerm))
    Public Event RemovingDependencyTerm As EventHandler(Of SuboptionDependency, ModifyingListEventArgs(Of SuboptionDependencyTerm))
    Public Event AfterRemovingDependencyTerm As EventHandler(Of SuboptionDependency, ModifyingListEventArgs(Of SuboptionDependencyTerm))
    Public Event RemovedDependencyTerm As EventHandler(Of SuboptionDependency, ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
    Public Event RemoveDependencyTermCanceled As EventHandler(Of SuboptionDependency, ModifyListCanceledEventArgs(Of SuboptionDependencyTerm))
    Public Event MovingDependencyTerm As EventHandler(Of SuboptionDependency, MovingListItemEventArgs(Of SuboptionDependencyTerm))
    Public Event AfterMovingDependencyTerm As EventHandler(Of SuboptionDependency, MovingListItemEventArgs(Of SuboptionDependencyTerm))
    Public Event MovedDependencyTerm As EventHandler(Of SuboptionDependency, MovedListItemWithUndoEventArgs(Of SuboptionDependencyTerm))
    Public Event MoveDependencyTermCanceled As EventHandler(Of SuboptionDependency, MoveListItemCanceledEventArgs(Of SuboptionDependencyTerm))
#End Region 'Events

    Private WithEvents myTerms As UIDObservableKeyedBindingListWithUndo(Of SuboptionDependencyTerm)
    ''' <summary>
    ''' The terms' ID maps are cleared along with this dependency's own.
    ''' </summary>
    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()
        Common.Entities.UtilFuncs.ClearAllIDMaps(Me.myTerms)
    End Sub
    Public Overridable Function CheckSuboptDepNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckTermNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTerms, toDoLog, ignoreCase)
    End Function
    ''' <summary>
    ''' The base notes are checked first, and the term notes are appended to the same log.
    ''' </summary>
    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Return Me.CheckTermNotesForToDos(toDoLog, ignoreCase)
    End Function
#End Region 'Term List

#Region "Limit Stiffness"
    Public Property Stiffness As ResponseFunction.StiffnessLevel
        Get
            ' The getter reads the first period only, so stiffness is assumed to be the same
            ' in every period. First throws InvalidOperationException if there is no period
            ' data.
            Return Me.PeriodResponseData.Values.First().LimitStiffness
        End Get
        Set(value As ResponseFunction.StiffnessLevel)
            ' Setting always applies one stiffness to the provider's whole date range.
            Me.PeriodLimitStiffness(myTimeProvider.DateRange) = value
        End Set
    End Property
    Public WriteOnly Property Stiffness(undos As IUndoPack) As ResponseFunction.StiffnessLevel
        Set(value As ResponseFunction.StiffnessLevel)
            Me.PeriodLimitStiffness(myTimeProvider.DateRange, undos) = value
        End Set
    End Property
#End Region 'Limit Stiffness

#Region "Relative Importance"
    ''' <summary>Gets or sets whether or not the given date range is one of applicability</summary>
    ''' <param name="inDR">modeling time period</param>
    ''' <value>will be true unless relative importance is set to 0</value>
    ''' <returns>true if applicable, false if not</returns>
    ''' <remarks>True simply means that the relative importance is not set to 0.</remarks>
    Public Property IsApplicable(ByVal inDR As DateRange) As Boolean
        Get
            ' A period is applicable exactly when its relative importance is above 0, so 0
            ' means "off".
            Return Me.PeriodRelativeImportance(inDR) > 0
        End Get
        Set(value As Boolean)
            ' Turning a period on gives it the common RelativeImportance. Example: with 2.5 in
            ' other periods, the period gets 2.5. If every period was off, it gets 1.
            Me.PeriodRelativeImportance(inDR, BuildChangeUndoPack("applicability", Me, Me.IsApplicable(inDR), value)) = If(value, Me.RelativeImportance, 0)
        End Set
    End Property
    ''' <summary>Undoable set as applicable</summary>
    Public WriteOnly Property IsApplicable(ByVal inDR As DateRange, ByVal undos As IUndoPack) As Boolean
        Set(value As Boolean)
            Me.PeriodRelativeImportance(inDR, undos) = If(value, Me.RelativeImportance, 0)
        End Set
    End Property

    ''' <summary>Gets or sets the relative importance of this dependency to all parallel dependencies of the same target suboption</summary>
    ''' <value>undoable but relative importance cannot be less than 0</value>
    ''' <remarks>Relative importance is assumed to be constant over the modeling time periods.  Therefore, it can be read from any of them.
    ''' However, it is set for any modeling time period since setting it for 1 changes it for all.</remarks>
    Public Property RelativeImportance As Double
        Get
            ' Periods set to 0 are off, not a real importance, so the first nonzero value is
            ' returned. The result is 1 when every period is 0 or there are no periods.
            For Each response As ResponseData In Me.PeriodResponseData.Values
                'skip any periods for which this dependency is not applicable
                If response.RelativeImportance <> 0 Then
                    Return response.RelativeImportance
                End If
            Next
            Return 1
        End Get
        Set(ByVal value As Double)
            Me.RelativeImportance(BuildChangeUndoPack("relative importance", Me, Me.RelativeImportance, value)) = value
        End Set
    End Property
    ''' <summary>Undoable set of relative importance</summary>
    Public WriteOnly Property RelativeImportance(undos As IUndoPack) As Double
        Set(value As Double)
            ' Only periods that are currently applicable are updated, so off periods stay off.
            ' If every period is off, nothing changes. Setting 0 turns every period off, after
            ' which the getter reports 1.
            For Each kvp As KeyValuePair(Of DateRange, ResponseData) In Me.PeriodResponseData
                If kvp.Value.RelativeImportance <> 0 Then
                    Me.PeriodRelativeImportance(kvp.Key, undos) = value
                End If
            Next
        End Set
    End Property

#End Region 'Relative Importance

#End Region 'Properties

#Region "Methods"
#Region "Validation"
    Public Overridable Function CheckHasTerms(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me.myTerms.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_TERMS, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString())
        Return errLog
    End Function

    Public Overridable Function CheckTerms(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(Me.myTerms, errLog)
    End Function
    ''' <summary>
    ''' Check to ensure that each of the suboptions referred to from the terms are
    ''' selected if the target and this dependency are.
    ''' </summary>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>If this dependency and its target are selected, then <see cref="CheckElementsAreSelected"/> is called for all the terms,
    ''' otherwise no elements are checked.</remarks>
    Public Overridable Function CheckTermsAreSelected(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Term selection is only checked when both this dependency and its target are
        ' selected.
        If Me.IsSelected AndAlso Me._target IsNot Nothing AndAlso Me._target.IsSelected Then
            For Each term As SuboptionDependencyTerm In Me.myTerms
                CheckElementsAreSelected(term, errLog)
            Next
        End If
        Return errLog
    End Function
    ''' <summary>Checks that all suboptions referred to directly by the term are selected</summary>
    ''' <param name="forTerm">The term for which to check all referred suboptions</param>
    ''' <param name="errLog">custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>If this dependency and its target are selected, then <see cref="CheckElementIsSelected"/> is called for all the suboptions
    ''' of the given term.</remarks>
    Public Overridable Function CheckElementsAreSelected(forTerm As SuboptionDependencyTerm, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me.IsSelected AndAlso Me._target IsNot Nothing AndAlso Me._target.IsSelected Then
            For Each subOpt As TechnologySuboption In forTerm.Suboptions
                CheckElementIsSelected(subOpt, errLog)
            Next
        End If
        Return errLog
    End Function
    ''' <summary>
    ''' Extensible check that an element is selected.
    ''' For base class, does nothing.
    ''' </summary>
    ''' <param name="elem">element to check that it is selected, if needed</param>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    Public Overridable Function CheckElementIsSelected(elem As TechnologySuboption, Optional errLog As Log = Nothing) As Log
        ' The base does nothing and returns the log unchanged. Subclasses override this to
        ' report unselected elements.
        Return ValidateLog(errLog)
    End Function
    ''' <summary>Checks if any term references the target suboption</summary>
    ''' <param name="errLog">optional custom Log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds an error to the problem if any term references the target.</remarks>
    Public Overridable Function CheckForSelfReferences(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each term As SuboptionDependencyTerm In Me.myTerms
            CheckForSelfReference(term, errLog)
        Next
        Return errLog
    End Function
    ''' <summary>Verifies that a given term does not refer to the target suboption</summary>
    ''' <param name="errLog">optional custom Log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds an error to the problem if the given term references the target.</remarks>
    Public Overridable Function CheckForSelfReference(ByVal inTerm As SuboptionDependencyTerm, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Without a target there is nothing to compare against, so no entries are added.
        If Me._target Is Nothing Then Return errLog
        For Each subOpt As TechnologySuboption In inTerm.Suboptions
            ' Matching is by GUID, so any suboption carrying the target's GUID is treated as
            ' the target.
            If subOpt.GUIDEquals(Me._target) Then
                LOGENTMGR.AddEntryIf(ERRS.SELF_DEP, errLog, Me, TMODriver.LogEntryRegistry,
                                         Common.Util.UtilFuncs.FirstCharUpper(inTerm.GetTypeAndIDString()), Me.GetTypeAndIDString(), Me._target.StringID)
            End If
        Next
        Return errLog
    End Function
    ''' <summary>Checks if any term references a suboption of equal option to the target (excluding the target itself)</summary>
    ''' <param name="errLog">optional custom Log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds an error to the problem if any term references another suboption of the same option as the target.  
    ''' Doesn't do anything if this dependency's target has not been set.</remarks>
    Public Overridable Function CheckForSameOptionReferences(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each term As SuboptionDependencyTerm In Me.myTerms
            CheckForSameOptionReference(term, errLog)
        Next
        Return errLog
    End Function
    ''' <summary>Checks if the given term references a suboption of equal option to the target (excluding the target itself)</summary>
    ''' <param name="errLog">optional custom Log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds an error to the problem if any term references another suboption of the same option as the target.  
    ''' Doesn't do anything if this dependency's target has not been set.</remarks>
    Public Overridable Function CheckForSameOptionReference(ByVal inTerm As SuboptionDependencyTerm, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me._target Is Nothing Then Return errLog
        Dim targOpt As TechnologyOption = Me._target.Option
        For Each subOpt As TechnologySuboption In inTerm.Suboptions
            ' The target itself is skipped here because CheckForSelfReference already reports
            ' it as SELF_DEP.
            If subOpt.GUIDEquals(Me._target) Then Continue For
            Dim option_ As TechnologyOption = subOpt.Option
            If option_.GUIDEquals(targOpt) Then
                LOGENTMGR.AddEntryIf(ERRS.SAME_OPTION_DEP, errLog, Me, TMODriver.LogEntryRegistry,
                                         Common.Util.UtilFuncs.FirstCharUpper(inTerm.GetTypeAndIDString()), Me.GetTypeAndIDString(), targOpt.StringID, Me._target.StringID)
            End If
        Next
        Return errLog
    End Function
    ''' <summary>Extensibility check to find and report duplicate terms</summary>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log of all the Errors and Warnings found.</returns>
    Public Overridable Function CheckForDuplicateTerms(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Each unordered pair of terms is compared once. Example: 4 terms give 6 comparisons.
        For n As Integer = 0 To Me.myTerms.Count - 1
            For m As Integer = n + 1 To Me.myTerms.Count - 1
                CheckForDuplicateTerms(Me.myTerms(n), Me.myTerms(m), errLog)
            Next
        Next
        Return errLog
    End Function
    ''' <summary>Extensibility check to find and report duplicate terms</summary>
    ''' <param name="term1">first term from a pair of duplicated terms</param>
    ''' <param name="term2">second term from a pair of duplicated terms</param>
    ''' <param name="errLog">(optional) Custom log</param>
    ''' <returns>Log of entries for the codes of Errors and Warnings found.</returns>
    Public Overridable Function CheckForDuplicateTerms(term1 As SuboptionDependencyTerm, term2 As SuboptionDependencyTerm, Optional ByVal errLog As Log = Nothing) As Log
        ' A term is never a duplicate of itself. The single-term overload depends on this
        ' because it loops over all terms, including the one passed in.
        If term1.GUIDEquals(term2) Then Return errLog
        Dim subs1 As IKeyedCollectionWithUndo(Of Guid, TechnologySuboption) = term1.Suboptions
        Dim subs2 As IKeyedCollectionWithUndo(Of Guid, TechnologySuboption) = term2.Suboptions
        ' Terms count as duplicates when their suboption sets have the same GUID keys. Names
        ' and other term data are ignored.
        Dim areEqual As Boolean = KeyOnlyEquality(subs1, subs2, Function(ByVal id As TechnologySuboption) UtilFuncs.GuidExtractor(id))
        If areEqual Then LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_TERM, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(term1.GetTypeAndIDString()), Me.GetTypeAndIDString(), term2.GetTypeAndIDString())
        Return errLog
    End Function
    ''' <summary>Extensibility check detect preclusion of having duplicate terms</summary>
    ''' <param name="term">One term from a pair of terms not allowed to duplicate each other</param>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log of all the Errors and Warnings found.</returns>
    ''' <remarks>For dependency terms to be deemed as potentially duplicating each other,
    ''' the other terms cannot have suboptions that are not contained in <paramref name="term"/></remarks>
    Public Overridable Function CheckForDuplicateTerms(term As SuboptionDependencyTerm, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Every term is visited, including the term itself, which the pair check skips.
        For Each otherTerm As SuboptionDependencyTerm In Me.SuboptionTerms
            CheckForDuplicateTerms(term, otherTerm, errLog)
        Next
        Return errLog
    End Function
    ''' <summary>Checks that at least 1 applicable time is set.</summary>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Adds a warning to the problem if <see cref="IsApplicable"/> is true for 0 times.</remarks>
    Public Overridable Function CheckHasApplicableTimes(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The warning is logged both when every period has importance 0 and when the provider
        ' lists no periods at all.
        Dim times As IReadOnlySortedIndexSet(Of DateRange) = Me.myTimeProvider.EnumerateTimeframeRanges()
        Dim hasApplTime As Boolean = False
        For Each dr As DateRange In times
            If Me.IsApplicable(dr) Then
                hasApplTime = True
                Exit For
            End If
        Next
        If Not hasApplTime Then LOGENTMGR.AddEntryIf(ERRS.NO_APPLICABLE_TIMES, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()))
        Return errLog
    End Function
    ''' <summary>Extensibility check to allow for validation of usability</summary>
    ''' <param name="errLog">Custom log</param>
    ''' <returns>Log for the codes of Errors and Warnings found.</returns>
    ''' <remarks>Unlike normal Verify functions, this one does not stop as soon as an 
    ''' error is found, but searches for all errors and reports them all.
    ''' Does nothing if this dependency is not selected.</remarks>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' An unselected dependency skips every check, including the base ones.
        If Not Me.IsSelected Then Return errLog
        MyBase.VerifyUsability(errLog)

        ' Every check runs and adds to the same log. None of them stops at the first error.
        Me.CheckHasTarget(errLog)
        Me.CheckTargetIsSelected(errLog)
        Me.CheckHasTerms(errLog)
        Me.CheckTerms(errLog)
        Me.CheckForSelfReferences(errLog)
        Me.CheckForSameOptionReferences(errLog)
        Me.CheckForDuplicateTerms(errLog)
        Me.CheckHasApplicableTimes(errLog)

        Return errLog
    End Function

#End Region 'Validation

#Region "Comparison"
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim sdep As SuboptionDependency = TryCast(obj, SuboptionDependency)
        ' Equality of two dependencies is the = operator, so it compares target GUIDs and term
        ' lists.
        If sdep IsNot Nothing Then Return Me = sdep
        Return False
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim sDep As SuboptionDependency = TryCast(other, SuboptionDependency)
        If sDep Is Nothing Then Return False
        ' Either target may be Nothing. Targets are matched through idMap, so copies with
        ' different GUIDs can still compare equal.
        If Not Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Me._target, sDep._target, idMap) Then Return False
        If Me.myTerms.Count <> sDep.myTerms.Count Then Return False
        If Not Common.Entities.UtilFuncs.ItemListEquality(Of SuboptionDependencyTerm, SuboptionDependencyTerm)(
            Me.myTerms, sDep.myTerms, idMap, True) Then Return False
        Return MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim sDep As SuboptionDependency = TryCast(other, SuboptionDependency)
        If sDep Is Nothing Then Return False
        ' The targets must both be Nothing or both be set before their content is compared.
        If (Me._target Is Nothing) <> (sDep._target Is Nothing) Then Return False
        If Me._target IsNot Nothing AndAlso Not Me._target.NonGUIDEquals(sDep._target) Then Return False

        If Me.myTerms.Count <> sDep.myTerms.Count Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(
            Me.myTerms, sDep.myTerms, IUniquelyIdentified.NonGUIDComparer(Of SuboptionDependencyTerm).INSTANCE) Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function
    Public Shared Operator =(ByVal o1 As SuboptionDependency, ByVal o2 As SuboptionDependency) As Boolean
        If o1 Is o2 Then Return True
        ' The base ResponseFunction data must match first. Targets are then compared by GUID,
        ' and terms are compared in list order.
        If Not DirectCast(o1, ResponseFunction) = DirectCast(o2, ResponseFunction) Then Return False
        If o1._target Is Nothing Then
            If o2._target IsNot Nothing Then Return False
        Else
            If o2._target Is Nothing Then Return False
            If Not o1._target.GUIDEquals(o2._target) Then Return False
        End If

        If o1.myTerms.Count <> o2.myTerms.Count Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of SuboptionDependencyTerm, SuboptionDependencyTerm)(
            o1.myTerms, o2.myTerms, Nothing) Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal o1 As SuboptionDependency, ByVal o2 As SuboptionDependency) As Boolean
        Return Not o1 = o2
    End Operator
#End Region 'Comparison

#Region "IO"
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Guid.Empty is written when there is no target. On load, ResolveTermReferences treats
        ' Empty as "no target" and leaves _target as Nothing.
        into.AddGuid("TargetSuboptID", If(Me._target Is Nothing, Guid.Empty, Me._target.GUID))
        SerializeEntities(Of SuboptionDependencyTerm)(into, Me.myTerms, typeTag, errLog)
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' The loaded ID is held as pending, since the target suboption may not exist yet.
        ' ResolveTermReferences turns it into a reference later.
        Me._targetID = from.ExtractGuid("TargetSuboptID", Guid.Empty, errLog, Me.StringID)
        ' Terms are loaded with this dependency as their owner.
        DeserializeEntities(Of SuboptionDependencyTerm)(typeTag, from, errLog, Me.myTerms, False, Me)
        Return errLog
    End Function
#End Region 'IO

#Region "View Translation"
    ''' <summary>Gets an iterator through the terms in this relationship</summary>
    ''' <value>read-only</value>
    ''' <returns>iterator through the terms</returns>
    Public ReadOnly Property SuboptionTerms() As IKeyedCollectionWithUndo(Of Guid, SuboptionDependencyTerm)
        Get
            ' This returns the live undoable list itself, so changes made through it are
            ' tracked by undo.
            Return Me.myTerms
        End Get
    End Property
    ''' <summary>Generates an HTML description of the dependency</summary>
    ''' <param name="inHTML">(optional) If true, generates description in HTML else in plain text (default false)</param>
    ''' <returns>Text or HTML-formatted description of the dependency</returns>
    ''' <remarks>Used to describe a dependency in a way that is more easily grasped than typical descriptions</remarks>
    Public MustOverride Function Describe(Optional ByVal inHTML As Boolean = False) As String
#End Region 'View Translation
#End Region 'Methods

    ''' <summary>Determines if the option of a suboption and the owner of that option are selected</summary>
    ''' <param name="subOpt">Suboption to check</param>
    ''' <returns>True if the option of <paramref name="subOpt"/> is selected and its owner is selected.  False otherwise.</returns>
    Protected Function AreOwnersSelected(ByVal subOpt As TechnologySuboption) As Boolean
        ' A suboption counts only if its option is selected and, when that option belongs to a
        ' model, the model is selected too.
        Return subOpt.Option.IsSelected AndAlso IsOwnerSelected(subOpt.Option)
    End Function
    ''' <summary>
    ''' Checks that the owner of the option is selected if that owner is a model
    ''' </summary>
    ''' <param name="tecOpt">Option whose owner is checked</param>
    ''' <returns>The selection state of the owning model, or true if the owner is not a model</returns>
    Protected Function IsOwnerSelected(ByVal tecOpt As TechnologyOption) As Boolean
        Dim model As Model = TryCast(tecOpt.Owner, Model)
        If model IsNot Nothing Then
            Return model.IsSelected
        Else
            ' An option whose owner is not a Model has no model selection to honor, so it
            ' counts as selected.
            Return True
        End If
    End Function

    ''' <summary>
    ''' One broken term in one period, with its type and the term's suboption set. Equality
    ''' ignores suboption order.
    ''' </summary>
    Public Class Violation
        Implements IEquatable(Of Violation)
        Private ReadOnly _terms As HashSet(Of TechnologySuboption)
        Public ReadOnly Property Type As ViolationType
        Public ReadOnly Property DateRange As DateRange
        Public ReadOnly Property SuboptionTerms As IReadOnlyCollection(Of TechnologySuboption)
            Get
                Return Me._terms
            End Get
        End Property
        Protected Sub AddTerm(subOpt As TechnologySuboption)
            Me._terms.Add(subOpt)
        End Sub
        Public Overrides Function Equals(obj As Object) As Boolean
            Return Me.Equals(TryCast(obj, Violation))
        End Function
        Public Overloads Function Equals(other As Violation) As Boolean Implements IEquatable(Of Violation).Equals
            Return other IsNot Nothing AndAlso Me = other
        End Function
        Public Shared Operator =(v1 As Violation, v2 As Violation) As Boolean
            If v1 Is v2 Then Return True
            If v1.Type <> v2.Type Then Return False
            ' With equal counts, finding every suboption of v1 in v2 proves the two sets are
            ' the same.
            If v1._terms.Count <> v2._terms.Count Then Return False
            If v1.DateRange <> v2.DateRange Then Return False
            For Each subOpt As TechnologySuboption In v1._terms
                If Not v2._terms.Contains(subOpt) Then Return False
            Next
            Return True
        End Operator
        Public Shared Operator <>(v1 As Violation, v2 As Violation) As Boolean
            Return Not v1 = v2
        End Operator
        Public Sub New(type As ViolationType, dr As DateRange, Optional iTerms As IReadOnlyCollection(Of TechnologySuboption) = Nothing)
            Me.Type = type
            Me.DateRange = dr
            If iTerms IsNot Nothing Then
                Me._terms = New UIDHashSet(Of TechnologySuboption)(iTerms)
            Else
                ' Initial capacity is 10 suboptions.
                Me._terms = New UIDHashSet(Of TechnologySuboption)(10)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Violations grouped by period. Any input with no actual violations is stored as the
    ''' shared empty map.
    ''' </summary>
    Public Class ViolationAnalysis
        Public Shared ReadOnly EMPTY_VIOLATIONS As IReadOnlyDateRangeMap(Of IReadOnlyCollection(Of Violation)) = New DateRangeMap(Of IReadOnlyCollection(Of Violation))(True)
        Public ReadOnly Property Violations As IReadOnlyDateRangeMap(Of IReadOnlyCollection(Of Violation))
        Public ReadOnly Property Violations(inDr As DateRange) As IReadOnlyCollection(Of Violation)
            Get
                ' The period indexer reads straight from the stored map.
                Return Me.Violations()(inDr)
            End Get
        End Property
        Public ReadOnly Property Empty() As Boolean
            Get
                Return Violations.Count = 0
            End Get
        End Property
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder(1024)
            CreateViolationString(sb)
            Return sb.ToString()
        End Function
        Public Overloads Function ToString(inDr As DateRange) As String
            Dim sb As New StringBuilder(1024)
            CreateViolationString(Me.Violations(inDr), sb)
            Return sb.ToString()
        End Function
        Public Function ToHTMLString(Optional includeDates As Boolean = True) As String
            Dim sb As New StringBuilder(1024)
            CreateViolationString(sb, inHTML:=True, includeDates:=includeDates)
            Return sb.ToString()
        End Function
        Public Function ToHTMLString(inDr As DateRange) As String
            Dim sb As New StringBuilder(1024)
            CreateViolationString(Me.Violations(inDr), sb, inHTML:=True)
            Return sb.ToString()
        End Function
        Private Sub CreateViolationString(intoSB As StringBuilder, Optional lineLead As String = "", Optional inHTML As Boolean = False, Optional includeDates As Boolean = True)
            ' Each period's text is separated from the previous one by a blank line, made of
            ' two line breaks. Periods with no violations are skipped. When includeDates is
            ' true, the period's date range heads its block.
            If Me.Violations.Count = 0 Then Return
            Dim isFirst As Boolean = True
            For Each kvp As KeyValuePair(Of DateRange, IReadOnlyCollection(Of Violation)) In Me.Violations
                If kvp.Value.Count = 0 Then Continue For
                If Not isFirst Then
                    intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
                    intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
                End If
                If includeDates Then intoSB.Append(kvp.Key.ToString())
                Dim isFirstViol As Boolean = True
                For Each viol As Violation In kvp.Value
                    If includeDates OrElse Not isFirstViol Then intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
                    isFirstViol = False
                    CreateViolationString(viol, intoSB, lineLead, inHTML)
                Next
                isFirst = False
            Next
        End Sub
        Private Shared Sub CreateViolationString(viols As IReadOnlyCollection(Of Violation), intoSB As StringBuilder, Optional lineLead As String = "", Optional inHTML As Boolean = False)
            ' Each violation starts with its own line break, so the output begins with one.
            If viols.Count = 0 Then Return
            For Each viol As Violation In viols
                intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
                CreateViolationString(viol, intoSB, lineLead, inHTML)
            Next
        End Sub
        Private Shared Sub CreateViolationString(forViol As Violation, intoSB As StringBuilder, Optional lineLead As String = "", Optional inHTML As Boolean = False)
            ' Missing violations join suboptions with "or" because any one of them would
            ' satisfy the term. Incorrectly present violations join them with "and" because
            ' all of them present together break it.
            If forViol.Type = ViolationType.Missing Then
                CreateViolationString(forViol, "Missing:", "or", intoSB, lineLead, inHTML)
            Else
                CreateViolationString(forViol, "Incorrectly Present:", "and", intoSB, lineLead, inHTML)
            End If
        End Sub
        Private Shared Sub CreateViolationString(forViol As Violation, title As String, op As String, intoSB As StringBuilder, Optional lineLead As String = "", Optional inHTML As Boolean = False)
            intoSB.Append(title)
            ' The violation must hold at least one suboption, because Current is read after
            ' the first MoveNext without checking its result.
            Dim soEnumer As IEnumerator(Of TechnologySuboption) = forViol.SuboptionTerms.GetEnumerator()
            soEnumer.MoveNext()
            Dim NewLine As String = If(inHTML, "<br>", Environment.NewLine)
            ' In HTML the tab is replaced by five non-breaking spaces.
            Dim TAB As String = If(inHTML, "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
            ' Each suboption goes on its own indented line as "<suboption> of <option>".
            ' Example in text form: "Missing:", then a tab and "A of X -or- ", then a tab and
            ' "B of Y".
            intoSB.Append(NewLine).Append(lineLead).Append(TAB).Append(soEnumer.Current.StringID + " of " + soEnumer.Current.Option.StringID)
            Do While soEnumer.MoveNext
                intoSB.Append(" -").Append(op).Append("- ").Append(NewLine).Append(lineLead).Append(TAB).Append(soEnumer.Current.StringID + " of " + soEnumer.Current.Option.StringID)
            Loop
        End Sub
        Public Sub New(viols As IReadOnlyDateRangeMap(Of IReadOnlyCollection(Of Violation)))
            ' A null map, an empty map, or a map holding only empty lists is replaced by the
            ' shared empty map. Without this, Empty would report false for a map full of empty
            ' lists.
            If viols Is Nothing OrElse viols.Count = 0 Then
                Me.Violations = EMPTY_VIOLATIONS
            Else
                Dim allEMPTY As Boolean = True
                For Each val As IReadOnlyCollection(Of Violation) In viols.Values
                    If val.Count > 0 Then
                        allEMPTY = False
                        Exit For
                    End If
                Next
                Me.Violations = If(allEMPTY, EMPTY_VIOLATIONS, viols)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Compares violation lists item by item. It is used as the value comparer of the period
    ''' map in AnalyzeOnly.
    ''' </summary>
    Protected Class ViolationListComparer
        Implements IEqualityComparer(Of IReadOnlyCollection(Of Violation))
        Public Shared ReadOnly INSTANCE As New ViolationListComparer
        Public Overloads Function Equals(x As IReadOnlyCollection(Of Violation), y As IReadOnlyCollection(Of Violation)) As Boolean Implements IEqualityComparer(Of IReadOnlyCollection(Of Violation)).Equals
            Return Common.Collections.UtilFuncs.ItemListEquality(Of Violation, Violation)(x, y, Nothing)
        End Function

        Public Overloads Function GetHashCode(obj As IReadOnlyCollection(Of Violation)) As Integer Implements IEqualityComparer(Of IReadOnlyCollection(Of Violation)).GetHashCode
            If obj Is Nothing Then Return 0
            Return obj.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' Subclasses decide whether their terms must be present or absent, typically by calling
    ''' AnalyzeOnly.
    ''' </summary>
    Public MustOverride Function Analyze(ByVal upgConfig As SOSUpgradeConfiguration) As ViolationAnalysis

    ''' <summary>
    ''' Finds, per period, the terms that are violated given the upgrade configuration
    ''' </summary>
    ''' <param name="sosConfig">The upgrade configuration of the SOMap</param>
    ''' <param name="violType">Missing if the suboptions of a term must be present for the term to be satisfied;
    ''' IncorrectlyPresent if they must be absent.</param>
    ''' <returns>The analysis of all violations found, or an empty analysis if none.</returns>
    Public Overridable Function AnalyzeOnly(ByVal sosConfig As SOSUpgradeConfiguration, ByVal violType As ViolationType) As ViolationAnalysis
        ' With no target, an unselected target, or an unselected option or owning model, there
        ' is nothing to check and the shared empty analysis is returned.
        If Me.TargetSuboption Is Nothing OrElse Not Me.TargetSuboption.IsSelected OrElse Not AreOwnersSelected(Me.TargetSuboption) Then Return EMPTY_ANALYSIS
        Dim violations As DateRangeMap(Of IReadOnlyCollection(Of Violation)) = Nothing
        Dim target_ As TechnologySuboption = Me.TargetSuboption
        Dim myTimeProvider_ As ITimeframeProvider = myTimeProvider
        If Not target_.Option.IsSelected Then
            Dim zeroResp As New DateRangeMap(Of Double)(1, True)
            zeroResp.AddLastNoConflict(myTimeProvider_.DateRange, 0)
            Return EMPTY_ANALYSIS
        End If
        If Not target_.IsSelected Then
            Dim suboptList As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) =
                              If(target_.ParentSuboption Is Nothing, target_.Variants, target_.ParentSuboption.Variants)
            Dim otherSelectedSubopts As Boolean = False
            For Each subOpt As TechnologySuboption In suboptList
                If subOpt.IsSelected Then
                    otherSelectedSubopts = True
                    Exit For
                End If
            Next
            If Not otherSelectedSubopts Then
                Dim zeroResp As New DateRangeMap(Of Double)(1, True)
                zeroResp.AddLastNoConflict(myTimeProvider_.DateRange, 0)
                Return EMPTY_ANALYSIS
            End If
        End If
        Dim upgradeMap As IReadOnlyDateRangeMap(Of TechnologySuboption) = GetUpgrades(sosConfig, target_)
        Dim times As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider_.EnumerateTimeframeRanges()
        For Each term As SuboptionDependencyTerm In Me.SuboptionTerms
            For Each dr As DateRange In times
                If Not Me.IsApplicable(dr) Then Continue For
                Dim upgrade As TechnologySuboption = upgradeMap(dr)
                ' Terms are only checked in periods where the upgrade chosen for the target's
                ' option is the target's technology. In every other period the dependency
                ' cannot be broken.
                If Not target_.IsSameTechnology(upgrade) Then Continue For
                Dim termSatisfied As Boolean = False
                For Each subOpt As TechnologySuboption In term.Suboptions
                    Dim tmProvider As ITimeframeProvider = subOpt.InnerTimeProvider
                    ' A term suboption counts as absent in any period whose start falls
                    ' outside its own time provider's window, from StartDate inclusive to
                    ' EndDate exclusive. In that case no upgrade map is fetched. For Missing
                    ' such a suboption can never satisfy the term; for IncorrectlyPresent it
                    ' always does.
                    Dim upgMap As IReadOnlyDateRangeMap(Of TechnologySuboption) =
                        If(dr.Lower < tmProvider.StartDate OrElse Not dr.Lower < tmProvider.EndDate, Nothing, GetUpgrades(sosConfig, subOpt))
                    Dim upgradeOfTerm As TechnologySuboption = If(upgMap IsNot Nothing, upgMap(dr), Nothing)
                    Dim termUsesUpgrades As Boolean = (upgradeOfTerm IsNot Nothing AndAlso upgradeOfTerm.IsSameTechnology(subOpt))
                    ' For Missing, one present suboption satisfies the term, so the term's
                    ' suboptions are OR-ed. For IncorrectlyPresent, one absent suboption
                    ' satisfies it, so the term is broken only when all of them are present
                    ' together. This matches the "-or-" and "-and-" joiners used in the
                    ' violation text.
                    If violType = ViolationType.Missing Then
                        If termUsesUpgrades Then
                            termSatisfied = True
                            Exit For
                        End If
                    Else
                        If Not termUsesUpgrades Then
                            termSatisfied = True
                            Exit For
                        End If
                    End If
                Next
                If Not termSatisfied Then
                    ' The map is only created on the first violation. When nothing is violated
                    ' the shared empty analysis is returned without allocating.
                    If violations Is Nothing Then violations = New DateRangeMap(Of IReadOnlyCollection(Of Violation))(myTimeProvider_.NumTimeIntervals, ViolationListComparer.INSTANCE)
                    Dim violList As List(Of Violation) = Nothing
                    Dim existing As IReadOnlyCollection(Of Violation) = Nothing
                    ' Each period has one list, and every violated term in that period is
                    ' appended to it. The cast is valid because lists are only ever added to
                    ' this map by this method.
                    If Not violations.TryGetValueExact(dr, existing) Then
                        violList = New List(Of Violation)(myTimeProvider_.NumTimeIntervals)
                        violations.Add(dr, violList)
                    Else
                        violList = DirectCast(existing, List(Of Violation))
                    End If
                    ' The violation records the term's whole suboption set, not just the
                    ' suboptions that failed, so the text lists every alternative of the term.
                    violList.Add(New Violation(violType, dr, term.Suboptions))
                End If
            Next
        Next
        If violations IsNot Nothing Then violations.Reduce()
        Return If(violations Is Nothing, EMPTY_ANALYSIS, New ViolationAnalysis(violations))
    End Function

    ''' <summary>
    ''' Acts to do the response function call and generate a response depending on
    ''' whether or not the suboptions of the terms are present and whether that is indicative of "goodness" or "badness"
    ''' </summary>
    ''' <param name="sosConfig">The upgrade configuration of the SOMap</param>
    ''' <param name="mustBePresent">true indicates that the suboptions of the term must be present in another suboption beginning in the
    ''' same period for the relationship to be deemed satisfied.
    ''' false indicates that the suboptions of the term must NOT be present in another suboption beginning in the same period for the
    ''' relationship to be deemed satisfied.</param>
    ''' <returns>The response</returns>
    ''' <remarks>
    ''' Each term represents a bad situation so that for 1 term to be true, all suboptions of the dependency must be present 
    ''' at the same time.  This is not the same thing as saying that all terms must be true in the same time period.
    ''' If all terms are always true together, then the relationship is really just one individual term and the other
    ''' terms are merely vacuous.
    ''' In this procedure, every term and every period is checked anew by first checking that the target is selected.
    ''' If the target is selected then for each term and each time, each suboption is checked to see if its technology's upgraded
    ''' version is selected at the corresponding time.  If no suboption of a term satisfies the requirement, then the
    ''' response is incremented for the given period.  In the end, the Response for all time periods is returned.</remarks>
    Protected Overridable Function EvaluateOnly(ByVal sosConfig As SOSUpgradeConfiguration, ByVal mustBePresent As Boolean) As Response
        ' Requires a target. The first use of target_ below dereferences it without a null
        ' check.
        Dim target_ As TechnologySuboption = Me.TargetSuboption
        Dim myTimeProvider_ As ITimeframeProvider = myTimeProvider
        Dim myDR As DateRange = myTimeProvider_.DateRange
        ' When the target's option is unselected, the dependency cannot apply, and the
        ' response is 0 over the whole range.
        If Not target_.Option.IsSelected Then
            Dim zeroResp As New DateRangeMap(Of Double)(1, True)
            zeroResp.AddLastNoConflict(myDR, 0)
            Return New Response(Nothing, zeroResp, Double.NegativeInfinity)
        End If
        ' An unselected target still counts as long as another variant of the same technology
        ' is selected. Only when none is selected does the response drop to 0.
        If Not target_.IsSelected Then
            Dim otherSelectedSubopts As Boolean = False
            Dim suboptList As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) =
                              If(target_.ParentSuboption Is Nothing, target_.Variants, target_.ParentSuboption.Variants)
            For Each subOpt As TechnologySuboption In suboptList
                If subOpt.IsSelected Then
                    otherSelectedSubopts = True
                    Exit For
                End If
            Next
            If Not otherSelectedSubopts Then
                Dim zeroResp As New DateRangeMap(Of Double)(1, True)
                zeroResp.AddLastNoConflict(myDR, 0)
                Return New Response(Nothing, zeroResp, Double.NegativeInfinity)
            End If
        End If
        Dim upgradeMap As IReadOnlyDateRangeMap(Of TechnologySuboption) = GetUpgrades(sosConfig, target_)
        Dim times As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider_.EnumerateTimeframeRanges()
        ' Starts at 0 across the whole modeling range, so periods that are skipped or fully
        ' satisfied report 0.
        Dim triggerResp As New DateRangeMap(Of Double)(times.Count, True)
        triggerResp.AddLastNoConflict(myDR, 0)
        For Each term As SuboptionDependencyTerm In Me.myTerms
            For Each dr As DateRange In times
                If Not Me.IsApplicable(dr) Then Continue For
                Dim upgrade As TechnologySuboption = upgradeMap(dr)
                If Not target_.IsSameTechnology(upgrade) Then Continue For
                Dim allUpgradesUsed As Boolean = False
                For Each subOpt As TechnologySuboption In term.Suboptions
                    Dim upgradeOfTerm As TechnologySuboption = Nothing
                    Dim tmProvider As ITimeframeProvider = subOpt.InnerTimeProvider
                    ' This is the same window rule as AnalyzeOnly: outside the suboption's own
                    ' time range it is treated as not upgraded.
                    If dr.Lower >= tmProvider.StartDate AndAlso dr.Lower < tmProvider.EndDate Then
                        Dim upgMap As IReadOnlyDateRangeMap(Of TechnologySuboption) = Me.GetUpgrades(sosConfig, subOpt)
                        If upgMap IsNot Nothing Then upgradeOfTerm = upgMap(dr)
                    End If
                    Dim termUsesUpgrades As Boolean = (upgradeOfTerm IsNot Nothing AndAlso upgradeOfTerm.IsSameTechnology(subOpt))
                    ' mustBePresent = True follows the same rule as ViolationType.Missing, and
                    ' False follows IncorrectlyPresent.
                    If mustBePresent Then
                        If termUsesUpgrades Then
                            allUpgradesUsed = True
                            Exit For
                        End If
                    Else
                        If Not termUsesUpgrades Then
                            allUpgradesUsed = True
                            Exit For
                        End If
                    End If
                Next
                If Not allUpgradesUsed Then
                    ' The response in a period is the number of terms broken in it. Example:
                    ' with 3 terms of which 2 are unsatisfied in one period, that period
                    ' scores 2 and the others score 0.
                    triggerResp(dr) = triggerResp(dr) + 1
                End If
            Next
        Next
        Dim response As New Response(Nothing, triggerResp, Double.NegativeInfinity)
        Return response
    End Function

    ''' <summary>Finds the upgrades of the option of a suboption</summary>
    ''' <param name="from">Parent upgrade configuration</param>
    ''' <param name="for">suboption for which to find upgrade(s)</param>
    ''' <returns>The map of upgrades for the specified suboption</returns>
    ''' <remarks>Uses <see cref="GetUpgrades(SOSUpgradeConfiguration, TechnologyOption)"/> with <see cref="TechnologySuboption.Option"/> of <paramref name="for"/></remarks>
    Protected Function GetUpgrades(ByVal from As SOSUpgradeConfiguration, ByVal [for] As TechnologySuboption) As IReadOnlyDateRangeMap(Of TechnologySuboption)
        Return GetUpgrades(from, [for].Option)
    End Function
    ''' <summary>Replaces SOS <see cref="TechnologyOption"/>s by their upgraded equivalents</summary>
    ''' <param name="from">Parent upgrade configuration</param>
    ''' <param name="for">option for which to find upgrade(s)</param>
    ''' <returns>The map of upgrades for the specified option, or Nothing if none is found</returns>
    ''' <remarks>Generally speaking, per-model upgrades are usually possible in <see cref="ModelUpgradeConfiguration"/>
    ''' but overridden in <see cref="SOSUpgradeConfiguration"/>.  Therefore, for an SOS option, no upgrades may be found in
    ''' <see cref="ModelUpgradeConfiguration"/>.</remarks>
    Protected Function GetUpgrades(ByVal from As SOSUpgradeConfiguration, ByVal [for] As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption)
        Dim retVal As IReadOnlyDateRangeMap(Of TechnologySuboption) = Nothing
        ' SOS options are looked up directly in the SOS configuration.
        Dim sosOpt As SOSTechnologyOption = TryCast([for], SOSTechnologyOption)
        If sosOpt IsNot Nothing Then
            'If is SOS option, give upgrade for the universal shared option (no model upgrades possible)
            Dim upMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = Nothing
            If from.GetUpgradeMaps().TryGetValue(sosOpt, upMap) Then
                ' The typed map is exposed as a map of TechnologySuboption without building a
                ' new map.
                retVal = New DateRangeMapBaseView(Of SOSTechnologySuboption, TechnologySuboption)(upMap)
            End If
        Else
            ' A shared model option uses the upgrade map of its Parent SOS option.
            Dim sharedOpt As SharedModelTechnologyOption = TryCast([for], SharedModelTechnologyOption)
            If sharedOpt IsNot Nothing Then
                Dim upMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = Nothing
                If from.GetUpgradeMaps.TryGetValue(sharedOpt.Parent, upMap) Then
                    retVal = New DateRangeMapBaseView(Of SOSTechnologySuboption, TechnologySuboption)(upMap)
                End If
            Else
                Dim modOpt As ModelTechnologyOption = TryCast([for], ModelTechnologyOption)
                If modOpt IsNot Nothing Then
                    Dim modConfig As ModelUpgradeConfiguration = Nothing
                    ' A model option without a configuration for its model returns Nothing,
                    ' which means no upgrades.
                    If Not from.ModelUpgradeConfigs.TryGetValue(modOpt.Model, modConfig) Then
                        Return retVal
                    End If
                    Dim upMap As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = Nothing
                    If modConfig.GetUpgradeMaps().TryGetValue(modOpt, upMap) Then
                        retVal = New DateRangeMapBaseView(Of ModelTechnologySuboption, TechnologySuboption)(upMap)
                    End If
                Else
                    ' Any other option type is unsupported and throws instead of returning
                    ' Nothing.
                    Throw New ApplicationError("Attempt to extract upgrades for option of type " & [for].GetType().ToString() & " failed due to unknown option type.")
                End If
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Resolves GUID references to TechnologySuboption references in all terms
    ''' and the target suboption of the dependency itself
    ''' </summary>
    ''' <typeparam name="TermT">Type of suboption contained in the relationship terms</typeparam>
    ''' <param name="termList">Collection of suboption terms at the top of the provider chain</param>
    ''' <param name="resolveFunc">Function to transform GUIDs referred to by this function into resolvable GUIDs.
    '''       This argument provides a resolution point when some other layer, such as variant extractors, are 
    '''       customizing keys for resolvability in this collection.</param>
    ''' <returns>
    ''' 0 for success.
    ''' Non-zero if cannot resolve some reference.
    ''' </returns>
    Protected Overridable Function ResolveTermReferences(Of TermT As TechnologySuboption)(termList As IReadOnlyKeyedCollection(Of Guid, TermT), _
                                                                             Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As Integer
        ' When no converter is given, NullConverter is used.
        If resolveFunc Is Nothing Then resolveFunc = AddressOf NullConverter(Of Guid, Guid)
        Dim retVal As Integer = 0
        For Each term As SuboptionDependencyTerm In Me.myTerms
            ' Failures from all terms and from the target are summed. Example: 2 unresolved
            ' term references plus an unresolved target returns 3.
            retVal += term.ResolveSuboptionReferences(termList, resolveFunc)
        Next
        ' Guid.Empty means nothing is pending, either because the target is already resolved
        ' or because none was ever stored. In that case _target is left as it is.
        If Me._targetID = Guid.Empty Then Return retVal
        Dim targ As TermT = Nothing
        ' The stored ID goes through resolveFunc before lookup, so a caller can remap keys,
        ' for example for variants.
        If Not termList.TryGetItem(resolveFunc(Me._targetID), targ) Then
            ' A failed lookup leaves _targetID set, so VerifyAllTermsResolved will later
            ' report CANT_RESOLVE_TARGET with that ID.
            Return retVal + 1
        End If
        Me._target = targ
        ' Clearing the pending ID marks the target as resolved, so a repeat call leaves
        ' _target unchanged.
        Me._targetID = Guid.Empty
        Return retVal
    End Function
    Protected Function VerifyAllTermsResolved(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each term As SuboptionDependencyTerm In Me.myTerms
            term.VerifyAllTermsResolved(errLog)
        Next
        ' A nonzero pending ID means the target could not be resolved.
        If Me._targetID <> Guid.Empty Then
            LOGENTMGR.AddEntryIf(ERRS.CANT_RESOLVE_TARGET, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString), Me._targetID.ToString())
        End If
        Return errLog
    End Function

#Region "Change termination"
#Region "Technology Option Removed"
    Protected Sub OnOptionRemoved(ByVal tecOpt As TechnologyOption, ByVal undos As IUndoPack)
        ' Removing an option cascades to each of its suboptions.
        For Each subOpt As TechnologySuboption In tecOpt.Suboptions
            OnSuboptionRemoved(subOpt, undos)
        Next
    End Sub

    Protected Sub OnSuboptionRemoved(ByVal subOpt As TechnologySuboption, ByVal undos As IUndoPack)
        ' Terms are collected first and removed afterwards, because removing from myTerms
        ' while enumerating it would break the loop. Any term left with no suboptions is
        ' dropped, and every step is recorded in undos.
        Dim toRemove As New List(Of SuboptionDependencyTerm)(Me.myTerms.Count)
        For Each term As SuboptionDependencyTerm In Me.myTerms
            term.Suboptions.Remove(subOpt, undos)
            If term.Suboptions.Count = 0 Then toRemove.Add(term)
        Next
        For Each term As SuboptionDependencyTerm In toRemove
            Me.myTerms.Remove(term, undos)
        Next
        If Me._target Is Nothing Then Exit Sub
        ' When the removed suboption is the target, the target is cleared through the undoable
        ' indexer so the change can be undone.
        If subOpt.GUIDEquals(Me._target) Then TargetSuboption(undos) = Nothing : Exit Sub
    End Sub
#End Region 'Technology Option Removed
#End Region 'Change Termination

#Region "GUID Resolution"
#Region "Target Suboption"
    Private _targetID As Guid
#End Region 'Target Suboption
#Region "Term List"

    Private Sub me_AddedDependencyTerm(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles Me.AddedDependencyTerm
        ' While a term is in the list, its renames are checked for uniqueness against the
        ' other terms.
        AddHandler args.Item.ChangingStringID, AddressOf depTerm_ChangingStringID
    End Sub

    Private Sub me_RemovedDependencyTerm(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles Me.RemovedDependencyTerm
        ' The handler is detached on removal, so a removed term's later renames are no longer
        ' checked against this list.
        RemoveHandler args.Item.ChangingStringID, AddressOf depTerm_ChangingStringID
    End Sub

    Private Sub TieAllCollections()
        TieObservableCollectionOfEntityWithUndo(Of Guid, SuboptionDependency, SuboptionDependencyTerm)(
            Me, Me.myTerms, "DependencyTerms", "DependencyTerm",
            Function() New SuboptionDependencyTerm(Me, GenerateTempName(Of SuboptionDependencyTerm)("Dependency Term", 1, Me.myTerms)))
    End Sub

    Private Sub depTerm_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' The context is set before the uniqueness check, so accepted and canceled renames
        ' both carry it.
        args.Context = "Dependency term name change"
        ' A duplicate name cancels the rename with a data-error reason.
        If Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.NewValue, who, Me.myTerms) Then
            args.CancelWithReason("Dependency term names must be unique and one with the name """ & args.NewValue & """ already exists in " & Me.GetTypeAndIDString() & ".", LogCategories.Error)
        End If
    End Sub

#End Region 'Term List
#End Region 'GUID Resolution
End Class
