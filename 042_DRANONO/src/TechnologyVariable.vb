Imports Common
Imports Common.Collections
Imports Common.Exceptions

Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Time

Imports System.Reflection

''' <summary>
''' Describes a Technology Variable, which is an adjustable parameter of a technology in any model.
''' </summary>
''' <remarks>For each of the probability maps, a missing value is interpreted to mean that 1 is the effective value</remarks>
<TypeNameAttribute("technology variable")>
Partial Public MustInherit Class TechnologyVariable
  Inherits Entity


#Region "Events"

  ''' <summary>Issued when the <see cref="IsSelected"/> property is about to be updated.</summary>
  Public Event ChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Boolean))

  ''' <summary>Issued after the <see cref="IsSelected"/> property has been successfully changed.</summary>
  Public Event AfterChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Boolean))

  ''' <summary>
  ''' Issued when the <see cref="IsSelected"/> property has been successfully changed as a result of a user command
  ''' </summary>
  Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedValueWithUndoEventArgs(Of Boolean))

  ''' <summary>
  ''' Issued when a property change to <see cref="IsSelected"/> is canceled by any 
  ''' listener to the <see cref="ChangingIsSelected"/> event.
  ''' </summary>
  Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyValueCanceledEventArgs(Of Boolean))

  ''' <summary>
  ''' Issued as a dependant value change is about to be instituted as a result of a user command to change the usability probability of a curve at a certain date
  ''' </summary>
  Public Event ChangingUsabilityProbability As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingDependentValueEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Issued when a dependant value change has been successfully made as a result of a user command to change the usability probability
  ''' </summary>
  Public Event ChangedUsabilityProbability As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Issued when a change to the usability probability is canceled by any listener to the <see cref="ChangingUsabilityProbability"/> event.
  ''' </summary>
  Public Event ChangeUsabilityProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyDependentValueCanceledEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Issued when a dependant value change is about to be instituted as a result of a user command to change the implementability probability for a certain period
  ''' </summary>
  Public Event ChangingImplementabilityProbability As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingDependentValueEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Issued when a dependant value change has been successfully made as the result of a user command to change the implementability probability
  ''' </summary>
  Public Event ChangedImplementabilityProbability As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Issued when a change to the implementability probability was attempted 
  ''' but not accomplished as a result of changes being canceled by a listener
  ''' to the <see cref="ChangingImplementabilityProbability"/> event.
  ''' </summary>
  Public Event ChangeImplementabilityProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyDependentValueCanceledEventArgs(Of DateTime, Double))

  ''' <summary>
  ''' Indicates that the value type of the variable is on the cusp of being modified as a result of a user command.
  ''' </summary>
  Public Event ChangingValueType As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of ValueTypeEnum))

  ''' <summary>
  ''' Indicates that the value type of the variable was changed.
  ''' </summary>
  Public Event AfterChangingValueType As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of ValueTypeEnum))

  ''' <summary>
  ''' Indicates that the value type of the variable was changed as a result 
  ''' of a user command, and that the change can be undone.
  ''' </summary>
  Public Event ChangedValueType As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedValueWithUndoEventArgs(Of ValueTypeEnum))

  ''' <summary>
  ''' Indicates that a request for a change to the value type of the variable
  ''' has been canceled by the listener to the <see cref="ChangingValueType"/>
  ''' </summary>
  Public Event ChangeValueTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyValueCanceledEventArgs(Of ValueTypeEnum))

  ''' <summary>
  ''' Indicates that the precision of the variable is about to be changed.
  ''' </summary>
  Public Event ChangingPrecision As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Integer))

  ''' <summary>
  ''' Indicates that the precision of the variable was changed.
  ''' </summary>
  Public Event AfterChangingPrecision As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Integer))

  ''' <summary>
  ''' Indicates that the precision of the variable has been changed as a result 
  ''' of a user command, and that the change can be undone.
  ''' </summary>
  Public Event ChangedPrecision As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedValueWithUndoEventArgs(Of Integer))

  ''' <summary>
  ''' Indicates that a request for a change to the <see cref="Precision"/> of 
  ''' the variable has been canceled.
  ''' </summary>
  Public Event ChangePrecisionCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyValueCanceledEventArgs(Of Integer))

  ''' <summary>
  ''' Indicates that the baseline of the variable is on the cusp of being modified.
  ''' </summary>
  Public Event ChangingBaseline As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Indicates that the baseline of the variable was changed.
  ''' </summary>
  Public Event AfterChangingBaseline As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Indicates that a change in baseline has been made.
  ''' </summary>
  Public Event ChangedBaseline As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  ''' Indicates that a request to change the baseline for the variable has been canceled.
  ''' </summary>
  Public Event ChangeBaselineCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Indicates that a change in the upper and/or lower bound of a variable value is on the verge of being made.
  ''' </summary>
  Public Event ChangingRange As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingDependentValueEventArgs(Of DateRange, Tuple(Of Double, Double)))

  ''' <summary>
  ''' Indicates that a change in the upper and/or lower bound of a variable value was just made.
  ''' </summary>
  Public Event AfterChangingRange As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyingDependentValueEventArgs(Of DateRange, Tuple(Of Double, Double)))

  ''' <summary>
  ''' Indicates that a change in the upper and/or lower bound of a variable value has been made.
  ''' </summary>
  Public Event ChangedRange As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifiedDependentValueWithUndoEventArgs(Of DateRange, Tuple(Of Double, Double)))

  ''' <summary>
  ''' Indicates that a request to change the bounds on a variable value was canceled.
  ''' </summary>
  Public Event ChangeRangeCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyVariable, ModifyDependentValueCanceledEventArgs(Of DateRange, Tuple(Of Double, Double)))

#End Region ' Events

#Region "Fields"

  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(TechnologyVariable), False)

  ' property change infos for undo management
  Protected Shared ReadOnly VALUE_TYPE_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("ValueType", Type.EmptyTypes)
  Protected Shared ReadOnly PREC_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("Precision", Type.EmptyTypes)
  Protected Shared ReadOnly BASELINE_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("Baseline", Type.EmptyTypes)
  Protected Shared ReadOnly RANGE_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("Range", {GetType(DateRange)})
  Private Shared ReadOnly USABLE_PROB_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("UsabilityProbability", {GetType(DateTime)})
  Private Shared ReadOnly IMPL_PROB_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("ImplementabilityProbability", {GetType(DateTime)})
  Private Shared ReadOnly SELECTED_PROP As PropertyInfo = GetType(TechnologyVariable).GetProperty("IsSelected", Type.EmptyTypes)

  ' add a few more types of chagrs that we do not allow in IDs (and therefore names)
  Protected Shared ReadOnly FORBIDDEND_SID_CHARS As Char()

  Private Enum ERRS
    PROBABILITY_OUT_OF_RANGE
    NO_USABLE_TIMES
  End Enum

#Region "Value state"

  Public Enum ValueTypeEnum As Byte
    ''' <summary>
    ''' Indicates that the technology variable observes real precision.
    ''' </summary>
    Real

    ''' <summary>
    ''' Indicates that the technology variable is an integer, i.e. it does not admit a decimal fraction
    ''' </summary>
    Integral
  End Enum

#End Region ' Value state

  Protected WithEvents myOwner As IEntity

  ' shared data
  Private _valueType As ValueTypeEnum
  Private _precision As Integer

  Protected WithEvents myInnerTimeProvider As ITimeframeProvider
  '^ holds the ending time
  Protected WithEvents myOuterTimeProvider As ITimeframeProvider
  '^ holds the starting time

  ' data
  Private _baseline As Double
  Private _selected As Boolean = True ' default, 
  '                                              ' all TVs are selected.  This is the historical problem setting and should be only temporary
  Private _useProbs As SortedList(Of DateTime, Double)
  '^ usability probability curve
  Private _implProbs As SortedList(Of DateTime, Double)
  '^ implementability probability curve
  Private _ranges As DateRangeMap(Of Tuple(Of Double, Double))
  '^ the range (low, high) of the variable value over each part of the modeling timeframe

#End Region ' Fields

