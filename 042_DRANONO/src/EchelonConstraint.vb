''' <summary>
''' Represents constraints imposed by hardware at the echelon level
''' </summary>
<Common.Util.TypeNameAttribute("echelon constraint")>
Public Class EchelonConstraint
  Inherits Constraint
  Implements IEchelonEntity


#Region "Private Fields"

#End Region ' Private Fields

#Region " CONSTRUCTORS "

  ' DESIGN NOTE:
  ' Constructors must initialize field values.  They then call initialization methods corresponding to those
  ' in this class.  Those methods will then in turn call their corresponding base class methods which NOT
  ' only initialize data on that base class but also call the initialization methods of their base class
  ' and so on all the way up the inheritance chain.  Order of initialization calls is from highest base
  ' class to the most derived.  This order is so that base classes get initialized before their derived
  ' methods have to do work. Because of this, it is important that initialization methods not relie upon
  ' the class being in a fully state or calling methods / properties that may rely upon this.  Initialization
  ' methods should only concern themselves with initializing the state of the members for their specific class.

  Public Sub New(ByVal ech As Echelon)
    ' Delegates to the full constructor with an empty name and units, MINIMIZE improvement, period
    ' and cumulative responses on, single-value responses off and internal evaluation, so a bare
    ' echelon is enough to build a usable default constraint.
    Me.New(ech, String.Empty, "", DRANONO.ImprovementType.MINIMIZE, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
  End Sub
  'constructor

  ''' <summary>
  ''' Fully specifies and instantiates a new EchelonConstraint to belong to the indicated echelon.
  ''' </summary>
  ''' <param name="name"></param>
  ''' <param name="units"></param>
  ''' <param name="usePeriodResps"></param>
  ''' <param name="useCumulativeResps"></param>
  ''' <param name="useSingleValResps"></param>
  '''<param name="improvementType"></param>
  ''' <param name="evalMode"></param>
  Public Sub New(ByVal ech As Echelon, ByVal name As String, Optional ByVal units As String = "", _
                 Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE, _
                 Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True, _
                 Optional ByVal useSingleValResps As Boolean = False, _
                 Optional ByVal evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    ' The echelon is both the owner and the source of the SystemOfSystems handed to the base
    ' class, so ech must not be Nothing: it is dereferenced before any field of this class is set.
    MyBase.New(ech, ech.SystemOfSystems, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)

    ' Assigning the WithEvents field attaches the Handles-clause handlers below
    ' (RemovedOwnedModel, RemovedSubechelon) to this echelon; mySOS is read back from the same
    ' echelon, so both fields always agree with what the base constructor received.
    Me.myEchelon = ech
    mySOS = myEchelon.SystemOfSystems


    'populate Default Response Data structures
    InstallAllDefaultResponseData()

  End Sub
  'end overload constructor

  ''' <summary>
  ''' Provides a copy constructor that is used in tandem by Clone methods.
  ''' </summary>
  ''' <param name="copy">The EchelonConstraint object to be copied</param>
  ''' <param name="copyUID">True to make the copy have the same UID as the original, false (default) 
  ''' to give it a unique UID</param>
  'Just to be safe; I will change it to be protected if needed later
  Public Sub New(ByVal copy As EchelonConstraint, ByVal forEch As Echelon, Optional ByVal copyUID As Boolean = True)
    ' Copy constructor. The base class copies the shared constraint data; this class then decides
    ' whether the contributor lists can be shared object-for-object or must be rebuilt later from
    ' IDs, depending on whether the target echelon is the source's own echelon.
    MyBase.New(copy, forEch, forEch.SystemOfSystems, copyUID)

    ' Setting myEchelon here, as in the other constructor, hooks this copy to the target echelon's
    ' removal events rather than the source's.
    Me.myEchelon = forEch
    mySOS = myEchelon.SystemOfSystems

    'if same echelon
    If (forEch Is copy.myEchelon) Then
      'add consts
      For Each modCon In copy.myContribModCons
        ' Same echelon: the contributors are the very same constraint objects owned by that
        ' echelon's models and sub-echelons, so they are added directly. Each Add goes through the
        ' list's events and the handlers further down.
        Me.myContribModCons.Add(modCon)
      Next
      For Each echCon In copy.myContribEchCons
        Me.myContribEchCons.Add(echCon)
      Next
    Else
      ' Different echelon: the source's contributors belong to another structure and cannot be
      ' reused, so only (owner GUID, constraint GUID) pairs are recorded. ResolveAllReferences
      ' later looks them up in the new echelon's own models and sub-echelons.
      _resDat = New ResolveData()
      _resDat.ModConToResolve = New Common.Collections.LinkedList(Of Common.Util.Pair(Of Guid, Guid))()
      'get all our model constraint owner ids and ourselves to resolve
      For Each modCon In copy.myContribModCons
        ' First holds the owning model's GUID and Second the constraint's GUID;
        ' ResolveAllReferences reads them in that order.
        _resDat.ModConToResolve.Add(Common.Util.UtilFuncs.MakePair(modCon.Model.GUID, modCon.GUID))
      Next
      _resDat.EchConToResolve = New Common.Collections.LinkedList(Of Common.Util.Pair(Of Guid, Guid))()
      'get all our echelon constraint owner ids and ourselves to resolve
      For Each echCon In copy.myContribEchCons
        ' For echelon contributors, First is the sub-echelon's GUID, which ResolveAllReferences
        ' searches for among myEchelon.Subechelons.
        _resDat.EchConToResolve.Add(Common.Util.UtilFuncs.MakePair(echCon.myEchelon.GUID, echCon.GUID))
      Next
    End If
  End Sub

  ''' <summary>
  ''' Overload shortcut to the real copy constructor using a reference constructor for their 'forModel'
  ''' 'forSOS', and 'copyUID' parameters
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID"></param>
  Public Sub New(ByVal copy As EchelonConstraint, Optional ByVal copyUID As Boolean = False)
    ' Copies into the same echelon, so the shared-contributor branch always runs. Note that
    ' copyUID defaults to False here but True in the three-argument overload.
    Me.New(copy, copy.myEchelon, copyUID)
  End Sub

