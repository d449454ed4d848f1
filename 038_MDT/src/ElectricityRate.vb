' Represents one electricity rate entry owned by a Market: a price (Rate) applying over a span of
' months, a span of hours and a demand period. Each of the six values is changed through a setter
' that takes an IUndoPack. That setter hands the old and new values, the property's four events, a
' cached PropertyInfo and a readable description to UndoManager.ExecuteUndoablePropertyChange. The
' plain setters route through it with a fresh UndoPack. Test methods judge a candidate value and
' Check methods test the stored one. The Changing handlers use the Test methods and
' VerifyUsability uses the Check methods, while copying, equality and archive serialization all
' work from the same six backing fields and shared string tags.
#Region "Imports"

Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports Common.Events
Imports Common.Entities
Imports Common.Identified

#End Region

<TypeNameAttribute("electricity rate")>
Public Class ElectricityRate : Inherits MarketEntity

#Region "PROPERTIES"

#Region "Properties Administrative"

    ''' <summary>
    ''' Every property has four events, which the setters hand to the undo helper as the hidden
    ''' delegate fields Visual Basic generates (for example ChangingStartMonthEvent): Changing,
    ''' where this class's own handlers validate, then AfterChanging, then Changed with undo data,
    ''' and Canceled.
    ''' </summary>
    Public Event ChangingStartMonth As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of MonthEnum))
    Public Event AfterChangingStartMonth As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of MonthEnum))
    Public Event ChangedStartMonth As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
    Public Event ChangeStartMonthCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of MonthEnum))

    Public Event ChangingEndMonth As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of MonthEnum))
    Public Event AfterChangingEndMonth As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of MonthEnum))
    Public Event ChangedEndMonth As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
    Public Event ChangeEndMonthCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of MonthEnum))

    Public Event ChangingDemandPeriod As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of DemandPeriodEnum))
    Public Event AfterChangingDemandPeriod As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of DemandPeriodEnum))
    Public Event ChangedDemandPeriod As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of DemandPeriodEnum))
    Public Event ChangeDemandPeriodCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of DemandPeriodEnum))

    Public Event ChangingRate As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingRate As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of Double))
    Public Event ChangedRate As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeRateCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingStartHour As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of HourEnum))
    Public Event AfterChangingStartHour As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of HourEnum))
    Public Event ChangedStartHour As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of HourEnum))
    Public Event ChangeStartHourCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of HourEnum))

    Public Event ChangingEndHour As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of HourEnum))
    Public Event AfterChangingEndHour As EventHandler(Of ElectricityRate, ModifyingValueEventArgs(Of HourEnum))
    Public Event ChangedEndHour As EventHandler(Of ElectricityRate, ModifiedValueWithUndoEventArgs(Of HourEnum))
    Public Event ChangeEndHourCanceled As EventHandler(Of ElectricityRate, ModifyValueCanceledEventArgs(Of HourEnum))

#End Region ' PROPERTIES - administrative

#Region "Attributes"

    ''' <summary>
    ''' Looked up once per type. Type.EmptyTypes picks the parameterless property, not the WriteOnly
    ''' overload of the same name that takes an IUndoPack. The tag constants can be used here
    ''' although they are declared further down because they are Const.
    ''' </summary>
    Private Shared ReadOnly STARTMONTH_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(STRT_MON_TAG, Type.EmptyTypes)
    Private Shared ReadOnly ENDMONTH_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(END_MON_TAG, Type.EmptyTypes)
    Private Shared ReadOnly DEMANDPERIOD_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(DEM_PER_TAG, Type.EmptyTypes)
    Private Shared ReadOnly RATE_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(RATE_TAG, Type.EmptyTypes)
    ''' <summary>
    ''' The two hour PropertyInfos are Protected, unlike the month, period and rate ones, so derived
    ''' classes can reach them.
    ''' </summary>
    Protected Shared ReadOnly START_HOUR_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(STRT_HR_TAG, Type.EmptyTypes)
    Protected Shared ReadOnly END_HOUR_PROP As System.Reflection.PropertyInfo = GetType(ElectricityRate).GetProperty(END_HR_TAG, Type.EmptyTypes)

#End Region ' Attributes

#Region "PROPERTIES - information"

    ''' <summary>
    ''' Every constructor sets this to Driver.INSTANCE.
    ''' </summary>
    Protected WithEvents myDriver As Driver

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region ' PROPERTIES - information