#Region "Construction"

  ''' <summary>
  ''' Extends the base forbidden StringID characters with line breaks, vertical tab, form feed and
  ''' NUL. The shared constructor runs before any instance can read ForbiddenStringIDChars.
  ''' </summary>
  Shared Sub New()
    Dim tmpL As List(Of Char) = New List(Of Char)(Entity.DEF_FORBIDDEN_STRINGID_CHARS)
    tmpL.Add(ControlChars.Lf)
    tmpL.Add(ControlChars.Cr)
    tmpL.Add(ControlChars.VerticalTab)
    tmpL.Add(ControlChars.NullChar)
    tmpL.Add(ControlChars.FormFeed)
    FORBIDDEND_SID_CHARS = tmpL.ToArray()

    LOGENTMGR.Prototype(ERRS.NO_USABLE_TIMES) = MakePrototype(LogCategories.Error,
      "{0} has no times at which it is considered a usable value.  {1}.",
      "There are no times during the modeling duration at which this value can be non-zero.  That means that it has been defined but can never be other than 0.  This is unlikely to be the intent but on occasion, a what-if analysis may include input of this nature.  Therefore, it is allowed.  This message is only a warning.",
      {"The type and name of the technology variable.",
       "An indication of the reason for the unusability.  This will either indicate that the modeling duration is 0 or that all usability or implementability probabilities are 0"})

    LOGENTMGR.AssertEntityType(GetType(TechnologyVariable))
  End Sub

  Protected Sub New(owner As IEntity, innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider)
    ' The defaults are an empty name, baseline 0, Real type, precision 6 and selected. Baseline
    ' 0 makes the variable subject to the non-baseline checks in
    ' CheckImplementabilityProbabilities and CheckProbabilityRelationships.
    Me.New(owner, innerTimeProvider, outerTimeProvider, String.Empty, 0.0, ValueTypeEnum.Real, 6, True)
  End Sub

  Protected Sub New(owner As IEntity, innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider,
                    name As String,
                    Optional baseline As Double = 0.0,
                    Optional valueType As ValueTypeEnum = ValueTypeEnum.Real,
                    Optional precision As Integer = 6,
                    Optional selected As Boolean = True)
    MyBase.New(name, True, True)

    myOwner = owner
    myInnerTimeProvider = innerTimeProvider
    myOuterTimeProvider = outerTimeProvider

    ' This must follow the two provider assignments, because NumTimeIntervals reads both
    ' providers. A Nothing provider throws here.
    Dim numIntervals As Integer = NumTimeIntervals

    _useProbs = New SortedList(Of DateTime, Double)(numIntervals)
    _implProbs = New SortedList(Of DateTime, Double)(numIntervals)
    _baseline = baseline
    _valueType = valueType
    _precision = precision
    _selected = selected
    _ranges = New DateRangeMap(Of Tuple(Of Double, Double))(myInnerTimeProvider.NumTimeIntervals, True)
  End Sub

  Protected Sub New(copy As TechnologyVariable, forOwner As IEntity,
                    innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider,
                    Optional copyUID As Boolean = True)
    MyBase.New(copy, copyUID)

    myOwner = forOwner
    myInnerTimeProvider = innerTimeProvider
    myOuterTimeProvider = outerTimeProvider

    Dim useProbs As IDictionary(Of DateTime, Double) = copy._useProbs
    Dim implProbs As IDictionary(Of DateTime, Double) = copy._implProbs

    ' The probability maps are copied into new SortedLists, so later edits to either variable do
    ' not affect the other.
    _useProbs = New SortedList(Of DateTime, Double)(useProbs.AsReadOnlyDictionary())
    _implProbs = New SortedList(Of DateTime, Double)(implProbs.AsReadOnlyDictionary())
    _baseline = copy._baseline
    _valueType = copy._valueType
    _precision = copy._precision
    _selected = copy._selected
    _ranges = New DateRangeMap(Of Tuple(Of Double, Double))(copy._ranges)
  End Sub

  ''' <summary>
  ''' This overload defaults copyUID to False, unlike the full copy constructor, which defaults to
  ''' True.
  ''' </summary>
  Protected Sub New(copy As TechnologyVariable, Optional copyUID As Boolean = False)
    Me.New(copy, copy.myOwner, copy.myInnerTimeProvider, copy.myOuterTimeProvider, copyUID)
  End Sub

#End Region ' Construction

#Region "Properties and Programmatic Accessors"

#Region "Entity"
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  Public Overrides ReadOnly Property ForbiddenStringIDChars As Char()
    Get
      Return FORBIDDEND_SID_CHARS
    End Get
  End Property

  Public ReadOnly Property Owner As IEntity
    Get
      Return myOwner
    End Get
  End Property
#End Region ' Entity