#End Region

#Region " Public Properties "
  ''' <summary>
  ''' WithEvents so that assigning a new echelon moves the Handles-clause subscriptions along with
  ''' it, and setting Nothing in Detach unhooks them.
  ''' </summary>
  Protected WithEvents myEchelon As Echelon
  Protected WithEvents mySOS As SystemOfSystems
  Public ReadOnly Property Echelon As Echelon Implements IEchelonEntity.Echelon
    Get
      Return myEchelon
    End Get
  End Property
  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IEchelonEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of EchelonConstraint)(Me, "Name")
    End Get
  End Property

#Region " LOGGING "
  ''' <summary>
  ''' One shared manager for every instance, keyed by the Integer values of ERRS; prototypes are
  ''' installed once by the shared constructor.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of Integer)(GetType(EchelonConstraint), False)

  ''' <summary>
  ''' Codes for the log entries this class can emit; each value indexes a prototype in LOGENTMGR.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_CONTRIBUTORS = 0
  End Enum

  ''' <summary>
  ''' Runs once, before the type is first used, so the prototype is in place before any
  ''' CheckContributingConstraints call. The message has two placeholders: {0} is the constraint's
  ''' type and ID and {1} is the owning echelon's path, matching the two descriptions in the last
  ''' argument.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_CONTRIBUTORS) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error, _
      "{0} of {1} is marked for internal evaluation and is not contributed to by " & _
      "any model or sub-echelon constraints.  Therefore its value cannot be affected by any optimization.", _
      "The indicated constraint is internally evaluated and is not contributed to by any subordinate " & _
      "constraints.  The only means of effecting an internally evaluated echelon constraint is by " & _
      "having it affected by subechelon and\or owned model constraints.  To fix this error, assign " & _
      "1 or more subordinate constraints as contributors to this constraint or evaluate it " & _
      "externally.", _
      New String() {"The type and name of the constraint.", "The type and name of the echelon " & _
                    "that owns the constraint."})
    ' Checked after the prototype is registered, on the manager built for this type.
    LOGENTMGR.AssertEntityType(GetType(EchelonConstraint))
  End Sub

  ''' <summary>
  ''' Base prototypes go in first, then this class's, so a caller gathering prototypes from a
  ''' derived instance gets the whole chain.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers the base Constraint entries before this class's own, mirroring the order used in
  ''' GetEntryPrototypes.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As Common.Logging.LogEntryRegistry(Of Integer, String))
    Constraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region ' LOGGING

#Region " Contributing "

#End Region ' Contributing

#Region " Contributing Constraints "

#Region " Events "

  ''' <summary>
  ''' Each contributor list gets four stages per operation: a pre-change event, an after event, a
  ''' done event carrying an undo pack, and a canceled event. The add and remove events are raised
  ''' by the collection handlers further down; the handlers at the end of the class subscribe to
  ''' this class's own Added and Removed events to manage listeners.
  ''' </summary>
  Public Event AddingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
  Public Event AfterAddingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
  Public Event AddedContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint))
  Public Event AddContributingModelConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint))
  Public Event RemovingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
  Public Event AfterRemovingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
  Public Event RemovedContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint))
  Public Event RemoveContributingModelConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint))
  Public Event MovingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
  Public Event AfterMovingContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
  Public Event MovedContributingModelConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint))
  Public Event MoveContributingModelConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint))
  Public Event AddingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of EchelonConstraint))
  Public Event AfterAddingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of EchelonConstraint))
  Public Event AddedContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint))
  Public Event AddContributingEchelonConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyListCanceledEventArgs(Of EchelonConstraint))
  Public Event RemovingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of EchelonConstraint))
  Public Event AfterRemovingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyingListEventArgs(Of EchelonConstraint))
  Public Event RemovedContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint))
  Public Event RemoveContributingEchelonConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Events.ModifyListCanceledEventArgs(Of EchelonConstraint))
  Public Event MovingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovingListItemEventArgs(Of EchelonConstraint))
  Public Event AfterMovingContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovingListItemEventArgs(Of EchelonConstraint))
  Public Event MovedContributingEchelonConstraint As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MovedListItemWithUndoEventArgs(Of EchelonConstraint))
  Public Event MoveContributingEchelonConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of EchelonConstraint, Common.Databinding.MoveListItemCanceledEventArgs(Of EchelonConstraint))

#End Region ' Events

  ''' <summary>
  ''' The observable keyed collection of model constraints that contribute to this echelon constraint
  ''' </summary>
  Private WithEvents myContribModCons As New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)(8, Common.Collections.SortType.Default)
  ''' <summary>
  ''' The observable keyed collection of echelon constraints that contribute to this echelon constraint
  ''' </summary>
  Private WithEvents myContribEchCons As New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)(8, Common.Collections.SortType.Default)
  ''' <summary>
  ''' Returns the live list rather than a copy. Additions and removals made through this property
  ''' raise the list's events and so run this class's handlers, including listener bookkeeping.
  ''' </summary>
  Public ReadOnly Property ContributingModelConstraints As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
    Get
      Return myContribModCons
    End Get
  End Property
  Public ReadOnly Property ContributingEchelonConstraints As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, EchelonConstraint)
    Get
      Return myContribEchCons
    End Get
  End Property

  ''' <summary>
  ''' Only flags a constraint that is selected, internally evaluated and has no model or echelon
  ''' contributors at all. For example, selected, Internal, with 0 and 0 contributors gives one
  ''' NO_CONTRIBUTORS entry; a single model contributor, External mode or an unselected constraint
  ''' gives none.
  ''' </summary>
  Public Overridable Function CheckContributingConstraints(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If (IsSelected AndAlso EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal AndAlso _
        ContributingModelConstraints.Count = 0 AndAlso ContributingEchelonConstraints.Count = 0) Then
      ' The two strings fill the prototype's placeholders: this constraint's type and ID with the
      ' first letter capitalised, then the full type-and-ID path of the owning echelon.
      LOGENTMGR.AddEntryIf(ERRS.NO_CONTRIBUTORS, errLog, Me, TMODriver.LogEntryRegistry, _
                           Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), myEchelon.GetFullTypeAndIDPath())
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' An unselected constraint skips every check, including the base class's. For a selected one the
  ''' contributor check runs first and its log is passed into the base verification, so both sets of
  ''' entries collect in one log.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If (Me.IsSelected = False) Then Return errLog
    Return MyBase.VerifyUsability(CheckContributingConstraints(errLog))
  End Function

