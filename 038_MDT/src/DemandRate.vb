Imports MDT.Objects
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Numerics
Imports System.Reflection
Imports Common.Exceptions
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' The attribute text is what TypeName reads back through GetTypeName. Instances hold one
''' demand-charge rate with its month and hour span, peak type and daily and monthly rates.
''' </summary>
<TypeName("demand rate")> _
Public Class DemandRate
    Inherits MarketEntity
#Region "Events"

#Region "StartMonth"

    ''' <summary>Raised when the StartMonth property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingStartMonth As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of MonthEnum))
    ''' <summary>Raised just after cmds that want to change the StartMonth property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingStartMonth As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of MonthEnum))
    ''' <summary>Raised when the value of the StartMonth property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingStartMonth"/> or <see cref="AfterChangingStartMonth"/> instead.
    ''' </remarks>
    Event ChangedStartMonth As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
    ''' <summary>Raised when an attempt to change the StartMonth property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the StartMonth property was made, but
    ''' canceled during the ChangingStartMonth or AfterChangingStartMonth events.
    ''' </remarks>
    Event ChangeStartMonthCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))

#End Region 'StartMonth

#Region "EndMonth"

    ''' <summary>Raised when the EndMonth property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingEndMonth As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of MonthEnum))
    ''' <summary>Raised just after cmds that want to change the EndMonth property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingEndMonth As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of MonthEnum))
    ''' <summary>Raised when the value of the EndMonth property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingEndMonth"/> or <see cref="AfterChangingEndMonth"/> instead.
    ''' </remarks>
    Event ChangedEndMonth As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
    ''' <summary>Raised when an attempt to change the EndMonth property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the EndMonth property was made, but
    ''' canceled during the ChangingEndMonth or AfterChangingEndMonth events.
    ''' </remarks>
    Event ChangeEndMonthCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))

#End Region 'EndMonth

#Region "DemandType"

    ''' <summary>Raised when the DemandType property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingDemandType As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))
    ''' <summary>Raised just after cmds that want to change the DemandType property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingDemandType As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))
    ''' <summary>Raised when the value of the DemandType property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingDemandType"/> or <see cref="AfterChangingDemandType"/> instead.
    ''' </remarks>
    Event ChangedDemandType As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of DemandTypeEnum))
    ''' <summary>Raised when an attempt to change the DemandType property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the DemandType property was made, but
    ''' canceled during the ChangingDemandType or AfterChangingDemandType events.
    ''' </remarks>
    Event ChangeDemandTypeCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of DemandTypeEnum))

#End Region 'DemandType

#Region "DailyRate"

    ''' <summary>Raised when the DailyRate property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingDailyRate As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of Double))
    ''' <summary>Raised just after cmds that want to change the DailyRate property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingDailyRate As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of Double))
    ''' <summary>Raised when the value of the DailyRate property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingDailyRate"/> or <see cref="AfterChangingDailyRate"/> instead.
    ''' </remarks>
    Event ChangedDailyRate As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>Raised when an attempt to change the DailyRate property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the DailyRate property was made, but
    ''' canceled during the ChangingDailyRate or AfterChangingDailyRate events.
    ''' </remarks>
    Event ChangeDailyRateCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of Double))

#End Region 'DailyRate

#Region "Monthly Rate"

    ''' <summary>Raised when the MonthlyRate property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingMonthlyRate As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of Double))
    ''' <summary>Raised just after cmds that want to change the MonthlyRate property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingMonthlyRate As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of Double))
    ''' <summary>Raised when the value of the MonthlyRate property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingMonthlyRate"/> or <see cref="AfterChangingMonthlyRate"/> instead.
    ''' </remarks>
    Event ChangedMonthlyRate As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>Raised when an attempt to change the MonthlyRate property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the MonthlyRate property was made, but
    ''' canceled during the ChangingMonthlyRate or AfterChangingMonthlyRate events.
    ''' </remarks>
    Event ChangeMonthlyRateCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of Double))

#End Region 'MonthlyRate

#Region "StartHour"

    ''' <summary>Raised when the StartHour property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingStartHour As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of HourEnum))
    ''' <summary>Raised just after cmds that want to change the StartHour property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingStartHour As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of HourEnum))
    ''' <summary>Raised when the value of the StartHour property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingStartHour"/> or <see cref="AfterChangingStartHour"/> instead.
    ''' </remarks>
    Event ChangedStartHour As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of HourEnum))
    ''' <summary>Raised when an attempt to change the StartHour property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the StartHour property was made, but
    ''' canceled during the ChangingStartHour or AfterChangingStartHour events.
    ''' </remarks>
    Event ChangeStartHourCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of HourEnum))