#Region "Time-related"

  Public ReadOnly Property InnerTimeProvider As ITimeframeProvider
    Get
      Return myInnerTimeProvider
    End Get
  End Property

  Public ReadOnly Property OuterTimeProvider As ITimeframeProvider
    Get
      Return myOuterTimeProvider
    End Get
  End Property

  ''' <summary>
  ''' Counts outer-provider intervals from the outer start to the earlier of the two end dates.
  ''' Example: outer monthly Jan through Dec with the inner provider ending in June counts only
  ''' the months up to June.
  ''' </summary>
  Public ReadOnly Property NumTimeIntervals As Integer
    Get
      Dim t1 As DateTime = myOuterTimeProvider.StartDate

      ' need to compute the lesser of the inner provider's end date and the outer provider's,
      ' limiting the provider's end if necessary
      Dim innerEnd As DateTime = myInnerTimeProvider.EndDate
      Dim outerEnd As DateTime = myOuterTimeProvider.EndDate

      Dim t2 As DateTime = If(outerEnd < innerEnd, outerEnd, innerEnd)

      Return myOuterTimeProvider.NumTimeIntervals(t1, t2, False)
    End Get
  End Property

  ''' <summary>
  ''' Enumerates the times within the timeframe on the periodicity supported by the <see cref="OuterTimeProvider"/>
  ''' </summary>
  Public Function EnumerateTimeframe() As IReadOnlySortedIndexSet(Of DateTime)
    Dim outer As ITimeframeProvider = OuterTimeProvider

    ' if these two time objects are the same object, do the simple thing
    If (outer Is InnerTimeProvider) Then
      Return outer.EnumerateTimeframe()
    End If

    Dim t1 As DateTime = outer.StartDate

    '' need to compute the lesser of the inner provider's end date and the outer provider's,
    '' limiting the provider's end if necessary
    Dim innerEnd As DateTime = InnerTimeProvider.EndDate
    Dim outerEnd As DateTime = outer.EndDate

    Dim t2 As DateTime = If(outerEnd < innerEnd, outerEnd, innerEnd)

    ' then set the initial set of times
    Dim res As SortedIndexSet(Of DateTime) = New SortedIndexSet(Of DateTime)(outer.NumTimeIntervals(t1, t2, False))

    ' then add any remaining times incrementally
    While t1 < t2
      res.Add(t1)

      ' Stepped from the start, so a month-end start day does not drift.
      t1 = outer.IncrementDate(outer.StartDate, res.Count)
    End While

    Return res
  End Function

  ''' <summary>
  ''' Enumerates the time ranges within the timeframe on the periodicity supported by the <see cref="OuterTimeProvider"/>
  ''' </summary>
  Public Function EnumerateTimeframeRanges() As IReadOnlySortedIndexSet(Of DateRange)
    Dim outer As ITimeframeProvider = OuterTimeProvider

    ' if these two time objects are the same object, do the simple thing
    If (outer Is InnerTimeProvider) Then
      Return outer.EnumerateTimeframeRanges()
    End If

    Dim t1 As DateTime = outer.StartDate

    '' need to compute the lesser of the inner provider's end date and the outer provider's,
    '' limiting the provider's end if necessary
    Dim innerEnd As DateTime = InnerTimeProvider.EndDate
    Dim outerEnd As DateTime = outer.EndDate

    Dim t2 As DateTime = If(outerEnd < innerEnd, outerEnd, innerEnd)

    ' then set the initial set of times
    Dim res As SortedIndexSet(Of DateRange) = New SortedIndexSet(Of DateRange)(outer.NumTimeIntervals(t1, t2, False), RangeComparer(Of DateTime, DateRange).INSTANCE)

    ' then add any remaining times incrementally
    While t1 < t2
      Dim t3 As DateTime = outer.IncrementDate(outer.StartDate, res.Count + 1)

      ' Each range runs from t1 to the next outer increment minus MARGIN. The last range can
      ' extend past t2 when t2 falls inside an interval.
      res.Add(New DateRange(t1, t3 - DateRange.MARGIN, True))

      t1 = t3
    End While

    Return res
  End Function

  ''' <summary>
  ''' Every probability getter calls this, so a read at a bad date also throws, including reads
  ''' made by the validation routines.
  ''' </summary>
  Protected Sub TestDateValue(d As DateTime)
    If d > myInnerTimeProvider.EndDate Then
      Throw New ArgumentException("A data request was made of " & GetTypeAndIDString() & " for a date value of """ & d.ToShortDateString() &
                                  " which is beyond the end of its time frame as defined by the inner time frame provider """ &
                                  myInnerTimeProvider.StringID & """.")
    End If

    If Not myOuterTimeProvider.IsValidDate(d) Then
      Throw New ArgumentException("A data request was made of " & GetTypeAndIDString() & " for a date value of """ & d.ToShortDateString() &
                                  " which is not a valid one according to the outer time frame provider """ &
                                  myOuterTimeProvider.StringID & """.")
    End If
  End Sub

#End Region ' Time-related

#Region "Use state and type"
  ''' <summary>
  ''' Holds the instance's value type.
  ''' </summary>
  Public Property ValueType As ValueTypeEnum
    Get
      Return _valueType
    End Get
    Set(value As ValueTypeEnum)
      ' The public setter builds its own undo pack. The overload that takes an undo pack lets a
      ' caller group several changes under one undo, as the event handlers below do.
      Me.ValueType(Common.Entities.UtilFuncs.BuildChangeUndoPack("value type", Me, _valueType, value, ICompoundUndoable.BehaviorType.Sequential)) = value
    End Set
  End Property
  Public WriteOnly Property ValueType(undos As IUndoPack) As ValueTypeEnum
    Set(value As ValueTypeEnum)
      UndoManager.ExecuteUndoablePropertyChange(Of TechnologyVariable, ValueTypeEnum)(
        Me, "ValueType", _valueType, value,
        ChangingValueTypeEvent, AfterChangingValueTypeEvent, ChangedValueTypeEvent, ChangeValueTypeCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        VALUE_TYPE_PROP, "Value type change", String.Empty, undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' if value type <see cref="ValueTypeEnum.Real"/>, holds the number of decimal places of precision that value values can achieve.
  ''' </summary>
  Public Property Precision As Integer
    Get
      Return _precision
    End Get
    Set(value As Integer)
      Me.Precision(Common.Entities.UtilFuncs.BuildChangeUndoPack("precision", Me, _precision, value, ICompoundUndoable.BehaviorType.Sequential)) = value
    End Set
  End Property
  Public WriteOnly Property Precision(undos As IUndoPack) As Integer
    Set(value As Integer)
      UndoManager.ExecuteUndoablePropertyChange(Of TechnologyVariable, Integer)(
        Me, "Precision", _precision, value,
        ChangingPrecisionEvent, AfterChangingPrecisionEvent, ChangedPrecisionEvent, ChangePrecisionCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        PREC_PROP, "Precision change", String.Empty, undos, Nothing, True)
    End Set
  End Property
#End Region ' Use state and type

#Region "Usability and failability"
  ''' <summary>
  ''' Holds the baseline value of the technology variable.
  ''' </summary>
  Public Property Baseline As Double
    Get
      Return _baseline
    End Get
    Set(value As Double)
      Me.Baseline(Common.Entities.UtilFuncs.BuildChangeUndoPack("baseline", Me, _baseline, value, ICompoundUndoable.BehaviorType.Sequential)) = value
    End Set
  End Property
  Public WriteOnly Property Baseline(undos As IUndoPack) As Double
    Set(value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of TechnologyVariable, Double)(
        Me, "Baseline", _baseline, value,
        ChangingBaselineEvent, AfterChangingBaselineEvent, ChangedBaselineEvent, ChangeBaselineCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        BASELINE_PROP, "Baseline change", String.Empty, undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Holds the probabilities that the technology variable is in use at any
  ''' given time
  ''' </summary>
  Public Property UsabilityProbability(ByVal atDate As DateTime) As Double
    Get
      TestDateValue(atDate)

      Dim prob As Double = 0.0

      If _useProbs.TryGetValue(atDate, prob) Then
        Return prob
      End If

      Return 1 ' if not set, always assume value can be used
    End Get
    Set(newProb As Double)
      ' Returning early for an unchanged value avoids building an undo pack with nothing in it.
      If newProb = Me.UsabilityProbability(atDate) Then
        Return
      End If

      Dim undos As UndoPack = New UndoPack("Change usability probability for " & GetTypeAndIDString() &
                                           " at date " & atDate.ToShortDateString() & " from " &
                                           CStr(Me.UsabilityProbability(atDate)) & " to " & CStr(newProb))
      Me.UsabilityProbability(atDate, undos) = newProb
    End Set
  End Property
  Public WriteOnly Property UsabilityProbability(ByVal atDate As DateTime, undos As IUndoPack) As Double
    Set(newProb As Double)
      ' The getter runs TestDateValue, so a date past the inner end, or one the outer provider
      ' rejects, throws before the equality test.
      Dim oldVal As Double = Me.UsabilityProbability(atDate)

      If newProb = oldVal Then
        Return
      End If

      TestDateValue(atDate)

      ' This class subscribes to its own ChangingUsabilityProbability through a Handles clause.
      ' So the 0..1 range test in me_ChangingUsabilityProbability gets the chance to cancel
      ' before anything is written.
      If ChangingUsabilityProbabilityEvent IsNot Nothing Then
        ' trigger the change event and give an opportunity to cancel the change
        Dim args As ModifyingDependentValueEventArgs(Of DateTime, Double) = New ModifyingDependentValueEventArgs(Of DateTime, Double)(
          oldVal, newProb, atDate, "Changing of the probability of usability of " & GetTypeAndIDString() & " at date " & atDate.ToShortDateString(), False)

        RaiseEvent ChangingUsabilityProbability(Me, args)

        If args.Cancel Then
          RaiseEvent ChangeUsabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(args))

          Return
        End If
      End If

      ' set the new property value
      Try
        ' A value of 1.0 is removed, not stored, because the getter reads a missing date as 1.
        ' The map therefore holds only non-unity values. HasNonUnity*,
        ' CustomUsabilityProbabilities and the count test in CheckUsabilityProbabilities rely on
        ' this.
        If newProb = 1.0 Then
          _useProbs.Remove(atDate)
        Else
          _useProbs(atDate) = newProb
        End If

        undos.Add(New UndoablePropertyChange(Me, USABLE_PROB_PROP, oldVal, newProb, atDate))

        RaiseEvent ChangedUsabilityProbability(Me, New ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double)(oldVal, newProb, atDate, undos))
      Catch e As Exception
        If ChangeUsabilityProbabilityCanceledEvent IsNot Nothing Then
          Dim args As ModifyingDependentValueEventArgs(Of DateTime, Double) = New ModifyingDependentValueEventArgs(Of DateTime, Double)(
            oldVal, newProb, atDate, "Changing of the probability of usability of " & GetTypeAndIDString() & " at date " & atDate.ToShortDateString(), False)

          args.CancelWithReason(ExtractFullMessage(e, True, False), LogCategories.Error)

          RaiseEvent ChangeUsabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(args))
        End If

        Return
      End Try

      RaisePropertyChanged("UsabilityProbability")
    End Set
  End Property

  Public Overridable Function CheckUsabilityProbabilities(
                Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' An empty map means every date is at probability 1, so there is nothing to report.
    If _useProbs.Count = 0 Then
      ' do nothing if empty
      Return errLog
    End If

    Dim hasNonZero As Boolean = False

    For Each kvp As KeyValuePair(Of Date, Double) In _useProbs
      Dim val As Double = kvp.Value

      If val < 0.0 OrElse val > 1.0 Then
        LOGENTMGR.AddEntryIf(ERRS.PROBABILITY_OUT_OF_RANGE, errLog, DRANONODriver.LogEntryRegistry, "usability", GetTypeAndIDString(), kvp.Key.ToShortDateString())
      End If

      If val > 0.0 Then
        hasNonZero = True
      End If
    Next

    ' If every stored value is 0, the variable is still usable when some interval has no entry,
    ' since a missing entry means 1. Example: 10 intervals with 9 entries, all 0, leaves
    ' one interval at probability 1.
    If Not hasNonZero Then
      ' if all probabilities were equal to 0, we check whether the container has a count less than the number of time intervals
      ' this is allowed if all there is just one interval and that interval is named "zero" or we set a curve at 0 over all times
      hasNonZero = _useProbs.Count < Me.NumTimeIntervals
    End If

    If Not hasNonZero Then
      ' if still all zero at this point, we should flag this bubba as unsolvable because it has no usable times.
      Dim problem As String = If(myInnerTimeProvider.Duration.InPrimaryUnits() = 0, "The modeling duration is 0.", "All usability probabilities are 0.")

      LOGENTMGR.AddEntryIf(ERRS.NO_USABLE_TIMES, errLog, DRANONODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), problem)
    End If

    Return errLog
  End Function

  Public Overridable Function TestUsabilityProbability(
                d As DateTime, prob As Double,
                Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If prob < 0.0 OrElse prob > 1.0 Then
      LOGENTMGR.AddEntryIf(ERRS.PROBABILITY_OUT_OF_RANGE, errLog, DRANONODriver.LogEntryRegistry, "usability", GetTypeAndIDString(), d.ToShortDateString())
    End If

    Return errLog
  End Function


  ''' <summary>
  ''' Returns a map indexed on date of all times that have non-unity usability <see cref="UsabilityProbability">probabilities</see>
  ''' </summary>
  Public ReadOnly Property CustomUsabilityProbabilities As IReadOnlyDictionary(Of DateTime, Double)
    Get
      Return _useProbs
    End Get
  End Property

  ''' <summary>
  ''' Holds the implementability probability.
  ''' </summary>
  Public Property ImplementabilityProbability(ByVal atDate As DateTime) As Double
    Get
      TestDateValue(atDate)

      Dim prob As Double = 0.0

      If _implProbs.TryGetValue(atDate, prob) Then
        Return prob
      End If
      ' if not set, always assume value can be implemented

      Return 1.0
    End Get
    Set(newProb As Double)
      If newProb = ImplementabilityProbability(atDate) Then
        Return
      End If

      Dim undos As UndoPack = New UndoPack("Change implementability probability for " & GetTypeAndIDString() &
                                           " at date " & atDate.ToShortDateString() & " from " &
                                           CStr(ImplementabilityProbability(atDate)) & " to " & CStr(newProb))

      ImplementabilityProbability(atDate, undos) = newProb
    End Set
  End Property

  Public WriteOnly Property ImplementabilityProbability(ByVal atDate As DateTime, undos As IUndoPack) As Double
    Set(newProb As Double)
      Dim oldVal As Double = ImplementabilityProbability(atDate)

      If newProb = oldVal Then
        Return
      End If

      TestDateValue(atDate)

      If ChangingImplementabilityProbabilityEvent IsNot Nothing Then
        ' trigger the change event and give an opportunity to cancel the change
        Dim args As ModifyingDependentValueEventArgs(Of DateTime, Double) = New ModifyingDependentValueEventArgs(Of DateTime, Double)(
          oldVal, newProb, atDate, "Changing of the probability of implementability of " & GetTypeAndIDString() & " at date " & atDate.ToShortDateString(), False)

        RaiseEvent ChangingImplementabilityProbability(Me, args)

        If args.Cancel Then
          RaiseEvent ChangeImplementabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(args))

          Return
        End If
      End If

      ' set the new property value
      Try
        ' Same rule as for usability: 1.0 is the default and is kept out of the map.
        If newProb = 1.0 Then
          _implProbs.Remove(atDate)
        Else
          _implProbs(atDate) = newProb
        End If

        undos.Add(New UndoablePropertyChange(Me, IMPL_PROB_PROP, oldVal, newProb, atDate))

        RaiseEvent ChangedImplementabilityProbability(Me, New ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double)(oldVal, newProb, atDate, undos))
      Catch e As Exception
        ' did not trigger a change because there was an error, so put things back as they were
        If ChangeImplementabilityProbabilityCanceledEvent IsNot Nothing Then
          Dim args As ModifyingDependentValueEventArgs(Of DateTime, Double) = New ModifyingDependentValueEventArgs(Of DateTime, Double)(
            oldVal, newProb, atDate, "Changing of the probability of implementability of " & GetTypeAndIDString() & " at date " & atDate.ToShortDateString(), False)

          args.CancelWithReason(ExtractFullMessage(e, True, False), LogCategories.Error)

          RaiseEvent ChangeImplementabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DateTime, Double)(args))
        End If

        Return
      End Try

      RaisePropertyChanged("ImplementabilityProbability")
    End Set
  End Property

  Public Overridable Function CheckImplementabilityProbabilities(
                Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If _implProbs.Count = 0 Then
      ' do nothing if empty
      Return errLog
    End If

    Dim hasNonZero As Boolean = False

    For Each kvp As KeyValuePair(Of DateTime, Double) In _implProbs
      Dim val As Double = kvp.Value

      If val < 0.0 OrElse val > 1.0 Then
        errLog.AddEntry(LogCategories.Error,
                        "The implementability probability of " & GetTypeAndIDString() & " at date " &
                        kvp.Key.ToShortDateString() & " is not in the range 0 to 1.", Nothing)
      End If

      If val > 0.0 Then
        hasNonZero = True
      End If
    Next

    If Not hasNonZero Then
      ' if all probabilities were equal to 0, we check whether the container has a count less than the number of time intervals
      ' this is allowed if all there is just one interval and that interval is named "zero" or we set a curve at 0 over all times
      hasNonZero = _implProbs.Count < Me.NumTimeIntervals
    End If

    ' The all-zero implementability report is raised only when the baseline is 0. A variable
    ' with a nonzero baseline may have no implementable times.
    If Not hasNonZero AndAlso _baseline = 0 Then
      ' if still all zero at this point, we should flag this bubba as unsolvable because it has no implementable times.
      Dim problem As String = If(myInnerTimeProvider.Duration.InPrimaryUnits() = 0, "The modeling duration is 0.", "All implementability probabilities are 0.")

      errLog.AddEntry(LogCategories.Error,
                      Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) & " has no times at which it is considered an implementable value.  " &
                      problem, Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function TestImplementabilityProbability(
                d As DateTime, prob As Double,
                Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If prob < 0.0 OrElse prob > 1.0 Then
      LOGENTMGR.AddEntryIf(ERRS.PROBABILITY_OUT_OF_RANGE, errLog, DRANONODriver.LogEntryRegistry, "implementability", GetTypeAndIDString(), d.ToShortDateString())
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Returns a map indexed on date of all times that have non-unity implementability <see cref="ImplementabilityProbability">probabilities</see>
  ''' </summary>
  Public ReadOnly Property CustomImplementabilityProbabilities As IReadOnlyDictionary(Of DateTime, Double)
    Get
      Return _implProbs
    End Get
  End Property

  Public Overridable Function CheckProbabilityRelationships(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    Dim tfEnum As IReadOnlySortedIndexSet(Of DateTime) = EnumerateTimeframe()

    ' simplest: make sure that implement probability is less than usability probability at all times.
    For Each atTime As DateTime In tfEnum
      CheckProbabilityRelationship(atTime, errLog)
    Next

    ' Scans times in ascending order up to the first positive implementability. Each earlier
    ' time with positive usability is reported. Example: implementability 0, 0, 0.5 and
    ' usability 1, 1, 1 gives two entries, for the first two times. Times after the first
    ' positive implementability are not examined.
    If _baseline = 0 Then
      ' this check is performed for all non-baseline variables

      ' We reach an exception if the implementability probabilities are 0 up to a 
      ' certain time but are other than 0 very therein.  This situation results in an
      ' infinite design space
      For Each atTime As DateTime In tfEnum
        Dim implP As Double = Me.ImplementabilityProbability(atTime)

        ' allow any values that are greater than 0 to pass
        If implP > 0 Then
          ' safe to assume as well that all values beyond this time will
          ' also be safe.  We can quit now.
          Exit For
        End If

        Dim useP As Double = Me.UsabilityProbability(atTime)

        ' for this error to trigger, it must be that implP = 0 and useP > 0 at this point.

        If useP > 0 Then
          errLog.AddEntry(LogCategories.Error,
                          "All implementability probabilities leading up to " & atTime.ToShortDateString() & " for non-baseline " &
                          GetTypeAndIDString() &
                          " are 0 and the usability probability at " & atTime.ToShortDateString() & " is not.  Because it is not " &
                          "the baseline technology and all the previous implementation probabilities are 0, it cannot be in " &
                          "use at this point.  Therefore, the usability probability should be set to 0 in order that the application " &
                          "can reduce the design space.", Nothing)
        End If
      Next

    End If

    Return errLog
  End Function

  Public Overridable Function CheckProbabilityRelationship(atDate As DateTime, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Both probabilities default to 1, so a date missing from both maps always passes.
    ' Implementability may not exceed usability at any date.
    If Me.ImplementabilityProbability(atDate) > Me.UsabilityProbability(atDate) Then
      ' all string identifications for a usability probability set to 0 with a respective non-zero implementability probability
      ' were corrected when reading in from the file
      errLog.AddEntry(LogCategories.Error, "The implementability probability of " & GetTypeAndIDString() &
                      " is greater than the usability probability at " & atDate.ToShortDateString() &
                      ".  This is not allowed as it is required that if a value can be implemented (installed) in a " &
                      "given time period, that it can therefore also be in use in that period.", Nothing)
    End If

    Return errLog
  End Function

#End Region ' Usability and failability

#Region "Variable ranges"
  Public Overridable Function CheckHasRangeLimits(
           Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Iterates at the outer provider's periodicity up to the earlier end date.
    ' CheckManageableAtAllTimes uses the inner provider's intervals instead.
    For Each dr As DateRange In EnumerateTimeframeRanges()
      CheckHasRangeLimits(dr, errLog)
    Next

    Return errLog
  End Function
  Public Overridable Function CheckHasRangeLimits(dr As DateRange,
           Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    Dim vr As Tuple(Of Double, Double) = Me.Range(dr)

    If vr Is Nothing Then
      errLog.AddEntry(LogCategories.Error, "No range is defined for " & GetTypeAndIDString() &
                      " in the period " & dr.ToString & ".", Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function CheckAllRangeLimits(
            Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    For Each kvp As KeyValuePair(Of DateRange, Tuple(Of Double, Double)) In _ranges
      CheckRangeLimits(kvp.Key, kvp.Value, errLog)
    Next

    Return errLog
  End Function

  Public Overridable Function CheckRangeLimits(
            dr As DateRange,
            Optional errLog As Log = Nothing) As Log
    Return CheckRangeLimits(dr, Me.Range(dr), ValidateLog(errLog))
  End Function

  Private Function CheckRangeLimits(dr As DateRange, vr As Tuple(Of Double, Double),
            Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' A stored Nothing range is skipped here. CheckHasRangeLimits is what reports it.
    If vr Is Nothing Then
      Return errLog
    End If

    ' The branches are exclusive and ordered. Inverted bounds are an error. Equal bounds give a
    ' warning only when the period is usable. When usability is 0, any nonzero bound is an
    ' error. Usability is read at dr.Lower and stands for the whole range.
    If vr.First > vr.Second Then
      errLog.AddEntry(LogCategories.Error, "The lower limit (" & CStr(vr.First) & ") for " & GetTypeAndIDString() &
                      " in date range " & dr.ToString() & " is greater than the  upper limit (" & CStr(vr.Second) & ").", Nothing)
    ElseIf vr.First = vr.Second AndAlso Me.UsabilityProbability(dr.Lower) > 0 Then
      errLog.AddEntry(LogCategories.Warning, "The lower and upper limits for " & GetTypeAndIDString() &
                      " in date range " & dr.ToString() & " are equal.  The variable is thus a constant in that period (" &
                      CStr(vr.Second) & ").", Nothing)
    ElseIf Me.UsabilityProbability(dr.Lower) = 0 Then
      If vr.First <> 0 OrElse vr.Second <> 0 Then
        errLog.AddEntry(LogCategories.Error, "The lower and upper limits for " & GetTypeAndIDString() &
                        " in date range " & dr.ToString() & " must be 0 because the usability probability in that period is 0.", Nothing)
      End If
    End If

    ' The precision test rounds to Precision decimals and compares. Example:
    ' Precision 2 and a bound of 1.234 gives Math.Round(123.4) / 100 = 1.23, a remainder of 0.004, and
    ' a warning. This check only warns; it never rejects.
    Dim factor As Double = Math.Pow(10, Precision)

    Dim lowerRemainder As Double = vr.First - Math.Round(vr.First * factor) / factor

    If lowerRemainder <> 0 Then
      errLog.AddEntry(LogCategories.Warning, "The lower bound value (" & CStr(vr.First) & ") for " & GetTypeAndIDString() &
                      " in date range " & dr.ToString() & " appears to have significant digits beyond the supplied decimal precision value of " &
                      CStr(Precision) & ".  This is not necessarily a problem as the algorithm may generate numbers that do not respect the input precision depending on the chosen operators.", Nothing)
    End If

    Dim upperRemainder As Double = vr.Second - Math.Round(vr.Second * factor) / factor

    If upperRemainder <> 0 Then
      errLog.AddEntry(LogCategories.Warning, "The upper bound value (" & CStr(vr.Second) & ") for " & GetTypeAndIDString() &
                      " in date range " & dr.ToString() & " appears to have significant digits beyond the supplied decimal precision value of " &
                      CStr(Precision) & ".  This is not necessarily a problem as the algorithm may generate numbers that do not respect the input precision depending on the chosen operators.", Nothing)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Tests the variable's range to ensure that is is capable of being solved backwards from its final state in the modeling timeframe.
  ''' </summary>
  Public Overridable Function CheckManageableAtAllTimes(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    ' An empty range map passes with no error. A partly filled map gets one error for each inner
    ' interval that has no entry.
    If _ranges.Count = 0 Then
      ' if there are no ranges, done
      Return errLog
    End If

    ' the RIMPs algorithm is designed to take the technology variable rordered by the inner (modeling timeframe) backwards from 
    ' the final state.  We must ensure that at every point in the time frame, there is a defined range.  Otherwise, the 
    ' state variable can free wheel and lead to a singular problem.
    Dim innerTF As ITimeframeProvider = myInnerTimeProvider
    Dim innerList As IReadOnlySortedIndexSet(Of DateRange) = innerTF.EnumerateTimeframeRanges()

    For Each atTime As DateRange In innerList
      Dim vr As Tuple(Of Double, Double) = Nothing

      ' The lookup is by the inner provider's interval ranges. Any entry counts as present,
      ' including one whose bounds are Nothing.
      If Not _ranges.TryGetValue(atTime, vr) Then
        errLog.AddEntry(LogCategories.Error, "There is no range of possible values for " &
                        GetTypeAndIDString() & " in date range " & atTime.ToString() &
                        ".  The result is an ill-conditioned problem for which there can be no solution.", Nothing)
      End If
    Next

    Return errLog
  End Function
#End Region ' Variable ranges

#Region "Selected status"

  ''' <summary>
  ''' Holds the instance's selected status
  ''' </summary>
  ''' <remarks>Sometimes it is necessary to temporarily mark a variable unselected on the 
  '''  way to a solution.</remarks>
  Public Property IsSelected As Boolean
    Get
      Return _selected
    End Get
    Set(value As Boolean)
      If value = Me.IsSelected Then
        Return
      End If
      Me.IsSelected(Common.Entities.UtilFuncs.BuildChangeUndoPack("selected status", Me, Me.IsSelected, value, ICompoundUndoable.BehaviorType.Sequential)) = value
    End Set
  End Property
  Public WriteOnly Property IsSelected(undos As IUndoPack) As Boolean
    Set(value As Boolean)
      If value = Me.IsSelected Then
        Return
      End If

      ' Unlike the other undoable properties, this passes StringID and ResetIsSelected to the
      ' undo manager. ResetIsSelected writes the field with no events and no undo record.
      UndoManager.ExecuteUndoablePropertyChange(Of TechnologyVariable, Boolean)(
        Me, StringID, "IsSelected", _selected, value, AddressOf ResetIsSelected,
        ChangingIsSelectedEvent, AfterChangingIsSelectedEvent, ChangedIsSelectedEvent, ChangeIsSelectedCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        SELECTED_PROP, "Is selected", String.Empty, undos, Nothing, True)
    End Set
  End Property

  Protected Sub ResetIsSelected(toVal As Boolean)
    _selected = toVal
  End Sub

  Public Overridable Function CheckIsSelected(Optional errLog As Log = Nothing) As Log
    Return TestIsSelected(Me.IsSelected, errLog)
  End Function
  ''' <summary>
  ''' Places no restriction on the value; it only returns the validated log.
  ''' </summary>
  Public Overridable Function TestIsSelected(potential As Boolean,
                      Optional errLog As Log = Nothing) As Log
    ' Returns the validated log unchanged, because every selection value is accepted.
    Return ValidateLog(errLog)
  End Function

#End Region ' Selected status

#Region "Probability state"

  ''' <summary>
  ''' True when any stored implementability is above 0. Entries of exactly 0 do not count. The
  ''' setters never store 1.0.
  ''' </summary>
  Public ReadOnly Property HasImperfectImplProbabilities As Boolean
    Get
      For Each prob As Double In _implProbs.Values
        If prob > 0 Then
          Return True
        End If
      Next

      Return False
    End Get
  End Property

  Public ReadOnly Property HasImperfectUseProbabilities As Boolean
    Get
      For Each prob As Double In _useProbs.Values
        If prob > 0 Then
          Return True
        End If
      Next

      Return False
    End Get
  End Property

  Public ReadOnly Property HasImperfectProbabilities As Boolean
    Get
      Return Me.HasImperfectImplProbabilities OrElse Me.HasImperfectUseProbabilities
    End Get
  End Property

  ''' <summary>
  ''' Because the setters drop 1.0, a nonzero count after edits through the setters means some
  ''' date differs from the default.
  ''' </summary>
  Public ReadOnly Property HasNonUnityImplProbabilities As Boolean
    Get
      Return _implProbs.Count > 0
    End Get
  End Property

  Public ReadOnly Property HasNonUnityUseProbabilities As Boolean
    Get
      Return _useProbs.Count > 0
    End Get
  End Property

  Public ReadOnly Property HasNonUnityProbabilities As Boolean
    Get
      Return (_useProbs.Count > 0) OrElse (_implProbs.Count > 0)
    End Get
  End Property

#End Region ' Probability state

#End Region ' Properties and Programmatic Accessors

#Region "Usability and consistency"

  ''' <summary>
  ''' Every check writes into the same log. Range checks run first, then probabilities, their
  ''' relationship and selection, and the base entity last.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Me.CheckHasRangeLimits(errLog)
    Me.CheckAllRangeLimits(errLog)
    Me.CheckManageableAtAllTimes(errLog)
    Me.CheckUsabilityProbabilities(errLog)
    Me.CheckImplementabilityProbabilities(errLog)
    Me.CheckProbabilityRelationships(errLog)
    Me.CheckIsSelected(errLog)

    Return MyBase.VerifyUsability(errLog)
  End Function
#End Region ' Usability and consistency

#Region "State Control"

  ''' <summary>
  ''' Clears only the time-dependent maps. Baseline, precision, value type and selection keep
  ''' their values.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()

    _useProbs.Clear()
    _implProbs.Clear()
    _ranges.Clear()
  End Sub

  ''' <summary>
  ''' Assigning Nothing to a WithEvents field detaches its Handles handlers. After Detach,
  ''' anything that reads a time provider throws, including the probability getters,
  ''' NumTimeIntervals and the Range(DateTime) setter.
  ''' </summary>
  Public Overrides Sub Detach()
    myOwner = Nothing
    myInnerTimeProvider = Nothing
    myOuterTimeProvider = Nothing

    MyBase.Detach()
  End Sub

#End Region ' State Control

#Region "Equality"

  ''' <summary>
  ''' This path goes through operator =, which also compares value type, precision and baseline.
  ''' The Equals(IEntity, GUIDMapManager) and NonGUIDEquals overloads do not compare those.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then
      Return True
    End If

    Dim other As TechnologyVariable = TryCast(obj, TechnologyVariable)

    Return other IsNot Nothing AndAlso Me = other
  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then
      Return True
    End If

    Dim tv As TechnologyVariable = TryCast(other, TechnologyVariable)

    If tv Is Nothing Then
      Return False
    End If

    If Not MyBase.Equals(other, idMap) Then
      Return False
    End If

    ' The counts are compared first as a cheap exit before the itemwise dictionary comparison.
    If _useProbs.Count <> tv._useProbs.Count OrElse _implProbs.Count <> tv._implProbs.Count Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(_useProbs, tv._useProbs, Nothing) Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(_implProbs, tv._implProbs, Nothing) Then
      Return False
    End If

    If _selected <> tv._selected Then
      Return False
    End If

    Return _ranges.Equals(tv._ranges)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then
      Return True
    End If

    Dim tv As TechnologyVariable = TryCast(other, TechnologyVariable)

    If tv Is Nothing Then
      Return False
    End If

    If Not MyBase.NonGUIDEquals(other) Then
      Return False
    End If

    If _useProbs.Count <> tv._useProbs.Count OrElse _implProbs.Count <> tv._implProbs.Count Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(_useProbs, tv._useProbs, Nothing) Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(_implProbs, tv._implProbs, Nothing) Then
      Return False
    End If

    If _selected <> tv._selected Then
      Return False
    End If

    Return _ranges.Equals(tv._ranges)
  End Function

  Public Shared Operator =(o1 As TechnologyVariable, o2 As TechnologyVariable) As Boolean
    ' This also covers both operands being Nothing.
    If o1 Is o2 Then
      Return True
    End If

    If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then
      Return False
    End If

    If Not (o1._valueType = o2._valueType AndAlso o1._precision = o2._precision AndAlso o1._baseline = o2._baseline) OrElse
       o1._selected <> o2._selected Then
      Return False
    End If

    If o1._useProbs.Count <> o2._useProbs.Count OrElse o1._implProbs.Count <> o2._implProbs.Count Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(o1._useProbs, o2._useProbs, Nothing) Then
      Return False
    End If

    If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of DateTime, Double, Double)(o1._implProbs, o2._implProbs, Nothing) Then
      Return False
    End If

    Return o1._ranges.Equals(o2._ranges)
  End Operator

  Public Shared Operator <>(o1 As TechnologyVariable, o2 As TechnologyVariable) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region ' Equality

#Region "Serialization"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    ' The base entity is written first. Empty maps are left out, and Deserialize substitutes
    ' empty maps for them.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Stored as a single byte because ValueTypeEnum is declared As Byte.
    into.AddByte("ValueType", CByte(_valueType))
    into.AddInt32("Precision", _precision)
    into.AddDouble("Baseline", _baseline)
    into.AddBoolean("IsSelected", Me.IsSelected)

    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_ranges) Then
      into.AddObject("VariableRanges", _ranges)
    End If

    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_useProbs) Then
      into.AddObject("UsabilityProbs", _useProbs)
    End If

    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_implProbs) Then
      into.AddObject("ImplementabilityProbs", _implProbs)
    End If

    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, [from] As IInputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    ' Order matters here. Data is cleared first, then the base entity is read, then the maps.
    ' The maps must exist before TrimRanges can drop ranges outside the inner time frame. Later
    ' validation reads usability at each range's lower date, and that read throws for dates past
    ' the inner end.
    ClearAllData()

    errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)

    ' Serialize omits empty maps, so a missing key must load as an empty map, not Nothing.
    _ranges = Common.Serialization.UtilFuncs.ExtractObject(Of DateRangeMap(Of Tuple(Of Double, Double)))(
      [from], "VariableRanges", New DateRangeMap(Of Tuple(Of Double, Double))(True), Nothing, StringID, "")
    _useProbs = Common.Serialization.UtilFuncs.ExtractObject(Of SortedList(Of DateTime, Double))(
      [from], "UsabilityProbs", New SortedList(Of DateTime, Double)(), Nothing, StringID, "")
    _implProbs = Common.Serialization.UtilFuncs.ExtractObject(Of SortedList(Of DateTime, Double))(
      [from], "ImplementabilityProbs", New SortedList(Of DateTime, Double)(), Nothing, StringID, "")

    TrimRanges(errLog)

    ' ValueType must be read before Precision, because the default precision depends on it: 6
    ' for Real, 0 for Integral. A missing ValueType reads as 0, which is Real.
    _valueType = CType(Common.Serialization.UtilFuncs.ExtractByte([from], "ValueType", 0, errLog, StringID, ""), ValueTypeEnum)

    Dim defPrecision As Integer = If(_valueType = ValueTypeEnum.Real, 6, 0)

    _precision = Common.Serialization.UtilFuncs.ExtractInt32([from], "Precision", defPrecision, errLog, StringID, "")
    _baseline = Common.Serialization.UtilFuncs.ExtractDouble([from], "Baseline", 0.0, errLog, StringID, "")
    ' The default of True matches the field initializer and the constructor default.
    _selected = Common.Serialization.UtilFuncs.ExtractBoolean([from], "IsSelected", True, errLog, StringID, "")

    Return errLog
  End Function