#End Region ' Contributing Constraints

#End Region ' Public Properties

#Region " Public Methods "

#Region " Contributings "

#Region " Resolve and Verify Methods "

  ''' <summary>
  ''' Holds (owner GUID, constraint GUID) pairs that still have to be turned into object references.
  ''' It is filled by the cross-echelon copy constructor or by Deserialize, and drained by
  ''' ResolveAllReferences.
  ''' </summary>
  Private Class ResolveData
    Public ModConToResolve As Common.Collections.ICollection(Of Common.Util.Pair(Of Guid, Guid))
    Public EchConToResolve As Common.Collections.ICollection(Of Common.Util.Pair(Of Guid, Guid))
  End Class
  ''' <summary>
  ''' Nothing means no references are pending. ResolveAllReferences and VerifyAllReferencesResolved
  ''' both set it back to Nothing once both queues are empty.
  ''' </summary>
  Private _resDat As ResolveData

  ''' <summary>
  ''' Turns pending ID pairs into contributor references: each pair finds its owner first, then the
  ''' constraint inside that owner. Pairs that resolve are dropped from the queue, and the rest stay
  ''' so VerifyAllReferencesResolved can report them. Calling it again retries only what is still
  ''' pending.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    'if not defined then no resolution needed, exit
    If (_resDat Is Nothing) Then Return

    'deal with model const
    If (Not _resDat.ModConToResolve Is Nothing) Then

      ' Resolved pairs are gathered in a separate list and removed after the loop, because
      ' removing from the collection while enumerating it would break the For Each.
      Dim resolvedPairs As New Common.Collections.List(Of Common.Util.Pair(Of Guid, Guid))(_resDat.ModConToResolve.Count)

      For Each resolvePair In _resDat.ModConToResolve
        Dim modRef As Model = Nothing
        ' The model is searched for only among this echelon's OwnedModels, using the stored GUID
        ' after passing it through mySOS.ResolveID.
        Dim resolved As Boolean = UtilFuncs.ResolveReference(myEchelon.OwnedModels, mySOS.ResolveID(resolvePair.First), modRef, Me)
        ' If the model resolves but is unselected, resolved stays True and the constraint is not
        ' added. The pair is still counted as resolved and leaves the queue, so unselected models
        ' quietly drop their contributors.
        If (resolved AndAlso modRef.IsSelected) Then
          Dim modConRef As ModelConstraint = Nothing
          ' The constraint GUID is passed through the model's own ResolveID and searched for in
          ' that model's Constraints.
          resolved = UtilFuncs.ResolveReference(modRef.Constraints, modRef.ResolveID(resolvePair.Second), modConRef, Me)
          If (resolved) Then myContribModCons.Add(modConRef)
        End If

        If (resolved) Then
          resolvedPairs.Add(resolvePair)
        End If
      Next
      For Each resolvedPair In resolvedPairs
        _resDat.ModConToResolve.Remove(resolvedPair)
      Next

      'clear it if all resolved
      If (_resDat.ModConToResolve.Count = 0) Then _resDat.ModConToResolve = Nothing
    End If

    'deal with ech const
    If (Not _resDat.EchConToResolve Is Nothing) Then

      ' Same gather-then-remove pattern as the model branch, for the same enumeration reason.
      Dim resolvedPairs As New Common.Collections.List(Of Common.Util.Pair(Of Guid, Guid))(_resDat.EchConToResolve.Count)

      For Each resolvePair In _resDat.EchConToResolve
        Dim ech As Echelon = Nothing
        ' Only direct sub-echelons of this echelon are searched. Unlike the model branch, the
        ' owner's selection state is not checked before the constraint is added.
        Dim resolved As Boolean = UtilFuncs.ResolveReference(myEchelon.Subechelons, myEchelon.ResolveID(resolvePair.First), ech, Me)
        If (resolved) Then
          Dim echConRef As EchelonConstraint = Nothing
          resolved = UtilFuncs.ResolveReference(ech.Constraints, ech.ResolveID(resolvePair.Second), echConRef, Me)
          If (resolved) Then myContribEchCons.Add(echConRef)
        End If
        If (resolved) Then
          resolvedPairs.Add(resolvePair)
        End If
      Next
      For Each resolvedPair In resolvedPairs
        _resDat.EchConToResolve.Remove(resolvedPair)
      Next

      'clear it if all resolved
      If (_resDat.EchConToResolve.Count = 0) Then _resDat.EchConToResolve = Nothing
    End If

    'dump _resDat if empty
    If (_resDat.EchConToResolve Is Nothing AndAlso _resDat.ModConToResolve Is Nothing) Then _resDat = Nothing

    ' Base references are resolved after this class's own, so any state the base needs is handled
    ' last.
    MyBase.ResolveAllReferences()

  End Sub

  'verify fully resovled
  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' The base verification runs first, so its entries come before this class's in the returned
    ' log.
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    'if not defined then no resolution needed, exit
    If (_resDat Is Nothing) Then Return errLog

    'if both empty dioe
    If (_resDat.EchConToResolve Is Nothing AndAlso _resDat.ModConToResolve Is Nothing) Then
      ' Both queues are empty, so the holder is dropped, which also makes later calls return
      ' early.
      _resDat = Nothing
      Return errLog
    End If

    If (Not _resDat.ModConToResolve Is Nothing) Then
      ' Builds one message listing every unresolved pair on its own tab-indented line, constraint
      ' GUID first and owning model GUID second, the reverse of how the pair is stored.
      Dim msg As String = "The following contributing model constraint entries could not be resolved for " & _
                          GetTypeAndIDString() & ":" & _
                          System.Environment.NewLine
      For Each pair In _resDat.ModConToResolve
        msg &= vbTab & """" & pair.Second.ToString() & """ owned by model with id """ & _
               pair.First.ToString() & """." & System.Environment.NewLine
      Next

      ' Logged under the Information category rather than as an error, so unresolved contributors
      ' alone do not add an Error entry here.
      errLog.AddEntry(Common.Logging.LogCategories.Information, msg, Nothing)
    End If
    If (Not _resDat.EchConToResolve Is Nothing) Then
      Dim msg As String = "The following contributing echelon constraint entries could not be resolved for " & _
                          GetTypeAndIDString() & ":" & _
                          System.Environment.NewLine
      For Each pair In _resDat.EchConToResolve
        msg &= vbTab & """" & pair.Second.ToString() & """ owned by echelon with id """ & _
               pair.First.ToString() & """." & System.Environment.NewLine
      Next

      ' Same reporting as the model branch, one Information entry listing every unresolved echelon
      ' contributor.
      errLog.AddEntry(Common.Logging.LogCategories.Information, msg, Nothing)
    End If

    Return errLog
  End Function

