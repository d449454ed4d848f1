' Models a control rule for a water network: an ordered list of conditions, each joined to the one
' before it by an operator kept in a side map, plus true actions that run when the conditions
' hold, optional false actions that run when they do not, a priority from 1 to 5 and a selected
' flag. Operator, priority and selected changes pass through a cancelable Changing, AfterChanging,
' then Changed or Canceled event sequence, and each is recorded in an undo pack. Handlers on the
' rule's own list events keep the operator map in step with the list order, and the Changing
' handler gives the first condition only the empty operator and refuses it for every later one.
' ToRuleString renders 'RULE name IF ... THEN ... ELSE ... PRIORITY n' and can keep only the terms
' whose targets belong to a given network realization. Operators are saved and copied by condition
' GUID and attached to condition objects again only when ResolveAllReferences runs after
' Deserialize or the copy constructor.
Imports Common.Events
Imports Common.Databinding
Imports Common.Logging
Imports Common.Undoing

''' <summary>
''' A water network control rule: a set of conditions joined by conditional operators, with actions to take when the
''' conditions are met (true actions) and when they are not (false actions).
''' </summary>
<Common.Util.TypeName("water network control rule")>
Public Class WaterRule
  Inherits WaterEntity

#Region " Events "

  ''' <summary>
  ''' Each editable aspect has four events. As the ConditionOperator setter shows, Changing lets
  ''' handlers cancel, AfterChanging follows only if nothing canceled, and then either Changed,
  ''' carrying the undo pack, or Canceled is raised. The operator events also carry the condition
  ''' whose operator is changing.
  ''' </summary>
  Public Event ChangingConditionOperator As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingDependentValueEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators))
  Public Event AfterChangingConditionOperator As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingDependentValueEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators))
  Public Event ChangedConditionOperator As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedDependentValueWithUndoEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators))
  Public Event ChangeConditionOperatorCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyDependentValueCanceledEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators))

  ''' <summary>
  ''' List events for the conditions list. Handlers near the end of this class react to the Added,
  ''' Removed and Moved events to keep the operator map and the rule text in step.
  ''' </summary>
  Public Event AddingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterCondition))
  Public Event AfterAddingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterCondition))
  Public Event AddedCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterCondition))
  Public Event AddConditionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterCondition))
  Public Event RemovingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterCondition))
  Public Event AfterRemovingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterCondition))
  Public Event RemovedCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterCondition))
  Public Event RemoveConditionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterCondition))
  Public Event MovingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterCondition))
  Public Event AfterMovingCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterCondition))
  Public Event MovedCondition As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovedListItemWithUndoEventArgs(Of WaterCondition))
  Public Event MoveConditionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MoveListItemCanceledEventArgs(Of WaterCondition))

  ''' <summary>
  ''' The true and false action lists have matching event sets. Only Added, Removed and Moved are
  ''' handled in this class: they refresh RuleString and hook or unhook each action's
  ''' PropertyChanged.
  ''' </summary>
  Public Event AddingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AfterAddingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AddedTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterAction))
  Public Event AddTrueActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterAction))
  Public Event RemovingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AfterRemovingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event RemovedTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterAction))
  Public Event RemoveTrueActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterAction))
  Public Event MovingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterAction))
  Public Event AfterMovingTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterAction))
  Public Event MovedTrueAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovedListItemWithUndoEventArgs(Of WaterAction))
  Public Event MoveTrueActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MoveListItemCanceledEventArgs(Of WaterAction))

  Public Event AddingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AfterAddingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AddedFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterAction))
  Public Event AddFalseActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterAction))
  Public Event RemovingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event AfterRemovingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingListEventArgs(Of WaterAction))
  Public Event RemovedFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedListWithUndoEventArgs(Of WaterAction))
  Public Event RemoveFalseActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyListCanceledEventArgs(Of WaterAction))
  Public Event MovingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterAction))
  Public Event AfterMovingFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovingListItemEventArgs(Of WaterAction))
  Public Event MovedFalseAction As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MovedListItemWithUndoEventArgs(Of WaterAction))
  Public Event MoveFalseActionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, MoveListItemCanceledEventArgs(Of WaterAction))

  ''' <summary>
  ''' ChangingPriority is handled in this class to cancel any value outside MIN_PRIORITY to
  ''' MAX_PRIORITY.
  ''' </summary>
  Public Event ChangingPriority As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingValueEventArgs(Of Integer))
  Public Event AfterChangingPriority As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingValueEventArgs(Of Integer))
  Public Event ChangedPriority As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedValueWithUndoEventArgs(Of Integer))
  Public Event ChangePriorityCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyValueCanceledEventArgs(Of Integer))

  ''' <summary>
  ''' Selected changes raise these events but do not refresh RuleString, because the rule text has
  ''' no part for the flag.
  ''' </summary>
  Public Event ChangingSelected As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingSelected As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyingValueEventArgs(Of Boolean))
  Public Event ChangedSelected As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterRule, ModifyValueCanceledEventArgs(Of Boolean))

#End Region ' /Events

#Region " Fields "

  ''' <summary>
  ''' Holds this type's log entry prototypes, keyed by the integer values of ERRS. The shared
  ''' constructor fills it.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterRule), False)
  ''' <summary>
  ''' Handle on the one-argument ConditionOperator indexer, the read/write one.
  ''' UndoablePropertyChange is given it along with the condition as the index argument, so the
  ''' recorded change names the exact property and index it applies to.
  ''' </summary>
  Private Shared ReadOnly COND_OP_PROP As System.Reflection.PropertyInfo = GetType(WaterRule).GetProperty("ConditionOperator", New Type() {GetType(WaterCondition)})
  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless Priority rather than the overload that takes an undo
  ''' pack. The undo manager receives this handle for its change record, and SELECTED_PROP works the
  ''' same way for Selected.
  ''' </summary>
  Private Shared ReadOnly PRIORITY_PROP As System.Reflection.PropertyInfo = GetType(WaterRule).GetProperty(PRIORITY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly SELECTED_PROP As System.Reflection.PropertyInfo = GetType(WaterRule).GetProperty(SELECTED_TAG, Type.EmptyTypes)

  Private Const PRIORITY_TAG As String = "Priority"
  Private Const SELECTED_TAG As String = "Selected"

  ''' <summary>
  ''' Inclusive bounds, enforced in two places: me_ChangingPriority cancels out-of-range
  ''' assignments, and TestPriority logs out-of-range values. The default priority of 3 lies inside
  ''' them.
  ''' </summary>
  Public Const MIN_PRIORITY As Integer = 1
  Public Const MAX_PRIORITY As Integer = 5

  ''' <summary>
  ''' Holds the operator joining each condition to the one before it, keyed by the condition object.
  ''' The add, remove and move handlers keep the first condition at NA. A condition with no entry
  ''' reads as And.
  ''' </summary>
  Private _condOps As New UIDDictionary(Of WaterCondition, WNTRSettings.ConditionOperators)(8)
  ''' <summary>
  ''' The WithEvents lists are connected to the rule by TieAllCollections. List order sets both the
  ''' order of the rule text and where operators belong, so the lists stay unsorted.
  ''' </summary>
  Private WithEvents myConditions As New UIDObservableKeyedBindingListWithUndo(Of WaterCondition)(8, Common.Collections.SortType.Unsorted)
  Private WithEvents myTrueActions As New UIDObservableKeyedBindingListWithUndo(Of WaterAction)(8, Common.Collections.SortType.Unsorted)
  Private WithEvents myFalseActions As New UIDObservableKeyedBindingListWithUndo(Of WaterAction)(8, Common.Collections.SortType.Unsorted)
  Private _priority As Integer = 3
  Private _selected As Boolean = True
  ''' <summary>
  ''' Operators keyed by condition GUID, waiting for ResolveAllReferences. The copy constructor and
  ''' Deserialize set it, and it goes back to Nothing once resolved.
  ''' </summary>
  Private _resDat As ResolveData

#End Region ' /Fields

#Region " Construction "

  ''' <summary>
  ''' Registers one prototype per ERRS code. Each has a message with numbered placeholders, an
  ''' explanation, and a description of each placeholder; the check methods supply the arguments in
  ''' that order.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.INVALID_FIRST_OPERATOR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} has an invalid operator assigned ({2}).", "The first condition of a water rule must have the empty operator assigned.  It is not sensible to use any other.", New String() {"The type and name of the relevant condition.", "The type and name of this water rule.", "The invalid operator assigned."})
    LOGENTMGR.Prototype(ERRS.MISSING_OPERATOR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} is missing a valid operator.", "All conditions after the first one must be assigned a valid operator to indicate how that condition relates to the others and the rule as a whole.", New String() {"The type and name of the relevant condition.", "The type and name of this water rule."})
    LOGENTMGR.Prototype(ERRS.NO_CONDITIONS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} has no conditions defined.", "Water rules must have at least 1 condition defined.  Otherwise there is no trigger for the rule.", New String() {"The type and name of this water rule."})
    LOGENTMGR.Prototype(ERRS.NO_TRUE_ACTIONS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} has no true actions defined.", "Water rules must have at least 1 true action defined.  Otherwise there is no action to take in response to this rule.", New String() {"The type and name of this water rule."})
    LOGENTMGR.Prototype(ERRS.PRIORITY_LT_MIN) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a priority less than the minimum allowable ({1}).", "All priority values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this water rule.", "The minimum allowable priority."})
    LOGENTMGR.Prototype(ERRS.PRIORITY_GT_MAX) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a priority greater than the maximum allowable ({1}).", "All priority values must be less than or equal to the maximum allowable priority.", New String() {"The type and name of this water rule.", "The maximum allowable priority."})
    LOGENTMGR.AssertEntityType(GetType(WaterRule))
  End Sub

  ''' <summary>
  ''' Creates a rule with no name by passing String.Empty.
  ''' </summary>
  Public Sub New(ByVal wn As WaterNetwork)
    Me.New(wn, String.Empty)
  End Sub

  ''' <summary>
  ''' The lists are tied right after base construction, so they are connected before any item is
  ''' added.
  ''' </summary>
  Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
    MyBase.New(wn, name, True, True)
    TieAllCollections()
  End Sub

  ''' <summary>
  ''' Copies into the same water network as the source.
  ''' </summary>
  Public Sub New(ByVal copy As WaterRule, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub

  ''' <summary>
  ''' Builds a copy for forWN and ties the collections before duplicating, so clones go into
  ''' connected lists. The source's operator map cannot be reused because its keys are the source's
  ''' own condition objects. It is captured by GUID in _resDat and applied to the clones when
  ''' ResolveAllReferences runs. When GUIDs are not copied, DuplicateAll records each original's
  ''' clone GUID in IDMapManager.
  ''' </summary>
  Public Sub New(ByVal copy As WaterRule, ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forWN, copyUID)
    TieAllCollections()
    _resDat = New ResolveData() With {.Operators = Common.Identified.UtilFuncs.ExtractUIDs(Of WaterCondition, WNTRSettings.ConditionOperators)(copy._condOps)}
    _priority = copy._priority
    _selected = copy._selected
    DuplicateAll(Of WaterCondition)(copy.myConditions, myConditions, copyUID)
    DuplicateAll(Of WaterAction)(copy.myTrueActions, myTrueActions, copyUID)
    DuplicateAll(Of WaterAction)(copy.myFalseActions, myFalseActions, copyUID)
  End Sub

#End Region ' /Construction

#Region " Rule String "

  ''' <summary>
  ''' Display name built from this class's TypeName attribute and the rule's Name.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of WaterRule)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Computed on every read. Handlers below raise PropertyChanged for RuleString when terms or
  ''' priority change, so bound views read it again.
  ''' </summary>
  Public ReadOnly Property RuleString As String
    Get
      Return ToRuleString()
    End Get
  End Property

  ''' <summary>
  ''' Unfiltered text, using the default name extractor.
  ''' </summary>
  Public Function ToRuleString() As String
    Return ToRuleString(DirectCast(Nothing, Func(Of IWaterEntity, String)))
  End Function

  ''' <summary>
  ''' Writes only the terms whose Target is one of wnr's pumps, valves, reservoirs, tanks, pipes or
  ''' junctions. If no condition or no true action qualifies, it returns an empty string instead of
  ''' an incomplete rule. Example: a rule R1 with usable conditions c1 and c2 joined by OR, one
  ''' usable true action a1 and no usable false actions gives 'RULE R1 IF c1 OR c2 THEN a1 PRIORITY
  ''' 3', where each term is that term's own rule text.
  ''' </summary>
  Public Function ToRuleString(ByVal wnr As WaterNetworkRealization, ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If Not EffectivelyHasTerms(wnr) Then
      Return String.Empty
    End If
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim condStr As String = WriteConditions(wnr, nameTransformFunc)
    Dim trueStr As String = WriteTrueActions(wnr, nameTransformFunc)
    ' ELSE is added only if at least one false action is usable in wnr. False actions that all
    ' target entities outside it drop out without notice.
    Dim hasFalse As Boolean = EffectivelyHasTerms(myFalseActions, wnr)
    Dim result As String = "RULE " & nameTransformFunc(Me) & " IF " & condStr & " THEN " & trueStr
    If hasFalse Then
      result = result & " ELSE " & WriteFalseActions(wnr, nameTransformFunc)
    End If
    ' Priority is always the last clause.
    Return result & " PRIORITY " & _priority
  End Function

  ''' <summary>
  ''' Unfiltered text: every term is written. An empty list becomes '&lt;NO CONDITIONS&gt;' or
  ''' '&lt;NO ACTIONS&gt;', so the result is never empty. ELSE appears only when there is at least
  ''' one false action.
  ''' </summary>
  Public Function ToRuleString(ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim condStr As String = WriteConditions(nameTransformFunc)
    Dim trueStr As String = WriteTrueActions(nameTransformFunc)
    Dim hasFalse As Boolean = Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterAction)(myFalseActions)
    Dim result As String = "RULE " & nameTransformFunc(Me) & " IF " & condStr & " THEN " & trueStr
    If hasFalse Then
      result = result & " ELSE " & WriteFalseActions(nameTransformFunc)
    End If
    Return result & " PRIORITY " & _priority
  End Function

#End Region ' /Rule String

  ''' <summary>
  ''' Passes the same undo pack to every condition and action, so all the converted terms are
  ''' recorded together.
  ''' </summary>
  Public Overrides Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System, Optional ByVal undos As IUndoPack = Nothing)
    For Each cond As WaterCondition In myConditions
      cond.ConvertAllUnits(fromSys, toSys, undos)
    Next
    For Each act As WaterAction In myTrueActions
      act.ConvertAllUnits(fromSys, toSys, undos)
    Next
    For Each act As WaterAction In myFalseActions
      act.ConvertAllUnits(fromSys, toSys, undos)
    Next
  End Sub