#End Region 'StartHour

#Region "EndHour"

    ''' <summary>Raised when the EndHour property is about to change.</summary>
    ''' <remarks>Handlers may cancel the change.</remarks>
    Event ChangingEndHour As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of HourEnum))
    ''' <summary>Raised just after cmds that want to change the EndHour property have finished executing.</summary>
    ''' <remarks>Handlers have last chance to cancel the change.  Event args value is NEW value.</remarks>
    Event AfterChangingEndHour As EventHandler(Of DemandRate, ModifyingValueEventArgs(Of HourEnum))
    ''' <summary>Raised when the value of the EndHour property has changed.</summary>
    ''' <remarks>
    ''' Except in the case of cloning/copying where custom actions/reactions are required, handlers should
    ''' use the non-static versions of <see cref="ChangingEndHour"/> or <see cref="AfterChangingEndHour"/> instead.
    ''' </remarks>
    Event ChangedEndHour As EventHandler(Of DemandRate, ModifiedValueWithUndoEventArgs(Of HourEnum))
    ''' <summary>Raised when an attempt to change the EndHour property has been canceled.</summary>
    ''' <remarks>
    ''' Use this event to be notified that an attempt to change the EndHour property was made, but
    ''' canceled during the ChangingEndHour or AfterChangingEndHour events.
    ''' </remarks>
    Event ChangeEndHourCanceled As EventHandler(Of DemandRate, ModifyValueCanceledEventArgs(Of HourEnum))

#End Region 'EndHour