#End Region ' Serialization

#Region "Range management"

  ''' <summary>
  ''' Provides read only access to the date range map that holds the various ranges of the variable value over any portion of the modeling timeframe.
  ''' </summary>
  Public ReadOnly Property Ranges As IReadOnlyDateRangeMap(Of Tuple(Of Double, Double))
    Get
      Return _ranges
    End Get
  End Property

  ''' <summary>
  ''' Returns the allowed range of this technology variable at the indicated timepoint.
  ''' </summary>
  ''' <param name="atDate">The value at which the range is requested</param>
  ''' <remarks>Returns nothing if the date is before the first time where a range is defined</remarks>
  Public Property Range(atDate As DateTime) As Tuple(Of Double, Double)
    Get
      Dim vr As Tuple(Of Double, Double) = Nothing

      If _ranges.TryGetValue(atDate, vr) Then
        Return vr
      End If

      Return Nothing
    End Get
    Set(value As Tuple(Of Double, Double))
      ' A single date becomes one inner interval, from atDate up to one inner increment later
      ' minus MARGIN. Example: monthly inner, Jan 1 covers Jan 1 up to just before Feb 1.
      ' Adjacent intervals therefore do not share an endpoint.
      Dim dr As DateTime = InnerTimeProvider.IncrementDate(atDate, 1) - DateRange.MARGIN
      Dim dRange As DateRange = New DateRange(atDate, dr, True)

      Me.Range(dRange) = value
    End Set
  End Property

  Public WriteOnly Property Range(atDate As DateTime, undos As IUndoPack) As Tuple(Of Double, Double)
    Set(value As Tuple(Of Double, Double))
      Dim dr As DateTime = InnerTimeProvider.IncrementDate(atDate, 1) - DateRange.MARGIN
      Dim dRange As DateRange = New DateRange(atDate, dr, True)

      Me.Range(dRange, undos) = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the allowed range on the value of the technology variable at the date range indicated
  ''' </summary>
  ''' <param name="dr">The value at which the range is requested</param>
  ''' <remarks>Returns Nothing if the date is before the first time where a range is defined</remarks>
  Public Property Range(dr As DateRange) As Tuple(Of Double, Double)
    Get
      Dim vr As Tuple(Of Double, Double) = Nothing

      If _ranges.TryGetValue(dr, vr) Then
        Return vr
      End If

      Return Nothing
    End Get
    Set(value As Tuple(Of Double, Double))
      Dim oldVal As Tuple(Of Double, Double) = Me.Range(dr)
      Dim undos As UndoPack = New UndoPack(
        "Change of range for " & GetTypeAndIDString() & " in period " & dr.ToString & " from """ & WriteVariableRange(oldVal) &
        """ to """ & WriteVariableRange(value) & """")

      Me.Range(dr, undos) = value
    End Set
  End Property

  Public WriteOnly Property Range(dr As DateRange, undos As IUndoPack) As Tuple(Of Double, Double)
    Set(value As Tuple(Of Double, Double))
      Dim oldVal As Tuple(Of Double, Double) = Me.Range(dr)

      ' AndAlso binds tighter than OrElse. The change is skipped when both values are Nothing,
      ' or when both are set and Equal.
      If oldVal Is Nothing AndAlso value Is Nothing OrElse
         oldVal IsNot Nothing AndAlso value IsNot Nothing AndAlso oldVal.Equals(value) Then
        ' Nothing to do
        Return
      End If

      ' test whether this range value is OK for these timepoints
      Dim args As ModifyingDependentValueEventArgs(Of DateRange, Tuple(Of Double, Double)) = New ModifyingDependentValueEventArgs(Of DateRange, Tuple(Of Double, Double))(
        oldVal, value, dr, "Variable Range Change", False)

      ' Unlike the probability setters, this raises ChangingRange unconditionally. RaiseEvent
      ' with no subscribers does nothing.
      RaiseEvent ChangingRange(Me, args)

      If args.Cancel Then
        RaiseEvent ChangeRangeCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of DateRange, Tuple(Of Double, Double))(args))

        Return
      End If

      ' else do the change and trigger the established events
      Dim undo As UndoablePropertyChange = New UndoablePropertyChange(
        Me, RANGE_PROP, oldVal, value, "Change of range for " & GetTypeAndIDString() & " in period " & dr.ToString &
        " from """ & WriteVariableRange(oldVal) & """ to """ & WriteVariableRange(value) & """", False,
        dr)

      ' Callers may pass Nothing. A local pack is then created so ChangedRange always carries an
      ' undo pack.
      If undos Is Nothing Then
        undos = New UndoPack("")
      End If

      undos.Add(undo)

      ' Assigning Nothing stores a Nothing entry; it does not remove the key. TrimRanges and
      ' CheckRangeLimits both allow for Nothing values.
      _ranges(dr) = value

      RaiseEvent ChangedRange(Me, New ModifiedDependentValueWithUndoEventArgs(Of DateRange, Tuple(Of Double, Double))(oldVal, value, dr, undos))

      RaisePropertyChanged("Range")
    End Set
  End Property

  ''' <summary>
  ''' Nothing is returned as Nothing. When concatenated with &amp;, it appears as an empty string
  ''' in undo descriptions.
  ''' </summary>
  Public Shared Function WriteVariableRange(vr As Tuple(Of Double, Double)) As String
    If vr Is Nothing Then
      Return Nothing
    End If

    Return vr.ToString
  End Function

  ''' <summary>
  ''' Removes all ranges that lie outside the modeling time frame and returns the number removed.
  ''' </summary>
  Protected Function TrimRanges(Optional errLog As Log = Nothing) As Integer
    ' Keys are collected first and removed afterwards, so the map is not changed while its keys
    ' are enumerated.
    Dim toRemove As List(Of DateRange) = New List(Of DateRange)(_ranges.Count)
    Dim innerTF As ITimeframeProvider = myInnerTimeProvider
    Dim tfStart As DateTime = innerTF.StartDate
    Dim tfEnd As DateTime = innerTF.EndDate
    Dim tfString As String = String.Empty

    ' The time frame text is built only when there is a log to write it to.
    If errLog IsNot Nothing Then
      tfString = innerTF.DateRange.ToString()
    End If

    For Each dr As DateRange In _ranges.Keys
      ' A range is dropped if it ends before the inner start or starts on or after the inner
      ' end. A range starting exactly at the end date is removed. A range ending exactly at the
      ' start date is kept.
      If dr.Upper < tfStart OrElse Not (dr.Lower < tfEnd) Then
        toRemove.Add(dr)
      End If
    Next

    For Each dr As DateRange In toRemove
      If errLog IsNot Nothing Then
        Dim vr As Tuple(Of Double, Double) = _ranges(dr)
        Dim boundsText As String = " with no bounds defined "

        If vr IsNot Nothing Then
          boundsText = " with bounds " & vr.ToString()
        End If

        errLog.AddEntry(LogCategories.Error, "Removed variable value range at " & dr.ToString() & boundsText &
                        " from " & GetTypeAndIDString() & " because it is outside the modeling time frame " & tfString & ".", Nothing)
      End If

      _ranges.Remove(dr)
    Next

    Return toRemove.Count
  End Function