#Region "Properties"

#Region "Properties - Fields"

    <EventAffiliatedValue()>
    Public Property StartMonth As MonthEnum
        Get
            Return _startMonth
        End Get
        Set(value As MonthEnum)
            ' The plain setter goes through the undo-aware StartMonth(undos) overload.
            StartMonth(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns before calling the helper when the value is unchanged, so a no-op assignment raises
    ''' no events and reaches no undo logic. The description is built before the helper runs, so
    ''' StartMonth still reads the old month, giving for example January to March.
    ''' </summary>
    Public WriteOnly Property StartMonth(undos As IUndoPack) As MonthEnum
        Set(value As MonthEnum)
            If value = _startMonth Then Exit Property
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, MonthEnum)(Me, STRT_MON_TAG, _startMonth, value,
               ChangingStartMonthEvent, AfterChangingStartMonthEvent, ChangedStartMonthEvent, ChangeStartMonthCanceledEvent,
                  Sub(s) RaisePropertyChanged(s), STARTMONTH_PROP, "start month change",
                  Common.Entities.UtilFuncs.BuildChangeDescription("Start Month", Me, GetEnumDisplayValue(StartMonth, "Name"), GetEnumDisplayValue(value, "Name")), undos, Nothing, True)
        End Set
    End Property
    Private _startMonth As MonthEnum

    <EventAffiliatedValue()>
    Public Property EndMonth As MonthEnum
        Get
            Return _endMonth
        End Get
        Set(value As MonthEnum)
            ' Each plain assignment creates its own UndoPack, so it never shares a pack with any
            ' other edit; callers that want grouping use the overload below.
            Me.EndMonth(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property EndMonth(undos As IUndoPack) As MonthEnum
        Set(value As MonthEnum)
            ' Same guard and helper call as StartMonth, with the end-month tag, events and
            ' PropertyInfo.
            If value = _endMonth Then Exit Property
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, MonthEnum)(Me, END_MON_TAG, _endMonth, value,
               ChangingEndMonthEvent, AfterChangingEndMonthEvent, ChangedEndMonthEvent, ChangeEndMonthCanceledEvent,
                  Sub(s) RaisePropertyChanged(s), ENDMONTH_PROP, "end month change",
                  Common.Entities.UtilFuncs.BuildChangeDescription("End Month", Me, GetEnumDisplayValue(EndMonth, "Name"), GetEnumDisplayValue(value, "Name")), undos, Nothing, True)
        End Set
    End Property
    Private _endMonth As MonthEnum

    <EventAffiliatedValue()>
    Public Property DemandPeriod As DemandPeriodEnum
        Get
            Return _demandPeriod
        End Get
        Set(value As DemandPeriodEnum)
            Me.DemandPeriod(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property DemandPeriod(undos As IUndoPack) As DemandPeriodEnum
        Set(value As DemandPeriodEnum)
            If value = _demandPeriod Then Exit Property
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, DemandPeriodEnum)(Me, DEM_PER_TAG, _demandPeriod, value,
               ChangingDemandPeriodEvent, AfterChangingDemandPeriodEvent, ChangedDemandPeriodEvent, ChangeDemandPeriodCanceledEvent,
                  Sub(s) RaisePropertyChanged(s), DEMANDPERIOD_PROP, "demand period change",
                  Common.Entities.UtilFuncs.BuildChangeDescription("Demand Period", Me, GetEnumDisplayValue(Me.DemandPeriod, "Name"), GetEnumDisplayValue(value, "Name")), undos, Nothing, True)
        End Set
    End Property
    Private _demandPeriod As DemandPeriodEnum

    <EventAffiliatedValue()>
    Public Property Rate As Double
        Get
            Return _rate
        End Get
        Set(value As Double)
            Me.Rate(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property Rate(undos As IUndoPack) As Double
        Set(value As Double)
            ' Exact Double comparison: assigning 0.1 over 0.1 returns here, but any difference,
            ' however small, goes through the helper and the ChangingRate validation.
            If value = _rate Then Exit Property
            ' Unlike the enum properties, the description is built from the raw old and new Double
            ' values under the tag "Rate" rather than from enum display names.
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, Double)(Me, RATE_TAG, _rate, value,
               ChangingRateEvent, AfterChangingRateEvent, ChangedRateEvent, ChangeRateCanceledEvent,
               Sub(s) RaisePropertyChanged(s), RATE_PROP, "rate change",
               Common.Entities.UtilFuncs.BuildChangeDescription(RATE_TAG, Me, Rate, value), undos, Nothing, True)
        End Set
    End Property
    Private _rate As Double

    <EventAffiliatedValue()>
    Public Property StartHour As HourEnum
        Get
            Return _startHour
        End Get
        Set(value As HourEnum)
            Me.StartHour(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property StartHour(undos As IUndoPack) As HourEnum
        Set(value As HourEnum)
            If value = _startHour Then Exit Property
            ' Same pattern; the hour's display value is taken with the "Name" key, while EndHour
            ' below uses "ShortTime".
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, HourEnum)(Me, STRT_HR_TAG, _startHour, value,
               ChangingStartHourEvent, AfterChangingStartHourEvent, ChangedStartHourEvent, ChangeStartHourCanceledEvent,
               Sub(s) RaisePropertyChanged(s), START_HOUR_PROP, "start hour change",
               Common.Entities.UtilFuncs.BuildChangeDescription("Start Hour", Me, GetEnumDisplayValue(StartHour, "Name"), GetEnumDisplayValue(value, "Name")), undos, Nothing, True)
        End Set
    End Property
    ''' <summary>
    ''' Protected, so a derived class writing _startHour or _endHour directly skips the setter, and
    ''' with it the events, validation and undo handling.
    ''' </summary>
    Protected _startHour As HourEnum

    <EventAffiliatedValue()>
    Public Property EndHour As HourEnum
        Get
            Return _endHour
        End Get
        Set(value As HourEnum)
            Me.EndHour(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property EndHour(undos As IUndoPack) As HourEnum
        Set(value As HourEnum)
            If value = _endHour Then Exit Property
            ' End hours are described with the "ShortTime" display value of each HourEnum, not
            ' "Name".
            UndoManager.ExecuteUndoablePropertyChange(Of ElectricityRate, HourEnum)(Me, END_HR_TAG, _endHour, value,
               ChangingEndHourEvent, AfterChangingEndHourEvent, ChangedEndHourEvent, ChangeEndHourCanceledEvent,
               Sub(s) RaisePropertyChanged(s), END_HOUR_PROP, "end hour change",
               Common.Entities.UtilFuncs.BuildChangeDescription("End Hour", Me,
                                      GetEnumDisplayValue(EndHour, "ShortTime"),
                                      GetEnumDisplayValue(value, "ShortTime")), undos, Nothing, True)
        End Set
    End Property
    Protected _endHour As HourEnum

#End Region ' Properties - fields

#End Region ' Properties

#End Region ' PROPERTIES

#Region "CONSTANTS"

    ''' <summary>
    ''' Keys into LOGENTMGR's prototype table. The implicit values 0, 1 and 2 are used as the
    ''' Integer keys of LogEntryManager(Of Integer).
    ''' </summary>
    Private Enum ERRS As Integer
        MISSING_START_MONTH ' = 0
        MISSING_END_MONTH   ' = 1
        RATE_LT_0           ' = 2
    End Enum

    ''' <summary>
    ''' Each tag is used three ways: as the property name for the reflection lookups, as the name
    ''' handed to the undo helper, and as the archive key in Serialize and Deserialize. Renaming one
    ''' changes all three.
    ''' </summary>
    Private Const STRT_MON_TAG As String = "StartMonth"
    Private Const END_MON_TAG As String = "EndMonth"
    Private Const DEM_PER_TAG As String = "DemandPeriod"
    Private Const STRT_HR_TAG As String = "StartHour"
    Private Const END_HR_TAG As String = "EndHour"
    Private Const RATE_TAG As String = "Rate"

    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(ElectricityRate), False)

    ''' <summary>
    ''' Runs once before the type is first used and after the shared field initializers, so
    ''' LOGENTMGR already exists when prototypes are stored. Each prototype holds a category, a
    ''' message with {0} and {1} placeholders, an explanation, and one description per placeholder.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.MISSING_START_MONTH) =
            MakePrototype(LogCategories.Warning,
                                   "{0} of {1} does not have a first node assigned.",
                                   "A Line must connect two nodes.  " &
                                   "If a node has not been assigned to the first node slot, " &
                                   "this error will result.  This says nothing about the second node.  " &
                                   "It may be assigned or may also be missing.",
                                   {"The type and name of this Line.",
                                    "The type and name of the owner of this Line."})
        LOGENTMGR.Prototype(ERRS.MISSING_END_MONTH) =
            MakePrototype(LogCategories.Warning,
                                   "{0} of {1} does not have a second node assigned.",
                                   "A Line must connect two nodes.  " &
                                   "If a node has not been assigned to the second node slot, this error will result.  " &
                                   "This says nothing about the first node.  " &
                                   "It may be assigned or may also be missing.",
                                   {"The type and name of this Line.",
                                    "The type and name of the owner of this Line."})
        ' TestRate fills {0} with this entry's type-and-ID string and {1} with its market's, both
        ' with the first letter capitalized.
        LOGENTMGR.Prototype(ERRS.RATE_LT_0) =
            MakePrototype(LogCategories.Warning,
                                   "{0} of {1} cannot have a negative electricity rate.",
                                   "All rate values must be greater than or equal to 0.  Negative values are not allowed.",
                                   {"The type and name of this rate entry.",
                                    "The type and name of the owner of this rate entry."})
        LOGENTMGR.AssertEntityType(GetType(ElectricityRate))
    End Sub

