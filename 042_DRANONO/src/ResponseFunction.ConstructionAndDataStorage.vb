Imports System.Reflection

Partial Public MustInherit Class ResponseFunction

    ''' <summary>
    ''' One feasibility violation: the value a response took over a date range, and the response data
    ''' (limits and objective) it failed to satisfy there.
    ''' </summary>
    <Serializable>
    Public Class Infeasibility
        Implements IEquatable(Of Infeasibility)

        ''' <summary>The range over which the value was out of limits.</summary>
        Public ReadOnly Property DateRange As DateRange

        ''' <summary>The response data whose limits were violated.</summary>
        Public ReadOnly Property ResponseData As ResponseData

        ''' <summary>Whether the value was a per-period, cumulative or single value.</summary>
        Public ReadOnly Property ResponseType As ResponseTypeEnum

        ''' <summary>The offending value.</summary>
        Public ReadOnly Property Value As Double

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, Infeasibility))
        End Function

        Public Overloads Function Equals(other As Infeasibility) As Boolean Implements IEquatable(Of Infeasibility).Equals
            If other Is Nothing Then Return False
            If other Is Me Then Return True
            Return Object.Equals(DateRange, other.DateRange) AndAlso Object.Equals(ResponseData, other.ResponseData) AndAlso
                   ResponseType = other.ResponseType AndAlso Value.Equals(other.Value)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value.GetHashCode() Xor ResponseType.GetHashCode()
        End Function

        Public Sub New(dr As DateRange, rd As ResponseData, respType As ResponseTypeEnum, val As Double)
            DateRange = dr
            ResponseData = rd
            ResponseType = respType
            Value = val
        End Sub
    End Class

    ''' <summary>
    ''' The response data an evaluation works with: only the kinds of response the function is using,
    ''' the others being Nothing (single value) or empty (period and cumulative maps).
    ''' </summary>
    Public Class EvaluationResponseData

        ''' <summary>The single value response data, or Nothing when single values are not in use.</summary>
        Public ReadOnly Property SingleValue As ResponseData

        ''' <summary>The per-period response data by date range.</summary>
        Public ReadOnly Property Period As IReadOnlyDateRangeMap(Of ResponseData)

        ''' <summary>The cumulative response data by date range.</summary>
        Public ReadOnly Property Cumulative As IReadOnlyDateRangeMap(Of ResponseData)

        Public Sub New(singleValue As ResponseData, period As IReadOnlyDateRangeMap(Of ResponseData), cumulative As IReadOnlyDateRangeMap(Of ResponseData))
            Me.SingleValue = singleValue
            Me.Period = period
            Me.Cumulative = cumulative
        End Sub
    End Class

End Class

<Serializable()>
Partial Public MustInherit Class ResponseFunction

#Region " Response data storage "

    ''' <summary>Period response data by date range.</summary>
    Private _periodRespData As DateRangeMap(Of ResponseData)

    ''' <summary>Cumulative response data by date range.</summary>
    Private _cumRespData As DateRangeMap(Of ResponseData)

    ''' <summary>Handed out in place of a map whose kind of response is not in use; must stay empty.</summary>
    Private Shared ReadOnly EMPTY_RESP_DATA_MAP As IReadOnlyDateRangeMap(Of ResponseData) = New DateRangeMap(Of ResponseData)(0)

#End Region

