' A microgrid node entity that carries a complex voltage on top of its base entity state, and that
' voltage takes part in equality, cloning and archiving. Every voltage write funnels into the
' undo-aware Voltage(undos) setter, which hands SetVoltage the four voltage events, a
' property-changed callback and a lambda that stores the field. The real and reactive setters
' rebuild the complex value from the part they leave unchanged. Install puts the node into a
' microgrid's Nodes collection under a generated name. VerifyUsability chains the base checks, the
' voltage check and the ownership check into one log, whose unowned-error prototype is filled in
' by the shared constructor.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports MDT.TMO
<TypeNameAttribute("node")>
Public Class Node
    Inherits MicrogridNodeEntity
    Implements IGridComponent, IVoltageNode

    Public Sub New()
        ' Builds a node attached to no microgrid and with an empty name, which CheckIsOwned will
        ' report until it is installed.
        Me.New(Nothing,
               String.Empty)
    End Sub

    Public Sub New(mg As Microgrid)
        Me.New(mg,
               String.Empty)
    End Sub

    Public Sub New(mg As Microgrid,
                   name As String)
        MyBase.New(mg,
                   name)
    End Sub

    Public Sub New(copy As Node,
                   Optional copyUID As Boolean = False)
        MyBase.New(copy,
                   copyUID)
        ' The base copy constructor cannot reach this private field, so each copy constructor
        ' copies the voltage itself.
        _voltage = copy._voltage
    End Sub

    Public Sub New(copy As Node,
                   forMG As Microgrid,
                   Optional copyUID As Boolean = False)
        MyBase.New(copy,
                   forMG,
                   copyUID)
        _voltage = copy._voltage
    End Sub

#Region "Overloaded operators"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim mgnode As Node = TryCast(obj, Node)
        ' Uses the = operator so Equals(Object) and = give the same answer.
        Return mgnode IsNot Nothing AndAlso
            Me = mgnode
    End Function

    Public Overrides Function Equals(other As IEntity,
                                     idMap As GUIDMapManager) As Boolean

        If other Is Me Then Return True
        Dim n As Node = TryCast(other, Node)

        ' A non-Node is rejected before the more expensive base comparison runs.
        If n Is Nothing Then Return False
        If Not MyBase.Equals(other,
                             idMap) Then Return False

        ' Complex equality is exact on both parts, so 1+0i and 1.0000001+0i count as different
        ' nodes.
        Return n._voltage = _voltage

    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim n As Node = TryCast(other, Node)

        If n Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return n._voltage = _voltage
    End Function

    Public Overloads Shared Operator =(o1 As Node,
                                       o2 As Node) As Boolean
        If o1 Is o2 Then Return True
        ' The cast selects SiteNodeEntity's = operator for the inherited state instead of
        ' recursing into this operator; only then is voltage compared.
        If Not (CType(o1, SiteNodeEntity) = CType(o2, SiteNodeEntity)) Then Return False
        Return o1._voltage = o2._voltage
    End Operator

    Public Overloads Shared Operator <>(o1 As Node,
                                        o2 As Node) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "IVoltageNode implementation"
    Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
    Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
    Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
    Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled
#End Region

    ''' <summary>
    ''' Key under which Serialize writes and Deserialize reads the voltage; both must use the same
    ''' key.
    ''' </summary>
    Private Const VOLTAGE_TAG As String = "Voltage"
    ''' <summary>
    ''' Backing value for Voltage, RealVoltage and ReactiveVoltage; it is written through the setter
    ''' lambda passed to SetVoltage and assigned directly by copy constructors and Deserialize.
    ''' </summary>
    Private _voltage As Complex

    Public Overrides ReadOnly Property IsTerminal As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of Node)(Me, "Name")
        End Get
    End Property

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry,
                                             Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe,
                                   sr)
        ' Nominal voltage entries are shown only when the settings say a power flow will be
        ' computed.
        If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then UtilFuncs.GetNominalVoltageProperties(pe, Me)

        ' The null-conditional lookup yields Nothing when no realization is passed, which skips
        ' the statistics block entirely.
        Dim snre As MicrogridRealization = sr?(Me.Microgrid)
        If snre IsNot Nothing Then
            Dim nrs As NodeStatistics = snre.NodeStatistics(Me)
            ' Voltage statistics are added only when results exist for this node in the given
            ' realization.
            If nrs IsNot Nothing AndAlso nrs.HasVoltageResults Then UtilFuncs.GetVoltageStatisticProperties(nrs, pe)
        End If
    End Sub

    Public Overrides ReadOnly Property MinConnections As Integer
        Get
            Return 1
        End Get
    End Property