#End Region ' CONSTANTS

#Region "Constructors"

    Public Sub New(mg As Market)
        Me.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' The defaults cover the whole year and day: January to December, HOUR_0 to HOUR_23, off-peak.
    ''' _rate stays at the Double default of 0, which TestRate accepts.
    ''' </summary>
    Public Sub New(mg As Market, name As String)
        MyBase.New(mg, name)
        myDriver = Driver.INSTANCE
        _startMonth = MonthEnum.January
        _endMonth = MonthEnum.December
        _demandPeriod = DemandPeriodEnum.OFF_PEAK
        _startHour = HourEnum.HOUR_0
        _endHour = HourEnum.HOUR_23
    End Sub

    ''' <summary>
    ''' Keeps the copy in the source's own Market.
    ''' </summary>
    Public Sub New(copy As ElectricityRate, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Market, copyUID)
    End Sub

    ''' <summary>
    ''' Copies the backing fields directly rather than through the setters, so building a copy
    ''' raises no change events and touches no undo logic. copyUID is passed on for the base
    ''' constructor to act on.
    ''' </summary>
    Public Sub New(copy As ElectricityRate, forMG As Market, Optional copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)
        myDriver = Driver.INSTANCE
        _startMonth = copy._startMonth
        _endMonth = copy._endMonth
        _demandPeriod = copy._demandPeriod
        _rate = copy._rate
        _startHour = copy._startHour
        _endHour = copy._endHour
    End Sub

