' Defines an abstract entity that carries a month range and an hour range, with each of the four
' ends exposed as a property whose changes go through UndoManager with cancellable events. A plain
' property set wraps the value in a new undo pack and forwards to an indexed setter. That setter
' skips equal values and hands the backing field, the event delegates, a PropertyInfo and a
' readable description to UndoManager.ExecuteUndoablePropertyChange. The class listens to its own
' Changing events and cancels a change when the matching Test method reports errors, so subclasses
' enforce rules by overriding those methods. Serialization writes each value as one byte under a
' fixed tag, and equality compares the four fields after the base comparison. Construction,
' copying, deserialization and the Reset methods assign fields directly, without undo or events.
Imports System.Reflection

Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Subclasses inherit the four time fields and their undo plumbing. Nothing here requires the start
''' to come before the end, so an ordering rule would have to be added by overriding a Test method,
''' since a failing test cancels the change through the local Changing handlers.
''' </summary>
Public MustInherit Class MonthHourInput
    Inherits MSCEntity

#Region "Event Declarations"

#Region "Time"
    ''' <summary>
    ''' Each time value has the same set of four events: Changing, whose args can cancel the change;
    ''' AfterChanging, with the same args type; Changed, which carries undo information; and
    ''' Canceled, which reports a refused change. The setters pass the hidden StartMonthEvent-style
    ''' delegate fields that VB keeps for each event to UndoManager, so raising them is left to that
    ''' call.
    ''' </summary>
    Public Event ChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of MonthEnum))
    Public Event AfterChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of MonthEnum))
    Public Event ChangedStartMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifiedValueWithUndoEventArgs(Of MonthEnum))
    Public Event ChangeStartMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyValueCanceledEventArgs(Of MonthEnum))

    Public Event ChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of MonthEnum))
    Public Event AfterChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of MonthEnum))
    Public Event ChangedEndMonth As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifiedValueWithUndoEventArgs(Of MonthEnum))
    Public Event ChangeEndMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyValueCanceledEventArgs(Of MonthEnum))

    Public Event ChangingStartHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of HourEnum))
    Public Event AfterChangingStartHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of HourEnum))
    Public Event ChangedStartHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifiedValueWithUndoEventArgs(Of HourEnum))
    Public Event ChangeStartHourCanceled As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyValueCanceledEventArgs(Of HourEnum))

    Public Event ChangingEndHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of HourEnum))
    Public Event AfterChangingEndHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyingValueEventArgs(Of HourEnum))
    Public Event ChangedEndHour As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifiedValueWithUndoEventArgs(Of HourEnum))
    Public Event ChangeEndHourCanceled As Common.Events.UtilFuncs.EventHandler(Of MonthHourInput, Common.Events.ModifyValueCanceledEventArgs(Of HourEnum))

#End Region

#End Region 'Event Declarations

#Region "Constants"

#Region "Serialization"
    ''' <summary>
    ''' These strings serve both as archive keys in Serialize and Deserialize and as tags passed to
    ''' UndoManager. Renaming one would make Deserialize look under a key that existing archives do
    ''' not contain.
    ''' </summary>
    Private Const STRT_MON_TAG As String = "StartMonth"
    Private Const END_MON_TAG As String = "EndMonth"
    Private Const STRT_HR_TAG As String = "StartHour"
    Private Const END_HR_TAG As String = "EndHour"
#End Region

#End Region

#Region "Fields"

    ' Time
    Protected _startMonth As MonthEnum
    ''' <summary>
    ''' Like _startMonth, these fields are Protected, so a subclass writing them directly skips
    ''' undo, events and validation, just as the Reset methods do.
    ''' </summary>
    Protected _endMonth As MonthEnum
    Protected _startHour As HourEnum
    Protected _endHour As HourEnum

#End Region

#Region "PropertyInfos"

    ' Time
    Protected Shared ReadOnly START_MONTH_PROP As PropertyInfo = GetType(MonthHourInput).GetProperty("StartMonth",
                                                                                                     System.Type.EmptyTypes)
    ''' <summary>
    ''' Each PropertyInfo is looked up once by name. Passing EmptyTypes as the parameter types
    ''' selects the parameterless property rather than its indexed undoable overload, and renaming
    ''' the property would leave the field Nothing.
    ''' </summary>
    Protected Shared ReadOnly END_MONTH_PROP As PropertyInfo = GetType(MonthHourInput).GetProperty("EndMonth",
                                                                                                   System.Type.EmptyTypes)
    Protected Shared ReadOnly START_HOUR_PROP As PropertyInfo = GetType(MonthHourInput).GetProperty("StartHour",
                                                                                                   System.Type.EmptyTypes)
    Protected Shared ReadOnly END_HOUR_PROP As PropertyInfo = GetType(MonthHourInput).GetProperty("EndHour",
                                                                                                 System.Type.EmptyTypes)