#Region " Shared construction "

    Shared Sub New()
        UNITS_PROP = PropOf("Units", GetType(String))
        EVAL_MODE_PROP = PropOf("EvaluationMode", GetType(EvaluationModeEnum))
        SING_VAL_RESP_DATA_PROP = PropOf("SingleValueResponseData", GetType(ResponseData))
        USE_PER_RESP_PROP = PropOf("UsePeriodResponses", GetType(Boolean))
        USE_CUM_RESP_PROP = PropOf("UseCumulativeResponses", GetType(Boolean))
        USE_SING_VAL_RESP_PROP = PropOf("UseSingleValueResponse", GetType(Boolean))
        CUM_DATA_PROP = PropOf("CumulativeResponseData", GetType(IReadOnlyDateRangeMap(Of ResponseData)))
        PER_DATA_PROP = PropOf("PeriodResponseData", GetType(IReadOnlyDateRangeMap(Of ResponseData)))
        CUM_RESP_DATA_PROP = PropOf("CumulativeResponseData", GetType(ResponseData), GetType(DateRange))
        PER_RESP_DATA_PROP = PropOf("PeriodResponseData", GetType(ResponseData), GetType(DateRange))
        IMP_TYPE_PROP = PropOf("ImprovementType", GetType(ImprovementType))
        SELECTED_PROP = PropOf("IsSelected", GetType(Boolean))

        ' The numbers are those the checks log with; the arguments follow each check's call.
        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(ResponseFunction), False)
        LOGENTMGR.Prototype(ERRS.REL_IMP_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} of {1} has a relative importance less than zero {2}.",
            "Relative importances weigh a response against the others.  A negative weight turns an objective into its opposite and is not allowed.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "Where the importance is set."})
        LOGENTMGR.Prototype(ERRS.REL_IMP_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
            "{0} of {1} has a relative importance of zero {2}.",
            "A response with zero relative importance takes no part in the optimization.  If that is intended, this warning can be ignored.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "Where the importance is set."})
        LOGENTMGR.Prototype(ERRS.NO_RESPS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} of {1} uses none of the period, cumulative or single value responses.",
            "A selected response function must use at least one kind of response, or it contributes nothing.",
            New String() {"The type and name of the response function.", "The type and name of its owner."})
        LOGENTMGR.Prototype(ERRS.MISSING_ALL_RESP_DAT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} of {1} uses {2} responses but has no {2} response data.",
            "Every kind of response in use needs its limits and objectives.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "The kind of response."})
        LOGENTMGR.Prototype(ERRS.EQ_LIM_OBJ) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
            "The limit of {0} of {1} equals its objective {2}.",
            "With the limit equal to the objective there is no range between acceptable and desired, so no improvement can be credited.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "Where the data is set."})
        LOGENTMGR.Prototype(ERRS.BAD_LIM_OBJ_ORDER) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
            "{0} of {1} is set to {2} but its data {4} suggest {3}, the limit being {5} than the objective.",
            "The relative order of limit and objective tells which way the response should improve.  An improvement type that disagrees with it is likely a mistake.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "The improvement type set.",
                          "The improvement type the data suggest.", "Where the data is set.", "Whether the limit is less or greater."})
        LOGENTMGR.Prototype(6) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "The {2} response data of {0} of {1} do not cover {3}.",
            "Every part of the timeframe needs limits and objectives for each kind of response in use; the part named has none.",
            New String() {"The type and name of the response function.", "The type and name of its owner.", "The kind of response.", "The uncovered date range."})
        LOGENTMGR.AssertEntityType(GetType(ResponseFunction))

        EMPTY_FEAS_ANALYSIS = New FeasibilityAnalysis(Nothing)
    End Sub

    ''' <summary>The property of this class with the given name, type and index types.</summary>
    Private Shared Function PropOf(name As String, propType As Type, ParamArray indexTypes As Type()) As PropertyInfo
        Return GetType(ResponseFunction).GetProperty(name, BindingFlags.Public Or BindingFlags.Instance, Nothing, propType, indexTypes, Nothing)
    End Function

#End Region

#Region " Construction "

    Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider,
                      name As String, units As String, impType As ImprovementType,
                      usePeriodResps As Boolean, useCumulativeResps As Boolean, useSingleValResps As Boolean,
                      evalMode As EvaluationModeEnum)
        MyBase.New(name)
        myOwner = owner
        myTimeProvider = timeProvider
        _units = If(units, String.Empty)
        _improvementType = impType
        _usePeriodResponses = usePeriodResps
        _useCumulativeResponses = useCumulativeResps
        _useSingleValueResponse = useSingleValResps
        _evalMode = evalMode
        _selected = True
        _periodRespData = New DateRangeMap(Of ResponseData)(True)
        _cumRespData = New DateRangeMap(Of ResponseData)(True)
        _dtDisplayFormat = DEFAULT_DATE_FORMAT
    End Sub

    Protected Sub New(copy As ResponseFunction, forOwner As IEntity, forTmProvider As ITimeframeProvider, copyUID As Boolean)
        MyBase.New(copy, copyUID)
        myOwner = forOwner
        myTimeProvider = forTmProvider
        _units = copy._units
        _improvementType = copy._improvementType
        _usePeriodResponses = copy._usePeriodResponses
        _useCumulativeResponses = copy._useCumulativeResponses
        _useSingleValueResponse = copy._useSingleValueResponse
        _evalMode = copy._evalMode
        _selected = copy._selected
        _singValRespData = copy._singValRespData
        _periodRespData = CopyMap(copy._periodRespData)
        _cumRespData = CopyMap(copy._cumRespData)
        _dtDisplayFormat = copy._dtDisplayFormat
    End Sub

    ''' <summary>Display format of dates where the subclass prefers none.</summary>
    Private Const DEFAULT_DATE_FORMAT As String = "MM/dd/yyyy"