#End Region ' Constructors

#Region "Property Change Event Handlers"

    ''' <summary>
    ''' Handles this instance's own ChangingRate. The log from TestRate on the proposed value goes
    ''' to CancelIfErrors, so -0.5 adds a RATE_LT_0 entry, while 0 or 12.3 add none.
    ''' </summary>
    Private Sub me_ChangingRate(sender As ElectricityRate, args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingRate
        args.CancelIfErrors(Me.TestRate(args.NewValue))
    End Sub
    ''' <summary>
    ''' TestStartHour and TestEndHour add no entries in this class. Because the call is virtual,
    ''' these two handlers pick up any rules a derived class adds by overriding them.
    ''' </summary>
    Private Sub me_ChangingStartHour(sender As ElectricityRate, args As ModifyingValueEventArgs(Of HourEnum)) _
        Handles Me.ChangingStartHour
        args.CancelIfErrors(Me.TestStartHour(args.NewValue))
    End Sub
    Private Sub me_ChangingEndHour(sender As ElectricityRate, args As ModifyingValueEventArgs(Of HourEnum)) _
        Handles Me.ChangingEndHour
        args.CancelIfErrors(Me.TestEndHour(args.NewValue))
    End Sub

#End Region ' Property Change Event Handlers

#Region "Methods"

#Region "Checks-Tests"

    ''' <summary>
    ''' Check runs the matching Test on the stored field. Test takes a candidate, so the same rule
    ''' serves both the Changing handlers, which see the proposed value, and VerifyUsability, which
    ''' sees the stored one.
    ''' </summary>
    Public Overridable Function CheckRate(Optional errLog As Log = Nothing) As Log
        Return TestRate(_rate, errLog)
    End Function

    Public Overridable Function TestRate(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Only strictly negative values are reported; zero is allowed. The entry is filled from
        ' this rate's and myMarket's type-and-ID strings.
        If potential < 0 Then _
            LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me,
                                 Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString), FirstCharUpper(Me.myMarket.GetTypeAndIDString))
        Return errLog
    End Function

    Public Overridable Function CheckStartHour(Optional errLog As Log = Nothing) As Log
        Return TestStartHour(_startHour, errLog)
    End Function

    ''' <summary>
    ''' Adds nothing to the log at this level; the log comes back as ValidateLog left it.
    ''' </summary>
    Public Overridable Function TestStartHour(potential As HourEnum, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

    Public Overridable Function CheckEndHour(Optional errLog As Log = Nothing) As Log
        Return TestEndHour(_endHour, errLog)
    End Function

    Public Overridable Function TestEndHour(potential As HourEnum, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

#End Region ' Checks

#Region "Installation"

    Public Overrides Sub Install(into As Market, Optional undos As IUndoPack = Nothing)
        ' Renames the entry against the target's existing ElectricityRates before adding it, and
        ' passes undos on to Add.
        Me.StringID = GenerateTempName(StringID, 1, into.ElectricityRates, True, False)
        into.ElectricityRates.Add(Me, undos)
    End Sub

    ''' <summary>
    ''' Delegates to the Market overload with the capability's Market, so naming and insertion
    ''' follow the same path.
    ''' </summary>
    Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)
        Me.Install(into.Market, undos)
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        ' Always throws, whatever the site or undos: a rate can only be installed through a Market
        ' or a sizing capability.
        Throw New ApplicationError("Cannot install an electricity rate directly into a site.")
    End Sub

    ''' <summary>
    ''' Base checks run first and their log is reused, so entries from the base, the rate and both
    ''' hours collect in one log. The logs returned by the three Check calls are not reassigned.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        Me.CheckRate(errLog)
        Me.CheckStartHour(errLog)
        Me.CheckEndHour(errLog)
        Return errLog
    End Function

#End Region ' Installation

#Region "Logging"

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        ' Base prototypes are added first, then the three registered in the shared constructor.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Declared Shadows rather than Overrides because it is Shared. It calls MarketEntity's version
    ''' explicitly so that base entries are registered before this type's.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Call MarketEntity.RegisterAllLogEntries(reg)
        LOGENTMGR.registerAllEntries(reg)
    End Sub

#Region "To Dos - check"

    Public Overridable Function CheckElectricityRateNotesForToDos(Optional toDoLog As Log = Nothing,
                                                                  Optional ignoreCase As Boolean = True) As Log
        ' Passes both arguments straight to the inherited CheckEntityNotesForToDos.
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

#End Region ' To Dos

#End Region ' Logging

#End Region ' METHODS

#Region "COMPARISON"

#Region "Cloning"
    '''	<summary>clones this</summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Goes through the copy constructor, so the clone stays in this rate's Market.
        Return New ElectricityRate(Me, copyUID)
    End Function

    Public Overrides Function Clone(forMG As Market, Optional copyUID As Boolean = False) As IMarketEntity
        ' Same copy, placed in forMG instead of this rate's Market.
        Return New ElectricityRate(Me, forMG, copyUID)
    End Function

#End Region ' Cloning

#Region "Equals"

    ''' <summary>
    ''' A reference match returns early. Otherwise the = operator decides, comparing the base Entity
    ''' state and then the six fields.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Me) Then Return True
        Dim o As ElectricityRate = TryCast(obj, ElectricityRate)
        Return (o IsNot Nothing) AndAlso (Me = o)
    End Function

    ''' <summary>
    ''' The base comparison with the GUID map must pass first. After that all six fields must match
    ''' exactly, including an exact Double comparison of the rate.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True
        Dim o As ElectricityRate = TryCast(other, ElectricityRate)
        If (o Is Nothing) Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return (o._startMonth = _startMonth) _
               AndAlso (o._endMonth = _endMonth) _
               AndAlso (o._demandPeriod = _demandPeriod) _
               AndAlso (o._startHour = _startHour) _
               AndAlso (o._endHour = _endHour) _
               AndAlso (o._rate = _rate)
    End Function

    ''' <summary>
    ''' Same six-field test as the map-based Equals, but the base step is the comparison that leaves
    ''' GUIDs out.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True
        Dim o As ElectricityRate = TryCast(other, ElectricityRate)
        If (o Is Nothing) Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return (o._startMonth = _startMonth) _
               AndAlso (o._endMonth = _endMonth) _
               AndAlso (o._demandPeriod = _demandPeriod) _
               AndAlso (o._startHour = _startHour) _
               AndAlso (o._endHour = _endHour) _
               AndAlso (o._rate = _rate)
    End Function

    ''' <summary>
    ''' Casting both operands to Entity calls the base class's = operator for the shared state. The
    ''' six fields are then compared in the same order as in the Equals overloads.
    ''' </summary>
    Public Shared Operator =(o1 As ElectricityRate, o2 As ElectricityRate) As Boolean
        If (o1 Is o2) Then Return True
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
        Return (o1._startMonth = o2._startMonth) _
               AndAlso (o1._endMonth = o2._endMonth) _
               AndAlso (o1._demandPeriod = o2._demandPeriod) _
               AndAlso (o1._startHour = o2._startHour) _
               AndAlso (o1._endHour = o2._endHour) _
               AndAlso (o1._rate = o2._rate)
    End Operator

    ''' <summary>
    ''' Defined as the exact negation of =, so both operators always agree.
    ''' </summary>
    Public Shared Operator <>(o1 As ElectricityRate, o2 As ElectricityRate) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region ' Equals

#Region "Serialization"

    Public Overrides Function Serialize(typeTag As Object,
                                        into As IOutputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

        ' Base state is written first, and Deserialize reads it back in the same base-then-fields
        ' order.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Each enum is stored as a single byte under its tag constant, and the rate is stored as a
        ' Double.
        into.AddByte(STRT_MON_TAG, _startMonth)
        into.AddByte(END_MON_TAG, _endMonth)
        into.AddByte(DEM_PER_TAG, _demandPeriod)
        into.AddDouble(RATE_TAG, _rate)
        into.AddByte(STRT_HR_TAG, _startHour)
        into.AddByte(END_HR_TAG, _endHour)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object,
                                          from As IInputArchiveNode,
                                          forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Each value is read back by the tag it was written under and cast to its enum. The
        ' per-field third argument is January, December, ON_PEAK, HOUR_0 and HOUR_23 in turn, each
        ' paired with its display name.
        _startMonth = CType(ExtractByte(from, STRT_MON_TAG, MonthEnum.JANUARY, errLog, StringID, GetEnumDisplayValue(MonthEnum.JANUARY, "Name")), MonthEnum)
        _endMonth = CType(ExtractByte(from, END_MON_TAG, MonthEnum.DECEMBER, errLog, StringID, GetEnumDisplayValue(MonthEnum.DECEMBER, "Name")), MonthEnum)
        _demandPeriod = CType(ExtractByte(from, DEM_PER_TAG, DemandPeriodEnum.ON_PEAK, errLog, StringID, GetEnumDisplayValue(DemandPeriodEnum.ON_PEAK, "Name")), DemandPeriodEnum)
        ' Nothing passed where a Double is expected is 0.0 in Visual Basic, and the display string
        ' here is empty rather than an enum name.
        _rate = ExtractDouble(from, RATE_TAG, Nothing, errLog, StringID, "")
        _startHour = CType(ExtractByte(from, STRT_HR_TAG, HourEnum.HOUR_0, errLog, StringID, GetEnumDisplayValue(HourEnum.HOUR_0, "Name")), HourEnum)
        _endHour = CType(ExtractByte(from, END_HR_TAG, HourEnum.HOUR_23, errLog, StringID, GetEnumDisplayValue(HourEnum.HOUR_23, "Name")), HourEnum)

        Return errLog
    End Function

#End Region ' Serialization

#End Region ' COMPARISON

End Class