#End Region 'Events

    ''' <summary>
    ''' Members take implicit values from 0 in declaration order, and those values are the keys
    ''' for the prototypes in LOGENTMGR. Adding a member above RATE_LT_0 shifts the keys of
    ''' every member below it.
    ''' </summary>
    Private Enum ERRS

#Region "Tariff"

        MISSING_START_MONTH

        MISSING_END_MONTH

#End Region 'Tariff

#Region "DemandRate"

        ''' <summary>Negative rate value not allowed.</summary>
        RATE_LT_0

        ''' <summary>Both rates value cannot be 0.</summary>
        RATE_BOTH_0

#End Region 'DemandRate

    End Enum 'ERRS

#Region "Member Variables"

    ''' <summary>
    ''' Holds the shared Driver instance assigned in every constructor. Log registration in the
    ''' rate checks goes through Driver.LogEntryRegistry instead.
    ''' </summary>
    Protected WithEvents myDriver As Driver

#End Region 'Member Variables

    ''' <summary>
    ''' The returned text comes from the TypeName attribute on the class.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of DemandRate)(Me, "Name")
        End Get
    End Property

    <EventAffiliatedValue()> _
    Public Property StartMonth() As MonthEnum
        Get
            Return _startMonth
        End Get
        Set(ByVal value As MonthEnum)
            ' Each plain assignment gets a fresh, unnamed UndoPack. Callers that want several
            ' changes undone as one should use the indexed setter with a shared pack.
            StartMonth(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' StartMonth(pack) = v sets StartMonth within the given pack; the plain setter above calls
    ''' it with a fresh pack.
    ''' </summary>
    Public WriteOnly Property StartMonth(ByVal undos As IUndoPack) As MonthEnum
        Set(ByVal value As MonthEnum)
            ' An equal value returns before any event is raised or any undo entry is created.
            If value = _startMonth Then Return
            ' ChangingStartMonthEvent and the other three are the hidden delegate fields VB
            ' declares for each event; each is Nothing when no handler is attached. The
            ' description argument is evaluated before the call runs, so reading StartMonth
            ' there still yields the old value.
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, MonthEnum)(Me, STRT_MON_TAG, _
                                                                        _startMonth, value, _
                                                                        ChangingStartMonthEvent, _
                                                                        AfterChangingStartMonthEvent, _
                                                                        ChangedStartMonthEvent, _
                                                                        ChangeStartMonthCanceledEvent, _
                                                                        AddressOf RaisePropertyChanged, _
                                                                        STARTMONTH_PROP, _
                                                                        "start month change", _
                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("Start Month", Me, _
                                                                                               GetEnumDisplayValue(Of MonthEnum)(StartMonth), _
                                                                                               GetEnumDisplayValue(Of MonthEnum)(value)), _
                                                                        undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property EndMonth() As MonthEnum
        Get
            Return _endMonth
        End Get
        Set(ByVal value As MonthEnum)
            Me.EndMonth(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property EndMonth(ByVal undos As IUndoPack) As MonthEnum
        Set(ByVal value As MonthEnum)
            If value = _endMonth Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, MonthEnum)(Me, END_MON_TAG, _
                                                                        _endMonth, value, _
                                                                        ChangingEndMonthEvent, _
                                                                        AfterChangingEndMonthEvent, _
                                                                        ChangedEndMonthEvent, _
                                                                        ChangeEndMonthCanceledEvent, _
                                                                        AddressOf RaisePropertyChanged, _
                                                                        ENDMONTH_PROP, _
                                                                        "end month change", _
                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("End Month", Me, _
                                                                                               GetEnumDisplayValue(Of MonthEnum)(EndMonth), _
                                                                                               GetEnumDisplayValue(Of MonthEnum)(value)), _
                                                                        undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property DemandType() As DemandTypeEnum
        Get
            Return _demandType
        End Get
        Set(ByVal value As DemandTypeEnum)
            Me.DemandType(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property DemandType(ByVal undos As IUndoPack) As DemandTypeEnum
        Set(ByVal value As DemandTypeEnum)
            If value = _demandType Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, DemandTypeEnum)(Me, DEM_TYPE_TAG, _
                                                                             _demandType, value, _
                                                                             ChangingDemandTypeEvent, _
                                                                             AfterChangingDemandTypeEvent, _
                                                                             ChangedDemandTypeEvent, _
                                                                             ChangeDemandTypeCanceledEvent, _
                                                                             AddressOf RaisePropertyChanged, _
                                                                             DEMANDTYPE_PROP, _
                                                                             "demand type change", _
                                                                             Common.Entities.UtilFuncs.BuildChangeDescription("Demand Type", Me, _
                                                                                                    GetEnumDisplayValue(Of DemandTypeEnum)(DemandType), _
                                                                                                    GetEnumDisplayValue(Of DemandTypeEnum)(value)), _
                                                                             undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property StartHour() As HourEnum
        Get
            Return _startHour
        End Get
        Set(ByVal value As HourEnum)
            Me.StartHour(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property StartHour(ByVal undos As IUndoPack) As HourEnum
        Set(ByVal value As HourEnum)
            If value = _startHour Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, HourEnum)(Me, STRT_HR_TAG, _
                                                                      _startHour, value, _
                                                                      ChangingStartHourEvent, _
                                                                      AfterChangingStartHourEvent, _
                                                                      ChangedStartHourEvent, _
                                                                      ChangeStartHourCanceledEvent, _
                                                                      AddressOf RaisePropertyChanged, _
                                                                      START_HOUR_PROP, "start hour change", _
                                                                      Common.Entities.UtilFuncs.BuildChangeDescription("Start Hour", Me, _
                                                                                             GetEnumDisplayValue(Of HourEnum)(StartHour), _
                                                                                             GetEnumDisplayValue(Of HourEnum)(value)), _
                                                             undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property EndHour() As HourEnum
        Get
            Return _endHour
        End Get
        Set(ByVal value As HourEnum)
            Me.EndHour(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property EndHour(ByVal undos As IUndoPack) As HourEnum
        Set(ByVal value As HourEnum)
            If value = _endHour Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, HourEnum)(Me, END_HR_TAG, _
                                                                      _endHour, value, _
                                                                      ChangingEndHourEvent, _
                                                                      AfterChangingEndHourEvent, _
                                                                      ChangedEndHourEvent, _
                                                                      ChangeEndHourCanceledEvent, _
                                                                      AddressOf RaisePropertyChanged, _
                                                                      END_HOUR_PROP, "end hour change", _
                                                                      Common.Entities.UtilFuncs.BuildChangeDescription("End Hour", Me, _
                                                                                             GetEnumDisplayValue(Of HourEnum)(EndHour), _
                                                                                             GetEnumDisplayValue(Of HourEnum)(value, "ShortName")), _
                                                             undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property DailyRate() As Double
        Get
            Return _dailyRate
        End Get
        Set(ByVal value As Double)
            Me.DailyRate(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property DailyRate(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' The comparison is exact. For example, assigning 0.1 + 0.2 when the stored value
            ' is 0.3 counts as a change, because the two doubles differ. NaN equals nothing,
            ' so assigning NaN never returns early here.
            If value = _dailyRate Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, Double)(Me, DAY_RATE_TAG, _
                                                                     _dailyRate, value, _
                                                                     ChangingDailyRateEvent, _
                                                                     AfterChangingDailyRateEvent, _
                                                                     ChangedDailyRateEvent, _
                                                                     ChangeDailyRateCanceledEvent, _
                                                                     AddressOf RaisePropertyChanged, _
                                                                     DAILY_RATE_PROP, "daily rate change", _
                                                                     Common.Entities.UtilFuncs.BuildChangeDescription("Daily Rate", Me, _
                                                                                            DailyRate, value), _
                                                                     undos, Nothing, True)
        End Set
    End Property

    <EventAffiliatedValue()> _
    Public Property MonthlyRate() As Double
        Get
            Return _monthlyRate
        End Get
        Set(ByVal value As Double)
            Me.MonthlyRate(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property MonthlyRate(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            If value = _monthlyRate Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of DemandRate, Double)(Me, MON_RATE_TAG, _
                                                                     _monthlyRate, value, _
                                                                     ChangingMonthlyRateEvent, _
                                                                     AfterChangingMonthlyRateEvent, _
                                                                     ChangedMonthlyRateEvent, _
                                                                     ChangeMonthlyRateCanceledEvent, _
                                                                     AddressOf RaisePropertyChanged, _
                                                                     MONTHLY_RATE_PROP, "monthly rate change", _
                                                                     Common.Entities.UtilFuncs.BuildChangeDescription("Monthly Rate", Me, _
                                                                                            MonthlyRate, value), _
                                                                     undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Check methods validate the stored values. Test methods validate a candidate before it is
    ''' stored, and the Changing handlers use them to veto an assignment.
    ''' </summary>
    Public Overridable Function CheckDailyRate(Optional ByVal errLog As Log = Nothing) As Log
        Return TestDailyRate(_dailyRate, errLog)
    End Function

    ''' <summary>
    ''' Passing a log adds entries to it; the same log is returned.
    ''' </summary>
    Public Overridable Function TestDailyRate(ByVal potential As Double, _
                                              Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only strictly negative values are logged; 0 passes. The array fills the prototype
        ' placeholders in order: {0} is the rate kind, {1} this rate, and {2} the owning
        ' capability.
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry, New Object() {"Daily", FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(MicrogridSizingCapability.GetTypeAndIDString())})
        Return errLog
    End Function

    Public Overridable Function CheckMonthlyRate(Optional ByVal errLog As Log = Nothing) As Log
        Return TestMonthlyRate(_monthlyRate, errLog)
    End Function

    Public Overridable Function TestMonthlyRate(ByVal potential As Double, _
                                                Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry, New Object() {"Monthly", FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(MicrogridSizingCapability.GetTypeAndIDString())})
        Return errLog
    End Function

    Public Overridable Function CheckDemandRate(Optional ByVal errLog As Log = Nothing) As Log
        Return TestDemandRate(_dailyRate, _monthlyRate, errLog)
    End Function

    Public Overridable Function TestDemandRate(ByVal potentialDailyRate As Double, _
                                               ByVal potentialMonthlyRate As Double, _
                                               Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Both values must be exactly 0 to log. A daily rate of 0.0001 with a monthly rate of
        ' 0 passes.
        If (potentialDailyRate = 0) AndAlso (potentialMonthlyRate = 0) Then _
            LOGENTMGR.AddEntryIf(ERRS.RATE_BOTH_0, errLog, Me, Driver.LogEntryRegistry, New Object() {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(MicrogridSizingCapability.GetTypeAndIDString())})
        Return errLog
    End Function

    Public Overrides Sub Install(ByVal into As Market, Optional ByVal undos As IUndoPack = Nothing)
        ' StringID is regenerated against the rates already in into.DemandRates before the
        ' add.
        StringID = GenerateTempName(StringID, 1, into.DemandRates, True, False)
        into.DemandRates.Add(Me, undos)
    End Sub

    Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing)
        ' A capability holds no rate list here, so the rate goes into the capability's Market.
        Install(into.Market, undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        ' This always throws; a site is never a valid owner for a demand rate.
        Throw New ApplicationError("Cannot install a demand rate directly into a site.")
    End Sub

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' The base checks run first, so their entries come before the rate checks in errLog.
        ' The Check calls below add to the log returned by the base.
        errLog = MyBase.VerifyUsability(errLog)

#Region "Nested Rate & Energy charges"

        ' The sign checks run first, then the both-zero rule.
        CheckDailyRate(errLog)
        CheckMonthlyRate(errLog)
        CheckDemandRate(errLog)

#End Region 'Nested Rate & Energy charges

        Return errLog
    End Function

#Region "Validation"

    ''' <summary>
    ''' Collects the base prototypes and then this class's, so the list covers every entry a
    ''' DemandRate can log.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        'Make sure to call the base implementation!
        MyBase.GetEntryPrototypes(into)

        'Add all the prototypes from the the log entry manager to the collection.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' This is Shared and has no virtual dispatch, so it registers the base entries explicitly
    ''' before this class's own.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        MarketEntity.RegisterAllLogEntries(reg)

        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#Region "To Do's"

    Public Overridable Function CheckLineNotesForToDos(Optional ByVal toDoLog As Log = Nothing, _
                                                       Optional ByVal ignoreCase As Boolean = True) _
        As Log
        ' Scans this rate's notes for to-do markers. ignoreCase defaults to True.
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

#End Region 'To Do's

#End Region 'Validation

#Region "Constructors"

    Public Sub New(ByVal mg As Market)
        ' The rate starts with an empty name.
        Me.New(mg, String.Empty)
    End Sub

    Public Sub New(ByVal mg As Market, ByVal name As String)
        MyBase.New(mg, name)

        ' Both constructors assign the shared Driver instance. Because the field is
        ' WithEvents, this attaches any Handles myDriver handlers.
        myDriver = Driver.INSTANCE

        ' A new rate covers the whole year and every hour, off-peak, and both rates stay at 0.
        ' CheckDemandRate therefore reports RATE_BOTH_0 until one rate is set.
        _startMonth = MonthEnum.January
        _endMonth = MonthEnum.December
        _demandType = DemandTypeEnum.Off_Peak
        _startHour = HourEnum.HOUR_0
        _endHour = HourEnum.HOUR_23
    End Sub

    '''<summary>Copy constructor.</summary>
    ''' <param name="copy">Source of the copy.</param>
    ''' <param name="copyUID">Pass true to clone with the same UID; false to generate a new UID.</param>
    Public Sub New(ByVal copy As DemandRate, Optional ByVal copyUID As Boolean = False)
        ' The clone is placed in the source rate's market.
        Me.New(copy, copy.Market, copyUID)
    End Sub

    '''<summary>Copy constructor.</summary>
    ''' <param name="copy">Source of the copy.</param>
    ''' <param name="forMG">Market to place the clone in.</param>
    ''' <param name="copyUID">Pass true to clone with the same UID; false to generate a new UID.</param>
    Public Sub New(ByVal copy As DemandRate, ByVal forMG As Market, Optional ByVal copyUID As Boolean = False)
        ' The base copy runs first; copyUID decides whether the clone keeps the source UID.
        MyBase.New(copy, forMG, copyUID)

        myDriver = Driver.INSTANCE

        ' Fields are copied directly, so the clone raises no change events, records no undo
        ' entries and does not re-validate the rates.
        _startMonth = copy._startMonth
        _endMonth = copy._endMonth
        _demandType = copy._demandType
        _dailyRate = copy._dailyRate
        _monthlyRate = copy._monthlyRate
        _startHour = copy._startHour
        _endHour = copy._endHour
    End Sub

#End Region 'Constructors

#Region "Cloning"

    ''' <summary>
    ''' The clone stays in the same market as this rate.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New DemandRate(Me, copyUID)
    End Function

    ''' <summary>
    ''' The clone is placed in forMG rather than in this rate's market.
    ''' </summary>
    Public Overrides Function Clone(ByVal forMG As Market, Optional ByVal copyUID As Boolean = False) As _
        IMarketEntity
        Return New DemandRate(Me, forMG, copyUID)
    End Function

#End Region 'Cloning

#Region "Equality"

    ''' <summary>
    ''' Delegates to operator = once obj is known to be a DemandRate. Any other type, or
    ''' Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim otherDR As DemandRate = TryCast(obj, DemandRate)
        Return otherDR IsNot Nothing AndAlso Me = otherDR
    End Function

    ''' <summary>
    ''' The base part is compared through idMap. The rate fields must match exactly, as in
    ''' operator =.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim otherDR As DemandRate = TryCast(other, DemandRate)
        If otherDR Is Nothing Then Return False

        If Not MyBase.Equals(other, idMap) Then Return False

        ' This field list must stay in step with NonGUIDEquals, operator =, Serialize,
        ' Deserialize and the copy constructor. A field added to the class belongs in all six.
        Return (otherDR._startMonth = _startMonth) AndAlso _
               (otherDR._endMonth = _endMonth) AndAlso _
               (otherDR._demandType = _demandType) AndAlso _
               (otherDR._dailyRate = _dailyRate) AndAlso _
               (otherDR._monthlyRate = _monthlyRate) AndAlso _
               (otherDR._startHour = _startHour) AndAlso _
               (otherDR._endHour = _endHour)
    End Function

    ''' <summary>
    ''' This does the same field comparison as Equals, but it defers the base part to
    ''' MyBase.NonGUIDEquals instead of the idMap comparison.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim otherDR As DemandRate = TryCast(other, DemandRate)
        If otherDR Is Nothing Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return (otherDR._startMonth = _startMonth) AndAlso _
               (otherDR._endMonth = _endMonth) AndAlso _
               (otherDR._demandType = _demandType) AndAlso _
               (otherDR._dailyRate = _dailyRate) AndAlso _
               (otherDR._monthlyRate = _monthlyRate) AndAlso _
               (otherDR._startHour = _startHour) AndAlso _
               (otherDR._endHour = _endHour)
    End Function

    ''' <summary>
    ''' The same reference is equal, and that includes two Nothing references. The base Entity
    ''' comparison runs first, then every rate field; the doubles compare exactly.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As DemandRate, ByVal o2 As DemandRate) As Boolean
        If o1 Is o2 Then Return True
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
        Return (o1._startMonth = o2._startMonth) AndAlso _
               (o1._endMonth = o2._endMonth) AndAlso _
               (o1._demandType = o2._demandType) AndAlso _
               (o1._dailyRate = o2._dailyRate) AndAlso _
               (o1._monthlyRate = o2._monthlyRate) AndAlso _
               (o1._startHour = o2._startHour) AndAlso _
               (o1._endHour = o2._endHour)
    End Operator

    Public Shared Operator <>(ByVal o1 As DemandRate, ByVal o2 As DemandRate) As Boolean
        Return (Not (o1 = o2))
    End Operator