#End Region ' Range management

#Region "Event handlers"

  ''' <summary>
  ''' A usability of 0 forces the bounds for that interval to (0, 0). CheckRangeLimits reports
  ''' nonzero bounds in unusable periods as an error. Dependent is a DateTime, so the one-interval
  ''' Range(DateTime, IUndoPack) overload is used. The range change goes into the same undo pack,
  ''' so one undo reverts both changes.
  ''' </summary>
  Private Sub me_ChangedUsabilityProbability(sender As TechnologyVariable, args As ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double)) Handles Me.ChangedUsabilityProbability
    If args.NewValue = 0 Then
      Me.Range(args.Dependent, args.UndoPack) = New Tuple(Of Double, Double)(0.0, 0.0)
    End If
  End Sub

  ''' <summary>
  ''' Switching to Integral forces precision to 0, in the same undo pack as the type change. The
  ''' ChangingPrecision handler below cancels any nonzero precision while the type is Integral, so
  ''' 0 is the only value it lets through.
  ''' </summary>
  Private Sub me_ChangedValueType(sender As TechnologyVariable, args As ModifiedValueWithUndoEventArgs(Of ValueTypeEnum)) Handles Me.ChangedValueType
    If args.NewValue = ValueTypeEnum.Integral Then
      Me.Precision(args.UndoPack) = 0
    End If
  End Sub

  Private Sub me_ChangingPrecision(sender As TechnologyVariable, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingPrecision
    If ValueType = ValueTypeEnum.Integral AndAlso args.NewValue <> 0 Then
      args.CancelWithReason("The precision of an integral type technology variable can only be 0.", LogCategories.Error)
    End If
  End Sub

  Private Sub myOuterTimeProvider_ChangingStartDate(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangingStartDate
  End Sub

  ''' <summary>
  ''' The outer start has moved. The old start is paired with the current units so each entry
  ''' keeps its interval index.
  ''' </summary>
  Private Sub myOuterTimeProvider_ChangedStartDate(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangedStartDate
    UpdateUsabilityProbs(args.OldValue, who.TimeUnits, args.UndoPack)
    UpdateImplementabilityProbs(args.OldValue, who.TimeUnits, args.UndoPack)
  End Sub

  Private Sub myOuterTimeProvider_ChangeStartDateCanceled(who As ITimeframeProvider, args As ModifyValueCanceledEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangeStartDateCanceled
  End Sub

  Private Sub myOuterTimeProvider_ChangingNumTimeIntervals(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangingNumTimeIntervals
  End Sub

  Private Sub myOuterTimeProvider_ChangedNumTimeIntervals(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangedNumTimeIntervals
    ' Start and units are unchanged, so every index maps back to the same date. Only the
    ' truncation at the inner end date takes effect.
    UpdateUsabilityProbs(who.StartDate, who.TimeUnits, args.UndoPack)
    UpdateImplementabilityProbs(who.StartDate, who.TimeUnits, args.UndoPack)
  End Sub

  Private Sub myOuterTimeProvider_ChangeDurationCanceled(who As ITimeframeProvider, args As ModifyValueCanceledEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangeNumTimeIntervalsCanceled
  End Sub

  Private Sub myOuterTimeProvider_ChangingTimeUnits(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangingTimeUnits
  End Sub

  Private Sub myOuterTimeProvider_ChangedTimeUnits(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangedTimeUnits
    ' The units changed, so the old units are paired with the current start to recover each
    ' interval index.
    UpdateUsabilityProbs(who.StartDate, args.OldValue, args.UndoPack)
    UpdateImplementabilityProbs(who.StartDate, args.OldValue, args.UndoPack)
  End Sub

  Private Sub myOuterTimeProvider_ChangeTimeUnitsCanceled(who As ITimeframeProvider, args As ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangeTimeUnitsCanceled
  End Sub

  ''' <summary>
  ''' Inner provider changes leave the outer start and units as they are, so re-keying is the
  ''' identity. Only entries now at or past the new inner end date are removed.
  ''' </summary>
  Private Sub myInnerTimeProvider_ChangedStartDate(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles myInnerTimeProvider.ChangedStartDate
    Dim outerTF As ITimeframeProvider = myOuterTimeProvider

    UpdateUsabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
    UpdateImplementabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
  End Sub

  Private Sub myInnerTimeProvider_ChangedNumTimeIntervals(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myInnerTimeProvider.ChangedNumTimeIntervals
    Dim outerTF As ITimeframeProvider = myOuterTimeProvider

    UpdateUsabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
    UpdateImplementabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
  End Sub

  Private Sub myInnerTimeProvider_ChangedTimeUnits(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myInnerTimeProvider.ChangedTimeUnits
    Dim outerTF As ITimeframeProvider = myOuterTimeProvider

    UpdateUsabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
    UpdateImplementabilityProbs(outerTF.StartDate, outerTF.TimeUnits, args.UndoPack)
  End Sub

  Private Sub me_ChangingUsabilityProbability(who As TechnologyVariable, args As ModifyingDependentValueEventArgs(Of DateTime, Double)) Handles Me.ChangingUsabilityProbability
    ' Cancels the change when TestUsabilityProbability logs anything, which happens for values
    ' outside 0 to 1.
    args.CancelIfErrors(TestUsabilityProbability(args.Dependent, args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingImplementabilityProbability(who As TechnologyVariable, args As ModifyingDependentValueEventArgs(Of DateTime, Double)) Handles Me.ChangingImplementabilityProbability
    args.CancelIfErrors(TestImplementabilityProbability(args.Dependent, args.NewValue, Nothing))
  End Sub

#End Region ' Event handlers

#Region "Probability map maintenance"

  Private Sub UpdateUsabilityProbs(oldStart As DateTime, oldUnits As TimeAccumulation.Units, undos As IUndoPack)
    UpdateProbMap(_useProbs, USABLE_PROB_PROP, oldStart, oldUnits, undos)
  End Sub

  Private Sub UpdateImplementabilityProbs(oldStart As DateTime, oldUnits As TimeAccumulation.Units, undos As IUndoPack)
    UpdateProbMap(_implProbs, IMPL_PROB_PROP, oldStart, oldUnits, undos)
  End Sub

  ''' <summary>
  ''' Re-keys a probability map after a change of the time frame, keeping each value at the same interval index.
  ''' </summary>
  Private Sub UpdateProbMap(map As SortedList(Of DateTime, Double), chngProp As PropertyInfo,
                            oldStart As DateTime, oldUnits As TimeAccumulation.Units, undos As IUndoPack)
    ' Re-keys the map after a time frame change. Each date becomes an interval index under the
    ' old start and units, and that index becomes a date under the current outer provider.
    ' Example: old start Jan 1, monthly, key Mar 1 gives index 2; with a new start of Apr 1 that
    ' entry moves to Jun 1. An empty map has nothing to move.
    If map.Count = 0 Then
      Return
    End If

    Dim outerTF As ITimeframeProvider = myOuterTimeProvider
    Dim innerTF As ITimeframeProvider = myInnerTimeProvider
    Dim byIndex As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)(map.Count)
    Dim tfEnd As DateTime = innerTF.EndDate

    For Each kvp As KeyValuePair(Of DateTime, Double) In map
      Dim idx As Integer = TimeframeProviderHelper.NumTimeIntervals(oldStart, kvp.Key, oldUnits, True)
      Dim newDate As DateTime = outerTF.IncrementDate(outerTF.StartDate, idx)

      ' Entries that would land on or after the inner provider's end date are dropped, not
      ' moved. Each drop is recorded in the undo pack with a new value of 1.0, because a missing
      ' entry reads as 1.
      If Not (newDate < tfEnd) Then
        If undos IsNot Nothing Then
          undos.Add(New UndoableProbabilityRemoval(Me, chngProp, kvp.Value, 1.0, kvp.Key))
        End If
      Else
        ' The map is walked in ascending date order. If two old dates give the same index, the
        ' later date's value overwrites the earlier one.
        byIndex(idx) = kvp.Value
      End If
    Next

    ' The map is cleared and rebuilt rather than edited in place. A new key could equal an old
    ' key that has not been processed yet, and writing it would overwrite a value still to be
    ' moved.
    map.Clear()

    For Each kvp As KeyValuePair(Of Integer, Double) In byIndex
      map(outerTF.IncrementDate(outerTF.StartDate, kvp.Key)) = kvp.Value
    Next
  End Sub

#End Region ' Probability map maintenance

  ''' <summary>
  ''' Undo record for a probability that was dropped while re-keying. Redo applies nothing itself;
  ''' it only reports success through OnSuccessfulRedo.
  ''' </summary>
  Protected Class UndoableProbabilityRemoval
    Inherits UndoablePropertyChange

    Public Overrides Function Redo() As Boolean
      Return MyBase.OnSuccessfulRedo()
    End Function

    Public Sub New(who As Object, propInfo As PropertyInfo, oldVal As Object, newVal As Object, ParamArray args As Object())
      MyBase.New(who, propInfo, oldVal, newVal, args)
    End Sub
  End Class

End Class
