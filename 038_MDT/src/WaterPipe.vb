' Models a pipe in a water network as an undoable, event-raising entity that joins two water nodes
' and carries a length and an initial simulation status. Each public setter goes through the undo
' manager, and the resulting Changed events drive automatic renaming of default-named pipes.
' Serialization writes node GUIDs, plus any blank placeholder nodes as children. Deserialize and
' the copy constructors stash those GUIDs in a private ResolveData. ResolveAllReferences must run
' afterwards to turn the GUIDs back into node objects from the owning network, its microgrid
' busses or its design options. Removal events from the network and its design options swap a
' removed endpoint for a blank node at the same location.
Option Strict On
Option Explicit On
Option Infer On

Imports MDT.ComponentCollections
Imports LocationTools
Imports DRANONO
Imports TMODesign
Imports Common
Imports Common.Clones
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Utilities
Imports Common.Serialization
Imports Common.DataManagement
Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' The TypeName attribute supplies the human-readable type name that the TypeName property obtains
''' through GetTypeName.
''' </summary>
<TypeName("water pipe")>
Public Class WaterPipe
    Inherits SpecifiedUnreliableFragileWaterEntity(Of WaterPipeSpec)
    Implements IGridComponent

#Region "Events"

    ''' <summary>
    ''' Each editable property has a group of four events: changing, after-changing, changed with
    ''' undo data, and canceled. The whole group is handed to ExecuteUndoablePropertyChange in one
    ''' call. This class itself listens to ChangedFirstNode and ChangedSecondNode to rebuild default
    ''' names.
    ''' </summary>
    Public Event ChangingFirstNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of IWaterNode))

    Public Event AfterChangingFirstNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of IWaterNode))

    Public Event ChangedFirstNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifiedValueWithUndoEventArgs(Of IWaterNode))

    Public Event ChangeFirstNodeCanceled As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyValueCanceledEventArgs(Of IWaterNode))

    Public Event ChangingSecondNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of IWaterNode))

    Public Event AfterChangingSecondNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of IWaterNode))

    Public Event ChangedSecondNode As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifiedValueWithUndoEventArgs(Of IWaterNode))

    Public Event ChangeSecondNodeCanceled As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyValueCanceledEventArgs(Of IWaterNode))

    Public Event ChangingLength As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of Double))

    Public Event AfterChangingLength As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of Double))

    Public Event ChangedLength As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifiedValueWithUndoEventArgs(Of Double))

    Public Event ChangeLengthCanceled As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingInitialStatus As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of WaterPipe.Status))

    Public Event AfterChangingInitialStatus As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyingValueEventArgs(Of WaterPipe.Status))

    Public Event ChangedInitialStatus As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifiedValueWithUndoEventArgs(Of WaterPipe.Status))

    Public Event ChangeInitialStatusCanceled As Global.Common.Events.UtilFuncs.EventHandler(Of WaterPipe, ModifyValueCanceledEventArgs(Of WaterPipe.Status))


#End Region

#Region "Constants"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless FirstNode property. Two properties share that name
    ''' (one takes an undo pack), so a lookup by name alone would be ambiguous. The same holds for
    ''' the other three PropertyInfo fields.
    ''' </summary>
    Private Shared ReadOnly FIRSTNODE_PROP As System.Reflection.PropertyInfo =
        GetType(WaterPipe).GetProperty("FirstNode", Type.EmptyTypes)

    Private Shared ReadOnly SECONDNODE_PROP As System.Reflection.PropertyInfo =
        GetType(WaterPipe).GetProperty("SecondNode", Type.EmptyTypes)

    Private Shared ReadOnly LENGTH_PROP As System.Reflection.PropertyInfo =
        GetType(WaterPipe).GetProperty(LENGTH_TAG, Type.EmptyTypes)

    Private Shared ReadOnly INITIAL_STATUS_PROP As System.Reflection.PropertyInfo =
        GetType(WaterPipe).GetProperty(INITIAL_STATUS_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' The tag constants are the archive keys used by Serialize and Deserialize, so renaming one
    ''' breaks reading of files written under the old key.
    ''' </summary>
    Private Const FIRST_NODE_ID_TAG As String = "FirstNodeID"

    Private Const SECOND_NODE_ID_TAG As String = "SecondNodeID"

    Private Const LENGTH_TAG As String = "Length"

    Private Const INITIAL_STATUS_TAG As String = "InitialStatus"

    ''' <summary>
    ''' The {0} placeholder receives the length unit when LengthDescription formats this text.
    ''' </summary>
    Public Const LENGTH_DESC As String = "The total length of this pipe ({0})."


#End Region


#Region "Logging"

    ''' <summary>
    ''' Stored in archives as its Int32 value (Open = 0, Closed = 1, CV = 2), so reordering members
    ''' changes the meaning of saved data. Deserialize falls back to 0, which is Open.
    ''' </summary>
    Public Enum Status
        Open
        Closed
        CV
    End Enum

    ''' <summary>
    ''' Keys for the log entry prototypes registered in the shared constructor and raised by the
    ''' Check and Test methods.
    ''' </summary>
    Private Enum ERRS As Integer
        MISSING_FIRST_NODE
        MISSING_SECOND_NODE
        SAME_NODE
        NEGATIVE_LENGTH
        ZERO_LENGTH
    End Enum

#End Region

#Region "Fields"

    ''' <summary>
    ''' A single shared manager holds the prototypes for every pipe; instances only add entries
    ''' through it.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterPipe), False)

    ''' <summary>
    ''' Filled once in the shared constructor and returned as-is by ControlAttributes for every
    ''' instance.
    ''' </summary>
    Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute()

    ''' <summary>
    ''' Matches a remainder made only of optional whitespace followed by optional digits.
    ''' IsDefaultNamed uses it so that a default name followed by a numeric suffix such as " 3"
    ''' still counts as default.
    ''' </summary>
    Private Shared ReadOnly END_INT_RX As New Regex("^\s*\d*$")

    ''' <summary>
    ''' Declared WithEvents so that removal of a pipe specification from the driver reaches
    ''' myDriver_RemovedPipeSpecification.
    ''' </summary>
    Protected WithEvents myDriver As Driver

    ''' <summary>
    ''' Holds endpoint GUIDs between Deserialize, or a copy constructor, and ResolveAllReferences.
    ''' It is Nothing once both endpoints have been found or when nothing is pending.
    ''' </summary>
    Private _resDat As ResolveData