#End Region 'Equality

#Region "Serialization"

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
                                 ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Each enum is written as a single byte, so every stored MonthEnum, DemandTypeEnum and
        ' HourEnum value must fit 0 to 255. A value outside that range fails the conversion.
        into.AddByte(STRT_MON_TAG, _startMonth)
        into.AddByte(END_MON_TAG, _endMonth)
        into.AddByte(DEM_TYPE_TAG, _demandType)
        into.AddDouble(DAY_RATE_TAG, _dailyRate)
        into.AddDouble(MON_RATE_TAG, _monthlyRate)
        into.AddByte(STRT_HR_TAG, _startHour)
        into.AddByte(END_HR_TAG, _endHour)
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
                                          ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) _
        As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Fields are written directly, so loading raises no change events, creates no undo
        ' entries and runs no rate checks. CType to an enum does not range-check the byte, so
        ' an unknown byte becomes a value with no named member.
        _startMonth = CType(ExtractByte(from, STRT_MON_TAG, MonthEnum.January, errLog, StringID, _
            GetEnumDisplayValue(MonthEnum.January)), MonthEnum)
        _endMonth = CType(ExtractByte(from, END_MON_TAG, MonthEnum.December, errLog, StringID, _
            GetEnumDisplayValue(MonthEnum.December)), MonthEnum)
        _demandType = CType(ExtractByte(from, DEM_TYPE_TAG, DemandTypeEnum.Off_Peak, errLog, StringID, _
            GetEnumDisplayValue(DemandTypeEnum.Off_Peak)), DemandTypeEnum)
        _dailyRate = ExtractDouble(from, DAY_RATE_TAG, 0, errLog, StringID)
        _monthlyRate = ExtractDouble(from, MON_RATE_TAG, 0, errLog, StringID)
        ' When a tag is missing, the defaults given here apply: the whole day, HOUR_0 to HOUR_23,
        ' as the constructor sets.
        _startHour = CType(ExtractByte(from, STRT_HR_TAG, HourEnum.HOUR_0, errLog, StringID, _
            GetEnumDisplayValue(HourEnum.HOUR_0)), HourEnum)
        _endHour = CType(ExtractByte(from, END_HR_TAG, HourEnum.HOUR_23, errLog, StringID, _
            GetEnumDisplayValue(HourEnum.HOUR_23, "ShortName")), HourEnum)
        Return errLog
    End Function