#End Region ' Resolve and Verify Methods

#Region " TIEvaluatable implementation "

  ''' <summary>
  ''' Builds this constraint's response by summing its contributors' responses. Period and
  ''' cumulative maps are merged with Response.MergeByAdd, and single values are added up. It
  ''' returns Nothing when no configuration is given or the configuration has no response set for
  ''' this echelon.
  ''' </summary>
  Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
    If (config Is Nothing) Then Return Nothing
    'get the set for this echelon
    Dim respSet As EchelonResponseSet = Nothing
    If Not config.EchelonResponses.TryGetValue(Me.myEchelon, respSet) Then Return Nothing
    Dim resThatEval As Response
    ' The timeframe supplies both the number of intervals for sizing the maps and the date range
    ' they cover.
    Dim timeSpan = TimeframeProvider

    ' Both maps start as one zero-valued entry spanning the whole date range, so every MergeByAdd
    ' adds onto zero. With no contributors the result is zero across the range.
    Dim resultPeriods As New DateRangeMap(Of Double)(timeSpan.NumTimeIntervals, True)
    Dim resultCums As New DateRangeMap(Of Double)(timeSpan.NumTimeIntervals, True)
    ' Negative infinity marks that no single value has been seen yet. For example, contributors
    ' with single values 3 and 4 take it from negative infinity to 3 to 7; if none has a single
    ' value, negative infinity is what the Response receives.
    Dim resultSingVal As Double = Double.NegativeInfinity
    resultPeriods.AddLastNoConflict(timeSpan.DateRange, 0, False)
    resultCums.AddLastNoConflict(timeSpan.DateRange, 0, False)
    ' A model contributor is skipped when either the constraint itself or its owning model is
    ' unselected.
    For Each modCons In myContribModCons
      'No need to evaluate unselected constraints
      If modCons.IsSelected = False Then
        Continue For
      End If
      Dim modl As Model = modCons.Model
      If modl.IsSelected = False Then
        Continue For
      End If
      ' The echelon's indexer gives an integer for the model, which is passed as the last
      ' MergeByAdd argument; echelon contributors pass 1 in that position instead.
      Dim modIndex As Integer = myEchelon(modl)
      Dim modConfig As ModelUpgradeConfiguration = config(modl)
      ' A response already stored in the model's configuration is reused. Only when none is stored
      ' is the constraint evaluated, with True so the result is installed and later lookups find
      ' it.
      resThatEval = modConfig.Response(modCons)
      If resThatEval Is Nothing Then
        resThatEval = modCons.Evaluate(modConfig, True)
      End If
      resultPeriods = Response.MergeByAdd(resultPeriods, resThatEval.PeriodValues, timeSpan, modIndex)
      resultCums = Response.MergeByAdd(resultCums, resThatEval.CumulativeValues, timeSpan, modIndex)
      If resThatEval.HasSingleValue = True Then
        If Double.IsNegativeInfinity(resultSingVal) Then
          resultSingVal = resThatEval.SingularValue
        Else
          resultSingVal += resThatEval.SingularValue
        End If
      End If
    Next

    ' Echelon contributors are filtered only on their own selection state; the owning sub-echelon
    ' is not checked.
    For Each echCons In myContribEchCons
      'No need to evaluate unselected constraints
      If echCons.IsSelected = False Then
        Continue For
      End If

      Dim ech As Echelon = echCons.Echelon

      ' The sub-echelon's own response set is read from the same configuration, so cached
      ' sub-echelon results are shared across every echelon constraint evaluated against it.
      Dim echRespSet As EchelonResponseSet = config.EchelonResponses(ech)
      resThatEval = echRespSet.Response(echCons)
      If resThatEval Is Nothing Then
        ' Recurses into the sub-echelon constraint with the same configuration and installs its
        ' result, so a chain of echelon constraints is evaluated bottom-up, each level at most
        ' once while the results stay cached.
        resThatEval = echCons.Evaluate(config, True)
      End If
      resultPeriods = Response.MergeByAdd(resultPeriods, resThatEval.PeriodValues, timeSpan, 1)
      resultCums = Response.MergeByAdd(resultCums, resThatEval.CumulativeValues, timeSpan, 1)
      If resThatEval.HasSingleValue = True Then
        If Double.IsNegativeInfinity(resultSingVal) Then
          resultSingVal = resThatEval.SingularValue
        Else
          resultSingVal += resThatEval.SingularValue
        End If
      End If
    Next

    ' The Response constructor takes the cumulative map first, then the period map, then the
    ' single value.
    Dim resp As Response = New Response(resultCums, resultPeriods, resultSingVal)

    ' Installing stores the result in this echelon's response set, where a parent echelon
    ' constraint's Evaluate looks it up before evaluating this one again.
    If (installResp) Then
      respSet.Response(Me) = resp
    End If

    Return resp

  End Function