#Region "Operational Data"

    ''' <summary>
    ''' Declared WithEvents, so assigning this field, including through ResetFirstNode, moves the
    ''' ChangedStringID subscription to the new node. Only the current first node can trigger a
    ''' rename.
    ''' </summary>
    Private WithEvents myFirstNode As IWaterNode

    Private WithEvents mySecondNode As IWaterNode

    ''' <summary>
    ''' Expressed in the length unit of the owning network's unit system; ConvertAllUnits rewrites
    ''' it when that system changes.
    ''' </summary>
    Private _length As Double

    ''' <summary>
    ''' Holds the initial status for this pipe for simulations.
    ''' </summary>
    Private _initStatus As Status

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides the typename for this element.
    ''' </summary>
    ''' <returns>The name of the type of this object.</returns>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Adds length and both endpoints to the property grid. Endpoints appear by StringID, which the
    ''' null-conditional turns into Nothing when a node is missing, and they are labelled with the
    ''' node's type and ID.
    ''' </summary>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        pe.AddSubProperty(LENGTH_TAG, Length, "Basic Properties", "", PropertyEntry.LENGTH_STYLE, vbNullString, vbNullString)
        pe.addSubProperty("From Node", CType(FirstNode, IStringIdentified)?.StringID, "Connectivity", "", , EachWordUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(FirstNode)))
        pe.addSubProperty("To Node", CType(SecondNode, IStringIdentified)?.StringID, "Connectivity", "", , EachWordUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(SecondNode)))
    End Sub

    Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As WaterPipeSpec
        Return Nothing
    End Function

    ''' <summary>
    ''' Both the null specification and the list of candidates come from the shared Driver instance,
    ''' not from the pipe.
    ''' </summary>
    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullWaterPipeSpec
        End Get
    End Property


    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.WaterPipeSpecifications
        End Get
    End Property

#Region "From Node"

    ''' <summary>
    ''' Gets or sets the object from which this pipe originates.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The object from which this pipe originates.")>
    Public Property FirstNode As IWaterNode
        Get
            Return Me.myFirstNode
        End Get
        Set(value As IWaterNode)
            ' The parameterless setter wraps the change in a fresh, unnamed undo pack; use the
            ' indexed overload to group this change with others.
            FirstNode(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' ResetFirstNode is the setter delegate the undo manager uses to write the field. The change
    ''' description is built from the old and new node before the write happens.
    ''' </summary>
    Public WriteOnly Property FirstNode(undos As IUndoPack) As IWaterNode
        Set(value As IWaterNode)
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, "FirstNode", Me.myFirstNode, value,
                                                         Sub(v) Me.ResetFirstNode(v),
                                                         Me.ChangingFirstNodeEvent, Me.AfterChangingFirstNodeEvent, Me.ChangedFirstNodeEvent, Me.ChangeFirstNodeCanceledEvent,
                                                         AddressOf Me.RaisePropertyChanged, FIRSTNODE_PROP,
                                                         "first node change", Common.Entities.UtilFuncs.BuildChangeDescription("First Node", Me, myFirstNode, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Reads the display text registered for FirstNode, here the Description attribute text.
    ''' </summary>
    Public Shared ReadOnly Property FirstNodeDescription As String
        Get
            Return GetDisplayValue(GetType(WaterPipe), NameOf(FirstNode))
        End Get
    End Property

#End Region

#Region "To Node"

    ''' <summary>
    ''' Gets or set the object upon which this pipe terminates.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The object upon which this pipe terminates.")>
    Public Property SecondNode As IWaterNode
        Get
            Return Me.mySecondNode
        End Get
        Set(value As IWaterNode)
            Me.SecondNode(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property SecondNode(undos As IUndoPack) As IWaterNode
        Set(value As IWaterNode)
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, "SecondNode", Me.mySecondNode, value,
                                                         Sub(v) Me.ResetSecondNode(v),
                                                         Me.ChangingSecondNodeEvent, Me.AfterChangingSecondNodeEvent, Me.ChangedSecondNodeEvent, Me.ChangeSecondNodeCanceledEvent,
                                                         AddressOf Me.RaisePropertyChanged, SECONDNODE_PROP,
                                                         "second node change", Common.Entities.UtilFuncs.BuildChangeDescription("Second Node", Me, mySecondNode, value), undos, Nothing, True)
        End Set
    End Property

    Public Shared ReadOnly Property SecondNodeDescription As String
        Get
            Return GetDisplayValue(GetType(WaterPipe), NameOf(SecondNode))
        End Get
    End Property

#End Region