#Region "Installation / removal"

    Public Overrides Sub Install(into As Microgrid,
                                 Optional undos As IUndoPack = Nothing)

        ' Before adding, the current StringID is replaced by a generated name checked against the
        ' nodes already in the target microgrid.
        StringID = GenerateTempName(Of Node)(StringID,
                                             1,
                                             into.Nodes,
                                             True,
                                             False)

        into.Nodes.Add(Me,
                       undos)
    End Sub

    Public Overrides Sub Install(into As Site,
                                 Optional undos As IUndoPack = Nothing)
        ' Installing into a site is delegated to the shared helper, labelled "Node".
        UtilFuncs.InstallMicrogridEntity(Me,
                                         into,
                                         "Node",
                                         undos)
    End Sub

    Public Property Voltage As Complex Implements IVoltageNode.Voltage
        Get
            Return _voltage
        End Get
        Set(value As Complex)
            ' Each plain assignment gets its own new, unnamed UndoPack, so it forms a separate
            ' undo step.
            Voltage(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property Voltage(undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
        Set(value As Complex)
            ' SetVoltage receives the event backing fields, a callback that raises
            ' property-changed, the caller's undo pack and a lambda that writes _voltage. Events,
            ' undo recording and the field update therefore stay together for every caller.
            SetVoltage(Of Node)(MyBase.UndoManager,
                                Me,
                                value,
                                ChangingVoltageEvent,
                                AfterChangingVoltageEvent,
                                ChangedVoltageEvent,
                                ChangeVoltageCanceledEvent,
                                Sub(s As String) MyBase.RaisePropertyChanged(s),
                                undos,
                                Sub(v As Complex) _voltage = v,
                                True)
        End Set
    End Property

    Public Property RealVoltage As Double Implements IVoltageNode.RealVoltage
        Get
            Return _voltage.Real
        End Get
        Set(value As Double)
            RealVoltage(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property RealVoltage(undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
        Set(value As Double)
            ' Keeps the imaginary part. For example, with voltage 230+5i, setting RealVoltage to
            ' 240 yields 240+5i through the same undo and event path.
            Voltage(undos) = New Complex(value,
                                         _voltage.Imaginary)
        End Set
    End Property

    Public Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
        Get
            Return _voltage.Imaginary
        End Get
        Set(value As Double)
            ReactiveVoltage(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property ReactiveVoltage(undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
        Set(value As Double)
            ' Keeps the real part. For example, 230+5i with ReactiveVoltage set to -3 becomes
            ' 230-3i.
            Voltage(undos) = New Complex(_voltage.Real,
                                         value)
        End Set
    End Property

#End Region

#Region "IGridComponent Implementation"
    Public Overridable ReadOnly Property IsEmpty As Boolean
        Get
            ' The base node always reports itself empty; subclasses may override this.
            Return True
        End Get
    End Property
#End Region

#Region "IComplexOptionElement"

    Public Overridable ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            ' Derived from the lookup below, so it costs one search of the design options on each
            ' call.
            Return ComplexOption IsNot Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption  'override in subclasses to narrow return type
        Get
            ' Searches the microgrid design options' Nodes collections for one that holds this
            ' node.
            Return FindMicrogridEntityComplexOption(Me,
                                                    Function(mdo As MicrogridDesignOption) mdo.Nodes)
        End Get
    End Property

#End Region

    Private Enum ERRS
        ''' <summary>
        ''' Key for the single log entry this class defines, used by CheckIsOwned and the shared
        ''' constructor.
        ''' </summary>
        UNOWNED
    End Enum

#Region "IMicrogridEntity implementation"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New Node(Me,
                        copyUID)
    End Function

    Public Overrides Function Clone(forMG As Microgrid,
                                    Optional copyUID As Boolean = False) As IMicrogridEntity
        Return New Node(Me,
                        forMG,
                        copyUID)
    End Function

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes are added first, then this class's entries.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Shadows the base's shared registration, so it must call Entity's registration explicitly
        ' before adding its own entries.
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Verifies that the voltage for a node is set from the root of the mdos.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckVoltage(Optional errLog As Log = Nothing) As Log
        'NOTE THAT THIS HAS BEEN GUTTED AS A TEMPORARY MEASURE PENDING THE COMPLETION OF A UI TO
        'HANDLE VOLTAGE. IN PARTICULAR, VOLTAGE VALIDATION IS TEMPORARILY REMOVED
        ValidateLog(errLog)

        Return errLog
    End Function

    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A node inside a design option counts as owned even if no microgrid lists it.
        If IsInComplexOption Then Return errLog
        ' Ownership is otherwise tested by the node's GUID in its microgrid's Nodes collection,
        ' not by name.
        If Microgrid IsNot Nothing AndAlso Microgrid.Nodes.ContainsKey(GUID) Then Return errLog

        ' The message's {0} is filled with the node's type-and-ID text, with its first letter
        ' capitalized.
        LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
        Return errLog

    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' errLog is reassigned from the base result, so the voltage and ownership checks write
        ' into the log the base returned.
        errLog = MyBase.VerifyUsability(errLog)
        CheckVoltage(errLog)
        CheckIsOwned(errLog)
        Return errLog
    End Function
#End Region

#Region "ISerializable"
    Public Overrides Function Serialize(ByVal typeTag As Object,
                                        ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As Version,
                                        Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag,
                                  into,
                                  forAppVersion,
                                  errLog)

        ' The voltage is written after all base fields.
        into.AddComplex(VOLTAGE_TAG,
                        _voltage)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object,
                                          from As IInputArchiveNode,
                                          forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag,
                                    from,
                                    forAppVersion,
                                    errLog)
        ' A missing or unreadable voltage falls back to Complex.Zero.
        _voltage = ExtractComplex(from,
                                  VOLTAGE_TAG,
                                  Complex.Zero,
                                  errLog,
                                  StringID,
                                  VoltageString(Complex.Zero, "No", "No", Nothing))

        Return errLog

    End Function

#End Region

    ''' <summary>
    ''' One manager shared by all nodes holds the prototypes for this class's log entries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Node), False)

    Shared Sub New()

        ' Registers the text, explanation and argument description for the unowned error that
        ' CheckIsOwned raises.
        LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error,
                                                         "{0} is not part of a microgrid or a microgrid design option.",
                                                         "This can happen when a node is created but not explicitly added to a microgrid or microgrid design option.",
                                                         New String() {"The type and name of the this node."})
        ' Checks that the manager was created for the Node type.
        LOGENTMGR.AssertEntityType(GetType(Node))

    End Sub

End Class
