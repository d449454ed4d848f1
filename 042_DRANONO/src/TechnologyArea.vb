' An abstract entity for an area that holds technology options and belongs to an owner entity,
' with one undoable boolean exclusivity flag. Changing the flag goes through an undo-aware indexed
' setter that hands the change to UndoManager along with this class's events and a reset callback.
' Validation runs the base checks, then warns when the area has no options, then tests the flag.
' Copying, equality and serialization each carry the flag alongside the base entity data, while
' subclasses supply the Options collection.
Imports Common.Collections
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs

<Common.Util.TypeNameAttribute("technology area")>
Public MustInherit Class TechnologyArea
    Inherits Entity

#Region " Events "
    ''' <summary>
    ''' The backing fields of these four events are passed to
    ''' UndoManager.ExecuteUndoablePropertyChange as the handlers raised around an IsExclusive
    ''' change.
    ''' </summary>
    Public Event ChangingIsExclusive As Common.Events.UtilFuncs.EventHandler(Of TechnologyArea, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingIsExclusive As Common.Events.UtilFuncs.EventHandler(Of TechnologyArea, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedIsExclusive As Common.Events.UtilFuncs.EventHandler(Of TechnologyArea, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeIsExclusiveCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyArea, ModifyValueCanceledEventArgs(Of Boolean))
#End Region

#Region " Member Variables "
    ''' <summary>
    ''' Looked up once by name with Type.EmptyTypes, which selects the parameterless IsExclusive
    ''' rather than the overload taking an undo pack; it is handed to the undo manager as the
    ''' property being changed.
    ''' </summary>
    Private Shared ReadOnly EXCLUSIVE_PROP As Reflection.PropertyInfo = _
        GetType(TechnologyArea).GetProperty("IsExclusive", Type.EmptyTypes)
#End Region

#Region " Logging "
    Private Enum ERRS
        NO_OPTS_OR_VARS ' technology area has no technology variables or options
    End Enum
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(TechnologyArea), False)
    ''' <summary>
    ''' Fills the prototype for the single error code before any instance can log it; placeholders
    ''' {0} and {1} match the two strings passed in CheckHasOptionsOrVariables.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_OPTS_OR_VARS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
            "{0} of {1} should have at least 1 option or variable assigned to it.",
            "A technology area should have at least 1 technology option or variable in it " &
            "as that is the purpose of a technology area. Not having any will not result in any problems " &
            "but makes the area unnecessary.",
            New String() {"The type and name of the technology area.",
                          "The type and name of the owner of the technology area."})
        LOGENTMGR.AssertEntityType(GetType(TechnologyArea))
    End Sub
    ''' <summary>
    ''' Base prototypes are added first, so the list gathers entries from every level of the
    ''' hierarchy.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region

#Region " Constructors "
    Protected Sub New(ByVal owner As IEntity)
        Me.New(owner, String.Empty, False)
    End Sub
    ''' <summary>
    ''' The owner and flag are stored directly, so construction records no undo step and raises no
    ''' change events.
    ''' </summary>
    Protected Sub New(ByVal owner As IEntity, ByVal name As String, Optional ByVal exclusive As Boolean = False)
        MyBase.New(name, True, True)
        myOwner = owner
        _exclusive = exclusive
    End Sub
    ''' <summary>
    ''' The flag is read from the source's private field, so the copy starts with the same
    ''' exclusivity without going through undo handling.
    ''' </summary>
    Protected Sub New(ByVal copy As TechnologyArea, ByVal forOwner As IEntity, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, copyUID)
        myOwner = forOwner
        _exclusive = copy._exclusive
    End Sub
    ''' <summary>
    ''' Keeps the source's owner; note copyUID defaults to False here but True in the owner-taking
    ''' overload.
    ''' </summary>
    Protected Sub New(ByVal copy As TechnologyArea, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.myOwner, copyUID)
    End Sub
#End Region

#Region " TechnologyArea Interface "

#Region " Contents "
    Public MustOverride ReadOnly Property Options() As IReadOnlyKeyedCollection(Of Guid, _
        TechnologyOption)
#End Region

