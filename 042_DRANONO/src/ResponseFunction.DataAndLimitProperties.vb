' Holds the editable response settings of a ResponseFunction: a selection flag, units, evaluation
' mode, three switches that choose which response sources are active, and the response data behind
' them, which is one single value plus two date-range maps for period and cumulative responses.
' Almost every setter comes in two forms. The plain form builds a descriptive UndoPack that names
' this function and its owner. It then hands off to an overload that takes an IUndoPack and passes
' the backing field, the new value and the Changing, AfterChanging, Changed and Canceled events to
' UndoManager.ExecuteUndoablePropertyChange. Limit, objective and relative-importance accessors
' never store a number on their own: they copy the whole ResponseData for the affected slot with
' one field replaced and write the copy back through the response-data setters.
Imports Common.Entities
Imports Common.Util
Imports Common.Undoing
Imports Common.Logging
Imports Common.Time
Imports Common.Events
Imports Common.Exceptions

Partial Public MustInherit Class ResponseFunction
    Inherits Common.Entities.Entity

#Region "TimeframeProvider"

    ''' <summary>
    ''' NonSerialized keeps this out of serialization, so a deserialized instance holds Nothing here
    ''' until it is assigned again. WithEvents lets members of the class handle the provider's
    ''' events through Handles clauses.
    ''' </summary>
    <NonSerialized()> _
    Protected WithEvents myTimeProvider As ITimeframeProvider

    ''' <summary>
    ''' The base returns Nothing, so callers must allow for there being no preferred format. Derived
    ''' functions may override this to supply one.
    ''' </summary>
    Public Overridable ReadOnly Property PreferredFormat() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Exposes myTimeProvider read-only. It can be Nothing, for example right after
    ''' deserialization.
    ''' </summary>
    Public ReadOnly Property TimeframeProvider() As ITimeframeProvider
        Get
            Return myTimeProvider
        End Get
    End Property

#End Region 'TimeframeProvider
#Region "TypeName"

    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Resolved on each call by GetTypeName, which is given this instance and the key
            ' "Name". Nothing is cached here.
            Return Common.Util.UtilFuncs.GetTypeName(Of ResponseFunction)(Me, "Name")
        End Get
    End Property

#End Region 'TypeName

#Region "Representation State"

    ''' <summary>
    ''' Representation state only. The value lives in _selected, and every real change is routed
    ''' through the undo manager.
    ''' </summary>
    Public Property [IsSelected]() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            ' Returning early avoids building an undo pack for a no-op assignment.
            If Value = [IsSelected] Then Exit Property

            ' BuildChangeUndoPack describes the old and new status. The pack then goes through the
            ' undoable overload below, so both setters share one path.
            Me.[IsSelected](Common.Entities.UtilFuncs.BuildChangeUndoPack(Of Boolean)("selected status", Me, [IsSelected], Value)) = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other undoable setters in this file, this one also passes StringID and a callback
    ''' that applies the value through ResetIsSelected, in addition to _selected itself.
    ''' </summary>
    Public WriteOnly Property [IsSelected](ByVal undos As Common.Undoing.IUndoPack) As Boolean
        Set(ByVal Value As Boolean)
            ' Checked again because callers that hold their own pack can come here directly and
            ' skip the plain setter.
            If Value = [IsSelected] Then Exit Property
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, Boolean)(Me,
                StringID, "IsSelected", _selected, Value,
                Sub(e As Boolean)
                    ResetIsSelected(e)
                End Sub, ChangingIsSelectedEvent, AfterChangingIsSelectedEvent,
                ChangedIsSelectedEvent, ChangeIsSelectedCanceledEvent,
                Sub(s As String) Me.RaisePropertyChanged(s), _
                SELECTED_PROP, "Is selected", String.Empty, undos)
        End Set
    End Property

    Public Overridable Function CheckIsSelected(Optional ByVal errLog As Log = Nothing) As Log
        ' Validates the current selection by passing it to TestIsSelected, so an override of the
        ' Test method also changes what Check reports.
        Return TestIsSelected([IsSelected], errLog)
    End Function

    Public Overridable Function TestIsSelected(ByVal potential As Boolean,
                                                Optional ByVal errLog As Log = Nothing) As Log
        ' The base adds no rules for a proposed value and only runs errLog through ValidateLog.
        ' Derived classes override this to add checks.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region ' IsSelected

#Region " ResponseData "

#Region " Fields "

    ''' <summary>
    ''' A list of ResponseData values dating over the life of the
    ''' ResponseFunction representing the cumulative response to the impact.
    ''' </summary>
    Public ReadOnly Property CumulativeResponseData() As IReadOnlyDateRangeMap(Of ResponseData)
        Get
            ' Returns the backing map through its read-only interface. Edits go through the
            ' range-keyed CumulativeResponseData(dr, undos) setter used further down.
            Return _cumRespData
        End Get
    End Property

    ''' <summary>
    ''' A list of ResponseData values dating over the life of the
    ''' ResponseFunction representing the responses to the variation of the impact in various timeframes.
    ''' </summary>
    Public ReadOnly Property PeriodResponseData() As IReadOnlyDateRangeMap(Of ResponseData)
        Get
            ' Same arrangement as the cumulative map. Edits go through PeriodResponseData(dr,
            ' undos).
            Return _periodRespData
        End Get
    End Property

    ''' <summary>
    ''' A response which is applied uniformly to the decision as whole.
    ''' </summary>
    Public Property SingleValueResponseData As ResponseData
        Get
            Return _singValRespData
        End Get
        Set(value As ResponseData)

            ' Only a non-null value equal to the current one exits here. Assigning Nothing always
            ' continues to the undo manager, even when the data is already Nothing.
            If value IsNot Nothing AndAlso value.Equals(SingleValueResponseData) Then
                Exit Property
            End If

            ' These placeholders keep the undo description readable when either the old or the new
            ' data is Nothing.
            Dim oldValStr As String = "Nothing"
            Dim newValStr As String = "Nothing"
            If _singValRespData IsNot Nothing Then
                oldValStr = _singValRespData.ToString()
            End If
            If value IsNot Nothing Then
                newValStr = value.ToString()
            End If
            Dim oStr As String

            ' The owner is optional. Without one, the description names it <unknown>, and the same
            ' fallback is repeated in every plain setter below.
            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of single value response data for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + oldValStr + " to " + newValStr)
            ' Routes through the undoable overload so that the single-value guard there also
            ' applies to this setter.
            Me.SingleValueResponseData(pack) = value
        End Set
    End Property

    Public WriteOnly Property SingleValueResponseData(undos As Common.Undoing.IUndoPack) As ResponseData
        Set(value As ResponseData)

            ' Non-null data is accepted only while UseSingleValueResponse is on, and Nothing is
            ' accepted in any state. Turn the switch on before assigning data, or this throws
            ' ApplicationError.
            If value IsNot Nothing AndAlso Not UseSingleValueResponse Then
                Throw New ApplicationError("An attempt was made to change the value of the SingleValueResponseData property on " +
                                           Me.GetTypeAndIDString() + " which is not using single value response data.")
            End If
            ' Repeated here for callers that arrive directly with their own pack. It comes after
            ' the guard, so even an unchanged value throws while the switch is off.
            If value IsNot Nothing AndAlso value.Equals(SingleValueResponseData) Then
                Exit Property
            End If

            ' The undo manager receives the current field value, the new value and the four change
            ' events, plus a callback that raises PropertyChanged.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, ResponseData)(
                Me, "SingleValueResponseData", _singValRespData, value,
                ChangingSingleValueResponseDataEvent, AfterChangingSingleValueResponseDataEvent,
                ChangedSingleValueResponseDataEvent, ChangeSingleValueResponseDataCanceledEvent,
                Sub(s As String) Me.RaisePropertyChanged(s), SING_VAL_RESP_DATA_PROP,
                "Single value response data change",
                String.Empty, undos)
        End Set
    End Property

    Public Overridable Function GetEvaluationResponseData() As EvaluationResponseData

        ' Each source whose switch is off is replaced: the single value by Nothing, each map by
        ' EMPTY_RESP_DATA_MAP. For example, with only period responses on, the result holds
        ' Nothing, the period map and the empty map, in that argument order.
        Return New EvaluationResponseData(
                                        If(_useSingleValueResponse, _singValRespData, Nothing),
                                        If(_usePeriodResponses, _periodRespData, EMPTY_RESP_DATA_MAP),
                                        If(_useCumulativeResponses, _cumRespData, EMPTY_RESP_DATA_MAP)
                                        )

    End Function

    Public Overridable ReadOnly Property AllowsResponseDataControl As Boolean
        Get
            ' The base allows control of response data. Overrides can return False.
            Return True
        End Get
    End Property

    Public Shared Function CreateResponseData(Optional ByVal relImp As Double = 1.0, Optional ByVal limit As Double = 0.0, Optional ByVal objective As Double = 0.0, Optional ByVal stiffness As StiffnessLevel = StiffnessLevel.Medium, Optional ByVal valBeyObj As ValueBeyondObjective = ValueBeyondObjective.Medium) As ResponseData
        ' A shared factory, so callers get a ResponseDataImpl without naming that type. The
        ' defaults are importance 1.0, limit 0.0 and objective 0.0, with Medium for both stiffness
        ' and value beyond objective.
        Return New ResponseDataImpl(relImp, limit, objective, stiffness, valBeyObj)
    End Function


    Public ReadOnly Property HasAnyHardLimits As Boolean
        Get
            ' Sources are checked in the order single value, period, cumulative, and the getter
            ' returns on the first Hard stiffness found. A Hard entry in a source whose switch is
            ' off does not count.
            If UseSingleValueResponse Then
                ' Reads the stiffness through SingleValueLimitStiffness rather than through
                ' _singValRespData directly.
                If SingleValueLimitStiffness = StiffnessLevel.Hard Then
                    Return True
                End If
            End If
            If UsePeriodResponses Then
                ' An empty map contributes nothing, so an active but empty period map leaves the
                ' answer to the next source.
                For Each rd As ResponseData In _periodRespData.Values
                    If rd.LimitStiffness = StiffnessLevel.Hard Then
                        Return True
                    End If
                Next
            End If
            If UseCumulativeResponses Then
                For Each rd As ResponseData In _cumRespData.Values
                    If rd.LimitStiffness = StiffnessLevel.Hard Then
                        Return True
                    End If
                Next
            End If

            ' Reached when no active source has a Hard limit, which includes the case where all
            ' three switches are off.
            Return False
        End Get
    End Property