#End Region 'PropertyInfos

#Region "Properties"

    ''' <summary>
    ''' Get/set the first month for this input
    ''' </summary>
    <Common.Events.EventAffiliatedValue>
    Public Property StartMonth() As MonthEnum
        Get
            Return _startMonth
        End Get
        Set(ByVal value As MonthEnum)
            ' Each plain assignment creates its own UndoPack, so changes made this way never share
            ' a pack. Callers that need several changes recorded in one pack should use the
            ' indexed overload and pass the same pack each time.
            StartMonth(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the first month for this input and be undoable
    ''' </summary>
    Public WriteOnly Property StartMonth(ByVal undos As IUndoPack) As MonthEnum
        Set(ByVal value As MonthEnum)
            ' Assigning the current value returns here with no events, no undo record and no
            ' PropertyChanged notification.
            If value <> _startMonth Then
                ' UndoManager receives the tag, the old and new values, and the four event
                ' delegates; the Changing delegate is never Nothing, because this class handles
                ' that event itself. It also receives RaisePropertyChanged with START_MONTH_PROP
                ' for notification, a short undo label, and a description built from both values'
                ' "Name" display strings. Arguments are evaluated before the call, so the getter
                ' still returns the month being replaced.
                UndoManager.ExecuteUndoablePropertyChange(Of MonthHourInput, MonthEnum)(Me,
                                                                            STRT_MON_TAG,
                                                                            _startMonth,
                                                                            value,
                                                                            ChangingStartMonthEvent,
                                                                            AfterChangingStartMonthEvent,
                                                                            ChangedStartMonthEvent,
                                                                            ChangeStartMonthCanceledEvent,
                                                                            AddressOf MyBase.RaisePropertyChanged,
                                                                            START_MONTH_PROP,
                                                                            "start month change",
                                                                            Common.Entities.UtilFuncs.BuildChangeDescription("Start Month",
                                                                                                   Me,
                                                                                                   Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(StartMonth, "Name"),
                                                                                                   Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(value, "Name")),
                                                                            undos,
                                                                            Nothing,
                                                                            True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/set the last month for this input
    ''' </summary>
    <Common.Events.EventAffiliatedValue>
    Public Property EndMonth() As MonthEnum
        Get
            Return _endMonth
        End Get
        Set(ByVal value As MonthEnum)
            Me.EndMonth(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the last month for this input and be undoable
    ''' </summary>
    Public WriteOnly Property EndMonth(ByVal undos As IUndoPack) As MonthEnum
        Set(ByVal value As MonthEnum)
            If value <> _endMonth Then
                ' This is the same call as in StartMonth, but with the end-month tag, events and
                ' PropertyInfo. Mixing up any one of these arguments would raise the wrong events
                ' or record the change under the wrong tag.
                UndoManager.ExecuteUndoablePropertyChange(Of MonthHourInput, MonthEnum)(Me,
                                                                            END_MON_TAG,
                                                                            _endMonth,
                                                                            value,
                                                                            ChangingEndMonthEvent,
                                                                            AfterChangingEndMonthEvent,
                                                                            ChangedEndMonthEvent,
                                                                            ChangeEndMonthCanceledEvent,
                                                                            AddressOf MyBase.RaisePropertyChanged,
                                                                            END_MONTH_PROP,
                                                                            "end month change",
                                                                            Common.Entities.UtilFuncs.BuildChangeDescription("End Month",
                                                                                                   Me,
                                                                                                   Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(EndMonth, "Name"),
                                                                                                   Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(value, "Name")),
                                                                            undos,
                                                                            Nothing,
                                                                            True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/set the first hour for this input
    ''' </summary>
    <Common.Events.EventAffiliatedValue>
    Public Property StartHour() As HourEnum
        Get
            Return _startHour
        End Get
        Set(ByVal value As HourEnum)
            StartHour(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the first hour for this input and be undoable
    ''' </summary>
    Public WriteOnly Property StartHour(ByVal undos As IUndoPack) As HourEnum
        Set(ByVal value As HourEnum)
            If value <> _startHour Then
                ' Both hour setters follow the month pattern, and the start hour's description
                ' uses the HourEnum "Name" display value.
                UndoManager.ExecuteUndoablePropertyChange(Of MonthHourInput, HourEnum)(Me,
                                                                           STRT_HR_TAG,
                                                                           _startHour,
                                                                           value,
                                                                           ChangingStartHourEvent,
                                                                           AfterChangingStartHourEvent,
                                                                           ChangedStartHourEvent,
                                                                           ChangeStartHourCanceledEvent,
                                                                           AddressOf MyBase.RaisePropertyChanged,
                                                                           START_HOUR_PROP,
                                                                           "start hour change",
                                                                           Common.Entities.UtilFuncs.BuildChangeDescription("Start Hour",
                                                                                                  Me,
                                                                                                  Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(StartHour, "Name"),
                                                                                                  Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(value, "Name")),
                                                                           undos,
                                                                           Nothing,
                                                                           True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/set the last hour for this input
    ''' </summary>
    <Common.Events.EventAffiliatedValue>
    Public Property EndHour() As HourEnum
        Get
            Return _endHour
        End Get
        Set(ByVal value As HourEnum)
            Me.EndHour(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the last hour for this input and be undoable
    ''' </summary>
    Public WriteOnly Property EndHour(ByVal undos As IUndoPack) As HourEnum
        Set(ByVal value As HourEnum)
            If value <> _endHour Then
                ' Unlike the other three setters, this change description reads the "ShortTime"
                ' display value of the old and new hours rather than "Name".
                UndoManager.ExecuteUndoablePropertyChange(Of MonthHourInput, HourEnum)(Me,
                                                                           END_HR_TAG,
                                                                           _endHour,
                                                                           value,
                                                                           ChangingEndHourEvent,
                                                                           AfterChangingEndHourEvent,
                                                                           ChangedEndHourEvent,
                                                                           ChangeEndHourCanceledEvent,
                                                                           AddressOf MyBase.RaisePropertyChanged,
                                                                           END_HOUR_PROP,
                                                                           "end hour change",
                                                                           Common.Entities.UtilFuncs.BuildChangeDescription("End Hour",
                                                                                                  Me,
                                                                                                  Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(EndHour, "ShortTime"),
                                                                                                  Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(value, "ShortTime")),
                                                                           undos,
                                                                           Nothing,
                                                                           True)
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Validation"
#Region "Time"


    ''' <summary>
    ''' Each Check method validates the stored value by passing it to the matching Test method.
    ''' Overriding a Test method therefore changes both the stored-value check and the veto on
    ''' proposed changes raised through the Changing handlers.
    ''' </summary>
    Public Overridable Function CheckStartMonth(Optional ByVal errLog As Log = Nothing) As Log
        Return TestStartMonth(_startMonth, errLog)
    End Function

    ''' <summary>
    ''' Test methods judge a proposed value without storing it. Here they do nothing beyond
    ''' ValidateLog, so the base class adds no month or hour rules of its own, and subclasses add
    ''' them by overriding. errLog may be Nothing on entry because it is optional.
    ''' </summary>
    Public Overridable Function TestStartMonth(ByVal potential As MonthEnum, Optional ByVal errLog As Log = Nothing) _
        As Log
        ValidateLog(errLog)

        Return errLog
    End Function
    Public Overridable Function CheckEndMonth(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEndMonth(_endMonth, errLog)
    End Function

    Public Overridable Function TestEndMonth(ByVal potential As MonthEnum, Optional ByVal errLog As Log = Nothing) _
        As Log
        ValidateLog(errLog)

        Return errLog
    End Function
    Public Overridable Function CheckStartHour(Optional ByVal errLog As Log = Nothing) As Log
        Return TestStartHour(_startHour, errLog)
    End Function

    Public Overridable Function TestStartHour(ByVal potential As HourEnum, Optional ByVal errLog As Log = Nothing) _
        As Log
        ValidateLog(errLog)

        Return errLog
    End Function
    Public Overridable Function CheckEndHour(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEndHour(_endHour, errLog)
    End Function

    Public Overridable Function TestEndHour(ByVal potential As HourEnum, Optional ByVal errLog As Log = Nothing) _
        As Log
        ValidateLog(errLog)

        Return errLog
    End Function
#End Region

    ''' <summary>
    ''' The base checks run first, and their log is reused for the time checks. The Check calls'
    ''' return values are ignored, so only entries written into the errLog object passed to them
    ''' reach the caller.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckStartMonth(errLog)
        CheckEndMonth(errLog)
        CheckStartHour(errLog)
        CheckEndHour(errLog)

        Return errLog
    End Function
#End Region 'Validation

#Region "Equals Override"


    ''' <summary>
    ''' Reference identity answers at once. Otherwise a non-MonthHourInput gives False, and the
    ''' typed = operator decides, comparing the Entity part before the four time fields.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim other = TryCast(obj, MonthHourInput)
        Return other IsNot Nothing AndAlso Me = other
    End Function

    ''' <summary>
    ''' The type check and the base comparison, which uses idMap, both run before the fields are
    ''' compared. An object of another type returns False even when its time values match.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim otherInput As MonthHourInput = TryCast(other, MonthHourInput)
        If otherInput Is Nothing Then Return False

        If Not MyBase.Equals(other, idMap) Then Return False

        Return otherInput._startMonth = _startMonth AndAlso
            otherInput._endMonth = _endMonth AndAlso
            otherInput._startHour = _startHour AndAlso
            otherInput._endHour = _endHour
    End Function

    ''' <summary>
    ''' This has the same shape as the idMap-aware Equals, except that the base part is compared
    ''' through MyBase.NonGUIDEquals.
    ''' </summary>
    Public Overloads Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim otherEntity As MonthHourInput = TryCast(other, MonthHourInput)
        If otherEntity Is Nothing Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return otherEntity._startMonth = _startMonth AndAlso
            otherEntity._endMonth = _endMonth AndAlso
            otherEntity._startHour = _startHour AndAlso
            otherEntity._endHour = _endHour
    End Function

    ''' <summary>
    ''' The same instance, or two Nothing references, compare equal immediately. The casts to Entity
    ''' select the base operator, so entity-level state is compared before the four time fields.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As MonthHourInput, ByVal o2 As MonthHourInput) As Boolean
        If o1 Is o2 Then Return True

        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

        Return o1._startMonth = o2._startMonth AndAlso
               o1._endMonth = o2._endMonth AndAlso
               o1._startHour = o2._startHour AndAlso
               o1._endHour = o2._endHour
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As MonthHourInput, ByVal o2 As MonthHourInput) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Base state is written first, then each time value is stored as a single byte under its tag.
    ''' Each enum's underlying value must fit in 0 to 255, or CByte throws an OverflowException.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddByte(STRT_MON_TAG, CByte(_startMonth))
        into.AddByte(END_MON_TAG, CByte(_endMonth))
        into.AddByte(STRT_HR_TAG, CByte(_startHour))
        into.AddByte(END_HR_TAG, CByte(_endHour))

        Return errLog
    End Function

    ''' <summary>
    ''' Values are read back under the same tags that Serialize writes and are assigned straight to
    ''' the fields, so no events or undo records result. For each value, the third argument is a
    ''' fallback byte and the last is its display text, built by casting that same byte to the enum.
    ''' The fallbacks are 1 and 12 for the months and 1 and 24 for the hours, and each result is
    ''' cast back to the field's enum type.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'returns the default values when archive is version 1.0
        _startMonth = CType(ExtractByte(from, STRT_MON_TAG, CByte(1), errLog, StringID,
                               Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(CType(CByte(1), MonthEnum), "Name")), MonthEnum)
        _endMonth = CType(ExtractByte(from, END_MON_TAG, CByte(12), errLog, StringID,
                               Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(CType(CByte(12), MonthEnum), "Name")), MonthEnum)
        _startHour = CType(ExtractByte(from, STRT_HR_TAG, CByte(1), errLog, StringID,
                             Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(CType(CByte(1), HourEnum), "Name")), HourEnum)
        _endHour = CType(ExtractByte(from, END_HR_TAG, CByte(24), errLog, StringID,
                           Common.Util.UtilFuncs.GetEnumDisplayValue(Of HourEnum)(CType(CByte(24), HourEnum), "Name")), HourEnum)

        Return errLog
    End Function

#End Region 'Serialization

#Region "Copying"

    ''' <summary>
    ''' The Reset methods overwrite a field directly. Unlike the properties, they have no equality
    ''' check, Changing veto, undo record or PropertyChanged notification.
    ''' </summary>
    Protected Sub ResetStartMonth(ByVal toVal As MonthEnum)
        _startMonth = toVal
    End Sub

    Protected Sub ResetEndMonth(ByVal toVal As MonthEnum)
        _endMonth = toVal
    End Sub

    Protected Sub ResetStartHour(ByVal toVal As HourEnum)
        _startHour = toVal
    End Sub

    Protected Sub ResetEndHour(ByVal toVal As HourEnum)
        _endHour = toVal
    End Sub


#End Region 'Copying

#Region "Local event handlers"

    ''' <summary>
    ''' Because these handlers are wired with Handles Me, they are attached to every instance and
    ''' run whenever UndoManager raises a Changing event. Each one runs the matching Test method on
    ''' the proposed NewValue, and a log with errors cancels the change through the event args.
    ''' </summary>
    Private Sub me_ChangingStartMonth(ByVal sender As MonthHourInput, ByVal args As Common.Events.ModifyingValueEventArgs(Of MonthEnum)) Handles Me.ChangingStartMonth
        args.CancelIfErrors(TestStartMonth(args.NewValue))
    End Sub
    Private Sub me_ChangingEndMonth(ByVal sender As MonthHourInput, ByVal args As Common.Events.ModifyingValueEventArgs(Of MonthEnum)) Handles Me.ChangingEndMonth
        args.CancelIfErrors(TestEndMonth(args.NewValue))
    End Sub
    Private Sub me_ChangingStartHour(ByVal sender As MonthHourInput, ByVal args As Common.Events.ModifyingValueEventArgs(Of HourEnum)) Handles Me.ChangingStartHour
        args.CancelIfErrors(TestStartHour(args.NewValue))
    End Sub
    Private Sub me_ChangingEndHour(ByVal sender As MonthHourInput, ByVal args As Common.Events.ModifyingValueEventArgs(Of HourEnum)) Handles Me.ChangingEndHour
        args.CancelIfErrors(TestEndHour(args.NewValue))
    End Sub
#End Region

#Region "Construction"

    ''' <summary>
    ''' New inputs start with January to December and HOUR_0 to HOUR_23. These are assigned to the
    ''' fields directly, so construction produces no events or undo records.
    ''' </summary>
    Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal name As String)
        MyBase.New(mg, name)

        ' Time
        _startMonth = MonthEnum.January
        _endMonth = MonthEnum.December
        _startHour = HourEnum.HOUR_0
        _endHour = HourEnum.HOUR_23
    End Sub

    ''' <summary>
    ''' The base copy runs first, with copyUID passed through. The time fields are then taken
    ''' straight from copy, replacing the defaults assigned just before, again without events or
    ''' undo.
    ''' </summary>
    Public Sub New(ByVal copy As MonthHourInput, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)


        ' Time
        _startMonth = MonthEnum.January
        _endMonth = MonthEnum.December
        _startHour = HourEnum.HOUR_0
        _endHour = HourEnum.HOUR_23
        ' Time
        _startMonth = copy._startMonth
        _endMonth = copy._endMonth
        _startHour = copy._startHour
        _endHour = copy._endHour
    End Sub

    ''' <summary>
    ''' This matches the copy constructor above, except that forMG is passed to the base constructor
    ''' along with copy and copyUID.
    ''' </summary>
    Public Sub New(ByVal copy As MonthHourInput, ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)


        ' Time
        _startMonth = MonthEnum.January
        _endMonth = MonthEnum.December
        _startHour = HourEnum.HOUR_0
        _endHour = HourEnum.HOUR_23
        ' Time
        _startMonth = copy._startMonth
        _endMonth = copy._endMonth
        _startHour = copy._startHour
        _endHour = copy._endHour
    End Sub
#End Region
End Class