#Region " Exclusive State "
    ''' <summary>
    ''' Returns early on an unchanged value so no undo pack is built for a no-op; otherwise it
    ''' builds a pack labelled "exclusive status" holding the old and new values and delegates to
    ''' the indexed setter.
    ''' </summary>
    Public Property IsExclusive() As Boolean
        Get
            Return _exclusive
        End Get
        Set(ByVal value As Boolean)
            If value = Me.IsExclusive Then Return
            Me.IsExclusive(BuildChangeUndoPack("exclusive status", Me, Me.IsExclusive, value)) = value
        End Set
    End Property
    Public WriteOnly Property IsExclusive(ByVal undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Repeated here because callers can use this setter directly with their own undo pack.
            If value = Me.IsExclusive Then Return
            UndoManager.ExecuteUndoablePropertyChange(Me, Me.StringID, "IsExclusive",
                _exclusive, value, AddressOf ResetIsExclusive,
                ChangingIsExclusiveEvent, AfterChangingIsExclusiveEvent, ChangedIsExclusiveEvent,
                ChangeIsExclusiveCanceledEvent, AddressOf RaisePropertyChanged,
                EXCLUSIVE_PROP, "Is exclusive", String.Empty, undos,
                Nothing, True)
        End Set
    End Property
    Private _exclusive As Boolean = False
    ''' <summary>
    ''' Writes the field with no events or undo; passed as the callback the undo manager uses to
    ''' store the value.
    ''' </summary>
    Protected Sub ResetIsExclusive(ByVal toVal As Boolean)
        _exclusive = toVal
    End Sub
#End Region

#Region " Validation "

#Region " Usability "
    ''' <summary>
    ''' Routes through TestIsExclusive, so a subclass override of that test also governs checking
    ''' the current value.
    ''' </summary>
    Public Overridable Function CheckIsExclusive(Optional ByVal errLog As Log = Nothing) As Log
        Return TestIsExclusive(Me.IsExclusive, errLog)
    End Function
    ''' <summary>
    ''' Tests if the given value is potentially okay for the option.
    ''' </summary>
    ''' <param name="potential">The potential value to check for if it is 
    ''' good for the option.</param>
    ''' <param name="errLog">The error log to place errors in.</param>
    ''' <returns>The error log where errors are placed, or an internally created
    ''' error log (NOT GUARANTEED TO BE EMPTY IF NO ERROR LOG PROVIDED) if none was provided.</returns>
    ''' <remarks>By default, this method simply returns the existing error log and does not actually check anything.</remarks>
    Public Overridable Function TestIsExclusive(ByVal potential As Boolean,
                                     Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' The base test adds no entries, so only subclasses that override it can report problems
        ' with the flag.
        Return errLog
    End Function
    Public Overridable Function CheckHasOptionsOrVariables(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim hasOpts As Boolean = False
        ' When Options holds zero items, a NO_OPTS_OR_VARS warning is added, e.g. "Technology area
        ' X of ..." with the first letter raised because it starts the message; Owner is
        ' dereferenced, so this needs an owner still attached.
        If Options.Count = 0 AndAlso Not hasOpts Then
            LOGENTMGR.AddEntryIf(ERRS.NO_OPTS_OR_VARS, errLog, TMODriver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()), Owner.GetTypeAndIDString)
        End If

        Return errLog
    End Function
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' Reusing the log returned by the base keeps every check writing into the same log, in the
        ' order base, contents, exclusivity.
        errLog = MyBase.VerifyUsability(errLog)
        CheckHasOptionsOrVariables(errLog)
        CheckIsExclusive(errLog)

        Return errLog
    End Function
#End Region

#End Region

#End Region

#Region " IEntity Interface "
    ''' <summary>
    ''' Returns the type name of the option area.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property
#End Region

#Region " Owner "
    Public ReadOnly Property Owner() As IEntity
        Get
            Return myOwner
        End Get
    End Property
    ''' <summary>
    ''' WithEvents lets subclasses handle the owner's events with Handles clauses; setting it to
    ''' Nothing unhooks them.
    ''' </summary>
    Protected WithEvents myOwner As Common.Entities.IEntity
#End Region

#Region " Detach "
    Public Overrides Sub Detach()
        ' The owner is cleared before the base detach runs.
        myOwner = Nothing
        MyBase.Detach()
    End Sub
#End Region

#Region " Comparison Methods "
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim oTech As TechnologyArea = TryCast(obj, TechnologyArea)
        ' Delegates to the = operator, so object equality compares the base entity and the flag.
        Return oTech IsNot Nothing AndAlso Me = oTech
    End Function
    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        ' Identity short-cuts to True; a non-TechnologyArea or a differing flag fails before the
        ' id-mapped base comparison runs.
        If other Is Me Then Return True
        Dim oArea As TechnologyArea = TryCast(other, TechnologyArea)
        If oArea Is Nothing Then Return False
        If oArea._exclusive <> Me._exclusive Then Return False

        Return MyBase.Equals(other, idMap)
    End Function
    ''' <summary>
    ''' Same order as the id-mapped Equals, but ends in the base comparison that ignores GUIDs.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim oArea As TechnologyArea = TryCast(other, TechnologyArea)
        If oArea Is Nothing Then Return False
        If oArea._exclusive <> Me._exclusive Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function
    Public Shared Operator =(ByVal o1 As TechnologyArea, ByVal o2 As TechnologyArea) As Boolean
        ' The same reference, including both Nothing, is equal; otherwise the base Entity equality
        ' is checked first, then the flag.
        If o1 Is o2 Then Return True
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
        If o1._exclusive <> o2._exclusive Then Return False

        Return True
    End Operator
    Public Shared Operator <>(ByVal o1 As TechnologyArea, ByVal o2 As TechnologyArea) As Boolean
        Return Not (o1 = o2)
    End Operator
#End Region

#Region " Serialization Methods "
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Written after the base data under the key "IsExclusive", the same key Deserialize reads.
        into.AddBoolean("IsExclusive", Me.IsExclusive)
        Return errLog
    End Function
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Assigned to the field directly, bypassing undo and events; a missing key yields False,
        ' matching the constructors' default.
        Me._exclusive = from.ExtractBoolean("IsExclusive", False, errLog, Me.StringID, "")
        Return errLog
    End Function
#End Region

End Class