#End Region ' Fields

#Region " Unit Handling "

#Region " Units "

    ''' <summary>
    ''' Returns or sets the units to be used by this funciton.
    ''' This is how the function will internally be interpreted and displayed by the user.
    ''' </summary>
    Public Property Units() As String
        Get
            Return _units
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and an empty string as equal, so changing between
            ' those two is a no-op and creates no pack.
            If Value = _units Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of Units for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + _units + " to " + Value)
            Me.Units(pack) = Value
        End Set
    End Property

    ''' <summary>
    ''' Does no equality check of its own. Callers that use this overload directly pass every value,
    ''' including an unchanged one, to the undo manager.
    ''' </summary>
    Public WriteOnly Property Units(undos As IUndoPack) As String
        Set(Units As String)
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, String)(
                Me, "Units", _units, Units,
                ChangingUnitsEvent, AfterChangingUnitsEvent,
                ChangedUnitsEvent, ChangeUnitsCanceledEvent,
                Sub(s As String) Me.RaisePropertyChanged(s), UNITS_PROP, "Units change",
                String.Empty, undos)
        End Set
    End Property

    ''' <summary>
    ''' This method is not Overridable, unlike TestUnits, so validation changes belong in the Test
    ''' method.
    ''' </summary>
    Public Function CheckUnits(Optional ByVal errLog As Log = Nothing) As Log
        Return TestUnits(Units, errLog)
    End Function

    Public Overridable Function TestUnits(ByVal potential As String,
                                          Optional ByVal errLog As Log = Nothing) As Log
        ' The base adds no unit rules and only runs errLog through ValidateLog.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region