#Region " Conditions "

  ''' <summary>
  ''' Returns the list object the rule holds, not a copy, so edits made through it act on this rule.
  ''' </summary>
  Public ReadOnly Property Conditions As IKeyedCollectionWithUndo(Of Guid, WaterCondition)
    Get
      Return myConditions
    End Get
  End Property

  ''' <summary>
  ''' Logs NO_CONDITIONS when the list is empty; without a condition the rule has no trigger.
  ''' </summary>
  Public Overridable Function CheckHasConditions(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If myConditions.Count = 0 Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_CONDITIONS, errLog, Driver.LogEntryRegistry, New Object() {GetTypeAndIDString()})
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Runs each condition's own checks and adds their results to errLog.
  ''' </summary>
  Public Overridable Function CheckConditions(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myConditions, errLog, Nothing)
  End Function

  ''' <summary>
  ''' The conditional operator that joins the given condition to the ones before it.
  ''' </summary>
  Default Public Property ConditionOperator(ByVal ofCond As WaterCondition) As WNTRSettings.ConditionOperators
    Get
      ' Falls back to And for a condition with no map entry, such as one not yet added or already
      ' removed. As a result, assigning And to such a condition counts as no change and stores
      ' nothing.
      Dim op As WNTRSettings.ConditionOperators
      If Not _condOps.TryGetValue(ofCond, op) Then
        Return WNTRSettings.ConditionOperators.And
      End If
      Return op
    End Get
    Set(ByVal value As WNTRSettings.ConditionOperators)
      ' Wraps the change in a new undo pack whose description names both operators in upper case,
      ' ending '... from AND to OR.', then hands off to the undo-aware overload.
      Dim undos As New UndoPack("Change of conditional operator for " & ofCond.GetTypeAndIDString() & " in " & GetTypeAndIDString() & " from " & ConditionOperator(ofCond).ToString().ToUpper() & " to " & value.ToString().ToUpper() & ".")
      ConditionOperator(ofCond, undos) = value
    End Set
  End Property

  ''' <summary>
  ''' Undo-aware operator change that does nothing when the value is unchanged. Otherwise it raises
  ''' Changing, where me_ChangingConditionOperator may cancel, and then AfterChanging. If the change
  ''' still stands, the undo record goes into undos before the map is written, and Changed carries
  ''' the pack. The remove and move handlers pass the list event's own pack, so their operator fixes
  ''' are grouped with the list change.
  ''' </summary>
  Default Public WriteOnly Property ConditionOperator(ByVal ofCond As WaterCondition, ByVal undos As IUndoPack) As WNTRSettings.ConditionOperators
    Set(ByVal value As WNTRSettings.ConditionOperators)
      Dim oldVal As WNTRSettings.ConditionOperators = ConditionOperator(ofCond)
      If oldVal <> value Then
        Dim modArgs As New ModifyingDependentValueEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators)(oldVal, value, ofCond, "Conditional operator", False)
        RaiseEvent ChangingConditionOperator(Me, modArgs)
        If Not modArgs.Cancel Then
          RaiseEvent AfterChangingConditionOperator(Me, modArgs)
        End If
        If Not modArgs.Cancel Then
          undos.Add(New UndoablePropertyChange(Me, COND_OP_PROP, oldVal, value, New Object() {ofCond}))
          _condOps(ofCond) = value
          RaiseEvent ChangedConditionOperator(Me, New ModifiedDependentValueWithUndoEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators)(modArgs, undos))
          MyBase.RaisePropertyChanged("ConditionOperator")
        Else
          RaiseEvent ChangeConditionOperatorCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators)(modArgs))
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Checks only conditions that have a map entry, in map order. A condition missing from the map
  ''' is not reported here.
  ''' </summary>
  Public Overridable Function CheckConditionOperators(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    For Each cond As WaterCondition In _condOps.Keys
      CheckConditionOperator(cond, errLog)
    Next
    Return errLog
  End Function

  ''' <summary>
  ''' Judges by position. The condition at the head of the list must have NA; any other operator
  ''' logs INVALID_FIRST_OPERATOR with that operator's display name. A later condition with NA logs
  ''' MISSING_OPERATOR. Because the getter gives And for a missing entry, a first condition with no
  ''' entry is reported as invalid.
  ''' </summary>
  Public Overridable Function CheckConditionOperator(ByVal forCond As WaterCondition, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Dim op As WNTRSettings.ConditionOperators = ConditionOperator(forCond)
    If myConditions.First() Is forCond AndAlso op <> WNTRSettings.ConditionOperators.NA Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.INVALID_FIRST_OPERATOR, errLog, Driver.LogEntryRegistry, New Object() {forCond.GetTypeAndIDString(), GetTypeAndIDString(), Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.ConditionOperators)(op, "Name")})
    End If
    If myConditions.First() IsNot forCond AndAlso op = WNTRSettings.ConditionOperators.NA Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.MISSING_OPERATOR, errLog, Driver.LogEntryRegistry, New Object() {forCond.GetTypeAndIDString(), GetTypeAndIDString()})
    End If
    Return errLog
  End Function

#End Region ' /Conditions

#Region " Priority "

  ''' <summary>
  ''' Setting through this property uses a fresh unnamed undo pack. Use the overload that takes an
  ''' undo pack to group the change with others.
  ''' </summary>
  <Common.Events.EventAffiliatedValue>
  <System.ComponentModel.Description("The priority of this bus relative to others (may play a role in load shedding).")>
  Public Property Priority As Integer
    Get
      Return _priority
    End Get
    Set(ByVal value As Integer)
      Priority(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Undo-aware priority change, run through the undo manager with the four priority events, the
  ''' PropertyChanged raiser, ResetPriority as the raw setter and PRIORITY_PROP for the record.
  ''' me_ChangingPriority cancels a value outside the range, such as 7. An equal value skips the
  ''' call entirely.
  ''' </summary>
  Public WriteOnly Property Priority(ByVal undos As IUndoPack) As Integer
    Set(ByVal value As Integer)
      If value <> Priority Then
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WaterRule, Integer)(Me, StringID, PRIORITY_TAG, _priority, value,
          Sub(v As Integer) ResetPriority(v),
          ChangingPriorityEvent, AfterChangingPriorityEvent, ChangedPriorityEvent, ChangePriorityCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          PRIORITY_PROP, "priority change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)(PRIORITY_TAG, Me, Priority, value), undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Display text that the shared utility holds for this type's Priority property.
  ''' </summary>
  Public Shared ReadOnly Property PriorityDescription As String
    Get
      Return UtilFuncs.GetDisplayValue(GetType(WaterRule), PRIORITY_TAG)
    End Get
  End Property

  Public Overridable Function CheckPriority(Optional ByVal errLog As Log = Nothing) As Log
    Return TestPriority(_priority, errLog)
  End Function

  ''' <summary>
  ''' Checks a candidate priority without setting it. A value of 0 logs PRIORITY_LT_MIN with 1 as
  ''' the bound, 6 logs PRIORITY_GT_MAX with 5, and 1 through 5 log nothing. Unlike the other
  ''' checks, this one passes the rule itself to AddEntryIf.
  ''' </summary>
  Public Overridable Function TestPriority(ByVal potential As Integer, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If potential < MIN_PRIORITY Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.PRIORITY_LT_MIN, errLog, Me, Driver.LogEntryRegistry, New Object() {Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), MIN_PRIORITY})
    End If
    If potential > MAX_PRIORITY Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.PRIORITY_GT_MAX, errLog, Me, Driver.LogEntryRegistry, New Object() {Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), MAX_PRIORITY})
    End If
    Return errLog
  End Function

#End Region ' /Priority

#Region " Selected "

  <Common.Events.EventAffiliatedValue>
  <System.ComponentModel.Description("Whether or not this rule is selected for use.")>
  Public Property Selected As Boolean
    Get
      Return _selected
    End Get
    Set(ByVal value As Boolean)
      Selected(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Same flow as the Priority overload, using ResetSelected and SELECTED_PROP. No handler in this
  ''' class cancels a Selected change.
  ''' </summary>
  Public WriteOnly Property Selected(ByVal undos As IUndoPack) As Boolean
    Set(ByVal value As Boolean)
      If value <> Selected Then
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WaterRule, Boolean)(Me, StringID, SELECTED_TAG, _selected, value,
          Sub(v As Boolean) ResetSelected(v),
          ChangingSelectedEvent, AfterChangingSelectedEvent, ChangedSelectedEvent, ChangeSelectedCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          SELECTED_PROP, "selected change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)(SELECTED_TAG, Me, Selected, value), undos, Nothing, True)
      End If
    End Set
  End Property

  Public Shared ReadOnly Property SelectedDescription As String
    Get
      Return UtilFuncs.GetDisplayValue(GetType(WaterRule), SELECTED_TAG)
    End Get
  End Property

  Public Overridable Function CheckSelected(Optional ByVal errLog As Log = Nothing) As Log
    Return TestSelected(_selected, errLog)
  End Function

  ''' <summary>
  ''' Every Boolean value is acceptable, so the log is only validated.
  ''' </summary>
  Public Overridable Function TestSelected(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Return errLog
  End Function

#End Region ' /Selected

#Region " Actions "

  Public ReadOnly Property TrueActions As IKeyedCollectionWithUndo(Of Guid, WaterAction)
    Get
      Return myTrueActions
    End Get
  End Property

  ''' <summary>
  ''' Logs NO_TRUE_ACTIONS when the true list is empty. False actions have no such requirement.
  ''' </summary>
  Public Overridable Function CheckHasTrueActions(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If myTrueActions.Count = 0 Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_TRUE_ACTIONS, errLog, Driver.LogEntryRegistry, New Object() {GetTypeAndIDString()})
    End If
    Return errLog
  End Function

  Public Overridable Function CheckTrueActions(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myTrueActions, errLog, Nothing)
  End Function

  Public ReadOnly Property FalseActions As IKeyedCollectionWithUndo(Of Guid, WaterAction)
    Get
      Return myFalseActions
    End Get
  End Property

  ''' <summary>
  ''' Verifies only the false actions themselves; an empty false list raises no entry.
  ''' </summary>
  Public Overridable Function CheckFalseActions(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myFalseActions, errLog, Nothing)
  End Function

#End Region ' /Actions

#Region " Notes "

  Public Overridable Function CheckConditionNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myConditions, toDoLog, ignoreCase)
  End Function

  Public Overridable Function CheckTrueActionNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTrueActions, toDoLog, ignoreCase)
  End Function

  Public Overridable Function CheckFalseActionNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myFalseActions, toDoLog, ignoreCase)
  End Function