#End Region ' TIEvaluatable implementation

#End Region ' Contributings

#Region " Cloning "

  ''' <summary>
  ''' Clone's this constraint to a new exact replica owned by the specified model
  ''' </summary>
  ''' <param name="copyUID">True to copy the same UID, false (default) to give it a unique UID</param>
  ''' <returns>The clone</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
    ' Clones within the same echelon, so the clone shares this constraint's contributor objects.
    Return New EchelonConstraint(Me, copyUID)
  End Function

  ''' <summary>
  ''' If forEch is this constraint's own echelon the contributors are shared; otherwise they are
  ''' queued as ID pairs and need ResolveAllReferences before the clone's contributor lists are
  ''' populated.
  ''' </summary>
  Public Overridable Overloads Function Clone(ByVal forEch As Echelon, Optional ByVal copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone
    Return New EchelonConstraint(Me, forEch, copyUID)
  End Function
#End Region ' Cloning

#Region " Detachment "

  ''' <summary>
  ''' Detaches this entity from its owner as well as all entity's within its structure
  ''' </summary>
  Public Overrides Sub Detach()
    ' Clearing the WithEvents fields unhooks the echelon removal handlers before the base class
    ' detaches the rest.
    mySOS = Nothing
    myEchelon = Nothing

    MyBase.Detach()
  End Sub

#End Region ' Detachment

#Region " Equality "

  'equals override
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    ' Reference identity is a quick accept; otherwise the comparison falls through to the =
    ' operator below.
    If obj Is Me Then Return True

    Dim o2 As EchelonConstraint = TryCast(obj, EchelonConstraint)

    If (o2 Is Nothing) Then Return False
    Return Me = o2

  End Function

  ''' <summary>
  ''' ID-mapped equality. Contributor counts are compared first as a cheap rejection, before the
  ''' base comparison and the list comparisons run.
  ''' </summary>
  Public Overrides Overloads Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
    If (other Is Me) Then Return True

    Dim o2 As EchelonConstraint = TryCast(other, EchelonConstraint)

    If (o2 Is Nothing) Then Return False

    If (Me.myContribModCons.Count <> o2.myContribModCons.Count OrElse _
        Me.myContribEchCons.Count <> o2.myContribEchCons.Count) Then Return False

    If (Not MyBase.Equals(other, idMap)) Then Return False

    ' Contributors are compared through the idMap, so two structures whose GUIDs differ but map
    ' onto each other can still compare equal.
    If (Not Common.Entities.UtilFuncs.IDListEquality(Me.myContribModCons, o2.myContribModCons, idMap)) Then Return False

    If ((Not Common.Entities.UtilFuncs.IDListEquality(Me.myContribEchCons, o2.myContribEchCons, idMap))) Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Equality that ignores GUIDs: after the count and base checks, each contributor list is
  ''' compared item by item with the NonGUID comparer for its type.
  ''' </summary>
  Public Overrides Overloads Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
    If (other Is Me) Then Return True

    Dim o2 As EchelonConstraint = TryCast(other, EchelonConstraint)

    If (o2 Is Nothing) Then Return False

    If (Me.myContribModCons.Count <> o2.myContribModCons.Count OrElse _
        Me.myContribEchCons.Count <> o2.myContribEchCons.Count) Then Return False

    If (Not MyBase.NonGUIDEquals(other)) Then Return False

    If (Not Common.Collections.UtilFuncs.ItemListEquality(Me.myContribModCons, o2.myContribModCons, _
                                       Common.Identified.IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE)) Then Return False

    If ((Not Common.Collections.UtilFuncs.ItemListEquality(Me.myContribEchCons, o2.myContribEchCons, _
                                       Common.Identified.IUniquelyIdentified.NonGUIDComparer(Of EchelonConstraint).INSTANCE))) Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Identity is a quick accept. Otherwise the base Constraint operator must hold, then the counts
  ''' must match, then each contributor list is compared item by item.
  ''' </summary>
  Public Shared Operator =(ByVal o1 As EchelonConstraint, ByVal o2 As EchelonConstraint) As Boolean
    If (o1 Is o2) Then Return True
    ' DirectCast to Constraint selects the base class's = operator, so this does not recurse into
    ' itself.
    If Not (DirectCast(o1, Constraint) = DirectCast(o2, Constraint)) Then Return False

    If (o1.myContribModCons.Count <> o2.myContribModCons.Count OrElse _
        o1.myContribEchCons.Count <> o2.myContribEchCons.Count) Then Return False

    If (Not Common.Collections.UtilFuncs.ItemListEquality(Of ModelConstraint, ModelConstraint)(o1.myContribModCons, o2.myContribModCons, Nothing)) Then Return False

    If ((Not Common.Collections.UtilFuncs.ItemListEquality(Of EchelonConstraint, EchelonConstraint)(o1.myContribEchCons, o2.myContribEchCons, Nothing))) Then Return False

    Return True
  End Operator
  ''' <summary>
  ''' Defined as the exact negation of =, so the two operators always agree.
  ''' </summary>
  Public Shared Operator <>(ByVal o1 As EchelonConstraint, ByVal o2 As EchelonConstraint) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region ' Equality

#Region " Serialization "

  ''' <summary>
  ''' Contributors are written as (owner GUID, constraint GUID) pairs rather than as objects, the
  ''' same shape the cross-echelon copy constructor queues. An empty list writes nothing under its
  ''' tag. The base class serializes after this class's own entries.
  ''' </summary>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Common.Serialization.IOutputArchiveNode, _
                                      ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(myContribModCons)) Then
      Dim modConCons As New Common.Collections.LinkedList(Of Common.Util.Pair(Of Guid, Guid))
      For Each mc In myContribModCons
        ' Owner.GUID becomes First and the constraint GUID becomes Second, the order
        ' ResolveAllReferences expects when it searches owner first.
        modConCons.AddLast(Common.Util.UtilFuncs.MakePair(mc.Owner.GUID, mc.GUID))
      Next
      into.AddObject(ARCHIVETAG_MODCONCONST, modConCons)
    End If
    If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(myContribEchCons)) Then
      Dim echConCons As New Common.Collections.LinkedList(Of Common.Util.Pair(Of Guid, Guid))
      For Each ec In myContribEchCons
        echConCons.AddLast(Common.Util.UtilFuncs.MakePair(ec.Owner.GUID, ec.GUID))
      Next
      into.AddObject(ARCHIVETAG_ECHCONCONST, echConCons)
    End If

    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)

  End Function
  ''' <summary>
  ''' These tag strings must match between Serialize and Deserialize; renaming one makes saved
  ''' contributor lists unreadable.
  ''' </summary>
  Private Const ARCHIVETAG_MODCONCONST As String = "ContribModConIDs"
  Private Const ARCHIVETAG_ECHCONCONST As String = "ContribEchConIDs"

  ''' <summary>
  ''' Reads both pair lists into a new ResolveData, replacing any pending data. The references stay
  ''' unresolved until ResolveAllReferences runs after the whole structure has been loaded.
  ''' </summary>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, _
                                        ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    _resDat = New ResolveData With {.ModConToResolve = Common.Serialization.UtilFuncs.ExtractObject(Of Common.Collections.ICollection(Of Common.Util.Pair(Of Guid, Guid)))(from, ARCHIVETAG_MODCONCONST, Nothing, Nothing, StringID, ""), _
                                  .EchConToResolve = Common.Serialization.UtilFuncs.ExtractObject(Of Common.Collections.ICollection(Of Common.Util.Pair(Of Guid, Guid)))(from, ARCHIVETAG_ECHCONCONST, Nothing, Nothing, StringID, "")}

    Return MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
  End Function

#End Region  'Serialization

#End Region ' Public Methods


#Region "Extractors"

  ''' <summary>
  ''' Shared helper that returns the option's MaintainBaselineSuboption, so it can be passed
  ''' wherever a function from option to suboption is expected.
  ''' </summary>
  Protected Shared Function MaintBaselineSuboptExtract(ByVal from As ModelTechnologyOption) As ModelTechnologySuboption
    Return from.MaintainBaselineSuboption
  End Function

#End Region 'Extractors
#Region " Private Methods "

#Region " Collection Handlers "

#Region " Contributing Models "

  ''' <summary>
  ''' When nobody subscribes, this returns before building the context string. Otherwise it sets a
  ''' readable description of the pending addition and forwards the args with this constraint as the
  ''' sender.
  ''' </summary>
  Private Sub myContribModCons_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AddingItem
    If (AddingContributingModelConstraintEvent Is Nothing) Then Return
    args.Context = String.Concat("Addition of contributing ", args.Item.GetTypeAndIDString(), _
                                  " to ", Me.GetTypeAndIDString(), ".")
    RaiseEvent AddingContributingModelConstraint(Me, args)
  End Sub
  Private Sub myContribModCons_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AfterAddingItem
    RaiseEvent AfterAddingContributingModelConstraint(Me, args)
  End Sub
  ''' <summary>
  ''' When the list yields no undo pack, the handler returns without raising
  ''' AddedContributingModelConstraint, so me_AddedContributingModelConstraint and its listener
  ''' counting do not run for that addition.
  ''' </summary>
  Private Sub myContribModCons_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myContribModCons.AddedItem
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of ModelConstraint)(myContribModCons, AddedContributingModelConstraintEvent)
    If (pack Is Nothing) Then Return
    ' Records the insertion with its index and a description, so undoing it removes the item from
    ' the same position.
    pack.Add(New Common.Undoing.UndoableListInsert(Of ModelConstraint)(myContribModCons, args.Item, args.Index, _
                                                                String.Concat("Add contributing model constraint """, args.Item.StringID, """ to echelon constraint """, Me.StringID, """.")))
    RaiseEvent AddedContributingModelConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, pack))
  End Sub
  Private Sub myContribModCons_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myContribModCons.AddItemCanceled
    RaiseEvent AddContributingModelConstraintCanceled(Me, args)
  End Sub
  Private Sub myContribModCons_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.RemovingItem
    If (RemovingContributingModelConstraintEvent Is Nothing) Then Return
    args.Context = String.Concat("Removal of contributing ", args.Item.GetTypeAndIDString(), _
                                  " from ", Me.GetTypeAndIDString(), ".")
    RaiseEvent RemovingContributingModelConstraint(Me, args)
  End Sub
  Private Sub myContribModCons_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AfterRemovingItem
    RaiseEvent AfterRemovingContributingModelConstraint(Me, args)
  End Sub
  ''' <summary>
  ''' As with additions, when no checked undo pack is created the Removed event is not raised and
  ''' the model listener count is not decremented.
  ''' </summary>
  Private Sub myContribModCons_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myContribModCons.RemovedItem
    Dim pack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ModelConstraint)(myContribModCons, RemovedContributingModelConstraintEvent, _
                                                                                                   args, Me, "contributing")
    If (pack Is Nothing) Then Return

    RaiseEvent RemovedContributingModelConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, pack))

  End Sub
  Private Sub myContribModCons_RemoveItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myContribModCons.RemoveItemCanceled
    RaiseEvent RemoveContributingModelConstraintCanceled(Me, args)
  End Sub
  ''' <summary>
  ''' Throwing stops the binding list from creating new contributor items. Contributors must be
  ''' existing constraints added by reference.
  ''' </summary>
  Private Sub myContribModCons_CreateNewItem(ByVal forList As Object, ByRef item As ModelConstraint) Handles myContribModCons.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("Model constraints cannot be created by echelon constraints.  Echelon constraints can only reference those already existing in the various models.")
  End Sub

#End Region ' Contributing Models

#Region " Contributing Echelons "

  ''' <summary>
  ''' Same pattern as the model list: context is built only when a subscriber exists, then the args
  ''' are forwarded.
  ''' </summary>
  Private Sub myContribEchCons_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddingItem
    If (AddingContributingEchelonConstraintEvent Is Nothing) Then Return
    args.Context = String.Concat("Addition of contributing ", args.Item.GetTypeAndIDString(), _
                                  " to ", Me.GetTypeAndIDString(), ".")
    RaiseEvent AddingContributingEchelonConstraint(Me, args)
  End Sub
  Private Sub myContribEchCons_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AfterAddingItem
    RaiseEvent AfterAddingContributingEchelonConstraint(Me, args)
  End Sub
  ''' <summary>
  ''' Without an undo pack the Added event is skipped, so echelon listener counting in
  ''' me_AddedContributingEchelonConstraint depends on a pack being available.
  ''' </summary>
  Private Sub myContribEchCons_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddedItem
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of EchelonConstraint)(myContribEchCons, AddedContributingEchelonConstraintEvent)
    If (pack Is Nothing) Then Return
    pack.Add(New Common.Undoing.UndoableListInsert(Of EchelonConstraint)(myContribEchCons, args.Item, args.Index, _
                                                                String.Concat("Add contributing echelon constraint """, args.Item.StringID, """ to echelon constraint """, _
                                                                              StringID, """")))
    RaiseEvent AddedContributingEchelonConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint)(args, pack))
  End Sub
  Private Sub myContribEchCons_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddItemCanceled
    RaiseEvent AddContributingEchelonConstraintCanceled(Me, args)
  End Sub
  Private Sub myContribEchCons_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemovingItem
    If (RemovingContributingEchelonConstraintEvent Is Nothing) Then Return
    args.Context = String.Concat("Removal of contributing ", args.Item.GetTypeAndIDString(), _
                                  " from ", Me.GetTypeAndIDString(), ".")
    RaiseEvent RemovingContributingEchelonConstraint(Me, args)
  End Sub
  Private Sub myContribEchCons_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AfterRemovingItem
    RaiseEvent AfterRemovingContributingEchelonConstraint(Me, args)
  End Sub
  ''' <summary>
  ''' A missing pack skips RemovedContributingEchelonConstraint and therefore the decrement of the
  ''' echelon listener count.
  ''' </summary>
  Private Sub myContribEchCons_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemovedItem
    Dim pack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of EchelonConstraint)(myContribEchCons, RemovedContributingEchelonConstraintEvent, _
                                                                                                   args, Me, "contributing")
    If (pack Is Nothing) Then Return

    RaiseEvent RemovedContributingEchelonConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint)(args, pack))

  End Sub
  Private Sub myContribEchCons_RemoveItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemoveItemCanceled
    RaiseEvent RemoveContributingEchelonConstraintCanceled(Me, args)
  End Sub
  ''' <summary>
  ''' Throws for the same reason as the model list: echelon contributors may only reference
  ''' constraints that already exist in sub-echelons.
  ''' </summary>
  Private Sub myContribEchCons_CreateNewItem(ByVal forList As Object, ByRef item As EchelonConstraint) Handles myContribEchCons.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("Echelon constraints cannot be created by other echelon constraints.  Echelon constraints can only reference those already existing in the various sub-echelons.")
  End Sub

#End Region ' Contributing Echelons

#Region " Event Handlers "

  ''' <summary>
  ''' When the owning echelon removes a model, every contributor belonging to that model is dropped.
  ''' The removals are passed the event's undo pack so they go with the model removal.
  ''' </summary>
  Private Sub myEchelon_RemovedOwnedModel(ByVal who As StructureNode,
                                          ByVal args As Common.Events.ModifiedListWithUndoEventArgs(
                                                        Of Model
                                                     )) Handles myEchelon.RemovedOwnedModel
    'find and remove all children constraints
    Dim tmpLink As Common.Collections.LinkedList(Of ModelConstraint) =
      New Common.Collections.LinkedList(Of ModelConstraint)

    'collect list
    For Each modConst As ModelConstraint In myContribModCons
      ' Matched by reference against the removed model, not by GUID.
      If modConst.Model Is args.Item Then
        tmpLink.AddLast(modConst)
      End If
    Next

    'remove
    For Each modConst As ModelConstraint In tmpLink
      ' Removal happens in a second loop because removing from myContribModCons inside the For
      ' Each over it would break enumeration.
      myContribModCons.Remove(modConst, args.UndoPack)
    Next
  End Sub

  ''' <summary>
  ''' Same as the model case, for sub-echelons: every contributor owned by the removed sub-echelon
  ''' is dropped, using the removal's undo pack.
  ''' </summary>
  Private Sub myEchelon_RemovedSubechelon(ByVal who As StructureNode,
                                          ByVal args As Common.Events.ModifiedListWithUndoEventArgs(
                                          Of Echelon
                                          )) Handles myEchelon.RemovedSubechelon
    'find and remove all children constraints
    Dim tmpLink As Common.Collections.LinkedList(Of EchelonConstraint) =
      New Common.Collections.LinkedList(Of EchelonConstraint)

    'collect list
    For Each echConst As EchelonConstraint In myContribEchCons
      If echConst.Echelon Is args.Item Then
        tmpLink.AddLast(echConst)
      End If
    Next

    'remove
    For Each echConst As EchelonConstraint In tmpLink
      ' Collected first and removed here for the same enumeration reason as the model handler.
      myContribEchCons.Remove(echConst, args.UndoPack)
    Next
  End Sub

  ''' <summary>
  ''' Attached by AddModelListeners rather than a Handles clause, once per model that has
  ''' contributors here, so a constraint deleted from its model also leaves this list.
  ''' </summary>
  Private Sub model_RemovedConstraint(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint))
    If (myContribModCons.ContainsKey(args.Item.GUID)) Then
      myContribModCons.Remove(args.Item, args.UndoPack)
    End If
  End Sub

  ''' <summary>
  ''' Acts only when a model is deselected (NewValue False), and then removes each of that model's
  ''' constraints that contribute here. Reselecting the model does not add them back.
  ''' </summary>
  Private Sub model_ChangedIsSelected(ByVal who As Model, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    If args.NewValue = True Then Return
    ' Iterates the model's Constraints rather than myContribModCons, so removing contributors does
    ' not disturb this enumeration.
    For Each modCon As ModelConstraint In who.Constraints
      If (myContribModCons.ContainsKey(modCon.GUID)) Then
        myContribModCons.Remove(modCon, args.UndoPack)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Drops a contributor when its sub-echelon deletes it; handled only for echelons registered
  ''' through AddEchelonListeners.
  ''' </summary>
  Private Sub echelon_RemovedConstraint(ByVal who As Echelon, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint))
    If (myContribEchCons.ContainsKey(args.Item.GUID)) Then
      myContribEchCons.Remove(args.Item, args.UndoPack)
    End If
  End Sub

#End Region ' Event Handlers

#End Region ' Collection Handlers

#Region " Special Listener Management "

#Region " Model Listeners "

  ''' <summary>
  ''' Counts, per model, how many of its constraints currently contribute. Handlers are attached
  ''' when a model's first contributor arrives and detached when its count returns to zero. For
  ''' example, two constraints from model M give a count of 2; removing one leaves 1 with handlers
  ''' kept, and removing the second detaches them.
  ''' </summary>
  Private ReadOnly _listenedToModels As New Common.Databinding.UIDDictionary(Of Model, Integer)

  ''' <summary>
  ''' Subscribes to this class's own Removed event, so it runs only when that event is actually
  ''' raised, which requires an undo pack.
  ''' </summary>
  Private Sub me_RemovedContributingModelConstraint(ByVal who As EchelonConstraint, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles Me.RemovedContributingModelConstraint
    Dim m As Model = args.Item.Model

    'remove from dict and remove model hooks if necessary
    _listenedToModels(m) -= 1
    ' At zero, no constraint from this model contributes any more, so its handlers and dictionary
    ' entry are removed together.
    If (_listenedToModels(m) = 0) Then
      RemoveModelListeners(m)
    End If

  End Sub

  ''' <summary>
  ''' The first contributor from a model attaches handlers and sets its count to 1; later ones only
  ''' increment the count.
  ''' </summary>
  Private Sub me_AddedContributingModelConstraint(ByVal who As EchelonConstraint, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles Me.AddedContributingModelConstraint
    Dim m As Model = args.Item.Model

    'if new to dict
    If (Not _listenedToModels.ContainsKey(m)) Then
      'add model
      AddModelListeners(m)
    Else
      _listenedToModels(m) += 1
    End If
  End Sub
#Region " model listener utils "

  ''' <summary>
  ''' Removing the key as well as the handlers means the next contributor from this model goes
  ''' through AddModelListeners again.
  ''' </summary>
  Private Sub RemoveModelListeners(ByVal m As Model)
    RemoveHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
    RemoveHandler m.ChangedIsSelected, AddressOf Me.model_ChangedIsSelected

    _listenedToModels.Remove(m)
  End Sub

  ''' <summary>
  ''' Sets the count to 1 rather than incrementing, because it is only called when the model is not
  ''' yet in the dictionary.
  ''' </summary>
  Private Sub AddModelListeners(ByVal m As Model)
    AddHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
    AddHandler m.ChangedIsSelected, AddressOf Me.model_ChangedIsSelected

    _listenedToModels(m) = 1
  End Sub

#End Region ' model listener utils

#End Region ' Model Listeners

#Region " Echelon Listeners "

  ''' <summary>
  ''' Per-sub-echelon contributor count, kept the same way as _listenedToModels, with only the
  ''' RemovedConstraint handler managed.
  ''' </summary>
  Private ReadOnly _listenedToEchelons As New Common.Databinding.UIDDictionary(Of Echelon, Integer)

  ''' <summary>
  ''' Decrements the count for the contributor's echelon and unhooks it once no contributor from
  ''' that echelon remains.
  ''' </summary>
  Private Sub me_RemovedContributingEchelonConstraint(ByVal who As EchelonConstraint, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint)) Handles Me.RemovedContributingEchelonConstraint
    Dim ech As Echelon = args.Item.Echelon

    'remove from dict and remove ech hooks if necessary
    _listenedToEchelons(ech) -= 1
    If (_listenedToEchelons(ech) = 0) Then
      RemoveEchelonListeners(ech)
    End If

  End Sub
  ''' <summary>
  ''' The first contributor from a sub-echelon attaches the handler; later ones only raise the
  ''' count.
  ''' </summary>
  Private Sub me_AddedContributingEchelonConstraint(ByVal who As EchelonConstraint, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of EchelonConstraint)) Handles Me.AddedContributingEchelonConstraint
    Dim ech As Echelon = args.Item.Echelon

    'if new to dict
    If (Not _listenedToEchelons.ContainsKey(ech)) Then
      'add echelon
      AddEchelonListeners(ech)
    Else
      _listenedToEchelons(ech) += 1
    End If
  End Sub

#Region " echelon listener utils "

  ''' <summary>
  ''' Handler and dictionary entry go together, so ContainsKey stays an exact test of whether the
  ''' handler is attached.
  ''' </summary>
  Private Sub RemoveEchelonListeners(ByVal ech As Echelon)
    RemoveHandler ech.RemovedConstraint, AddressOf Me.echelon_RemovedConstraint

    _listenedToEchelons.Remove(ech)
  End Sub
  ''' <summary>
  ''' Sets the count to 1, because it is only called when the echelon is not yet tracked.
  ''' </summary>
  Private Sub AddEchelonListeners(ByVal ech As Echelon)
    AddHandler ech.RemovedConstraint, AddressOf Me.echelon_RemovedConstraint

    _listenedToEchelons(ech) = 1
  End Sub

#End Region ' echelon listener utils

#End Region ' Echelon Listeners

#End Region ' Special Listener Management

#End Region ' Private Method


End Class
