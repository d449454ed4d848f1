Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs

''' <summary>
''' Represents an addition of a node into a microgrid design option where
''' lines are broken to place the given node.
''' </summary>
<TypeName("microgrid design option node insertion")>
Public Class MicrogridDesignOptionNodeInsertion
    Inherits MicrogridEntity

    ''' <summary>
    ''' Pre-defined warning/error messages for this class.
    ''' </summary>
    Private Enum ERRS
        ''' <summary>
        ''' Each value keys a prototype that is set in the shared constructor.
        ''' </summary>
        NO_NODE
        NO_LINE
        NEGATIVE_BREAK_PT
        BREAK_PT_TOO_LARGE
        UNOWNED
    End Enum

    ''' <summary>
    ''' This holds the IDs read by Deserialize, or taken from a copy in another microgrid, until
    ''' ResolveAllReferences maps them to objects.
    ''' </summary>
    Private Class ResolveData
        Public Property NodeID As Guid
        Public Property LineID As Guid
    End Class

    ''' <summary>
    ''' Raised just before the value of <see cref="Node"/> is to be changed.
    ''' </summary>
    Public Event ChangingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of IMicrogridNode))

    ''' <summary>
    ''' Raised just after the value of <see cref="Node"/> was changed.
    ''' </summary>
    Public Event AfterChangingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of IMicrogridNode))

    ''' <summary>
    ''' Raised just after the value of <see cref="Node"/> has changed, and the change was pushed onto the undo
    ''' stack, if applicable.
    ''' </summary>
    Public Event ChangedNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifiedValueWithUndoEventArgs(Of IMicrogridNode))

    ''' <summary>
    ''' Raised just after a change of the value of <see cref="Node"/> was aborted, prior to
    ''' attempting to change the value.
    ''' </summary>
    Public Event ChangeNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyValueCanceledEventArgs(Of IMicrogridNode))

    ''' <summary>
    ''' Raised just before the value of <see cref="Line"/> is to be changed.
    ''' </summary>
    Public Event ChangingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of Line))

    ''' <summary>
    ''' Raised just after the value of <see cref="Line"/> was changed.
    ''' </summary>
    Public Event AfterChangingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of Line))

    ''' <summary>
    ''' Raised just after the value of <see cref="Line"/> has changed, and the change was pushed onto the undo
    ''' stack, if applicable.
    ''' </summary>
    Public Event ChangedLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifiedValueWithUndoEventArgs(Of Line))

    ''' <summary>
    ''' Raised just after a change of the value of <see cref="Line"/> was aborted, prior to
    ''' attempting to change the value.
    ''' </summary>
    Public Event ChangeLineCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyValueCanceledEventArgs(Of Line))

    ''' <summary>
    ''' Raised just before the value of <see cref="BreakPoint"/> is to be changed.
    ''' </summary>
    Public Event ChangingBreakPoint As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Raised just after the value of <see cref="BreakPoint"/> was changed.
    ''' </summary>
    Public Event AfterChangingBreakPoint As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Raised just after the value of <see cref="BreakPoint"/> has changed, and the change was pushed onto the undo
    ''' stack, if applicable.
    ''' </summary>
    Public Event ChangedBreakPoint As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Raised just after a change of the value of <see cref="BreakPoint"/> was aborted, prior to
    ''' attempting to change the value.
    ''' </summary>
    Public Event ChangeBreakPointCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOptionNodeInsertion, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Passing Type.EmptyTypes selects the parameterless property. Each of Node, Line and
    ''' BreakPoint also has an overload that takes an IUndoPack, and without the empty type list
    ''' the lookup would be ambiguous. The string must match the property name, or the lookup
    ''' returns Nothing.
    ''' </summary>
    Private Shared ReadOnly NODE_PROP As System.Reflection.PropertyInfo =
        GetType(MicrogridDesignOptionNodeInsertion).GetProperty("Node", Type.EmptyTypes)

    Private Shared ReadOnly LINE_PROP As System.Reflection.PropertyInfo =
        GetType(MicrogridDesignOptionNodeInsertion).GetProperty("Line", Type.EmptyTypes)

    ''' <summary>
    ''' BREAK_PT_TAG is a Const, so it can be used here even though it is declared further down.
    ''' </summary>
    Private Shared ReadOnly BREAK_PT_PROP As System.Reflection.PropertyInfo =
        GetType(MicrogridDesignOptionNodeInsertion).GetProperty(BREAK_PT_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Contains all of the event log entry info for this type.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) =
        New LogEntryManager(Of Integer)(GetType(MicrogridDesignOptionNodeInsertion), False)
    ''' <summary>
    ''' The shared constructor fills in every ERRS prototype before any instance logs an entry.
    ''' </summary>
    Shared Sub New()
        With LOGENTMGR
            .Prototype(ERRS.NO_LINE) =
                MakePrototype(LogCategories.Error,
                              "{0} does not have a line assigned.",
                              "A line must assigned to a node insertion.  Breaking lines is the only " &
                                  "means of inserting a node.",
                              "The type and name of this node insertion definition.")

            .Prototype(ERRS.NO_NODE) =
                MakePrototype(LogCategories.Error,
                              "{0} does not have a node assigned.",
                              "A node must assigned to a node insertion.  The specified node is what will be " &
                                  "inserted at the specified location along the specified line.",
                              "The type and name of this node insertion definition.")

            .Prototype(ERRS.NEGATIVE_BREAK_PT) =
                MakePrototype(LogCategories.Error,
                              "{0} has a negative break point.",
                              "The break point is the distance along the specified line at which the node " &
                                  "insertion will occur.  It cannot be a negative number.",
                              "The type and name of this node insertion definition.")

            .Prototype(ERRS.BREAK_PT_TOO_LARGE) =
                MakePrototype(LogCategories.Error,
                              "{0} has a break location larger than the length of the specified line ({1}).",
                              "The break point is the distance along the specified line at which the node " &
                                  "insertion will occur.  It cannot be greater than the length of the line.",
                              "The type and name of this node insertion definition.",
                              "The length of the specified line.")

            .Prototype(ERRS.UNOWNED) =
                MakePrototype(LogCategories.Error,
                              "{0} is not part of a microgrid design option.",
                              "This can happen when a node insertion is created but not explicitly added to " &
                                  "a microgrid design option.",
                              "The type and name of the this node insertion.")
            .AssertEntityType(GetType(MicrogridDesignOptionNodeInsertion))
        End With
    End Sub

    ''' <summary>
    ''' ID tag used to refer to <see cref="Node"/> during serialization.
    ''' </summary>
    Public Const NODE_ID_TAG As String = "NodeID"

    ''' <summary>
    ''' ID tag used to refer to <see cref="Line"/> during serialization.
    ''' </summary>
    Public Const LINE_ID_TAG As String = "LineID"

    ''' <summary>
    ''' ID tag used to refer to <see cref="BreakPoint"/> during serialization.
    ''' </summary>
    Public Const BREAK_PT_TAG As String = "BreakPoint"

    ''' <summary>
    ''' Stores the value of <see cref="Line"/>.
    ''' </summary>
    Private WithEvents myLine As Line

    ''' <summary>
    ''' Stores the value of <see cref="Node"/>.
    ''' </summary>
    Private WithEvents myNode As IMicrogridNode

    ''' <summary>
    ''' Stores the value of <see cref="BreakPoint"/>.
    ''' </summary>
    Private _breakPt As Double

    ''' <summary>
    ''' Stores data used to resolve references during de-serialization.
    ''' </summary>
    Private _resDat As ResolveData

    ''' <summary>
    ''' Specifies the distance along <see cref="Line"/> from its first node at which to insert
    ''' <see cref="Node"/>.
    ''' </summary>
    <EventAffiliatedValue()>
    <Description("The distance along the line from the first node at which to break the line and insert the node.")>
    Public Property BreakPoint As Double
        Get
            Return _breakPt
        End Get
        Set(value As Double)
            ' The plain setter goes through the undoable overload, so the change events, the
            ' undo record and the ChangingBreakPoint cancellation all still apply.
            Me.BreakPoint(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property BreakPoint(undos As IUndoPack) As Double
        Set(value As Double)
            ' _breakPt is passed as the old value for the undo record and for
            ' BuildChangeDescription.
            UndoManager.ExecuteUndoablePropertyChange(Me, BREAK_PT_TAG, _breakPt, value,
                                                      ChangingBreakPointEvent, AfterChangingBreakPointEvent,
                                                      ChangedBreakPointEvent, ChangeBreakPointCanceledEvent,
                                                      AddressOf MyBase.RaisePropertyChanged, BREAK_PT_PROP,
                                                      "break point change",
                                                      Common.Entities.UtilFuncs.BuildChangeDescription("Break Point", Me, _breakPt, value),
                                                      undos, Nothing, True)
        End Set
    End Property

    Public Shared ReadOnly Property BreakPointDescription As String
        Get
            Return GetDisplayValue(GetType(MicrogridDesignOptionNodeInsertion), BREAK_PT_TAG)
        End Get
    End Property

    Public Overridable Function CheckBreakPoint(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Zero is allowed; it places the node at the line's first node.
        If _breakPt < 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_BREAK_PT, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()))
        End If

        ' The upper bound is checked only when a line is assigned; a missing line is reported
        ' by CheckHasLine instead. Both ends are inclusive. For a line of length 120, break
        ' points of 0 and 120 pass, while 150 logs BREAK_PT_TOO_LARGE with 120 as the second
        ' argument.
        If myLine IsNot Nothing AndAlso _breakPt > myLine.Length Then
            LOGENTMGR.AddEntryIf(ERRS.BREAK_PT_TOO_LARGE, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()), myLine.Length)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Specifies the line along which <see cref="Node"/> is installed.
    ''' </summary>
    <EventAffiliatedValue()>
    <Description("The line that is broken by this node insertion.")>
    Public Property Line As Line
        Get
            Return myLine
        End Get
        Set(value As Line)
            ' The plain setter goes through the undoable overload, so the change events and
            ' the undo record still apply to Line.
            Me.Line(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property Line(undos As IUndoPack) As Line
        Set(value As Line)
            ' The literal "Line" must match the property name that LINE_PROP is looked up by.
            UndoManager.ExecuteUndoablePropertyChange(Me, "Line", myLine, value,
                                                      ChangingLineEvent, AfterChangingLineEvent,
                                                      ChangedLineEvent, ChangeLineCanceledEvent,
                                                      AddressOf MyBase.RaisePropertyChanged, LINE_PROP,
                                                      "line change",
                                                      Common.Entities.UtilFuncs.BuildChangeDescription("Line", Me, myLine, value),
                                                      undos, Nothing, True)
        End Set
    End Property

    Public Shared ReadOnly Property LineDescription As String
        Get
            Return GetDisplayValue(GetType(MicrogridDesignOptionNodeInsertion), "Line")
        End Get
    End Property

    Public Overridable Function CheckHasLine(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If myLine Is Nothing Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_LINE, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()))
        Return errLog
    End Function

    ''' <summary>
    ''' Specifies the object to be inserted, breaking the current line.
    ''' </summary>
    <EventAffiliatedValue()>
    <Description("The object that will be inserted, breaking the line.")>
    Public Property Node As IMicrogridNode
        Get
            Return myNode
        End Get
        Set(value As IMicrogridNode)
            ' The plain setter goes through the undoable overload, so the change events and
            ' the undo record still apply to Node.
            Me.Node(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property Node(undos As IUndoPack) As IMicrogridNode
        Set(value As IMicrogridNode)
            ' The literal "Node" must match the property name that NODE_PROP is looked up by.
            UndoManager.ExecuteUndoablePropertyChange(Me, "Node", myNode, value,
                                                      ChangingNodeEvent, AfterChangingNodeEvent,
                                                      ChangedNodeEvent, ChangeNodeCanceledEvent,
                                                      AddressOf MyBase.RaisePropertyChanged, NODE_PROP,
                                                      "node change",
                                                      Common.Entities.UtilFuncs.BuildChangeDescription("Node", Me, myNode, value),
                                                      undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' An insertion can only live in a design option, so installing it straight into a
    ''' microgrid is always refused.
    ''' </summary>
    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a design option node insertion directly " &
                                       "into a microgrid.")
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        UtilFuncs.InstallMicrogridEntity(Me, into, "Microgrid Design Option Node Insertion", undos)
    End Sub

    Public Shared ReadOnly Property NodeDescription As String
        Get
            Return GetDisplayValue(GetType(MicrogridDesignOptionNodeInsertion), "Node")
        End Get
    End Property

    Public Overridable Function CheckHasNode(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If myNode Is Nothing Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_NODE, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()))
        Return errLog
    End Function

#Region "Missing Entry Functions"

    ''' <summary>
    ''' The base prototypes are added first, then this type's.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' This is a Shared method, so it uses Shadows rather than Overrides.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Common.Entities.Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the name of this type.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Creates and returns a deep-copy of this object.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MicrogridDesignOptionNodeInsertion(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates and returns a deep-copy of this object where is added into the microgrid also given.
    ''' </summary>
    Public Overrides Function Clone(ByVal forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
        Return New MicrogridDesignOptionNodeInsertion(Me, forMG, copyUID)
    End Function

    ''' <summary>
    ''' Returns the first design option whose NodeInsertions contains this instance, or Nothing
    ''' if none does. The search is linear over Microgrid.DesignOptions and requires Microgrid
    ''' to be set.
    ''' </summary>
    Public Overridable ReadOnly Property ComplexOption As IComplexOption
        Get
            For Each onMe In Microgrid.DesignOptions
                If onMe.NodeInsertions.Contains(Me) Then Return onMe
            Next
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property IsInComplexOption As Boolean
        Get
            Return ComplexOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Being owned means being listed in some design option's NodeInsertions. An insertion that
    ''' was created but never added there is logged as UNOWNED.
    ''' </summary>
    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If Not IsInComplexOption Then
            LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()))
            Return errLog
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' All three checks write into the same log, so every problem is reported at once instead
    ''' of stopping at the first one.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' The returned log is ignored, because the checks add their entries to errLog, the
        ' same log instance.
        CheckBreakPoint(errLog)
        CheckHasLine(errLog)
        CheckHasNode(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Determines whether this object contains the same reference as <paramref name="obj"/>.
    ''' </summary>
    ''' <param name="obj">The object of interest.</param>
    ''' <returns>True if this object contains the same reference as <paramref name="obj"/> and
    ''' false if not.</returns>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' See if references are the same.
        If obj Is Me Then Return True

        ' If the references are not the same but these can be cast to the same concrete
        ' type then check for item by item equality
        Return TypeOf obj Is MicrogridDesignOptionNodeInsertion AndAlso
                Me = DirectCast(obj, MicrogridDesignOptionNodeInsertion)
    End Function

    ''' <summary>
    ''' Determines whether this object is "equal to" <paramref name="other"/> (both are the same
    ''' or one was cloned from the other).
    ''' </summary>
    ''' <param name="other">The object to compare to this one.</param>
    ''' <returns>True if this is "equal to" <paramref name="other"/> and false if not.</returns>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False

        Dim o As MicrogridDesignOptionNodeInsertion = TryCast(other, MicrogridDesignOptionNodeInsertion)
        If o Is Nothing Then Return False

        ' Break points are compared with exact Double equality. For example, 0.1 + 0.2 and 0.3
        ' are not equal, so break points computed in different ways can make otherwise
        ' identical insertions unequal.
        Return _breakPt = o._breakPt AndAlso
                Common.Entities.UtilFuncs.EqualsMaybeNull(myLine, o.myLine, idMap) AndAlso
                Common.Entities.UtilFuncs.EqualsMaybeNull(Of IEntity, IEntity)(CType(myNode, IEntity), CType(o.myNode, IEntity), idMap)
    End Function

    ''' <summary>
    ''' Determines whether this object's properties all have the same values as the corresponding
    ''' property values in <paramref name="other"/>, ignoring GUID.
    ''' </summary>
    ''' <param name="other">The object to test for property equality.  This cannot be nothing.</param>
    ''' <returns>True if this object's properties all have the same values as the corresponding
    ''' property values in <paramref name="other"/> and false otherwise.</returns>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim o As MicrogridDesignOptionNodeInsertion = TryCast(other, MicrogridDesignOptionNodeInsertion)
        If o Is Nothing Then Return False

        ' As in Equals, the break point needs an exact Double match, while the line and node
        ' are compared ignoring their GUIDs.
        Return _breakPt = o._breakPt AndAlso
                NonGUIDEqualsMaybeNull(myLine, o.myLine) AndAlso
                NonGUIDEqualsMaybeNull(myNode, o.myNode)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As MicrogridDesignOptionNodeInsertion,
                                       ByVal o2 As MicrogridDesignOptionNodeInsertion) As Boolean
        ' See if references are the same.
        If o1 Is o2 Then Return True

        ' If the references are not the same, they might still be equal if one was derived from the
        ' other or vice versa
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

        ' By now, we know that, indeed, both arguments reference the same type or the same object or are both Nothing
        Return o1._breakPt = o2._breakPt AndAlso
                EqualsMaybeNull(o1.myLine, o2.myLine, Nothing) AndAlso
                EqualsMaybeNull(o1.myNode, o2.myNode, Nothing)
    End Operator

    Public Overloads Shared Operator <>(o1 As MicrogridDesignOptionNodeInsertion,
                                        o2 As MicrogridDesignOptionNodeInsertion) As Boolean
        ' VB requires <> to be defined together with =; this is simply its negation.
        Return Not o1 = o2
    End Operator

    ''' <summary>
    ''' Serializes this object into the given output data and returns an instance of
    ''' <see cref="Log"/> specifying any issues that occurred.
    ''' </summary>
    ''' <param name="typeTag">The tag or root name to give to the serialized data.</param>
    ''' <param name="into">The output tree node into which to serialize this object's data.</param>
    ''' <param name="forAppVersion">Specifies the version of program for which the output data
    ''' should be formatted.</param>
    ''' <param name="errLog">Any issues that occurred are added to this log, and if this is
    ''' nothing, a new instance is created.</param>
    ''' <returns>An instance of <see cref="Log"/> specifying any issues that occurred during
    ''' serialization.</returns>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' An unset node or line is written as Guid.Empty. On load, FindNode and FindLine
        ' return Nothing for Guid.Empty, so an unset reference stays unset.
        into.AddGuid(NODE_ID_TAG, If(myNode Is Nothing, Guid.Empty, myNode.GUID))
        into.AddGuid(LINE_ID_TAG, If(myLine Is Nothing, Guid.Empty, myLine.GUID))
        into.AddDouble(BREAK_PT_TAG, _breakPt)
        Return errLog
    End Function

    ''' <summary>
    ''' Deserializes data in <paramref name="from"/> into this object and returns an instance of
    ''' <see cref="Log"/> specifying any issues that occurred.
    ''' </summary>
    ''' <param name="typeTag">The tag or root name that was given to the serialized data.</param>
    ''' <param name="from">The input tree node containing this object's serialized data.</param>
    ''' <param name="forAppVersion">Specifies the version of program from which the input data
    ''' should be interpreted.</param>
    ''' <param name="errLog">Any issues that occurred are added to this log, and if this is
    ''' nothing, a new instance is created.</param>
    ''' <returns>An instance of <see cref="Log"/> specifying any issues that occurred during
    ''' de-serialization.</returns>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Only IDs are kept at this point. The objects are looked up later in
        ' ResolveAllReferences.
        _resDat = New ResolveData()
        With _resDat
            ' LineID and NodeID go into _resDat rather than myLine and myNode. Until
            ' ResolveAllReferences runs, Line and Node keep whatever value they had before
            ' loading.
            .LineID = ExtractGuid(from, LINE_ID_TAG, StringID)
            .NodeID = ExtractGuid(from, NODE_ID_TAG, StringID)
        End With

        ' A missing tag loads as 0.0. A stored negative value is loaded as is and is reported
        ' only by CheckBreakPoint.
        _breakPt = ExtractDouble(from, BREAK_PT_TAG, 0.0, errLog, StringID, "")

        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' If there is no microgrid to search, the pending IDs are kept so that a later call
        ' can resolve them. When there is nothing pending, for example after a same-microgrid
        ' copy, the existing references are left alone.
        If _resDat Is Nothing OrElse myMicrogrid Is Nothing Then Return

        With _resDat
            ' The properties of _resDat are passed ByRef, so VB copies the cleared ID back
            ' into NodeID and LineID on return. A found reference leaves an empty ID behind. A
            ' reference that is not found sets the field to Nothing and leaves the ID in
            ' place.
            myNode = FindNode(.NodeID)
            myLine = FindLine(.LineID)

            ' The pending data is dropped only when both IDs have been cleared. That happens
            ' when both were found, or both were empty to begin with. If either lookup failed,
            ' the data is kept.
            If .NodeID = Guid.Empty AndAlso .LineID = Guid.Empty Then _resDat = Nothing
        End With
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If _resDat Is Nothing Then Return errLog

        Return errLog
    End Function

    ''' <summary>
    ''' The search order is microgrid nodes, busses with their equipment, switches,
    ''' transformers, and then design options. The first match wins. When the item is found, the
    ''' caller's id is set to Guid.Empty, and ResolveAllReferences uses that as the success
    ''' signal.
    ''' </summary>
    Private Function FindNode(ByRef id As Guid) As IMicrogridNode
        If id = Guid.Empty Then Return Nothing

        With myMicrogrid
            Dim rID = .ResolveID(id)
            ' rID is passed ByRef and is cleared only on a hit. The check after each lookup
            ' relies on that cleared ID rather than on the returned value.
            Dim rv As IMicrogridNode = FindNode(Of MDT.Node)(rID, .Nodes)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(rID, .Busses)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Switch)(rID, .Switches)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Transformer)(rID, .Transformers)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            ' The unmapped id is passed here, not rID, because each design option applies its
            ' own ResolveID to it.
            rv = FindNode(id, .DesignOptions)
            If id = Guid.Empty Then Return rv
        End With

        Return Nothing
    End Function

    ''' <summary>
    ''' When the item is not found, this returns Nothing and leaves id untouched, so the caller
    ''' moves on to the next collection.
    ''' </summary>
    Private Function FindNode(Of NodeT As IMicrogridNode) _
                             (ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, NodeT)) As NodeT
        If id = Guid.Empty Then Return Nothing

        Dim assoc As NodeT = Nothing
        If Not inSet.TryGetItem(id, assoc) Then Return Nothing
        id = Guid.Empty
        Return assoc
    End Function

    ''' <summary>
    ''' A direct bus match is tried first. Otherwise the search goes through each bus's
    ''' equipment, using the ID as mapped by that bus's ResolveID. The original id is handed to
    ''' every bus, so one bus's mapping never affects the next.
    ''' </summary>
    Private Function FindNode(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, Bus)) _
                             As IMicrogridNode
        If id = Guid.Empty Then Return Nothing

        Dim assoc As Bus = Nothing
        If inSet.TryGetItem(id, assoc) Then
            ' For a Guid, Nothing is Guid.Empty, so this marks success the same way the other
            ' branches do.
            id = Nothing
            Return assoc
        End If

        For Each onBus In inSet
            Dim rID = onBus.ResolveID(id)

            Dim rv As IMicrogridNode = FindNode(Of Battery)(rID, onBus.Batteries)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Inverter)(rID, onBus.Inverters)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of NaturalGasGenerator)(rID, onBus.NaturalGasGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of DieselGenerator)(rID, onBus.DieselGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of PropaneGenerator)(rID, onBus.PropaneGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of WindGenerator)(rID, onBus.WindGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of HydroGenerator)(rID, onBus.HydroGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of SolarGenerator)(rID, onBus.SolarGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.ILoadSection)(rID, onBus.LoadSections)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.UninterruptiblePowerSupply) _
                    (rID, onBus.UninterruptiblePowerSupplies)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If
        Next

        Return Nothing
    End Function

    Private Function FindNode(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, MicrogridDesignOption)) _
                             As IMicrogridNode
        If id = Guid.Empty Then Return Nothing
        For Each onMe In inSet
            Dim rID = onMe.ResolveID(id)

            Dim rv As IMicrogridNode = FindNode(Of MDT.Node)(rID, onMe.Nodes)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Switch)(rID, onMe.Switches)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Transformer)(rID, onMe.Transformers)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            ' BusOptions is keyed by Bus rather than Guid, so the overload below handles it.
            ' The option's unmapped id is passed, and each bus option maps it itself.
            rv = FindNode(id, onMe.BusOptions)
            If id = Guid.Empty Then Return rv
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The collection is keyed by Bus, so no key lookup by ID is possible. The bus is matched
    ''' by comparing its GUID with the mapped ID.
    ''' </summary>
    Private Function FindNode(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Bus, BusDesignOption)) _
                             As IMicrogridNode
        If id = Guid.Empty Then Return Nothing
        For Each bdo In inSet
            Dim rID = bdo.ResolveID(id)
            If bdo.Bus IsNot Nothing AndAlso bdo.Bus.GUID = rID Then
                id = Guid.Empty
                Return bdo.Bus
            End If

            Dim rv As IMicrogridNode = FindNode(Of Battery)(rID, bdo.Batteries)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.Inverter)(rID, bdo.Inverters)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of NaturalGasGenerator)(rID, bdo.NaturalGasGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of DieselGenerator)(rID, bdo.DieselGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of PropaneGenerator)(rID, bdo.PropaneGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of WindGenerator)(rID, bdo.WindGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of HydroGenerator)(rID, bdo.HydroGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of SolarGenerator)(rID, bdo.SolarGenerators)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.ILoadSection)(rID, bdo.LoadSections)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            rv = FindNode(Of MDT.UninterruptiblePowerSupply) _
                    (rID, bdo.UninterruptiblePowerSupplies)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Lines are searched in the microgrid first, then in each design option. As with nodes, a
    ''' cleared id signals success.
    ''' </summary>
    Private Function FindLine(ByRef id As Guid) As Line
        If id = Guid.Empty Then Return Nothing

        With myMicrogrid
            Dim rID = .ResolveID(id)
            Dim rv = FindLine(rID, .Lines)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If

            ' The unmapped id is passed because each design option maps it with its own
            ' ResolveID.
            rv = FindLine(id, .DesignOptions)
            If id = Guid.Empty Then Return rv
        End With

        Return Nothing
    End Function

    ''' <summary>
    ''' Design options are searched in collection order, and the first one holding the line
    ''' wins.
    ''' </summary>
    Private Function FindLine(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, MicrogridDesignOption)) _
                             As Line
        If id = Guid.Empty Then Return Nothing
        Dim rv As Line = Nothing
        For Each msg In inSet
            Dim rID = msg.ResolveID(id)

            rv = FindLine(rID, msg.Lines)
            If rID = Guid.Empty Then
                id = Guid.Empty
                Return rv
            End If
        Next

        Return Nothing
    End Function

    Private Function FindLine(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, Line)) As Line
        If id = Guid.Empty Then Return Nothing

        Dim rv As Line = Nothing
        If Not inSet.TryGetItem(id, rv) Then Return Nothing
        id = Guid.Empty
        Return rv
    End Function

    Private Sub me_ChangingBreakPoint(sender As MicrogridDesignOptionNodeInsertion,
                                      args As ModifyingValueEventArgs(Of Double)) _
                                      Handles Me.ChangingBreakPoint
        ' Only negative values are rejected here. The check against the line length happens in
        ' CheckBreakPoint. Deserialize writes _breakPt directly and does not go through this
        ' handler.
        If args.NewValue < 0 Then _
            args.CancelWithReason("Node insertion break points must be non-negative and no larger than the " &
                                      "length of the associated line.", LogCategories.Error)
    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="MicrogridDesignOptionNodeInsertion"/>.
    ''' </summary>
    ''' <param name="mg">The microgrid to which this entity belongs.</param>
    Public Sub New(ByVal mg As Microgrid)
        Me.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="MicrogridDesignOptionNodeInsertion"/> with the
    ''' specified <paramref name="name"/>.
    ''' </summary>
    ''' <param name="mg">The microgrid to which this entity belongs.</param>
    ''' <param name="name">The new name.</param>
    Public Sub New(ByVal mg As Microgrid, ByVal name As String)
        MyBase.New(mg, name, True, True)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="MicrogridDesignOptionNodeInsertion"/>
    ''' that is a deep copy of <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The original instance to copy.</param>
    ''' <param name="copyUID">True if the <see cref="IUniquelyIdentified.UID"/> should be copied from
    ''' <paramref name="copy"/> to the new instance and false if not.</param>
    Public Sub New(ByVal copy As MicrogridDesignOptionNodeInsertion, Optional copyUID As Boolean = False)
        ' The copy stays in the source's own microgrid, so the constructor below takes its
        ' same-microgrid branch.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="MicrogridDesignOptionNodeInsertion"/>
    ''' that is a deep copy of <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The original instance to copy.</param>
    ''' <param name="forMG">The microgrid to which the new instance should belong.</param>
    ''' <param name="copyUID">True if the <see cref="IUniquelyIdentified.UID"/> should be copied from
    ''' <paramref name="copy"/> to the new instance and false if not.</param>
    Public Sub New(ByVal copy As MicrogridDesignOptionNodeInsertion, ByVal forMG As Microgrid,
                   Optional copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)

        ' This compares against the copied line's microgrid, not copy.Microgrid, unless the
        ' copy has no line. A missing line or node is kept as an empty ID.
        If forMG Is If(copy.myLine Is Nothing, copy.Microgrid, copy.myLine.Microgrid) Then
            ' Same microgrid, so re-use
            myLine = copy.myLine
            myNode = copy.myNode
        Else
            ' In a different microgrid, the copied objects do not belong to forMG. Only their
            ' IDs are kept, and ResolveAllReferences later looks them up in forMG.
            _resDat = New ResolveData() With {
                .LineID = If(copy.myLine Is Nothing, Guid.Empty, copy.myLine.GUID),
                .NodeID = If(copy.myNode Is Nothing, Guid.Empty, copy.myNode.GUID)}
        End If

        ' The break point is copied as is, with no change events and no undo record.
        _breakPt = copy._breakPt
    End Sub

#End Region

End Class
