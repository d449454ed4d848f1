' Defines a load tier entity whose only state of its own is an integer priority, layered on the
' base entity's naming, logging, equality and serialization. Each newly constructed tier takes its
' priority from a shared counter that then increments. Deserialize pushes that counter past every
' loaded priority, so tiers created afterwards are numbered after them. Assigning Priority goes
' through the undo manager, which raises the changing, changed and canceled events and writes the
' field through ResetPriority. Validation logs an error for a negative priority, and equality and
' serialization both include the priority.
Imports MDT.UtilFuncs

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

<TypeNameAttribute("load tier")>
Public Class LoadTier
    Inherits Entity

#Region "Events"

    Public Shadows Event ChangingPriority As EventHandler(Of LoadTier, ModifyingValueEventArgs(Of Integer))
    Public Shadows Event AfterChangingPriority As EventHandler(Of LoadTier, ModifyingValueEventArgs(Of Integer))
    Public Shadows Event ChangedPriority As EventHandler(Of LoadTier, ModifiedValueWithUndoEventArgs(Of Integer))
    Public Shadows Event ChangePriorityCanceled As EventHandler(Of LoadTier, ModifyValueCanceledEventArgs(Of Integer))

#End Region

#Region "Logging and Errors"

    Private Enum ERRS
        PRIORITY_LT_0
    End Enum

    ''' <summary>
    ''' Log manager for this type's own error prototypes; the shared constructor fills it before any
    ''' instance can log.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(LoadTier), False)

    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.PRIORITY_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative priority.", "All priority values must be greater than or equal to 0.  Negative values are not allowed.", "The type and name of this load tier.")

        LOGENTMGR.AssertEntityType(GetType(LoadTier))
    End Sub

    ''' <summary>
    ''' The base prototypes are added first, then this type's, so callers receive the whole
    ''' inheritance chain's entries.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Entities.Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Private Fields"

    Private Const PRIORITY_TAG As String = "Priority"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless Priority property, not the indexed Priority(undos)
    ''' overload that shares the name.
    ''' </summary>
    Private Shared ReadOnly PRIORITY_PROP As System.Reflection.PropertyInfo = GetType(LoadTier).GetProperty(PRIORITY_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Shared by all instances. For example, constructing three tiers by name gives priorities 0, 1
    ''' and 2 and leaves this at 3.
    ''' </summary>
    Private Shared NEXT_PRIORITY As Integer = 0

    Private _priority As Integer

#End Region

#Region "Construction and Duplication"

    Public Sub New()
        Call Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name, True, True)

        _priority = NEXT_PRIORITY
        NEXT_PRIORITY += 1
    End Sub

    ''' <summary>
    ''' Copies the source's priority without touching NEXT_PRIORITY, so a copy and its original hold
    ''' equal priorities.
    ''' </summary>
    Public Sub New(ByVal copy As LoadTier, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        _priority = copy._priority
    End Sub

#End Region

#Region "Properties"

    <EventAffiliatedValueAttribute()>
    Public Property Priority As Integer
        Get
            Return _priority
        End Get
        Set(ByVal value As Integer)
            ' The plain setter wraps each change in its own fresh undo pack.
            Me.Priority(New UndoPack) = value
        End Set
    End Property
    Public WriteOnly Property Priority(ByVal undos As IUndoPack) As Integer
        Set(ByVal value As Integer)
            ' Assigning the current value returns early, so no events fire and no undo entry is
            ' recorded.
            If value = Me.Priority Then Return

            ' The old value is read from _priority before the change, and ResetPriority is the raw
            ' writer the undo manager calls for both apply and undo.
            UndoManager.ExecuteUndoablePropertyChange(Of LoadTier, Integer)(Me, Me.StringID, PRIORITY_TAG, _priority, value, Sub(v)
                                                                                                                             ResetPriority(v)
                                                                                                                         End Sub, ChangingPriorityEvent, AfterChangingPriorityEvent, ChangedPriorityEvent, ChangePriorityCanceledEvent, Sub(s) RaisePropertyChanged(s), PRIORITY_PROP, "priority change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)(PRIORITY_TAG, Me, Me.Priority, value), undos)
        End Set
    End Property

    ''' <summary>
    ''' Writes the field directly with no events, undo entry or validation, so a negative value is
    ''' only caught later by CheckPriority.
    ''' </summary>
    Protected Sub ResetPriority(ByVal toVal As Integer)
        _priority = toVal
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of LoadTier)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Cloning"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New LoadTier(Me, copyUID)
    End Function

#End Region

#Region "Equals and Hash Code"

    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim lt = TryCast(obj, LoadTier)

        ' Delegates to the = operator below, which compares the base entity state plus the
        ' priority.
        Return lt IsNot Nothing AndAlso Me = lt
    End Function

    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        If Not MyBase.Equals(other, idMap) Then Return False

        Dim lt = TryCast(other, LoadTier)

        ' The base comparison runs first; priority is compared only once the GUID-mapped base
        ' state matches.
        Return lt IsNot Nothing AndAlso lt._priority = _priority
    End Function

    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim lt = TryCast(other, LoadTier)

        Return lt IsNot Nothing AndAlso lt._priority = _priority
    End Function

    Public Overloads Shared Operator =(ByVal o1 As LoadTier, ByVal o2 As LoadTier) As Boolean
        If o1 Is o2 Then Return True

        If Not CType(o1, Entities.Entity) = CType(o2, Entities.Entity) Then Return False

        Return o1._priority = o2._priority
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As LoadTier, ByVal o2 As LoadTier) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Validation"

    Public Overridable Function CheckPriority(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' The message argument is this tier's type-and-ID string with its first letter
        ' capitalized.
        If Me.Priority < 0 Then LOGENTMGR.AddEntryIf(ERRS.PRIORITY_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))

        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Runs after the base checks so both sets of problems accumulate in the same log.
        CheckPriority(errLog)

        Return errLog
    End Function

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddInt32(PRIORITY_TAG, _priority)

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' A missing Priority node deserializes as 0.
        _priority = from.ExtractInt32(PRIORITY_TAG, 0, errLog, Me.StringID, "")

        ' Example: with the counter at 2, loading priority 7 raises it to 8, while loading
        ' priority 1 leaves it at 2.
        NEXT_PRIORITY = Math.Max(NEXT_PRIORITY, _priority + 1)

        Return errLog
    End Function

#End Region

End Class