#Region "Other Node"

    ''' <summary>
    ''' Returns the endpoint opposite the given one. Any node that is not the first node, including
    ''' an unrelated node or Nothing, yields the first node. Example: endpoints J1 and J2 with J7
    ''' passed gives J1; J1 passed gives J2.
    ''' </summary>
    Public Property OtherNode(otherThan As IWaterNode) As IWaterNode
        Get
            If otherThan IsNot Me.myFirstNode Then Return Me.myFirstNode
            Return Me.mySecondNode
        End Get
        Set(value As IWaterNode)
            Me.OtherNode(otherThan, New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the endpoint opposite the given node: passing the first node replaces the second, and
    ''' passing anything else replaces the first. Both routes use the undoable setters with the
    ''' supplied pack.
    ''' </summary>
    Public WriteOnly Property OtherNode(otherThan As IWaterNode, undos As IUndoPack) As IWaterNode
        Set(value As IWaterNode)
            If otherThan Is Me.myFirstNode Then
                Me.SecondNode(undos) = value
            Else
                Me.FirstNode(undos) = value
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Compares by reference, so an equal but distinct node object does not count as connected.
    ''' </summary>
    Public ReadOnly Property ConnectsTo(n As IWaterNode) As Boolean
        Get
            Return n Is Me.myFirstNode OrElse n Is Me.mySecondNode
        End Get
    End Property

    ''' <summary>
    ''' Passing the same node twice returns True whenever that node is either endpoint, since each
    ''' argument is tested on its own.
    ''' </summary>
    Public ReadOnly Property Connects(n1 As IWaterNode, n2 As IWaterNode) As Boolean
        Get
            Return Me.ConnectsTo(n1) AndAlso Me.ConnectsTo(n2)
        End Get
    End Property

    ''' <summary>
    ''' Both assignments share one undo pack, so they are recorded together; a default pack is
    ''' labelled with this pipe's type and ID.
    ''' </summary>
    Public Sub SwitchNodes(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then undos = New UndoPack("Swap the first and second nodes of " & Me.GetTypeAndIDString())
        ' The second node is captured first because the next assignment overwrites it before the
        ' first node can take the old value.
        Dim tmp = Me.SecondNode
        Me.SecondNode(undos) = Me.FirstNode
        FirstNode(undos) = tmp
    End Sub

#Region "Length"

    ''' <summary>
    ''' Gets or sets the total length of this pipe.
    ''' </summary>
    <EventAffiliatedValue>
    <Description(LENGTH_DESC)>
    Public Property Length As Double
        Get
            Return Me._length
        End Get
        Set(value As Double)
            Me.Length(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property Length(undos As IUndoPack) As Double
        Set(value As Double)
            ' Unlike the node setters, no reset delegate is passed here, so the undo manager
            ' writes through its own mechanism, using LENGTH_PROP and the tag.
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, LENGTH_TAG, Me._length, value,
                                                         Me.ChangingLengthEvent, Me.AfterChangingLengthEvent, Me.ChangedLengthEvent, Me.ChangeLengthCanceledEvent,
                                                         AddressOf Me.RaisePropertyChanged, LENGTH_PROP,
                                                         "length change", Common.Entities.UtilFuncs.BuildChangeDescription(LENGTH_TAG, Me, Me._length, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Formats the Length description with the unit name. Without a system it falls back to the
    ''' driver's WNTR units, and if that is also Nothing the unit shows as "??".
    ''' </summary>
    Public Shared ReadOnly Property LengthDescription(Optional unitSys As Units.Managed.System = Nothing) As String
        Get
            If unitSys Is Nothing Then unitSys = Driver.Units.WNTR
            Dim descStart As String = GetDisplayValue(GetType(WaterPipe), LENGTH_TAG)
            Dim unitDesc As String = If(unitSys Is Nothing, "??", LengthUnits(unitSys).ToString)
            Return String.Format(descStart, unitDesc)
        End Get
    End Property

    ''' <summary>
    ''' Validates the stored length through TestLength, which subclasses may override to apply other
    ''' bounds.
    ''' </summary>
    Public Overridable Function CheckLength(Optional errLog As Log = Nothing) As Log
        Return Me.TestLength(Me._length, errLog)
    End Function

    ''' <summary>
    ''' Gets the unit for this water pipe length quantities.
    ''' </summary>
    ''' <returns>The length unit.</returns>
    Public ReadOnly Property LengthUnits As Units.Managed.Unit
        Get
            ' Uses the unit system of the owning water network, so the pipe must already belong to
            ' one.
            Return LengthUnits(MyWaterNet.UnitSystem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the unit for this water pipe length quantities WRT a given system.
    ''' </summary>
    ''' <param name="inSys">The system for which length should be gotten.</param>
    ''' <returns>The length unit.</returns>
    Public Shared ReadOnly Property LengthUnits(inSys As Units.Managed.System) As Units.Managed.Unit
        Get
            Return inSys.Length
        End Get
    End Property

    ''' <summary>
    ''' Converts all units for this pipe from one unit system to another.
    ''' </summary>
    ''' <param name="fromSys">The system from which to convert.</param>
    ''' <param name="toSys">The system to which to convert.</param>
    ''' <param name="undos">An optional undo packet to which any generated undo items should be added.</param>
    Public Overrides Sub ConvertAllUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System,
                                         Optional undos As IUndoPack = Nothing)
        ' Conversion runs through the undoable Length setter, so it raises the length events and
        ' can be undone with the given pack.
        Me.Length(undos) = Me.ConvertLength(fromSys, toSys)
    End Sub

    ''' <summary>
    ''' Converts the curent lenght value from one unit system to another.
    ''' </summary>
    ''' <param name="fromSys">The system from which to convert.</param>
    ''' <param name="toSys">The system to which to convert.</param>
    ''' <returns>The converted length value.</returns>
    Public Function ConvertLength(fromSys As Units.Managed.System, toSys As Units.Managed.System) As Double
        Return ConvertLengthValue(Me.Length, fromSys, toSys)
    End Function

    ''' <summary>
    ''' Converts a value from one unit system to another.
    ''' </summary>
    ''' <param name="value">The value to convert.</param>
    ''' <param name="fromSys">The system from which to convert.</param>
    ''' <param name="toSys">The system to which to convert.</param>
    ''' <returns>The converted length value.</returns>
    Public Shared Function ConvertLengthValue(value As Double, fromSys As Units.Managed.System, toSys As Units.Managed.System) As Double
        ' Delegates the arithmetic to the shared converter. The lambda tells it to use the length
        ' unit of each system on both sides of the conversion.
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) LengthUnits(sys), 6)
    End Function

    ''' <summary>
    ''' Can validate a proposed value before it is assigned. Example: -3 adds only the
    ''' negative-length error; 0 adds only the zero-length warning; 12.5 adds nothing.
    ''' </summary>
    Public Overridable Function TestLength(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0 Then Me.LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_LENGTH, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
        If potential = 0 Then Me.LOGENTMGR.AddEntryIf(ERRS.ZERO_LENGTH, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function

#End Region


    <EventAffiliatedValue>
    Public Property InitialStatus As Status
        Get
            Return Me._initStatus
        End Get
        Set(value As Status)
            Me.InitialStatus(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Same undoable pattern as Length; the enum value is compared and stored as a whole.
    ''' </summary>
    Public WriteOnly Property InitialStatus(undos As IUndoPack) As Status
        Set(value As Status)
            Me.UndoManager.ExecuteUndoablePropertyChange(Me, INITIAL_STATUS_TAG, Me._initStatus, value,
                                                         Me.ChangingInitialStatusEvent, Me.AfterChangingInitialStatusEvent, Me.ChangedInitialStatusEvent, Me.ChangeInitialStatusCanceledEvent,
                                                         AddressOf Me.RaisePropertyChanged, INITIAL_STATUS_PROP,
                                                         "initial status change", Common.Entities.UtilFuncs.BuildChangeDescription("Initial Status", Me, Me._initStatus, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Adds no entries of its own; it exists so VerifyUsability can call a status check that
    ''' subclasses may override.
    ''' </summary>
    Public Overridable Function CheckInitialStatus(Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

#Region "Naming"

    ''' <summary>
    ''' Checks whether this water pipe currently carries its default name.
    ''' </summary>
    Public ReadOnly Property HasDefaultName As Boolean
        Get
            ' Requires an exact match, unlike IsDefaultNamed, which also accepts a default name
            ' followed by a numeric suffix.
            Return Me.StringID = Me.DefaultName
        End Get
    End Property

    ''' <summary>
    ''' Defines the default name assigned to new water pipes of this type.
    ''' </summary>
    Public ReadOnly Property DefaultName As String
        Get
            ' Built from the current endpoint names, for example Pipe "J1" to "T2", with
            ' "<unspecified>" in place of a missing or blank node.
            Return Me.DefaultNameImpl()
        End Get
    End Property

#End Region


#Region "In- or Out-of- complex options"

    ''' <summary>
    ''' Checks if this pipe is currently listed as an element in a complex water network design option.
    ''' </summary>
    ''' <returns><c>True</c> if this is part of a complex option; <c>False</c> otherwise.</returns>
    Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            Return Me.ComplexOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Provides the complex option to which this water pipe belongs or <c>Nothing</c> if
    ''' this water pipe <see cref="IsInComplexOption">is not in a complex option</see>.
    ''' </summary>
    ''' <returns>The associated complex option or null if none such exists.</returns>
    Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            ' The selector tells the shared search which list of a design option to look in, here
            ' its pipes.
            Return FindWaterEntityComplexOption(Me, Function(wndo) wndo.Pipes)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Produces no option when there are fewer than two specifications to pick among. Otherwise it
    ''' builds a pipe option holding one suboption per specification.
    ''' </summary>
    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        If Me.Specifications.Count < 2 Then Return Nothing

        Dim opt As New WaterPipeOption(Me.myWaterNet, Me)
        ConditionTechnologyOption(opt)

        Me.MakeAllSuboptions(opt)

        Return opt
    End Function

#Region "Check First Node"

    ''' <summary>
    ''' A blank placeholder node counts as missing, the same as Nothing; serialization and naming
    ''' rely on this distinction.
    ''' </summary>
    Public ReadOnly Property HasFirstNode As Boolean
        Get
            Return Me.myFirstNode IsNot Nothing AndAlso Not Me.myFirstNode.IsBlank
        End Get
    End Property

    ''' <summary>
    ''' Logs an error naming both this pipe and its network. That requires MyWaterNet to be set
    ''' whenever the first node is missing.
    ''' </summary>
    Public Overridable Function CheckHasFirstNode(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not Me.HasFirstNode Then Me.LOGENTMGR.AddEntryIf(ERRS.MISSING_FIRST_NODE, errLog, Me, Driver.LogEntryRegistry,
                                                            FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.MyWaterNet.GetTypeAndIDString))

        Return errLog
    End Function

#End Region

#Region "Check Second Node"

    Public ReadOnly Property HasSecondNode As Boolean
        Get
            Return Me.mySecondNode IsNot Nothing AndAlso Not Me.mySecondNode.IsBlank
        End Get
    End Property

    Public Overridable Function CheckHasSecondNode(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not Me.HasSecondNode Then Me.LOGENTMGR.AddEntryIf(ERRS.MISSING_SECOND_NODE, errLog, Me, Driver.LogEntryRegistry,
                                                             FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.MyWaterNet.GetTypeAndIDString))

        Return errLog
    End Function

#End Region

    ''' <summary>
    ''' Skips the check unless both endpoints are real nodes, so missing nodes are reported only by
    ''' the two Has checks, not twice. Sameness is by reference.
    ''' </summary>
    Public Overridable Function CheckNodesNotSame(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not (Me.HasFirstNode AndAlso Me.HasSecondNode) Then Return errLog

        If Me.mySecondNode Is Me.myFirstNode Then
            Me.LOGENTMGR.AddEntryIf(ERRS.SAME_NODE, errLog, Me, Driver.LogEntryRegistry,
                                    FirstCharUpper(Me.GetTypeAndIDString), FirstCharUpper(Me.MyWaterNet.GetTypeAndIDString), FirstCharUpper(CType(myFirstNode, IStringIdentified).StringID))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Delegates to the shared entity note scan; ignoreCase defaults to True.
    ''' </summary>
    Public Overridable Function CheckPipeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

#End Region

#Region "Cloning"

#Region "Basic Cloning"

    ''' <summary>
    ''' Creates a duplicate of this <see cref="WaterPipe">WaterPipe</see> object.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Copies through the copy constructor, so node links are recorded as GUIDs and resolved
        ' later, not shared directly.
        Return New WaterPipe(Me, copyUID)
    End Function

    ''' <summary>
    ''' The copy's endpoints are looked up in forWN during ResolveAllReferences, which lets a copy
    ''' bind to matching nodes of another network.
    ''' </summary>
    Public Overrides Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity
        Return New WaterPipe(Me, forWN, copyUID)
    End Function

#End Region

#End Region

#Region "Structure"

    Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
        Get
            Return ATTRIBUTES
        End Get
    End Property

    ''' <summary>
    ''' Runs the base checks, then each pipe check in turn into the same log, so entries appear in
    ''' that order.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        Me.CheckHasFirstNode(errLog)
        Me.CheckHasSecondNode(errLog)
        Me.CheckNodesNotSame(errLog)
        Me.CheckLength(errLog)
        Me.CheckInitialStatus(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Supplies base prototypes first and then this class's own, so callers see every entry a pipe
    ''' can raise.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the base entity's entries and then this class's own entries into the shared
    ''' registry; it is meant to be called once per registry.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        SpecifiedUnreliableFragileSiteEntity(Of WaterPipeSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Picks a StringID not already used by a pipe in the target network, then adds the pipe
    ''' through the undoable list.
    ''' </summary>
    Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
        Me.StringID = GenerateTempName(Me.StringID, 1, into.Pipes, True, False)
        into.Pipes.Add(Me, undos)
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    End Sub

    ''' <summary>
    ''' The fixed type name used when this element is exported as a WNTR link.
    ''' </summary>
    Public Overrides ReadOnly Property WNTRTypeName As String
        Get
            Return "Pipe"
        End Get
    End Property

#End Region

#Region "Management and Maintenance"

#Region "Naming"

    ''' <summary>
    ''' Resets the name of this water pipe based on the names of the nodes to which it connects.
    ''' </summary>
    ''' <param name="undos">The undo pack to which any generated actions should be added.</param>
    Public Sub ResetToDefaultName(Optional undos As IUndoPack = Nothing)
        ' Without an undo pack the name is assigned directly; with one the change is recorded in
        ' that pack.
        If undos Is Nothing Then
            Me.StringID = DefaultName
        Else
            Me.StringID(undos) = DefaultName
        End If
    End Sub

#End Region

#End Region

#Region "Structure"

#Region "Comparison"

    ''' <summary>
    ''' Reference equality short-circuits. Other WaterPipe instances are compared through the =
    ''' operator, and other types are never equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim tt As WaterPipe = TryCast(obj, WaterPipe)
        Return tt IsNot Nothing AndAlso Me = tt
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False

        Dim _oth As WaterPipe = TryCast(other, WaterPipe)
        If _oth Is Nothing Then Return False

        ' With the default comparer, non-blank endpoints are compared through IWaterNode's own
        ' Equals, while any two blanks match.
        Dim defComp As EqualityComparer(Of IWaterNode) = EqualityComparer(Of IWaterNode).Default

        Return _
            Me._length = _oth._length AndAlso
            Me._initStatus = _oth._initStatus AndAlso
            CompareNodes(Me.myFirstNode, _oth.myFirstNode, defComp) AndAlso
            CompareNodes(Me.mySecondNode, _oth.mySecondNode, defComp)
    End Function

    ''' <summary>
    ''' Compares content only: endpoints must agree on blankness and then match through their own
    ''' NonGUIDEquals.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim _oth As WaterPipe = TryCast(other, WaterPipe)
        If _oth Is Nothing Then Return False

        Return _
            Me._length = _oth._length AndAlso
            Me._initStatus = _oth._initStatus AndAlso
            CompareNodesNonGUID(Me.myFirstNode, _oth.myFirstNode) AndAlso
            CompareNodesNonGUID(Me.mySecondNode, _oth.mySecondNode)
    End Function

    ''' <summary>
    ''' Compares base state, then length, status and endpoints. A Nothing comparer makes
    ''' CompareNodes use the uniquely identified comparer, so endpoints match by identity.
    ''' </summary>
    Public Shared Operator =(o1 As WaterPipe, o2 As WaterPipe) As Boolean
        If o1 Is o2 Then Return True
        If Not (CType(o1, SpecifiedUnreliableFragileSiteEntity(Of WaterPipeSpec)) = o2) Then Return False

        Return _
            o1._length = o2._length AndAlso
            o1._initStatus = o2._initStatus AndAlso
            CompareNodes(o1.myFirstNode, o2.myFirstNode, Nothing) AndAlso
            CompareNodes(o1.mySecondNode, o2.mySecondNode, Nothing)
    End Operator

    Public Shared Operator <>(o1 As WaterPipe, o2 As WaterPipe) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Storage and Serialization"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' A real node is written as its GUID only. A blank node writes Guid.Empty plus itself as a
        ' child named with its StringID and "-F", so Deserialize can recover it. A missing node
        ' writes Guid.Empty alone.
        If Me.HasFirstNode Then
            into.AddGuid(FIRST_NODE_ID_TAG, Me.myFirstNode.GUID)
        ElseIf Me.myFirstNode IsNot Nothing Then
            into.AddGuid(FIRST_NODE_ID_TAG, Guid.Empty)

            Dim _node As ISerializable = TryCast(Me.myFirstNode, ISerializable)
            If _node IsNot Nothing Then into.AddChild(_node, typeTag, Me.myFirstNode.StringID & "-F", errLog)
        Else
            into.AddGuid(FIRST_NODE_ID_TAG, Guid.Empty)
        End If

        ' Mirrors the first-node logic; the child name ends with "-S" so Deserialize can tell the
        ' two blank endpoints apart.
        If Me.HasSecondNode Then
            into.AddGuid(SECOND_NODE_ID_TAG, Me.mySecondNode.GUID)
        ElseIf Me.mySecondNode IsNot Nothing Then
            into.AddGuid(SECOND_NODE_ID_TAG, Guid.Empty)

            Dim _node As ISerializable = TryCast(Me.mySecondNode, ISerializable)
            If _node IsNot Nothing Then into.AddChild(_node, typeTag, Me.mySecondNode.StringID & "-S", errLog)
        Else
            into.AddGuid(SECOND_NODE_ID_TAG, Guid.Empty)
        End If

        ' Written as raw values; Deserialize reads them back with defaults of 0.0 and Open.
        into.AddDouble(LENGTH_TAG, Me._length)
        into.AddInt32(INITIAL_STATUS_TAG, Me._initStatus)
        Return errLog
    End Function

    ''' <summary>
    ''' Node GUIDs cannot be resolved yet, because the rest of the network may not be loaded. They
    ''' are kept in _resDat for ResolveAllReferences.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Me._resDat = New ResolveData With {
            .FirstNodeID = from.ExtractGuid(FIRST_NODE_ID_TAG, Me.StringID),
            .SecondNodeID = from.ExtractGuid(SECOND_NODE_ID_TAG, Me.StringID)
        }

        ' Only children whose names end with "-F" or "-S" are treated as endpoints. These are the
        ' blank nodes Serialize wrote, and they are assigned directly as provisional endpoints.
        For Each _node As IInputArchiveNode In from.ChildrenOfType(GetType(IWaterNode), False)
            Dim _isF As Boolean = _node.Name.EndsWith("-F")
            Dim _isS As Boolean = _node.Name.EndsWith("-S")
            If Not (_isF OrElse _isS) Then Continue For

            ' Deserializes the child against this pipe's water network; a result that is not an
            ' IWaterNode leaves the endpoint as Nothing.
            Dim _deser As Pair(Of ISerializable, Log) = _node.Deserialize(typeTag, errLog, Me.WaterNetwork)
            If _isF Then
                Me.myFirstNode = TryCast(_deser.First, IWaterNode)
            Else
                Me.mySecondNode = TryCast(_deser.First, IWaterNode)
            End If
        Next _node

        ' Missing values fall back to 0.0 and 0, so an old archive without these tags loads a
        ' zero-length, open pipe.
        Me._length = from.ExtractDouble(LENGTH_TAG, 0.0, errLog, Me.StringID, "")
        Me._initStatus = CType(from.ExtractInt32(INITIAL_STATUS_TAG, 0, errLog, Me.StringID, ""), Status)

        Return errLog
    End Function

    ''' <summary>
    ''' Wraps the deserialization data used to resolve references during deserialization.
    ''' </summary>
    Private Class ResolveData
        Public Property FirstNodeID As Guid

        Public Property SecondNodeID As Guid

        ''' <summary>
        ''' An ID becomes Guid.Empty either because none was stored or because FindNode found its
        ''' node and cleared it. True therefore means nothing is left to look up.
        ''' </summary>
        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                Return Me.FirstNodeID = Guid.Empty AndAlso Me.SecondNodeID = Guid.Empty
            End Get
        End Property
    End Class

#End Region

#Region "Resolution"

    ''' <summary>
    ''' Must run after the whole network is loaded or copied. Specifications resolve first, then
    ''' endpoints, and nothing further happens if no data is pending or the pipe has no network.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        Me.ResolveSpecificationReferences(Driver.INSTANCE.WaterPipeSpecifications)

        ' FindNode takes its ID ByRef, and VB copies the value back into the ResolveData property,
        ' so each ID that is found is cleared to Guid.Empty.
        If Me._resDat Is Nothing OrElse Me.myWaterNet Is Nothing Then Return

        '' Specific Nodes...
        Dim _firstNode As IWaterNode = Me.FindNode(Me._resDat.FirstNodeID)
        Dim _secondNode As IWaterNode = Me.FindNode(Me._resDat.SecondNodeID)
        ' A failed lookup keeps whatever endpoint is already there, such as a blank node from
        ' Deserialize, instead of overwriting it with Nothing.
        Me.myFirstNode = If(_firstNode, Me.myFirstNode)
        Me.mySecondNode = If(_secondNode, Me.mySecondNode)

        ' Endpoints are never left as Nothing after resolution; a blank node stands in so the Has
        ' checks and naming treat the slot as unassigned.
        If Me.myFirstNode Is Nothing Then Me.myFirstNode = New WaterNetwork.BlankNode(Me.WaterNetwork)
        If Me.mySecondNode Is Nothing Then Me.mySecondNode = New WaterNetwork.BlankNode(Me.WaterNetwork)

        ' Keeps the data when an ID is still unresolved, so a later call can try again.
        If Me._resDat.IsFullyResolved Then Me._resDat = Nothing
    End Sub

    ''' <summary>
    ''' Searches the network's pumps, then microgrid bus load sections, then tanks, valves,
    ''' reservoirs and junctions, and finally design options. On success the caller's ID is cleared
    ''' to Guid.Empty; on failure it is left unchanged and Nothing is returned.
    ''' </summary>
    Private Function FindNode(ByRef id As Guid) As IWaterNode
        If id = Guid.Empty Then Return Nothing

        Dim pWaterNet As WaterNetwork = Me.myWaterNet
        ' The network may map an old or copied ID to a current one. That resolved ID is used for
        ' the network's own collections.
        Dim pResID As Guid = pWaterNet.ResolveID(id)

        Dim _n As IWaterNode = Me.FindNode(pResID, pWaterNet.Pumps)
        ' The generic FindNode clears pResID only when it finds the node, so an empty pResID
        ' signals success.
        If pResID = Guid.Empty Then id = Guid.Empty : Return _n

        Dim _ls As ILoadSection = Nothing

        ' Load sections are looked up through each bus's own ID mapping of the original ID, not
        ' through the network's mapping.
        For Each mg In Me.Site.Microgrids
            For Each ld In mg.Busses
                Dim ldID As Guid = ld.ResolveID(id)

                If ld.LoadSections.TryGetItem(ldID, _ls) Then
                    id = Guid.Empty : Return CType(_ls, WaterPump)
                End If
            Next
        Next
        _n = Me.FindNode(pResID, pWaterNet.Tanks)
        If pResID = Guid.Empty Then id = Guid.Empty : Return _n


        _n = Me.FindNode(pResID, pWaterNet.Valves)
        If pResID = Guid.Empty Then id = Guid.Empty : Return _n

        _n = Me.FindNode(pResID, pWaterNet.Reservoirs)
        If pResID = Guid.Empty Then id = Guid.Empty : Return _n

        _n = Me.FindNode(pResID, pWaterNet.Junctions)
        If pResID = Guid.Empty Then id = Guid.Empty : Return _n

        ' Design options receive the original ID, because each option applies its own ID mapping
        ' in FindNodeInMDO.
        _n = Me.FindNode(id, pWaterNet.DesignOptions)
        If id = Guid.Empty Then Return _n

        Return Nothing
    End Function

    ''' <summary>
    ''' Empty IDs are skipped. A hit clears the ID, which is how callers detect success after each
    ''' lookup.
    ''' </summary>
    Private Function FindNode(Of NodeT As IWaterNode)(ByRef id As Guid, inSet As IReadOnlyKeyedCollection(Of Guid, NodeT)) As NodeT
        If id = Guid.Empty Then Return Nothing

        Dim result As NodeT = Nothing
        If Not inSet.TryGetItem(id, result) Then Return Nothing

        id = Guid.Empty
        Return result
    End Function

    ''' <summary>
    ''' Returns the first node found among the design options, in collection order.
    ''' </summary>
    Private Function FindNode(ByRef id As Guid, inSet As IReadOnlyKeyedCollection(Of Guid, WaterNetworkDesignOption)) As IWaterNode
        If id = Guid.Empty Then Return Nothing

        For Each d As WaterNetworkDesignOption In inSet
            Dim _n As IWaterNode = Me.FindNodeInMDO(id, d)
            If _n IsNot Nothing Then Return _n
        Next

        Return Nothing
    End Function

    Private Function FindNodeInMDO(ByRef id As Guid, wndo As WaterNetworkDesignOption) As IWaterNode
        Dim EMPTY_ID As Guid = Guid.Empty
        'Note... we have PRIOR knowledge that the first argument is of type T1 and therefore don't really need to 
        'verify.  But, we still need to reduce the overall id value
        Dim resID As Guid = wndo.ResolveID(id)
        ' Searches the option's junctions, reservoirs, pumps, tanks and valves in that order,
        ' using the option's resolved ID. The caller's ID is cleared only on a hit.
        Dim _n As IWaterNode = Me.FindNode(resID, wndo.Junctions)
        If resID = EMPTY_ID Then id = EMPTY_ID : Return _n

        _n = Me.FindNode(resID, wndo.Reservoirs)
        If resID = EMPTY_ID Then id = EMPTY_ID : Return _n

        _n = Me.FindNode(resID, wndo.Pumps)
        If resID = EMPTY_ID Then id = EMPTY_ID : Return _n

        _n = Me.FindNode(resID, wndo.Tanks)
        If resID = EMPTY_ID Then id = EMPTY_ID : Return _n

        _n = Me.FindNode(resID, wndo.Valves)
        If resID = EMPTY_ID Then id = EMPTY_ID : Return _n

        Return Nothing
    End Function

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        If Me._resDat Is Nothing Then Return errLog

        Return errLog
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Resets the first node of these complete pipes; this method is only called from undo and redo actions.
    ''' </summary>
    ''' <param name="newNode">The node to which the pipe should connect.</param>
    Protected Sub ResetFirstNode(newNode As IWaterNode)
        ' Assigning the WithEvents field also moves the ChangedStringID subscription to the new
        ' node.
        Me.myFirstNode = newNode
    End Sub

    ''' <summary>
    ''' Resets the second node of these complete pipes; this method is only called from undo and redo actions.
    ''' </summary>
    ''' <param name="newNode">The node to which the pipe should connect.</param>
    Protected Sub ResetSecondNode(newNode As IWaterNode)
        Me.mySecondNode = newNode
    End Sub


#Region "Network Handlers"

    ''' <summary>
    ''' Called when a design option joins the network, so nodes removed from that option also detach
    ''' this pipe. Four node kinds are covered.
    ''' </summary>
    Protected Overridable Sub AddDesignOptionHandlers(wndo As WaterNetworkDesignOption)
        AddHandler wndo.RemovedWaterStorageTank, AddressOf Me.entity_RemovedNode(Of WaterStorageTank)
        AddHandler wndo.RemovedWaterJunction, AddressOf Me.entity_RemovedNode(Of WaterJunction)
        AddHandler wndo.RemovedWaterPump, AddressOf Me.entity_RemovedNode(Of WaterPump)
        AddHandler wndo.RemovedWaterValve, AddressOf Me.entity_RemovedNode(Of WaterValve)
    End Sub

    ''' <summary>
    ''' Must receive the same option as the matching Add call to detach the generic handlers
    ''' registered there.
    ''' </summary>
    Protected Overridable Sub RemoveDesignOptionHandlers(wndo As WaterNetworkDesignOption)
        RemoveHandler wndo.RemovedWaterStorageTank, AddressOf Me.entity_RemovedNode(Of WaterStorageTank)
        RemoveHandler wndo.RemovedWaterJunction, AddressOf Me.entity_RemovedNode(Of WaterJunction)
        RemoveHandler wndo.RemovedWaterPump, AddressOf Me.entity_RemovedNode(Of WaterPump)
        RemoveHandler wndo.RemovedWaterValve, AddressOf Me.entity_RemovedNode(Of WaterValve)
    End Sub

    ''' <summary>
    ''' Each network removal event funnels into the generic handler, which extracts the removed item
    ''' and its undo pack.
    ''' </summary>
    Private Sub myWaterNet_RemovedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.RemovedWaterJunction
        Me.entity_RemovedNode(sender, args)
    End Sub

    Private Sub myWaterNet_RemovedWaterStorageTank(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemovedWaterStorageTank
        Me.entity_RemovedNode(sender, args)
    End Sub

    Private Sub myWaterNet_RemovedWaterPump(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.RemovedWaterPump
        Me.entity_RemovedNode(sender, args)
    End Sub

    Private Sub myWaterNet_RemovedWaterValve(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.RemovedWaterValve
        Me.entity_RemovedNode(sender, args)
    End Sub

    ''' <summary>
    ''' Hooks removal events of each design option as it is added.
    ''' </summary>
    Private Sub myWaterNet_AddedDesignOption(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.AddedDesignOption
        Me.AddDesignOptionHandlers(args.Item)
    End Sub


    Private Sub entity_RemovedNode(Of T As IEntity)(sender As Object, args As ModifiedListWithUndoEventArgs(Of T))
        Me.OnNodeRemoved(args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Temporary junctions are ignored. Any other removed node that matches an endpoint by GUID is
    ''' replaced by a blank node at its location, recorded in the removal's undo pack so undoing the
    ''' removal restores the link.
    ''' </summary>
    Private Sub OnNodeRemoved(node As IEntity, undos As IUndoPack)
        If TypeOf node Is TemporaryWaterJunction Then Return

        If Me.myFirstNode IsNot Nothing AndAlso node.GUIDEquals(Me.myFirstNode) Then
            Me.FirstNode(undos) = New WaterNetwork.BlankNode(Me.myWaterNet) With {.Location = Me.myFirstNode.Location}
        End If

        If Me.mySecondNode IsNot Nothing AndAlso node.GUIDEquals(Me.mySecondNode) Then
            Me.SecondNode(undos) = New WaterNetwork.BlankNode(Me.myWaterNet) With {.Location = Me.mySecondNode.Location}
        End If
    End Sub

#End Region

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Compares two nodes for equality considering blanks as one value.
    ''' </summary>
    ''' <param name="n1">The first node.</param>
    ''' <param name="n2">The second node.</param>
    ''' <returns><c>True</c> if the two nodes are equal; <c>False</c> otherwise.</returns>
    Private Shared Function CompareNodes(n1 As IWaterNode, n2 As IWaterNode, Optional eqComp As IEqualityComparer(Of IWaterNode) = Nothing) As Boolean
        ' Both Nothing is equal and exactly one Nothing is not; two blank nodes are equal no
        ' matter which objects they are. Example: blank versus blank gives True, blank versus J1
        ' falls to the comparer.
        If n1 Is Nothing AndAlso n2 Is Nothing Then Return True

        If (n1 Is Nothing) <> (n2 Is Nothing) Then Return False

        If eqComp Is Nothing Then eqComp = UniquelyIdentifiedComparer(Of IWaterNode).INSTANCE
        Return (n1.IsBlank AndAlso n2.IsBlank) OrElse eqComp.Equals(n1, n2)
    End Function

    ''' <summary>
    ''' Unlike CompareNodes, a blank and a non-blank node are rejected before NonGUIDEquals is
    ''' consulted, and two blanks still go through NonGUIDEquals.
    ''' </summary>
    Private Shared Function CompareNodesNonGUID(n1 As IWaterNode, n2 As IWaterNode) As Boolean
        If n1 Is Nothing AndAlso n2 Is Nothing Then Return True

        If (n1 Is Nothing) <> (n2 Is Nothing) Then Return False
        If n1.IsBlank <> n2.IsBlank Then Return False

        Return n1.NonGUIDEquals(n2)
    End Function

#End Region

#Region "Internal/Driver-Used Functions"

    ''' <summary>
    ''' Adds one suboption per specification, in list order, to the given option.
    ''' </summary>
    Private Sub MakeAllSuboptions(into As WaterPipeOption)
        If into Is Nothing Then Return
        For Each spec In Me.Specifications
            Me.MakeSuboption(spec, into)
        Next
    End Sub

    Private Sub MakeSuboption(forSpec As WaterPipeSpec, into As WaterPipeOption)
        If into Is Nothing Then Return
        Call into.ModelSuboptions.Add(New WaterPipeSpecSuboption(into, Me.myWaterNet, forSpec))
    End Sub

#End Region

    ''' <summary>
    ''' Drops a removed specification from this pipe. If it was the baseline, the baseline becomes
    ''' the null specification, both within the driver's undo pack.
    ''' </summary>
    Private Sub myDriver_RemovedPipeSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of WaterPipeSpec)) Handles myDriver.RemovedWaterPipeSpecification
        Me.Specifications.Remove(args.Item, args.UndoPack)
        If args.Item Is Me.BaselineSpecification Then Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullWaterPipeSpec
    End Sub

    ''' <summary>
    ''' Swaps the old default-name text inside StringID for the current one, keeping any suffix.
    ''' Example: Pipe "J1" to "J2" 2 with J1 replaced by J5 becomes Pipe "J5" to "J2" 2.
    ''' </summary>
    Private Sub RebuildName(Optional prevFirstNode As String = Nothing, Optional prevSecondNode As String = Nothing, Optional undos As IUndoPack = Nothing)
        Dim prevName As String = Me.DefaultNameImpl(prevFirstNode, prevSecondNode)
        Dim currName As String = Me.DefaultName()
        Dim newName As String = Me.StringID.Replace(prevName, currName)

        ' If the rebuilt name clashes with another pipe, a temporary unique variant is generated
        ' from it.
        If Not CheckIDUniqueness(newName, Me, Me.myWaterNet.Pipes) Then
            newName = GenerateTempName(newName, 1, Me.myWaterNet.Pipes, True, False)
        End If

        If undos Is Nothing Then
            Me.StringID = newName
        Else
            Me.StringID(undos) = newName
        End If
    End Sub

    ''' <summary>
    ''' When the first node is renamed, the old name is passed as the previous first node so the old
    ''' default name can be recognised and rewritten.
    ''' </summary>
    Private Sub myFirstNode_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myFirstNode.ChangedStringID
        If Me.IsDefaultNamed(args.OldValue) Then Me.RebuildName(prevFirstNode:=args.OldValue, undos:=args.UndoPack)
    End Sub

    ''' <summary>
    ''' Same as the first-node rename, using the named argument to mark the old name as the previous
    ''' second node.
    ''' </summary>
    Private Sub mySecondNode_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles mySecondNode.ChangedStringID
        If Me.IsDefaultNamed(prevSecondNode:=args.OldValue) Then Me.RebuildName(prevSecondNode:=args.OldValue, undos:=args.UndoPack)
    End Sub

    ''' <summary>
    ''' True when StringID is the default name built from the given previous endpoint names,
    ''' optionally followed by whitespace and digits. Example: Pipe "J1" to "J2" 4 qualifies; Pipe
    ''' "J1" to "J2" main does not.
    ''' </summary>
    Private ReadOnly Property IsDefaultNamed(Optional ByVal prevFirstNode As String = Nothing, Optional ByVal prevSecondNode As String = Nothing) As Boolean
        Get
            Dim defName As String = Me.DefaultNameImpl(prevFirstNode, prevSecondNode)
            If Not Me.StringID.StartsWith(defName) Then Return False
            If defName.Length = Me.StringID.Length Then Return True

            '' Note... no min-length for the index assertion.
            Dim [end] As Integer = Me.StringID.Length - defName.Length
            ' The regex runs on only the text after the default name, where its anchors apply; an
            ' empty remainder has already returned True.
            Return END_INT_RX.Match(Me.StringID, defName.Length, [end]).Success
        End Get
    End Property

    ''' <summary>
    ''' Names not supplied fall back to the current endpoints, or "&lt;unspecified&gt;" when an
    ''' endpoint is missing or blank.
    ''' </summary>
    Private ReadOnly Property DefaultNameImpl(Optional prevFirstNode As String = Nothing, Optional prevSecondNode As String = Nothing) As String
        Get
            If prevFirstNode Is Nothing Then prevFirstNode = If(Me.HasFirstNode, CType(Me.myFirstNode, IStringIdentified).StringID, "<unspecified>")
            If prevSecondNode Is Nothing Then prevSecondNode = If(Me.HasSecondNode, CType(Me.mySecondNode, IStringIdentified).StringID, "<unspecified>")
            Dim viaName As String = "Pipe """ & prevFirstNode & """ to """ & prevSecondNode & """"
            Return viaName
        End Get
    End Property

    ''' <summary>
    ''' Skipped while the network freezes pipe names. The previous node name follows the same
    ''' "&lt;unspecified&gt;" rule as DefaultNameImpl, so a pipe named for a blank endpoint is still
    ''' recognised.
    ''' </summary>
    Private Sub me_ChangedFirstNode(sender As WaterPipe, args As ModifiedValueWithUndoEventArgs(Of IWaterNode)) Handles Me.ChangedFirstNode
        If Me.WaterNetwork.FreezePipeNames Then Return

        Dim _prevNode As IWaterNode = args.OldValue
        Dim _prevName As String = If(_prevNode Is Nothing OrElse _prevNode.IsBlank, "<unspecified>", CType(_prevNode, IStringIdentified).StringID)

        ' The rename goes into a null undo pack, so it is not recorded on its own; it follows the
        ' node change it reacts to.
        If Me.IsDefaultNamed(prevFirstNode:=_prevName) Then Me.RebuildName(prevFirstNode:=_prevName, undos:=New NullUndoPack("", True))
    End Sub

    Private Sub me_ChangedSecondNode(sender As WaterPipe, args As ModifiedValueWithUndoEventArgs(Of IWaterNode)) Handles Me.ChangedSecondNode
        If Me.WaterNetwork.FreezePipeNames Then Return

        Dim _prevNode As IWaterNode = args.OldValue
        Dim _prevName As String = If(_prevNode Is Nothing OrElse _prevNode.IsBlank, "<unspecified>", CType(_prevNode, IStringIdentified).StringID)

        If Me.IsDefaultNamed(prevSecondNode:=_prevName) Then Me.RebuildName(prevSecondNode:=_prevName, undos:=New NullUndoPack("", True))
    End Sub

#End Region


#Region "Construction"

#Region "Shared"

    ''' <summary>
    ''' Builds each log prototype with its category, message template and argument descriptions.
    ''' Missing nodes, the same node at both ends and negative length are errors; zero length is a
    ''' warning.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.MISSING_FIRST_NODE) = MakePrototype(LogCategories.Error,
            "{0} of {1} does not have a first node assigned.",
            "A pipe must connect two nodes.  If a node has not been assigned to the first node slot, this error will result. This  says nothing about the second node.  It may be assigned or may also be missing.",
            New String() {"The type and name of this pipe.", "The type and name of the owner of this pipe."})
        LOGENTMGR.Prototype(ERRS.MISSING_SECOND_NODE) = MakePrototype(LogCategories.Error,
            "{0} of {1} does not have a second node assigned.",
            "A pipe must connect two nodes.  If a node has not been assigned to the second node slot, this error will result.  This says nothing about the first node.  It may be assigned or may also be missing.",
            New String() {"The type and name of this pipe.", "The type and name of the owner of this pipe."})
        LOGENTMGR.Prototype(ERRS.SAME_NODE) = MakePrototype(LogCategories.Error,
            "{0} of {1} has ""{2}"" for both the first and second nodes.",
            "A pipe must connect two different nodes.  A pipe that originates and terminates at the same node is useless in the MDT.",
            New String() {"The type and name of this pipe.", "The type and name of the owner of this pipe."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_LENGTH) = MakePrototype(LogCategories.Error,
            "{0} has a negative length value assigned.",
            "Length of a pipe cannot be a negative number.  Generally, it should be greater than 0.",
            New String() {"The type and name of this pipe."})
        LOGENTMGR.Prototype(ERRS.ZERO_LENGTH) = MakePrototype(LogCategories.Warning,
            "{0} has a length value of 0.",
            "Length of a pipe should be greater than 0.",
            New String() {"The type and name of this pipe."})
        ' Checks that the manager was created for WaterPipe, so entries carry the right entity
        ' type.
        LOGENTMGR.AssertEntityType(GetType(WaterPipe))

        ' Defines the three control attributes a pipe exposes: flow and setting as Double, and
        ' status as the WNTR link status enum.
        ATTRIBUTES = New WaterControlAttribute() {New WaterControlAttribute("FLOW", GetType(Double)),
                                                  New WaterControlAttribute("STATUS", GetType(WNTRSettings.LinkStatusEnum)),
                                                  New WaterControlAttribute("SETTING", GetType(Double))}
    End Sub

#End Region

#Region "New"

    ''' <summary>
    ''' Creates a unique <see cref="WaterPipe">WaterPipe</see> object.
    ''' </summary>
    ''' <param name="wn">The water network in which this pipe exists.</param>
    Public Sub New(wn As WaterNetwork)
        ' Uses an empty name; Install later assigns a unique name when the pipe is added to a
        ' network.
        Me.New(wn, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a unique <see cref="WaterPipe">WaterPipe</see> object.
    ''' </summary>
    ''' <param name="wn">The water network in which this pipe exists.</param>
    ''' <param name="name">The name for this pipe.</param>
    Public Sub New(wn As WaterNetwork, name As String)
        ' New pipes start with no endpoints, length 0.0 and status Open, so VerifyUsability
        ' reports missing nodes and a zero length until they are set.
        MyBase.New(wn, name)

        Me.myDriver = Driver.INSTANCE
        Me._resDat = Nothing

        Me._length = 0.0

        Me._initStatus = Status.Open
    End Sub

#End Region

#Region "Copy"

    ''' <summary>
    ''' Creates a new pipe that is a copy of another.
    ''' </summary>
    ''' <param name="copy">The pipe to copy.</param>
    Public Sub New(copy As WaterPipe, Optional copyUID As Boolean = False)
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' Creates a new pipe that is a copy of another.
    ''' </summary>
    ''' <param name="copy">The pipe to copy.</param>
    ''' <param name="forWN">The water network to use for network associations.</param>
    Public Sub New(copy As WaterPipe, forWN As WaterNetwork, Optional copyUID As Boolean = False)
        ' Defaults are set first and then overwritten from the source pipe; endpoints are not
        ' copied as objects.
        MyBase.New(copy, forWN, copyUID)

        Me.myDriver = Driver.INSTANCE
        Me._resDat = Nothing

        Me._length = 0.0

        Me._initStatus = Status.Open

        ' Only GUIDs of real endpoints are kept; blank or missing ones become Guid.Empty. The copy
        ' has no endpoints until ResolveAllReferences runs, and then gets blank nodes for these
        ' slots.
        Me._resDat = New ResolveData With {
            .FirstNodeID = If(copy.HasFirstNode, copy.myFirstNode.GUID, Guid.Empty),
            .SecondNodeID = If(copy.HasSecondNode, copy.mySecondNode.GUID, Guid.Empty)
        }
        Me._initStatus = copy._initStatus
        Me._length = copy._length
    End Sub

#End Region

#End Region

End Class