#End Region ' /Notes

#Region " Entity Overrides "

  ''' <summary>
  ''' Clears the base data, then detaches and empties each term list.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()
    UtilFuncs.ClearListWithDetach(Of Guid, WaterCondition)(myConditions)
    UtilFuncs.ClearListWithDetach(Of Guid, WaterAction)(myTrueActions)
    UtilFuncs.ClearListWithDetach(Of Guid, WaterAction)(myFalseActions)
  End Sub

  ''' <summary>
  ''' Both Install overloads always throw, so a rule cannot be placed into a site or water network
  ''' this way.
  ''' </summary>
  Public Overrides Sub Install(ByVal [into] As Site, Optional ByVal undos As IUndoPack = Nothing)
    Throw New Common.Exceptions.ApplicationError("Water network control rules cannot be installed directly into sites.")
  End Sub

  Public Overrides Sub Install(ByVal [into] As WaterNetwork, Optional ByVal undos As IUndoPack = Nothing)
    Throw New Common.Exceptions.ApplicationError("Water network control rules cannot be installed directly into water networks.")
  End Sub

  ''' <summary>
  ''' A rule has no control attributes of its own, so a fresh empty array is returned.
  ''' </summary>
  Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
    Get
      Return New WaterControlAttribute() {}
    End Get
  End Property

  Public Overrides ReadOnly Property WNTRTypeName As String
    Get
      Return "Rule"
    End Get
  End Property

  ''' <summary>
  ''' Clones into the same network through the copy constructor. The site overload below always
  ''' throws, because a rule needs a water network to be copied into.
  ''' </summary>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterRule(Me, copyUID)
  End Function

  Public Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
    Throw New Common.Exceptions.ApplicationError("Cannot clone a water rule for a site without a specified water network.")
  End Function

  Public Overrides Function Clone(ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity
    Return New WaterRule(Me, forWN, copyUID)
  End Function

  ''' <summary>
  ''' Adds the base prototypes first, then this type's.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal [into] As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes([into])
    [into].AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers the base Entity entries, then this type's, in the given registry.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Common.Entities.Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  ''' <summary>
  ''' Runs every check into one log in a fixed order, so all problems are reported together instead
  ''' of stopping at the first: operators, condition presence and validity, true action presence and
  ''' validity, false actions, priority, then selected.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    CheckConditionOperators(errLog)
    CheckHasConditions(errLog)
    CheckConditions(errLog)
    CheckHasTrueActions(errLog)
    CheckTrueActions(errLog)
    CheckFalseActions(errLog)
    CheckPriority(errLog)
    CheckSelected(errLog)
    Return errLog
  End Function

  Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    CheckConditionNotesForToDos(toDoLog, ignoreCase)
    CheckTrueActionNotesForToDos(toDoLog, ignoreCase)
    CheckFalseActionNotesForToDos(toDoLog, ignoreCase)
    Return toDoLog
  End Function

#End Region ' /Entity Overrides

#Region " Equality "

  ''' <summary>
  ''' A reference match returns True at once. Otherwise only another WaterRule can be equal, and it
  ''' is compared with the = operator below.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then
      Return True
    End If
    Dim otherRule As WaterRule = TryCast(obj, WaterRule)
    Return otherRule IsNot Nothing AndAlso Me = otherRule
  End Function

  ''' <summary>
  ''' GUID-aware comparison. It checks the base fields first, then priority, selected and operators,
  ''' matching condition keys through idMap, then each list item by item with idMap.
  ''' </summary>
  Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
    If other Is Me Then
      Return True
    End If
    If Not MyBase.Equals(other, idMap) Then
      Return False
    End If
    Dim otherRule As WaterRule = TryCast(other, WaterRule)
    If otherRule Is Nothing Then
      Return False
    End If
    Return _priority = otherRule._priority AndAlso
           _selected = otherRule._selected AndAlso
           CondOpsEquals(_condOps, otherRule._condOps, Function(k1 As WaterCondition, k2 As WaterCondition) k1.Equals(k2, idMap)) AndAlso
           Common.Entities.UtilFuncs.ItemListEquality(Of WaterCondition, WaterCondition)(myConditions, otherRule.myConditions, idMap, True) AndAlso
           Common.Entities.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(myTrueActions, otherRule.myTrueActions, idMap, True) AndAlso
           Common.Entities.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(myFalseActions, otherRule.myFalseActions, idMap, True)
  End Function

  ''' <summary>
  ''' Same sequence, but GUIDs are ignored: terms are compared with the non-GUID comparer, so
  ''' structurally equal copies with new GUIDs can match.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then
      Return True
    End If
    If Not MyBase.NonGUIDEquals(other) Then
      Return False
    End If
    Dim otherRule As WaterRule = TryCast(other, WaterRule)
    If otherRule Is Nothing Then
      Return False
    End If
    Return _priority = otherRule._priority AndAlso
           _selected = otherRule._selected AndAlso
           CondOpsEquals(_condOps, otherRule._condOps, Function(k1 As WaterCondition, k2 As WaterCondition) k1.Equals(k2)) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterCondition, WaterCondition)(myConditions, otherRule.myConditions, Common.Identified.IUniquelyIdentified.NonGUIDComparer(Of WaterCondition).INSTANCE) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(myTrueActions, otherRule.myTrueActions, Common.Identified.IUniquelyIdentified.NonGUIDComparer(Of WaterAction).INSTANCE) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(myFalseActions, otherRule.myFalseActions, Common.Identified.IUniquelyIdentified.NonGUIDComparer(Of WaterAction).INSTANCE)
  End Function

  ''' <summary>
  ''' Two Nothing values, or the same reference, are equal. The casts to Entity invoke the base
  ''' type's operator for the shared entity fields. The rule's own fields are compared next, then
  ''' its lists with no comparer passed.
  ''' </summary>
  Public Shared Operator =(ByVal o1 As WaterRule, ByVal o2 As WaterRule) As Boolean
    If o1 Is o2 Then
      Return True
    End If
    If Not (DirectCast(o1, Common.Entities.Entity) = DirectCast(o2, Common.Entities.Entity)) Then
      Return False
    End If
    Return o1._priority = o2._priority AndAlso
           o1._selected = o2._selected AndAlso
           CondOpsEquals(o1._condOps, o2._condOps, Function(k1 As WaterCondition, k2 As WaterCondition) k1.Equals(k2)) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterCondition, WaterCondition)(o1.myConditions, o2.myConditions, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(o1.myTrueActions, o2.myTrueActions, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterAction, WaterAction)(o1.myFalseActions, o2.myFalseActions, Nothing)
  End Operator

  ''' <summary>
  ''' VB requires = and &lt;&gt; to be declared together; this is the negation of =.
  ''' </summary>
  Public Shared Operator <>(ByVal o1 As WaterRule, ByVal o2 As WaterRule) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region ' /Equality

#Region " Serialization "

  ''' <summary>
  ''' Writes the conditions, then a TrueIDs list naming the true actions, then the true and false
  ''' actions, then the operators and finally priority and selected. TrueIDs lets Deserialize tell
  ''' the two action lists apart, because Deserialize reads all actions back as one list. TrueIDs is
  ''' omitted when there are no true actions.
  ''' </summary>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal [into] As Common.Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, [into], forAppVersion, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(Of WaterCondition)([into], myConditions, typeTag, errLog)
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterAction)(myTrueActions) Then
      [into].AddObject("TrueIDs", Common.Identified.UtilFuncs.ExtractUIDs(Of WaterAction)(myTrueActions, True))
    End If
    Common.Entities.UtilFuncs.SerializeEntities(Of WaterAction)([into], myTrueActions, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(Of WaterAction)([into], myFalseActions, typeTag, errLog)
    ' The operator map is written keyed by condition GUID and is left out entirely when empty.
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of KeyValuePair(Of WaterCondition, WNTRSettings.ConditionOperators))(_condOps) Then
      [into].AddObject("Operators", Common.Identified.UtilFuncs.ExtractUIDs(Of WaterCondition, WNTRSettings.ConditionOperators)(_condOps))
    End If
    [into].AddInt32(PRIORITY_TAG, _priority)
    [into].AddBoolean(SELECTED_TAG, _selected)
    Return errLog
  End Function

  ''' <summary>
  ''' Reads in the order Serialize writes. All actions come back together and are split by TrueIDs:
  ''' an action whose GUID is listed goes to the true list, and any other goes to the false list. If
  ''' TrueIDs is missing, every action therefore becomes a false action. Operators stay keyed by
  ''' GUID in _resDat until ResolveAllReferences runs.
  ''' </summary>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal [from] As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterCondition)(typeTag, [from], errLog, myConditions, True, New Object() {""})
    Dim allActions As New Common.Collections.List(Of WaterAction)(16)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterAction)(typeTag, [from], errLog, allActions, False, New Object() {""})
    Dim trueIDs As ICollection(Of Guid) = DRANONO.UtilFuncs.ExtractIDList([from], "TrueIDs", GetTypeAndIDString(), Nothing, "")
    If trueIDs Is Nothing Then
      trueIDs = New Common.Collections.List(Of Guid)()
    End If
    For Each act As WaterAction In allActions
      If trueIDs.Contains(act.GUID) Then
        myTrueActions.Add(act)
      Else
        myFalseActions.Add(act)
      End If
    Next
    _resDat = New ResolveData() With {.Operators = DRANONO.UtilFuncs.ExtractIDDictionary(Of WNTRSettings.ConditionOperators)([from], "Operators", GetTypeAndIDString(), Nothing, "")}
    ' A missing Priority keeps the current value, which is 3 on a new rule. A missing Selected
    ' defaults to True.
    _priority = Common.Serialization.UtilFuncs.ExtractInt32([from], PRIORITY_TAG, _priority, errLog, GetTypeAndIDString(), "")
    _selected = Common.Serialization.UtilFuncs.ExtractBoolean([from], SELECTED_TAG, True, errLog, GetTypeAndIDString(), "")
    Return errLog
  End Function

  ''' <summary>
  ''' Resolves each term against the owning network, then attaches the pending operators. Each
  ''' stored GUID goes through ResolveID; if a condition with the resulting GUID is in myConditions,
  ''' its entry in _condOps is overwritten. GUIDs with no matching condition are skipped. _resDat is
  ''' cleared either way, so this work runs at most once per deserialize or copy.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    For Each act As WaterAction In myTrueActions
      act.ResolveAllReferences(myWaterNet)
    Next
    For Each act As WaterAction In myFalseActions
      act.ResolveAllReferences(myWaterNet)
    Next
    For Each cond As WaterCondition In myConditions
      cond.ResolveAllReferences(myWaterNet)
    Next
    If _resDat IsNot Nothing Then
      If Common.Collections.UtilFuncs.IsNullOrEmpty(Of KeyValuePair(Of Guid, WNTRSettings.ConditionOperators))(_resDat.Operators) Then
        _resDat = Nothing
        Return
      End If
      For Each kvp As KeyValuePair(Of Guid, WNTRSettings.ConditionOperators) In _resDat.Operators
        Dim resolvedID As Guid = ResolveID(kvp.Key)
        Dim cond As WaterCondition = Nothing
        If myConditions.TryGetItem(resolvedID, cond) Then
          _condOps(cond) = kvp.Value
        End If
      Next
      _resDat = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Checks the base references, then those of every condition and action.
  ''' </summary>
  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, New IEnumerable(Of Common.Entities.IEntity)() {myConditions, myTrueActions, myFalseActions})
    Return errLog
  End Function

#End Region ' /Serialization

#Region " Protected "

  ''' <summary>
  ''' Raw setter with no events or undo record. It is handed to the undo manager as the way to write
  ''' Priority; ResetSelected plays the same role for Selected.
  ''' </summary>
  Protected Sub ResetPriority(ByVal toVal As Integer)
    _priority = toVal
  End Sub

  Protected Sub ResetSelected(ByVal toVal As Boolean)
    _selected = toVal
  End Sub

  ''' <summary>
  ''' Tests identity, not equality: ent must be the very object held in one of wnr's six entity
  ''' lists, which are scanned in turn. Nothing gives False, so a term without a target is never
  ''' usable.
  ''' </summary>
  Protected Shared Function EntityIsInRealization(ByVal ent As IWaterEntity, ByVal wnr As WaterNetworkRealization) As Boolean
    If ent Is Nothing Then
      Return False
    End If
    For Each pump As WaterPump In wnr.Pumps
      If ent Is pump Then
        Return True
      End If
    Next
    For Each valve As WaterValve In wnr.Valves
      If ent Is valve Then
        Return True
      End If
    Next
    For Each reservoir As WaterReservoir In wnr.Reservoirs
      If ent Is reservoir Then
        Return True
      End If
    Next
    For Each tank As WaterStorageTank In wnr.Tanks
      If ent Is tank Then
        Return True
      End If
    Next
    For Each pipe As WaterPipe In wnr.Pipes
      If ent Is pipe Then
        Return True
      End If
    Next
    For Each junction As WaterJunction In wnr.Junctions
      If ent Is junction Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' A term is usable in wnr when its Target is in that realization.
  ''' </summary>
  Protected Shared ReadOnly Property IsUsableTerm(ByVal wnr As WaterNetworkRealization, ByVal wc As WaterCondition) As Boolean
    Get
      Return EntityIsInRealization(wc.Target, wnr)
    End Get
  End Property

  ''' <summary>
  ''' Returns True as soon as one term is usable. Nothing or an empty list gives False.
  ''' </summary>
  Protected Shared Function EffectivelyHasTerms(ByVal condList As IEnumerable(Of WaterCondition), ByVal wnr As WaterNetworkRealization) As Boolean
    If condList Is Nothing Then
      Return False
    End If
    For Each cond As WaterCondition In condList
      If IsUsableTerm(wnr, cond) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' A rule is worth writing for wnr only when it has at least one usable condition and at least
  ''' one usable true action.
  ''' </summary>
  Protected Function EffectivelyHasTerms(ByVal wnr As WaterNetworkRealization) As Boolean
    Return EffectivelyHasTerms(myConditions, wnr) AndAlso EffectivelyHasTerms(myTrueActions, wnr)
  End Function

  ''' <summary>
  ''' Joins all conditions in list order. The first is written bare, and each later one is preceded
  ''' by its operator's display name in upper case. Example: c1 (NA), c2 (And), c3 (Or) gives c1,
  ''' then And's name and c2, then Or's name and c3. The first condition's own operator never
  ''' appears.
  ''' </summary>
  Protected Function WriteConditions(ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterCondition)(myConditions) Then
      Return "<NO CONDITIONS>"
    End If
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim result As String = myConditions.FirstOrDefault().ToRuleString(nameTransformFunc)
    For i As Integer = 1 To myConditions.Count - 1
      Dim cond As WaterCondition = myConditions(i)
      Dim opStr As String = Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.ConditionOperators)(ConditionOperator(cond), "Name").ToUpper()
      result = result & " " & opStr & " " & cond.ToRuleString(nameTransformFunc)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Filtered join that skips terms outside wnr. The first usable condition is written bare even if
  ''' its stored operator is not NA, and i keeps its index so the second loop resumes just after it.
  ''' Example: c1 unusable, c2 (And), c3 (Or) gives c2, Or's name, then c3, and c2's operator is
  ''' dropped.
  ''' </summary>
  Protected Function WriteConditions(ByVal wnr As WaterNetworkRealization, ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterCondition)(myConditions) Then
      Return String.Empty
    End If
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim firstCond As WaterCondition = Nothing
    Dim i As Integer
    Dim result As String
    For i = 0 To myConditions.Count - 1
      If IsUsableTerm(wnr, myConditions(i)) Then
        firstCond = myConditions(i)
        Exit For
      End If
    Next
    If firstCond Is Nothing Then
      Return String.Empty
    End If
    result = firstCond.ToRuleString(nameTransformFunc)
    For i = i + 1 To myConditions.Count - 1
      Dim cond As WaterCondition = myConditions(i)
      If IsUsableTerm(wnr, cond) Then
        Dim opStr As String = Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.ConditionOperators)(ConditionOperator(cond), "Name").ToUpper()
        result = result & " " & opStr & " " & cond.ToRuleString(nameTransformFunc)
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' The true and false lists share WriteActions; only the list passed differs.
  ''' </summary>
  Protected Function WriteTrueActions(ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    Return WriteActions(myTrueActions, nameTransformFunc)
  End Function

  Protected Function WriteFalseActions(ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    Return WriteActions(myFalseActions, nameTransformFunc)
  End Function

  Protected Function WriteTrueActions(ByVal wnr As WaterNetworkRealization, ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    Return WriteActions(wnr, myTrueActions, nameTransformFunc)
  End Function

  Protected Function WriteFalseActions(ByVal wnr As WaterNetworkRealization, ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    Return WriteActions(wnr, myFalseActions, nameTransformFunc)
  End Function

#End Region ' /Protected

#Region " Private "

  ''' <summary>
  ''' Pairs each entry of co1 with the first key in co2 that eqFunc accepts. A different operator,
  ''' or no matching key, returns False. eqFunc lets each caller choose plain or idMap-based key
  ''' equality. The nested scan makes one comparison per pair of entries.
  ''' </summary>
  Private Shared Function CondOpsEquals(ByVal co1 As UIDDictionary(Of WaterCondition, WNTRSettings.ConditionOperators), ByVal co2 As UIDDictionary(Of WaterCondition, WNTRSettings.ConditionOperators), ByVal eqFunc As Func(Of WaterCondition, WaterCondition, Boolean)) As Boolean
    For Each kvp1 As KeyValuePair(Of WaterCondition, WNTRSettings.ConditionOperators) In co1
      Dim found As Boolean = False
      For Each kvp2 As KeyValuePair(Of WaterCondition, WNTRSettings.ConditionOperators) In co2
        If eqFunc(kvp1.Key, kvp2.Key) Then
          If kvp2.Value <> kvp1.Value Then
            Return False
          End If
          found = True
          Exit For
        End If
      Next
      If Not found Then
        Return False
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' Cancels, with an error-level reason, any new priority outside 1 to 5 before it is stored. For
  ''' example, 0 or 6 is refused and 5 passes.
  ''' </summary>
  Private Sub me_ChangingPriority(ByVal sender As WaterRule, ByVal args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingPriority
    If args.NewValue < MIN_PRIORITY OrElse args.NewValue > MAX_PRIORITY Then
      args.CancelWithReason("Rule priority values must be in the range " & MIN_PRIORITY & " to " & MAX_PRIORITY & ".", LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Works like WriteConditions, but actions carry no operators of their own: every action after
  ''' the first is joined with And's display name.
  ''' </summary>
  Private Function WriteActions(ByVal actionList As Common.Collections.IReadOnlyList(Of WaterAction), ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterAction)(actionList) Then
      Return "<NO ACTIONS>"
    End If
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim result As String = actionList.FirstOrDefault().ToRuleString(nameTransformFunc)
    For i As Integer = 1 To actionList.Count - 1
      Dim act As WaterAction = actionList(i)
      Dim opStr As String = Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.ConditionOperators)(WNTRSettings.ConditionOperators.And, "Name").ToUpper()
      result = result & " " & opStr & " " & act.ToRuleString(nameTransformFunc)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Filtered counterpart. An empty list still gives '&lt;NO ACTIONS&gt;', but a non-empty list
  ''' whose actions all fall outside wnr gives an empty string.
  ''' </summary>
  Private Function WriteActions(ByVal wnr As WaterNetworkRealization, ByVal actionList As Common.Collections.IReadOnlyList(Of WaterAction), ByVal nameTransformFunc As Func(Of IWaterEntity, String)) As String
    If Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterAction)(actionList) Then
      Return "<NO ACTIONS>"
    End If
    If nameTransformFunc Is Nothing Then
      nameTransformFunc = Function(e As IWaterEntity) UtilFuncs.StringIDExtractor(Of IWaterEntity)(e)
    End If
    Dim firstAct As WaterAction = Nothing
    Dim i As Integer
    Dim result As String
    For i = 0 To actionList.Count - 1
      If IsUsableTerm(wnr, actionList(i)) Then
        firstAct = actionList(i)
        Exit For
      End If
    Next
    If firstAct Is Nothing Then
      Return String.Empty
    End If
    result = firstAct.ToRuleString(nameTransformFunc)
    For i = i + 1 To actionList.Count - 1
      Dim act As WaterAction = actionList(i)
      If IsUsableTerm(wnr, act) Then
        Dim opStr As String = Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.ConditionOperators)(WNTRSettings.ConditionOperators.And, "Name").ToUpper()
        result = result & " " & opStr & " " & act.ToRuleString(nameTransformFunc)
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Ties each list to this rule under a plural and a singular name, and supplies a factory for new
  ''' items. The factory names each item through GenerateTempName, from 'Condition' or 'Action' and
  ''' the list's current contents.
  ''' </summary>
  Private Sub TieAllCollections()
    Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterRule, WaterCondition)(Me, myConditions, "Conditions", "Condition",
      Function() New WaterCondition(Common.Identified.UtilFuncs.GenerateTempName(Of WaterCondition)("Condition", 1, myConditions, False, False)))
    Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterRule, WaterAction)(Me, myTrueActions, "TrueActions", "TrueAction",
      Function() New WaterAction(Common.Identified.UtilFuncs.GenerateTempName(Of WaterAction)("Action", 1, myTrueActions, False, False)))
    Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterRule, WaterAction)(Me, myFalseActions, "FalseActions", "FalseAction",
      Function() New WaterAction(Common.Identified.UtilFuncs.GenerateTempName(Of WaterAction)("Action", 1, myFalseActions, False, False)))
  End Sub

  ''' <summary>
  ''' A condition that is first in the list gets NA and any other gets And. The rule then listens to
  ''' the condition's PropertyChanged, so edits to it refresh RuleString.
  ''' </summary>
  Private Sub me_AddedCondition(ByVal sender As WaterRule, ByVal args As ModifiedListWithUndoEventArgs(Of WaterCondition)) Handles Me.AddedCondition
    Dim op As WNTRSettings.ConditionOperators = If(args.Item Is myConditions.First(), WNTRSettings.ConditionOperators.NA, WNTRSettings.ConditionOperators.And)
    _condOps.Add(args.Item, op)
    MyBase.RaisePropertyChanged("RuleString")
    AddHandler args.Item.PropertyChanged, AddressOf condition_ChangedProperty
  End Sub

  ''' <summary>
  ''' Reads the old operator before removing the entry, because afterwards the getter would fall
  ''' back to And. The map removal goes into the list event's undo pack, so undoing the removal also
  ''' restores the operator. Whichever condition is now first is set to NA through the undo-aware
  ''' setter. Example: removing c1 from c1 (NA), c2 (And), c3 (Or) leaves c2 with NA and the text
  ''' 'c2 OR c3'.
  ''' </summary>
  Private Sub me_RemovedCondition(ByVal sender As WaterRule, ByVal args As ModifiedListWithUndoEventArgs(Of WaterCondition)) Handles Me.RemovedCondition
    Dim firstCond As WaterCondition
    Dim oldOp As WNTRSettings.ConditionOperators = ConditionOperator(args.Item)
    If _condOps.Remove(args.Item) Then
      Dim opRemoval As New UndoableDictionaryRemove(Of WaterCondition, WNTRSettings.ConditionOperators)(_condOps, args.Item, oldOp, "Removal of the condition operator assigned to " & args.Item.StringID)
      args.UndoPack.Add(opRemoval)
    End If
    firstCond = myConditions.FirstOrDefault()
    If firstCond IsNot Nothing Then
      ConditionOperator(firstCond, args.UndoPack) = WNTRSettings.ConditionOperators.NA
    End If
    MyBase.RaisePropertyChanged("RuleString")
    RemoveHandler args.Item.PropertyChanged, AddressOf condition_ChangedProperty
  End Sub

  ''' <summary>
  ''' Enforces the position rule on every operator change. The current first condition accepts only
  ''' NA, and every other condition accepts anything but NA. When the list is empty, nothing is
  ''' checked.
  ''' </summary>
  Private Sub me_ChangingConditionOperator(ByVal sender As WaterRule, ByVal args As ModifyingDependentValueEventArgs(Of WaterCondition, WNTRSettings.ConditionOperators)) Handles Me.ChangingConditionOperator
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of WaterCondition)(myConditions) Then
      If args.Dependent Is myConditions.First() Then
        If args.NewValue <> WNTRSettings.ConditionOperators.NA Then
          args.CancelWithReason("A conditional operator cannot be assigned to the first  condition.", LogCategories.Error)
        End If
      ElseIf args.NewValue = WNTRSettings.ConditionOperators.NA Then
        args.CancelWithReason("A conditional operator must be assigned to all but the first condition.  The empty operator is not allowed.", LogCategories.Error)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Keeps the first position at NA after a move. If the old first moved away, it gets And if it
  ''' still had NA, and the new first gets NA. Example: moving c1 to the end of c1 (NA), c2 (Or), c3
  ''' (And) gives c2 (NA), c3 (And), c1 (And), and c2's Or is lost. If an item moved to the front,
  ''' it gets NA, and the displaced condition, now second, gets And if it had NA. Each item already
  ''' sits in its new place when set, so the Changing check accepts it.
  ''' </summary>
  Private Sub me_MovedCondition(ByVal sender As WaterRule, ByVal args As MovedListItemWithUndoEventArgs(Of WaterCondition)) Handles Me.MovedCondition
    If args.OldIndex = 0 Then
      If ConditionOperator(args.Item) = WNTRSettings.ConditionOperators.NA Then
        ConditionOperator(args.Item, args.UndoPack) = WNTRSettings.ConditionOperators.And
      End If
      ConditionOperator(myConditions.First(), args.UndoPack) = WNTRSettings.ConditionOperators.NA
    ElseIf args.Index = 0 Then
      ConditionOperator(args.Item, args.UndoPack) = WNTRSettings.ConditionOperators.NA
      Dim secondCond As WaterCondition = myConditions(1)
      If ConditionOperator(secondCond) = WNTRSettings.ConditionOperators.NA Then
        ConditionOperator(secondCond, args.UndoPack) = WNTRSettings.ConditionOperators.And
      End If
    End If
    MyBase.RaisePropertyChanged("RuleString")
  End Sub

  ''' <summary>
  ''' Clones each item into the target list and merges the clone's ID map into this rule's. When
  ''' GUIDs are not copied, the clone's GUID is recorded against the original, so references stored
  ''' by GUID, such as the operator keys in _resDat, can be mapped to the clones.
  ''' </summary>
  Private Sub DuplicateAll(Of ET As Common.Entities.IEntity)(ByVal [from] As Common.Collections.IReadOnlyCollection(Of ET), ByVal [into] As Common.Collections.IKeyedCollection(Of Guid, ET), ByVal copyUID As Boolean)
    For Each orig As ET In [from]
      Dim dup As ET = DirectCast(orig.Clone(copyUID), ET)
      [into].Add(dup)
      IDMapManager.AbsorbFrom(dup)
      If Not copyUID Then
        IDMapManager(orig) = dup.GUID
      End If
    Next
  End Sub

  ''' <summary>
  ''' Shared by conditions and actions: any property change on a term refreshes RuleString.
  ''' </summary>
  Private Sub condition_ChangedProperty(ByVal sender As Object, ByVal args As EventArgs)
    MyBase.RaisePropertyChanged("RuleString")
  End Sub

  ''' <summary>
  ''' Changes to the action lists or to priority alter the rule text, so RuleString is announced
  ''' again.
  ''' </summary>
  Private Sub me_ChangedRuleString(ByVal sender As Object, ByVal args As EventArgs) Handles Me.AddedFalseAction, Me.AddedTrueAction, Me.RemovedFalseAction, Me.RemovedTrueAction, Me.MovedFalseAction, Me.MovedTrueAction, Me.ChangedPriority
    MyBase.RaisePropertyChanged("RuleString")
  End Sub

  Private Sub me_AddedAction(ByVal sender As WaterRule, ByVal args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles Me.AddedFalseAction, Me.AddedTrueAction
    AddHandler args.Item.PropertyChanged, AddressOf condition_ChangedProperty
  End Sub

  Private Sub me_RemovedAction(ByVal sender As WaterRule, ByVal args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles Me.RemovedFalseAction, Me.RemovedTrueAction
    RemoveHandler args.Item.PropertyChanged, AddressOf condition_ChangedProperty
  End Sub

  ''' <summary>
  ''' When the network removes an element, every condition and action is told, using the removal's
  ''' undo pack so any changes to the terms are recorded in the same pack.
  ''' </summary>
  Private Sub OnWaterNetRemovedItem(Of ItemT As IWaterEntity)(ByVal args As ModifiedListWithUndoEventArgs(Of ItemT))
    For Each cond As WaterCondition In myConditions
      cond.WaterNetItemRemoved(args.Item, args.UndoPack)
    Next
    For Each act As WaterAction In myTrueActions
      act.WaterNetItemRemoved(args.Item, args.UndoPack)
    Next
    For Each act As WaterAction In myFalseActions
      act.WaterNetItemRemoved(args.Item, args.UndoPack)
    Next
  End Sub

  ''' <summary>
  ''' Each of the six network removal handlers only forwards its item type to OnWaterNetRemovedItem.
  ''' </summary>
  Private Sub myWaterNet_RemovedWaterJunction(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.RemovedWaterJunction
    OnWaterNetRemovedItem(Of WaterJunction)(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterPipe(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.RemovedWaterPipe
    OnWaterNetRemovedItem(Of WaterPipe)(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterValve(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.RemovedWaterValve
    OnWaterNetRemovedItem(Of WaterValve)(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterStorageTank(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemovedWaterStorageTank
    OnWaterNetRemovedItem(Of WaterStorageTank)(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterReservoir(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir)) Handles myWaterNet.RemovedWaterReservoir
    OnWaterNetRemovedItem(Of WaterReservoir)(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterPump(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.RemovedWaterPump
    OnWaterNetRemovedItem(Of WaterPump)(args)
  End Sub

#End Region ' /Private

#Region " Nested Types "

  ''' <summary>
  ''' Data held between deserialization (or copying) and reference resolution.
  ''' </summary>
  Private Class ResolveData
    ''' <summary>
    ''' Operator per condition GUID, taken from a source rule or read from an archive.
    ''' </summary>
    Public Property Operators As IDictionary(Of Guid, WNTRSettings.ConditionOperators)
  End Class ' WaterRule.ResolveData

  ''' <summary>
  ''' Integer keys of the log prototypes that the shared constructor registers.
  ''' </summary>
  Private Enum ERRS As Integer
    INVALID_FIRST_OPERATOR = 0
    MISSING_OPERATOR = 1
    NO_CONDITIONS = 2
    NO_TRUE_ACTIONS = 3
    PRIORITY_LT_MIN = 4
    PRIORITY_GT_MAX = 5
  End Enum ' WaterRule.ERRS

#End Region ' /Nested Types

End Class