#End Region

#Region " Default response data "

    ''' <summary>Response data installed for a new single value response.</summary>
    Protected Overridable ReadOnly Property DefaultSingleValueResponseData As ResponseData
        Get
            Return CreateResponseData()
        End Get
    End Property

    ''' <summary>Response data installed over the whole timeframe for new period responses.</summary>
    Protected Overridable ReadOnly Property DefaultPeriodResponseData As ResponseData
        Get
            Return CreateResponseData()
        End Get
    End Property

    ''' <summary>Response data installed over the whole timeframe for new cumulative responses.</summary>
    Protected Overridable ReadOnly Property DefaultCumulativeResponseData As ResponseData
        Get
            Return CreateResponseData()
        End Get
    End Property

    ''' <summary>
    ''' Installs the default data of every kind of response in use, and clears the data of the kinds
    ''' not in use. Used when a response function is made, so the change is not offered for undo.
    ''' </summary>
    Protected Sub InstallAllDefaultResponseData()
        Dim undos As New UndoPack("Install the default response data of " & GetTypeAndIDString())
        InstallDefaultSingleValueResponseData(undos)
        InstallDefaultPeriodResponseData(undos)
        InstallDefaultCumulativeResponseData(undos)
    End Sub

    Protected Overridable Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
        If Not UseSingleValueResponse Then
            ClearSingleValueResponseData(undos)
        Else
            SingleValueResponseData(undos) = DefaultSingleValueResponseData
        End If
    End Sub

    Protected Overridable Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
        If Not UsePeriodResponses Then
            ClearPeriodResponseData(undos)
        ElseIf myTimeProvider IsNot Nothing Then
            PeriodResponseData(myTimeProvider.DateRange, undos) = DefaultPeriodResponseData
        End If
    End Sub

    Protected Overridable Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
        If Not UseCumulativeResponses Then
            ClearCumulativeResponseData(undos)
        ElseIf myTimeProvider IsNot Nothing Then
            CumulativeResponseData(myTimeProvider.DateRange, undos) = DefaultCumulativeResponseData
        End If
    End Sub

#End Region

#Region " Setting response data and the kinds in use "

    ''' <summary>
    ''' Sets the units without raising events or recording an undo step: for subclasses whose units
    ''' are fixed, to mend loaded data.
    ''' </summary>
    Protected Sub ResetUnits(toVal As String)
        _units = toVal
    End Sub

    ''' <summary>Sets the use of period responses without raising events or recording an undo step.</summary>
    Protected Sub ResetUsePeriodResponses(toVal As Boolean)
        _usePeriodResponses = toVal
    End Sub

    ''' <summary>Sets the use of cumulative responses without raising events or recording an undo step.</summary>
    Protected Sub ResetUseCumulativeResponses(toVal As Boolean)
        _useCumulativeResponses = toVal
    End Sub

    ''' <summary>Sets the use of the single value response without raising events or recording an undo step.</summary>
    Protected Sub ResetUseSingleValueResponse(toVal As Boolean)
        _useSingleValueResponse = toVal
    End Sub

    ''' <summary>Sets the selection flag without raising events; the undo of IsSelected uses it.</summary>
    Protected Sub ResetIsSelected(toVal As Boolean)
        _selected = toVal
    End Sub

    ''' <summary>
    ''' Sets (or, with Nothing, clears) the response data of <paramref name="inRng"/> in one of the
    ''' maps: the Changing event may cancel, the map is changed, an undo step restoring it goes into
    ''' <paramref name="undos"/>, and the Changed event and a property change follow.
    ''' </summary>
    Private Sub SetMapResponseData(inRng As DateRange, value As ResponseData, map As DateRangeMap(Of ResponseData),
                                   changingEvt As EventHandler(Of ResponseFunction, ModifyingDependentValueEventArgs(Of DateRange, ResponseData)),
                                   changedEvt As EventHandler(Of ResponseFunction, ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData)),
                                   canceledEvt As EventHandler(Of ResponseFunction, ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData)),
                                   entryProp As PropertyInfo, mapProp As PropertyInfo, desc As String, propName As String,
                                   undos As IUndoPack)
        Dim oldVal As ResponseData = Nothing
        map.TryGetValue(inRng, oldVal)
        Dim args As New ModifyingDependentValueEventArgs(Of DateRange, ResponseData)(oldVal, value, inRng, "Change of " & desc)
        changingEvt?.Invoke(Me, args)
        If args.Cancel Then
            canceledEvt?.Invoke(Me, New ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData)(args))
            Return
        End If

        Dim before = CopyMap(map)
        If value Is Nothing Then
            map.Remove(inRng)
        Else
            map(inRng) = value
        End If
        undos?.Add(New ResponseDataMapChange(Me, map, before, CopyMap(map), mapProp.Name, "Change of " & desc & " for " & GetTypeAndIDString()))

        changedEvt?.Invoke(Me, New ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData)(args, undos))
        RaisePropertyChanged(propName)
    End Sub

    Protected Sub SetUsePerPeriodResponses(value As Boolean, undos As IUndoPack, Optional installDefaults As Boolean = True)
        If value = _usePeriodResponses Then Return
        Dim res = UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, Boolean)(Me, "UsePeriodResponses", _usePeriodResponses, value,
            ChangingUsePeriodResponsesEvent, AfterChangingUsePeriodResponsesEvent, ChangedUsePeriodResponsesEvent, ChangeUsePeriodResponsesCanceledEvent,
            Sub(s As String) Me.RaisePropertyChanged(s), USE_PER_RESP_PROP, "Use period responses change", String.Empty, undos)
        If installDefaults AndAlso _usePeriodResponses AndAlso _periodRespData.Count = 0 Then InstallDefaultPeriodResponseData(undos)
    End Sub

    Protected Sub SetUseCumulativeResponses(value As Boolean, undos As IUndoPack, Optional installDefaults As Boolean = True)
        If value = _useCumulativeResponses Then Return
        UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, Boolean)(Me, "UseCumulativeResponses", _useCumulativeResponses, value,
            ChangingUseCumulativeResponsesEvent, AfterChangingUseCumulativeResponsesEvent, ChangedUseCumulativeResponsesEvent, ChangeUseCumulativeResponsesCanceledEvent,
            Sub(s As String) Me.RaisePropertyChanged(s), USE_CUM_RESP_PROP, "Use cumulative responses change", String.Empty, undos)
        If installDefaults AndAlso _useCumulativeResponses AndAlso _cumRespData.Count = 0 Then InstallDefaultCumulativeResponseData(undos)
    End Sub

    Protected Sub SetUseSingleValueResponse(value As Boolean, undos As IUndoPack, Optional installDefaults As Boolean = True)
        If value = _useSingleValueResponse Then Return
        ' The default data goes in once the flag is set and before the Changed event, whose handlers
        ' (the response data editor's single value grid) show a row only for data that exists.
        UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, Boolean)(Me, "UseSingleValueResponse", _useSingleValueResponse, value,
            Sub(v As Boolean)
                If installDefaults AndAlso v AndAlso _singValRespData Is Nothing Then InstallDefaultSingleValueResponseData(undos)
            End Sub,
            ChangingUseSingleValueResponseEvent, AfterChangingUseSingleValueResponseEvent, ChangedUseSingleValueResponseEvent, ChangeUseSingleValueResponseCanceledEvent,
            Sub(s As String) Me.RaisePropertyChanged(s), USE_SING_VAL_RESP_PROP, "Use single value response change", String.Empty, undos)
    End Sub