#End Region 'Serialization

#Region "Reactionary"

    Private Sub me_ChangingDailyRate(ByVal sender As DemandRate, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingDailyRate
        ' Cancels the change when the new value is negative. Only the sign is tested, so
        ' setting both rates to 0 is not cancelled here.
        args.CancelIfErrors(TestDailyRate(args.NewValue))
    End Sub

    Private Sub me_ChangingMonthlyRate(ByVal sender As DemandRate, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingMonthlyRate
        args.CancelIfErrors(TestMonthlyRate(args.NewValue))
    End Sub

#End Region 'Reactionary

#Region "Logging"

    ''' <summary>
    ''' Shared field initializers run in declaration order before the body of Shared Sub New, so
    ''' this manager exists when the prototypes are added there.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(DemandRate), False)

    Shared Sub New()
        ' Takes three placeholders: {0} is the rate kind, {1} this rate and {2} its owner.
        LOGENTMGR.Prototype(ERRS.RATE_LT_0) = MakePrototype(CType(9, LogCategories), _
            "{0} Rate {1} of {2} cannot have a negative value.", _
            "All rate values must be greater than or equal to 0.  Negative values are not allowed.", _
            New String() {"{0} - The rate type (monthly for example)", _
                          "The type and name of this demand rate.", _
                          "The type and name of the owner of this demand rate."})
        ' Takes two placeholders: {0} is this rate and {1} is its owner.
        LOGENTMGR.Prototype(ERRS.RATE_BOTH_0) = MakePrototype(CType(9, LogCategories), _
            "Both daily and monthly peak demand rates in {0} of {1} cannot be 0.", _
            "At least one demand rate (daily or monthly) must be must be greater than 0.", _
            New String() {"The type and name of this demand rate.", _
                          "The type and name of the owner of this demand rate."})
        LOGENTMGR.AssertEntityType(GetType(DemandRate))
    End Sub

#End Region 'Logging

#Region "Member Variables"

    Private Const STRT_MON_TAG As String = "StartMonth"
    ''' <summary>
    ''' Passing Type.EmptyTypes selects the parameterless StartMonth. The same name also has an
    ''' overload indexed by IUndoPack, and a lookup by name alone would be ambiguous. The tag is
    ''' also the archive key in Serialize and Deserialize, so it must keep matching the property
    ''' name.
    ''' </summary>
    Private Shared ReadOnly STARTMONTH_PROP As PropertyInfo = GetType(DemandRate).GetProperty(STRT_MON_TAG, Type.EmptyTypes)
    Private _startMonth As MonthEnum
    Private Const END_MON_TAG As String = "EndMonth"
    Private Shared ReadOnly ENDMONTH_PROP As PropertyInfo = GetType(DemandRate).GetProperty(END_MON_TAG, Type.EmptyTypes)
    Private _endMonth As MonthEnum
    Private Const DEM_TYPE_TAG As String = "DemandType"
    Private Shared ReadOnly DEMANDTYPE_PROP As PropertyInfo = GetType(DemandRate).GetProperty(DEM_TYPE_TAG, Type.EmptyTypes)
    Private _demandType As DemandTypeEnum
    Private Const DAY_RATE_TAG As String = "DailyRate"
    Private Shared ReadOnly DAILY_RATE_PROP As PropertyInfo = GetType(DemandRate).GetProperty(DAY_RATE_TAG, Type.EmptyTypes)
    Private _dailyRate As Double
    Private Const MON_RATE_TAG As String = "MonthlyRate"
    Private Shared ReadOnly MONTHLY_RATE_PROP As PropertyInfo = GetType(DemandRate).GetProperty(MON_RATE_TAG, Type.EmptyTypes)
    Private _monthlyRate As Double
    Private Const STRT_HR_TAG As String = "StartHour"
    ''' <summary>
    ''' These are protected fields. A subclass that writes _startHour or _endHour directly skips
    ''' the change events and the undo entry.
    ''' </summary>
    Protected Shared ReadOnly START_HOUR_PROP As PropertyInfo = GetType(DemandRate).GetProperty(STRT_HR_TAG, Type.EmptyTypes)
    Protected _startHour As HourEnum
    Private Const END_HR_TAG As String = "EndHour"
    Protected Shared ReadOnly END_HOUR_PROP As PropertyInfo = GetType(DemandRate).GetProperty(END_HR_TAG, Type.EmptyTypes)
    Protected _endHour As HourEnum

#End Region 'Member Variables

End Class