#End Region ' Unit Handling

#Region " Evaluation "

    Public Property EvaluationMode() As EvaluationModeEnum
        Get
            Return _evalMode
        End Get
        Set(ByVal Value As EvaluationModeEnum)
            ' An enum comparison. Equal values return before any undo pack is built.
            If Value = _evalMode Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            ' ToString puts the enum member names, not their numbers, into the undo description.
            Dim pack As New UndoPack("Change of evaluation mode for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + _evalMode.ToString() + _
                                     " to " + Value.ToString())
            Me.EvaluationMode(pack) = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the Units overload, this forwards to the undo manager without comparing first.
    ''' </summary>
    Public WriteOnly Property EvaluationMode(undos As Common.Undoing.IUndoPack) As EvaluationModeEnum
        Set(ByVal value As EvaluationModeEnum)
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, EvaluationModeEnum)(
                Me, "EvaluationMode",
                _evalMode, value,
                ChangingEvaluationModeEvent, AfterChangingEvaluationModeEvent,
                ChangedEvaluationModeEvent, ChangeEvaluationModeCanceledEvent,
                Sub(s As String) Me.RaisePropertyChanged(s), EVAL_MODE_PROP,
                "Evaluation mode change",
                String.Empty, undos)
        End Set
    End Property

    Public Overridable Function CheckEvaluationMode(Optional ByVal errLog As Log = Nothing) As Log
        ' This method is Overridable, unlike CheckUnits, so a subclass can change which value is
        ' checked as well as how it is checked.
        Return TestEvaluationMode(EvaluationMode, errLog)
    End Function

    Public Overridable Function TestEvaluationMode(ByVal potential As EvaluationModeEnum, _
                                                   Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Gets or sets whether or not responses should be used that are specified 
    ''' for each date in the time period we are evaluating.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UsePeriodResponses() As Boolean
        Get
            Return _usePeriodResponses
        End Get
        Set(ByVal value As Boolean)
            ' An unchanged flag returns before any pack is built, so toggling to the current state
            ' leaves no trace in undo history.
            If value = _usePeriodResponses Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            ' CStr renders the flags as True or False in the description.
            Dim pack As New UndoPack("Change of use period responses for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + CStr(_usePeriodResponses) + _
                                     " to " + CStr(value))
            Me.UsePeriodResponses(pack) = value
        End Set
    End Property

    Public WriteOnly Property UsePeriodResponses(undos As Common.Undoing.IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Switch changes go through SetUsePerPeriodResponses with True as its third argument,
            ' rather than calling the undo manager directly. The plain setter reaches the same
            ' call with its own pack.
            SetUsePerPeriodResponses(value, undos, True)
        End Set
    End Property

    Public Property UseCumulativeResponses() As Boolean
        Get
            Return _useCumulativeResponses
        End Get
        Set(ByVal value As Boolean)
            If value = _useCumulativeResponses Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of use cumulative responses for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + CStr(_useCumulativeResponses) + _
                                     " to " + CStr(value))
            Me.UseCumulativeResponses(pack) = value
        End Set
    End Property

    Public WriteOnly Property UseCumulativeResponses(undos As Common.Undoing.IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Same routing as UsePeriodResponses, here through SetUseCumulativeResponses.
            SetUseCumulativeResponses(value, undos, True)
        End Set
    End Property

    Public Property UseSingleValueResponse As Boolean
        Get
            Return _useSingleValueResponse
        End Get
        Set(value As Boolean)
            If value = _useSingleValueResponse Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of use single value responses for " + GetTypeAndIDString() +
                                     " of " + oStr + " from " + CStr(_useSingleValueResponse) +
                                     " to " + CStr(value))
            Me.UseSingleValueResponse(pack) = value
        End Set
    End Property

    Public WriteOnly Property UseSingleValueResponse(undos As Common.Undoing.IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Same routing, through SetUseSingleValueResponse. SingleValueResponseData and the
            ' single-value field setters reject non-null data while this switch is off.
            SetUseSingleValueResponse(value, undos, True)
        End Set
    End Property

    Public Property CumulativeLimit(ByVal atDate As Date) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' Looks up the cumulative entry by date. A date with no entry reads as
            ' PositiveInfinity instead of failing.
            If Not _cumRespData.TryGetValue(atDate, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Limit
        End Get
        Set(ByVal value As Double)
            ' Because a missing entry reads as PositiveInfinity, assigning PositiveInfinity to an
            ' uncovered date does nothing. NaN never compares equal, so assigning NaN always
            ' proceeds.
            If value = CumulativeLimit(atDate) Then Exit Property

            ' Resolves the date to the range key of its entry, so the change applies to that whole
            ' range, not only to one day. Example: a range holding limit 3 that is set to 5
            ' through any date inside it gives the description "from 3 to 5" and changes the limit
            ' for the entire range.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If

            Dim pack As New UndoPack("Change of cumulative limit for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeLimit(dr)) + _
                                     " to " + CStr(value))
            ' Goes straight to the range-keyed undoable overload, since the range is already
            ' known.
            Me.CumulativeLimit(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeLimit(ByVal atDate As Date,
                                              ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            ' Repeated here because callers that hold their own pack can enter without passing the
            ' plain setter's check.
            If value = CumulativeLimit(atDate) Then Exit Property ' Nothing to change.

            ' Resolves the range the same way as the plain setter and then forwards with the
            ' caller's pack.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            CumulativeLimit(dr, undos) = value
        End Set
    End Property

    Public Property CumulativeLimit(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' Same PositiveInfinity fallback as the date-keyed getter, but looked up by the
            ' DateRange itself.
            If Not _cumRespData.TryGetValue(dr, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Limit
        End Get
        Set(ByVal value As Double)
            ' Compares against the range-keyed getter, so a range without an entry skips only a
            ' PositiveInfinity assignment.
            If value = CumulativeLimit(dr) Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If

            Dim pack As New UndoPack("Change of cumulative limit for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeLimit(dr)) + _
                                     " to " + CStr(value))
            Me.CumulativeLimit(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeLimit(ByVal dr As DateRange, _
                                              ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            ' Without this guard, an unchanged value would still replace the stored ResponseData
            ' with a copy.
            If value = CumulativeLimit(dr) Then Exit Property

            ' Reads the stored data for the range. If the range has none,
            ' DefaultCumulativeResponseData is the base, so the fields not being changed take
            ' their default values.
            Dim rd As ResponseData = Me.CumulativeResponseData(dr)
            If rd Is Nothing Then
                rd = Me.DefaultCumulativeResponseData
            End If
            ' Copies every field of rd and overrides only Limit, which keeps objective, importance
            ' and stiffness. The stored object is not modified in place; a new one replaces it.
            Dim rdi As New ResponseDataImpl(rd) With {.Limit = value}
            ' A single assignment through the undoable response-data setter makes the whole
            ' replacement one change recorded in undos.
            Me.CumulativeResponseData(dr, undos) = rdi
        End Set
    End Property

    Public Property PeriodLimit(ByVal atDate As Date) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' The same lookup as CumulativeLimit, but against _periodRespData, so the two maps
            ' never share entries or ranges.
            If Not _periodRespData.TryGetValue(atDate, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Limit
        End Get
        Set(ByVal value As Double)
            ' Assigning PositiveInfinity to a date that has no period entry is a no-op, as on the
            ' cumulative side.
            If value = PeriodLimit(atDate) Then Exit Property

            ' Resolves the date to the range of its period entry. The description reports the old
            ' limit for that range, not for the date.
            Dim dr As DateRange = _periodRespData.FindMapEntry(atDate).Key
            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of period limit for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(PeriodLimit(dr)) + _
                                     " to " + CStr(value))
            ' Continues with the range-keyed undoable overload and the pack built here.
            Me.PeriodLimit(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property PeriodLimit(ByVal atDate As Date, _
                                          ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            If value = PeriodLimit(atDate) Then Exit Property ' Nothing to change.

            ' Same resolution as the plain setter, forwarding with the caller's pack.
            Dim dr As DateRange = _periodRespData.FindMapEntry(atDate).Key
            PeriodLimit(dr, undos) = value
        End Set
    End Property

    Public Property PeriodLimit(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            If Not _periodRespData.TryGetValue(dr, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Limit
        End Get
        Set(ByVal Value As Double)
            If Value = PeriodLimit(dr) Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of period limit for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(PeriodLimit(dr)) + _
                                     " to " + CStr(Value))
            Me.PeriodLimit(dr, pack) = Value
        End Set
    End Property

    Public WriteOnly Property PeriodLimit(ByVal dr As DateRange,
                                          ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal Value As Double)
            ' Repeated for callers that hold a pack and address the range directly.
            If Value = PeriodLimit(dr) Then Exit Property ' Nothing to change.

            ' A range without period data starts from DefaultPeriodResponseData, so only Limit
            ' differs from the defaults.
            Dim rd As ResponseData = Me.PeriodResponseData(dr)
            If rd Is Nothing Then
                rd = Me.DefaultPeriodResponseData
            End If
            ' Copy-and-replace keeps the other fields of the period entry intact.
            Dim rdi As New ResponseDataImpl(rd) With {.Limit = Value}
            ' Writes the new entry as one undoable change to the period map.
            Me.PeriodResponseData(dr, undos) = rdi
        End Set
    End Property

    Public Property SingleValueLimit() As Double
        Get
            ' With no single-value data, this reports PositiveInfinity, matching the map getters
            ' for missing entries.
            If _singValRespData Is Nothing Then
                Return Double.PositiveInfinity
            End If
            Return _singValRespData.Limit
        End Get
        Set(ByVal Value As Double)
            ' Compares against the getter, so assigning PositiveInfinity while no data exists is a
            ' no-op.
            If Value = SingleValueLimit Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of single value limit for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + CStr(SingleValueLimit) + _
                                     " to " + CStr(Value))
            Me.SingleValueLimit(pack) = Value
        End Set
    End Property

    Public WriteOnly Property SingleValueLimit(ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal Value As Double)
            If Value = SingleValueLimit Then Exit Property ' Nothing to change.

            ' Starts from the current single-value data, or from DefaultSingleValueResponseData
            ' when there is none.
            Dim rd As ResponseData = Me.SingleValueResponseData
            If rd Is Nothing Then
                rd = Me.DefaultSingleValueResponseData
            End If
            Dim rdi As New ResponseDataImpl(rd) With {.Limit = Value}
            ' Assigns non-null data, so this throws ApplicationError whenever
            ' UseSingleValueResponse is off, even when only the limit changes.
            Me.SingleValueResponseData(undos) = rdi
        End Set
    End Property

    Public Property CumulativeObjective(ByVal atDate As Date) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' Objectives follow the limit pattern. A missing entry reads as PositiveInfinity here,
            ' not as the 0.0 default of CreateResponseData.
            If Not _cumRespData.TryGetValue(atDate, rd) Then
                Return Double.PositiveInfinity
            End If

            Return rd.Objective
        End Get
        Set(ByVal value As Double)
            ' Assigning PositiveInfinity to an uncovered date is a no-op for the same reason as
            ' with limits.
            If value = CumulativeObjective(atDate) Then Exit Property

            ' Targets the whole range that holds atDate. Other dates in that range change with it.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of cumulative objective for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeObjective(dr)) + _
                                     " to " + CStr(value))
            Me.CumulativeObjective(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeObjective(ByVal atDate As Date, _
                                                  ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            If value = CumulativeObjective(atDate) Then Exit Property ' Nothing to change.

            ' Forwards to the range overload after the same date-to-range resolution.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            CumulativeObjective(dr, undos) = value
        End Set
    End Property

    Public Property CumulativeObjective(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' Range-keyed read with the same PositiveInfinity fallback.
            If Not _cumRespData.TryGetValue(dr, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Objective
        End Get
        Set(ByVal value As Double)
            If value = CumulativeObjective(dr) Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of cumulative objective for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeObjective(dr)) + _
                                     " to " + CStr(value))
            Me.CumulativeObjective(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeObjective(ByVal dr As DateRange, _
                                                  ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            ' Without this guard, an unchanged objective would still replace the entry with a
            ' copy.
            If value = CumulativeObjective(dr) Then Exit Property ' Nothing to change.

            ' A range without cumulative data starts from DefaultCumulativeResponseData.
            Dim rd As ResponseData = Me.CumulativeResponseData(dr)
            If rd Is Nothing Then
                rd = Me.DefaultCumulativeResponseData
            End If
            ' Only Objective differs from the copied data. Limit and stiffness carry over
            ' unchanged.
            Dim rdi As New ResponseDataImpl(rd) With {.Objective = value}
            ' Replaces the whole cumulative entry for the range as one change in undos.
            Me.CumulativeResponseData(dr, undos) = rdi
        End Set
    End Property

    Public Property PeriodObjective(ByVal atDate As Date) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' A period date with no entry reports PositiveInfinity for its objective.
            If Not _periodRespData.TryGetValue(atDate, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Objective
        End Get
        Set(ByVal value As Double)
            If value = PeriodObjective(atDate) Then Exit Property

            ' Resolves the range of the period entry so the description and the edit cover all of
            ' it.
            Dim dr As DateRange = _periodRespData.FindMapEntry(atDate).Key
            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of period objective for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(PeriodObjective(dr)) + _
                                     " to " + CStr(value))
            Me.PeriodObjective(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property PeriodObjective(ByVal atDate As Date, _
                                              ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            If value = PeriodObjective(atDate) Then Exit Property ' Nothing to change.

            ' Same resolution, forwarding with the caller's pack.
            Dim dr As DateRange = _periodRespData.FindMapEntry(atDate).Key
            PeriodObjective(dr, undos) = value
        End Set
    End Property

    Public Property PeriodObjective(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            If Not _periodRespData.TryGetValue(dr, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.Objective
        End Get
        Set(ByVal Value As Double)
            If Value = PeriodObjective(dr) Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of period objective for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(PeriodObjective(dr)) + _
                                     " to " + CStr(Value))
            Me.PeriodObjective(dr, pack) = Value
        End Set
    End Property

    Public WriteOnly Property PeriodObjective(ByVal dr As DateRange, _
                                              ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal Value As Double)
            If Value = PeriodObjective(dr) Then Exit Property ' Nothing to change.

            ' A range without period data starts from DefaultPeriodResponseData.
            Dim rd As ResponseData = Me.PeriodResponseData(dr)
            If rd Is Nothing Then
                rd = Me.DefaultPeriodResponseData
            End If
            ' Copy-and-replace changes only Objective in the new period entry.
            Dim rdi As New ResponseDataImpl(rd) With {.Objective = Value}
            Me.PeriodResponseData(dr, undos) = rdi
        End Set
    End Property

    Public Property SingleValueObjective() As Double
        Get
            ' With no single-value data, the objective reads as PositiveInfinity.
            If _singValRespData Is Nothing Then
                Return Double.PositiveInfinity
            End If
            Return _singValRespData.Objective
        End Get
        Set(ByVal Value As Double)
            If Value = SingleValueObjective Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of single value objective for " + GetTypeAndIDString() + _
                                     " of " + oStr + " from " + CStr(SingleValueObjective) + _
                                     " to " + CStr(Value))
            Me.SingleValueObjective(pack) = Value
        End Set
    End Property

    Public WriteOnly Property SingleValueObjective(ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal Value As Double)
            If Value = SingleValueObjective Then Exit Property ' Nothing to change.

            ' Starts from the current single-value data or from DefaultSingleValueResponseData.
            Dim rd As ResponseData = Me.SingleValueResponseData
            If rd Is Nothing Then
                rd = Me.DefaultSingleValueResponseData
            End If
            Dim rdi As New ResponseDataImpl(rd) With {.Objective = Value}
            ' Throws ApplicationError while UseSingleValueResponse is off, because the assigned
            ' data is never Nothing.
            Me.SingleValueResponseData(undos) = rdi
        End Set
    End Property

    Public Property CumulativeRelativeImportance(ByVal atDate As Date) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' A date with no entry reads as PositiveInfinity, while CreateResponseData gives new
            ' data an importance of 1.0.
            If Not _cumRespData.TryGetValue(atDate, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.RelativeImportance
        End Get
        Set(ByVal value As Double)
            ' Assigning PositiveInfinity where no entry covers the date does nothing.
            If value = CumulativeRelativeImportance(atDate) Then Exit Property

            ' The importance applies to the whole range containing atDate.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of cumulative relative importance for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeRelativeImportance(dr)) + _
                                     " to " + CStr(value))
            Me.CumulativeRelativeImportance(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeRelativeImportance(ByVal atDate As Date, _
                                                           ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            If value = CumulativeRelativeImportance(atDate) Then Exit Property ' Nothing to change.

            ' Same resolution to the range key, forwarding with the caller's pack.
            Dim dr As DateRange = _cumRespData.FindMapEntry(atDate).Key
            CumulativeRelativeImportance(dr, undos) = value
        End Set
    End Property

    Public Property CumulativeRelativeImportance(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            ' Range-keyed read with the same PositiveInfinity fallback as the date form.
            If Not _cumRespData.TryGetValue(dr, rd) Then
                Return Double.PositiveInfinity
            End If
            Return rd.RelativeImportance
        End Get
        Set(ByVal value As Double)
            If value = CumulativeRelativeImportance(dr) Then Exit Property

            Dim oStr As String

            If myOwner IsNot Nothing Then
                oStr = myOwner.GetTypeAndIDString()
            Else
                oStr = "<unknown>"
            End If
            Dim pack As New UndoPack("Change of cumulative relative importance for " + GetTypeAndIDString() + _
                                     " of " + oStr + " in the range " + dr.ToString(_dtDisplayFormat) + _
                                     " from " + CStr(CumulativeRelativeImportance(dr)) + _
                                     " to " + CStr(value))
            Me.CumulativeRelativeImportance(dr, pack) = value
        End Set
    End Property

    Public WriteOnly Property CumulativeRelativeImportance(ByVal dr As DateRange, _
                                                           ByVal undos As Common.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            If value = CumulativeRelativeImportance(dr) Then Exit Property ' Nothing to change.

            ' A range without cumulative data starts from DefaultCumulativeResponseData, so the
            ' new entry gets default limit and objective.
            Dim rd As ResponseData = Me.CumulativeResponseData(dr)
            If rd Is Nothing Then
                rd = Me.DefaultCumulativeResponseData
            End If
            ' Only RelativeImportance is replaced in the copy. Every other field is carried over
            ' from rd.
            Dim rdi As New ResponseDataImpl(rd) With {.RelativeImportance = value}
            ' The replacement goes through the same undoable setter as the limit and objective
            ' edits, so each appears as one change.
            Me.CumulativeResponseData(dr, undos) = rdi
        End Set
    End Property

#End Region 'Evaluation

#End Region ' ResponseData

End Class