#End Region

#Region " Timeframe changes "

    ' When the timeframe the responses are laid out in moves, grows or shrinks, the period and
    ' cumulative response data are laid over the new timeframe, within the same undo pack.

    Private Sub myTimeProvider_ChangedStartDate(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myTimeProvider.ChangedStartDate
        RealignResponseData(args.UndoPack)
    End Sub

    Private Sub myTimeProvider_ChangedNumTimeIntervals(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myTimeProvider.ChangedNumTimeIntervals
        RealignResponseData(args.UndoPack)
    End Sub

    Private Sub myTimeProvider_ChangedTimeUnits(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myTimeProvider.ChangedTimeUnits
        RealignResponseData(args.UndoPack)
    End Sub

    Private Sub RealignResponseData(undos As IUndoPack)
        If myTimeProvider Is Nothing Then Return
        RealignMap(_periodRespData, PER_DATA_PROP, "period response data", undos)
        RealignMap(_cumRespData, CUM_DATA_PROP, "cumulative response data", undos)
    End Sub

    ''' <summary>
    ''' Clips the map's ranges to the timeframe and stretches its first and last ranges to the
    ''' timeframe's ends; a map lying wholly outside the timeframe keeps its nearest value over all of it.
    ''' </summary>
    Private Sub RealignMap(map As DateRangeMap(Of ResponseData), mapProp As PropertyInfo, desc As String, undos As IUndoPack)
        If map.Count = 0 Then Return
        Dim tf As DateRange = myTimeProvider.DateRange
        Dim kept As New List(Of KeyValuePair(Of DateRange, ResponseData))(map.Count)
        For Each kvp In map
            Dim lower As Date = If(kvp.Key.Lower < tf.Lower, tf.Lower, kvp.Key.Lower)
            Dim upper As Date = If(kvp.Key.Upper > tf.Upper, tf.Upper, kvp.Key.Upper)
            If lower <= upper Then kept.Add(New KeyValuePair(Of DateRange, ResponseData)(New DateRange(lower, upper, True), kvp.Value))
        Next
        If kept.Count = 0 Then
            Dim nearest = If(map(0).Key.Lower > tf.Upper, map(0).Value, map(map.Count - 1).Value)
            kept.Add(New KeyValuePair(Of DateRange, ResponseData)(New DateRange(tf), nearest))
        Else
            kept(0) = New KeyValuePair(Of DateRange, ResponseData)(New DateRange(tf.Lower, kept(0).Key.Upper, True), kept(0).Value)
            Dim lastIdx = kept.Count - 1
            kept(lastIdx) = New KeyValuePair(Of DateRange, ResponseData)(New DateRange(kept(lastIdx).Key.Lower, tf.Upper, True), kept(lastIdx).Value)
        End If

        Dim before = CopyMap(map)
        map.Clear()
        For Each kvp In kept
            map.AddLastNoConflict(kvp.Key, kvp.Value, True)
        Next
        If Not before.Equals(map) Then
            undos?.Add(New ResponseDataMapChange(Me, map, before, CopyMap(map), mapProp.Name, "Realign the " & desc & " of " & GetTypeAndIDString() & " to its timeframe"))
            RaisePropertyChanged(mapProp.Name)
        End If
    End Sub

#End Region

#Region " Feasibility "

    ''' <summary>
    ''' Records, into <paramref name="into"/> (made when first needed), every range of
    ''' <paramref name="values"/> whose value violates the response data in force at the range's start.
    ''' </summary>
    Private Sub DoAnalyze(values As IReadOnlyDateRangeMap(Of Double), rdMap As IReadOnlyDateRangeMap(Of ResponseData),
                          ByRef into As DateRangeMap(Of Infeasibility))
        If values Is Nothing OrElse rdMap Is Nothing Then Return
        Dim respType = If(rdMap Is _cumRespData, ResponseTypeEnum.Cumulative, ResponseTypeEnum.PerPeriod)
        For Each kvp In values
            Dim rd As ResponseData = Nothing
            If Not rdMap.TryGetValue(kvp.Key.Lower, rd) OrElse rd Is Nothing Then Continue For
            If ViolationAmount(kvp.Value, rd) > 0 Then
                If into Is Nothing Then into = New DateRangeMap(Of Infeasibility)(values.Count, False)
                into.AddLastNoConflict(kvp.Key, New Infeasibility(kvp.Key, rd, respType, kvp.Value), False)
            End If
        Next
    End Sub

    Partial Public Class FeasibilityAnalysis
        Shared Sub New()
            EMPTY_VIOLATIONS = New IReadOnlyDateRangeMap(Of Infeasibility)(2) {}
        End Sub
    End Class

#End Region

#Region " Serialization "

    ''' <summary>Reads back what Serialize writes.</summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Dim ctxt As String = from.Name
        _improvementType = CType(Common.Serialization.UtilFuncs.ExtractByte(from, "ImprovementType", CByte(ImprovementType.MINIMIZE), errLog, ctxt, ""), ImprovementType)
        _units = Common.Serialization.UtilFuncs.ExtractString(from, "Units", String.Empty, errLog, ctxt, "")
        _useCumulativeResponses = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UseCumulativeResponses", False, errLog, ctxt, "")
        _usePeriodResponses = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UsePeriodResponses", False, errLog, ctxt, "")
        _useSingleValueResponse = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UseSingleValueResponse", False, errLog, ctxt, "")
        _singValRespData = Common.Serialization.UtilFuncs.ExtractObject(Of ResponseData)(from, "SingleValueResponseData", Nothing, Nothing, ctxt, "")
        Dim perMap = Common.Serialization.UtilFuncs.ExtractObject(Of IReadOnlyDateRangeMap(Of ResponseData))(from, "PeriodResponseData", Nothing, Nothing, ctxt, "")
        _periodRespData = If(perMap Is Nothing, New DateRangeMap(Of ResponseData)(True), New DateRangeMap(Of ResponseData)(perMap))
        Dim cumMap = Common.Serialization.UtilFuncs.ExtractObject(Of IReadOnlyDateRangeMap(Of ResponseData))(from, "CumulativeResponseData", Nothing, Nothing, ctxt, "")
        _cumRespData = If(cumMap Is Nothing, New DateRangeMap(Of ResponseData)(True), New DateRangeMap(Of ResponseData)(cumMap))
        _evalMode = CType(Common.Serialization.UtilFuncs.ExtractByte(from, "EvaluationMode", CByte(EvaluationModeEnum.Internal), errLog, ctxt, ""), EvaluationModeEnum)
        _selected = Common.Serialization.UtilFuncs.ExtractBoolean(from, "IsSelected", True, errLog, ctxt, "")
        If _dtDisplayFormat Is Nothing Then _dtDisplayFormat = DEFAULT_DATE_FORMAT
        Return errLog
    End Function

#End Region

#Region " Helpers "

    ''' <summary>A copy of the map with copies of its ranges, so later changes to either leave the other alone.</summary>
    Private Shared Function CopyMap(map As DateRangeMap(Of ResponseData)) As DateRangeMap(Of ResponseData)
        Dim cp As New DateRangeMap(Of ResponseData)(map.Count, map.AutoReduce)
        For Each kvp In map
            cp.AddLastNoConflict(New DateRange(kvp.Key), kvp.Value, True)
        Next
        Return cp
    End Function

    ''' <summary>Undo step that puts one of the response data maps back as it was before a change.</summary>
    Private Class ResponseDataMapChange
        Inherits BasicUndoableImpl

        Private ReadOnly _owner As ResponseFunction
        Private ReadOnly _map As DateRangeMap(Of ResponseData)
        Private ReadOnly _before As DateRangeMap(Of ResponseData)
        Private ReadOnly _after As DateRangeMap(Of ResponseData)
        Private ReadOnly _propName As String

        Public Overrides Function Undo() As Boolean
            Restore(_before)
            Return True
        End Function

        Public Overrides Function Redo() As Boolean
            Restore(_after)
            Return True
        End Function

        Private Sub Restore(from As DateRangeMap(Of ResponseData))
            _map.Clear()
            For Each kvp In from
                _map.AddLastNoConflict(New DateRange(kvp.Key), kvp.Value, True)
            Next
            _owner.RaisePropertyChanged(_propName)
        End Sub

        Public Sub New(owner As ResponseFunction, map As DateRangeMap(Of ResponseData), before As DateRangeMap(Of ResponseData),
                       after As DateRangeMap(Of ResponseData), propName As String, desc As String)
            MyBase.New(desc)
            _owner = owner
            _map = map
            _before = before
            _after = after
            _propName = propName
        End Sub
    End Class

#End Region

#Region " Response data tests and violations "

    ''' <summary>
    ''' Logs entry 6 for each part of the timeframe that the ranges of <paramref name="map"/> leave
    ''' uncovered (<paramref name="desc"/> names the kind of response data).
    ''' </summary>
    Protected Sub TestResponseDataContinuity(map As IReadOnlyDateRangeMap(Of ResponseData), desc As String, errLog As Log)
        If myTimeProvider Is Nothing Then Return
        Dim start As Date = myTimeProvider.StartDate
        Dim finish As Date = myTimeProvider.EndDate
        Dim nextUncovered As Date = start
        For Each kvp As KeyValuePair(Of DateRange, ResponseData) In map
            If kvp.Key.Lower > nextUncovered Then
                LogGap(desc, nextUncovered, kvp.Key.Lower - DateRange.MARGIN, errLog)
            End If
            If kvp.Key.Upper + DateRange.MARGIN > nextUncovered Then nextUncovered = kvp.Key.Upper + DateRange.MARGIN
        Next
        If nextUncovered < finish Then LogGap(desc, nextUncovered, finish, errLog)
    End Sub

    Private Sub LogGap(desc As String, fromDate As Date, toDate As Date, errLog As Log)
        LOGENTMGR.AddEntryIf(6, errLog, Me, TMODriver.LogEntryRegistry,
                             Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), Owner.GetTypeAndIDString(), desc,
                             New DateRange(fromDate, toDate, True).ToString())
    End Sub

    ''' <summary>
    ''' True if <paramref name="test"/> holds for every value of <paramref name="resp"/> (of the kinds
    ''' in use) against the response data that covers it; values with no data are not tested.
    ''' </summary>
    Protected Function AllResponseDataTest(resp As Response, checkRelImp As Boolean,
                                           test As Func(Of Double, ResponseData, Boolean, Boolean)) As Boolean
        If resp Is Nothing Then Return True
        If UseSingleValueResponse AndAlso _singValRespData IsNot Nothing AndAlso resp.HasSingleValue Then
            If Not test(resp.SingularValue, _singValRespData, checkRelImp) Then Return False
        End If
        If UsePeriodResponses AndAlso Not AllMapValuesPass(_periodRespData, resp.PeriodValues, checkRelImp, test) Then Return False
        If UseCumulativeResponses AndAlso Not AllMapValuesPass(_cumRespData, resp.CumulativeValues, checkRelImp, test) Then Return False
        Return True
    End Function

    Private Shared Function AllMapValuesPass(data As IReadOnlyDateRangeMap(Of ResponseData), values As IReadOnlyDateRangeMap(Of Double),
                                             checkRelImp As Boolean, test As Func(Of Double, ResponseData, Boolean, Boolean)) As Boolean
        If data Is Nothing OrElse values Is Nothing Then Return True
        For Each kvp As KeyValuePair(Of DateRange, Double) In values
            Dim rd As ResponseData = Nothing
            If Not data.TryGetValue(kvp.Key.Lower, rd) OrElse rd Is Nothing Then Continue For
            If Not test(kvp.Value, rd, checkRelImp) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The summed violation of the limits in <paramref name="data"/> by <paramref name="values"/>;
    ''' with <paramref name="calcHardsOnly"/> True only hard limits count.
    ''' </summary>
    Protected Function ComputeCumulativeViolation(data As IReadOnlyDateRangeMap(Of ResponseData), values As IReadOnlyDateRangeMap(Of Double),
                                                  calcHardsOnly As Boolean?, checkRelImp As Boolean) As Double
        If data Is Nothing OrElse values Is Nothing Then Return 0.0
        Dim total As Double = 0.0
        For Each kvp As KeyValuePair(Of DateRange, Double) In values
            Dim rd As ResponseData = Nothing
            If Not data.TryGetValue(kvp.Key.Lower, rd) OrElse rd Is Nothing Then Continue For
            total += LimitViolation(kvp.Value, rd, calcHardsOnly, checkRelImp)
        Next
        Return total
    End Function

    ''' <summary>The violation of the single value limit by <paramref name="value"/> (see the map overload).</summary>
    Protected Function ComputeCumulativeViolation(value As Double, calcHardsOnly As Boolean?, checkRelImp As Boolean) As Double
        If _singValRespData Is Nothing Then Return 0.0
        Return LimitViolation(value, _singValRespData, calcHardsOnly, checkRelImp)
    End Function

    Private Function LimitViolation(value As Double, rd As ResponseData, calcHardsOnly As Boolean?, checkRelImp As Boolean) As Double
        If calcHardsOnly.HasValue AndAlso calcHardsOnly.Value AndAlso Not rd.IsHard Then Return 0.0
        If checkRelImp AndAlso rd.RelativeImportance = 0 Then Return 0.0
        Dim lo As Double = LowerLimit(rd), hi As Double = UpperLimit(rd)
        If value < lo Then Return lo - value
        If value > hi Then Return value - hi
        Return 0.0
    End Function

#End Region

#Region " Checks of fixed settings "

    ' For subclasses whose name, units or improvement type are fixed: each logs an error (in a new
    ' log when errLog is Nothing) when the value found breaks the rule.

    ''' <summary>Logs an error if <paramref name="potential"/> is the improvement type <paramref name="notAllowed"/>.</summary>
    Protected Function CheckImprovementType(potential As ImprovementType, notAllowed As ImprovementType, errLog As Log) As Log
        ValidateLog(errLog)
        If potential = notAllowed Then
            errLog.AddEntry(LogCategories.Error, "The improvement type of " & GetTypeAndIDString() & " cannot be " &
                            GetEnumDisplayValue(potential) & ".")
        End If
        Return errLog
    End Function

    ''' <summary>Logs an error if the name <paramref name="found"/> is not the fixed name <paramref name="required"/>.</summary>
    Protected Overloads Function CheckStringID(found As String, required As String, errLog As Log) As Log
        ValidateLog(errLog)
        If found <> required Then
            errLog.AddEntry(LogCategories.Error, "The name of the " & TypeName & " was """ & found & """.  It is required to be """ &
                            required & """ and so has been reset.")
        End If
        Return errLog
    End Function

    ''' <summary>Logs an error if the units <paramref name="found"/> are not the fixed units <paramref name="required"/>.</summary>
    Protected Function CheckUnits(found As String, required As String, errLog As Log) As Log
        ValidateLog(errLog)
        If found <> required Then
            errLog.AddEntry(LogCategories.Error, "The units of " & GetTypeAndIDString() & " were """ & found & """.  They are required to be """ &
                            required & """ and so have been reset.")
        End If
        Return errLog
    End Function

#End Region

#Region " ResponseDataImpl "

    ''' <summary>
    ''' The <see cref="ResponseData"/> that response functions create: its five settings can be set
    ''' while it is built (in a With initializer) and are not changed after it is stored.
    ''' </summary>
    <Serializable>
    Public Class ResponseDataImpl
        Inherits ResponseData

        Public Sub New(Optional relImp As Double = 1, Optional limit As Double = 0.0R, Optional objective As Double = 0.0R,
                       Optional stiffness As StiffnessLevel = StiffnessLevel.Medium,
                       Optional aboveObjVal As ValueBeyondObjective = ValueBeyondObjective.Medium)
            MyBase.New(relImp, limit, objective, stiffness, aboveObjVal)
        End Sub

        Public Sub New(copy As ResponseData)
            MyBase.New(copy)
        End Sub

        Public Shadows Property Limit As Double
            Get
                Return MyBase.Limit
            End Get
            Set(value As Double)
                SetLimit(value)
            End Set
        End Property

        Public Shadows Property Objective As Double
            Get
                Return MyBase.Objective
            End Get
            Set(value As Double)
                SetObjective(value)
            End Set
        End Property

        Public Shadows Property RelativeImportance As Double
            Get
                Return MyBase.RelativeImportance
            End Get
            Set(value As Double)
                SetRelativeImportance(value)
            End Set
        End Property

        Public Shadows Property LimitStiffness As StiffnessLevel
            Get
                Return MyBase.LimitStiffness
            End Get
            Set(value As StiffnessLevel)
                SetLimitStiffness(value)
            End Set
        End Property

        Public Shadows Property ValueBeyondObjective As ValueBeyondObjective
            Get
                Return MyBase.ValueBeyondObjective
            End Get
            Set(value As ValueBeyondObjective)
                SetValueBeyondObjective(value)
            End Set
        End Property

    End Class

#End Region

End Class
