' Models a microgrid entity made of paths that together run at one voltage level. The voltage has
' no backing field: each read derives it from the paths through UtilFuncs.DetermineVoltageLevel. A
' write goes through UtilFuncs.SetVoltage with an undo pack. The class handles its own
' ChangedVoltage event to push the new value onto the voltage-capable end nodes of every path, and
' its ChangingVoltage event to attach a warning. VerifyUsability runs two checks, only when
' powerflow will be computed, that log an error when the paths yield more than one voltage or
' none.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Util
Imports Common.Entities

''' <summary>
''' Represents a group of paths connected together to form a continuous circuit at a single voltage level.
''' </summary>
<TypeName("voltage area")> _
Public Class VoltageArea
    Inherits MicrogridEntity
    Implements IVoltageNode, IEquatable(Of VoltageArea)

    ''' <summary>
    ''' Keys for the two error prototypes held in LOGENTMGR.
    ''' </summary>
    Private Enum ERRS
        MULTIPLE_VOLTAGES
        UNDETERMINABLE_VOLTAGES
    End Enum

    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(VoltageArea), False)

    ''' <summary>
    ''' Registers both error prototypes once per type, before any instance can run its checks.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.MULTIPLE_VOLTAGES) = MakePrototype(LogCategories.Error,
                                                                            "Voltage area contains more than one voltage level {0}.",
                                                                            "Voltage areas are meant to represent sections of the grid that operate at a single voltage level.  Multiple values may result in incorrect powerflows.",
                                                                            "The voltage levels found in the voltage areas.")
        LOGENTMGR.Prototype(ERRS.UNDETERMINABLE_VOLTAGES) = MakePrototype(LogCategories.Error,
                                                                            "Unable to determine the voltage level of a voltage area.",
                                                                            "This can happen for example when a voltage area path is found between two transformers.  To avoid this put nodes with voltage stipulations on these types of paths.",
                                                                            "The voltage levels found in the voltage areas.")

        LOGENTMGR.AssertEntityType(GetType(VoltageArea))
    End Sub


    ''' <summary>
    ''' The area's name defaults to an empty string.
    ''' </summary>
    Public Sub New(ByVal mg As Microgrid, ByVal pthList As IEnumerable(Of Path))
        Me.New(mg, String.Empty, pthList)
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal name As String, ByVal pthList As IEnumerable(Of Path))
        MyBase.New(mg, name, True, True)

        ' Paths are held in a sorted collection with undo support, keyed by Guid as the Paths
        ' property exposes it.
        _Paths = New UIDObservableKeyedBindingListWithUndo(Of Path)(8, SortType.Sorted)
        Common.Collections.UtilFuncs.CopyTo(pthList, Me.Paths)
    End Sub

    Public Sub New(ByVal copy As VoltageArea, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copy.Microgrid, copyUID)

        _Paths = New UIDObservableKeyedBindingListWithUndo(Of Path)(8, SortType.Sorted)
        ' Adds p.Clone of each source path rather than the path object itself, unlike the
        ' constructor above.
        For Each p In copy.Paths
            Me.Paths.Add(p.Clone)
        Next
    End Sub


#Region "Property Change and notification system"

    Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
    Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
    Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
    Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled

#End Region

#Region "Aspects"

    Public ReadOnly Property Paths() As IKeyedCollectionWithUndo(Of Guid, Path)
        Get
            Return _Paths
        End Get
    End Property
    Private _Paths As IKeyedCollectionWithUndo(Of Guid, Path)

#End Region

#Region "Attributes"

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property
    ''' <summary>
    ''' Always throws, for both overloads.
    ''' </summary>
    Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
        Throw New ApplicationError("Voltage areas are unable to install themselves into microgrids.")
    End Sub
    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        Throw New ApplicationError("Voltage areas are unable to install themselves into microgrids.")
    End Sub

    Public ReadOnly Property IsMixedVoltage() As Boolean
        Get
            Return UtilFuncs.IsMixedVoltage(Me.Voltage)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same log it was given or that ValidateLog prepared. Nothing is checked when
    ''' powerflow is off. Example: if two distinct voltages are found, Count is 2 and one
    ''' MULTIPLE_VOLTAGES entry is added, listing both.
    ''' </summary>
    Public Overridable Function CheckIsSingleVoltage(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not Driver.INSTANCE.PRMSettings.WillComputePowerflow Then Return errLog

        Dim foundVoltages = FindAllVoltages(Me.Paths, True)
        If foundVoltages.Count > 1 Then
            LOGENTMGR.AddEntryIf(ERRS.MULTIPLE_VOLTAGES, errLog, Me, Driver.LogEntryRegistry, Me.MakeVoltageList(foundVoltages))
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Builds the text for the {0} placeholder of the MULTIPLE_VOLTAGES message: each voltage is
    ''' formatted with VoltageString and the results are joined with ", ". A null input gives an
    ''' empty string.
    ''' </summary>
    Private Function MakeVoltageList(ByVal vcol As IEnumerable(Of Complex)) As String
        If vcol Is Nothing Then Return String.Empty
        Return String.Join(", ", vcol.Select(Function(c) VoltageString(c, "No", "No", Nothing)))
    End Function

    ''' <summary>
    ''' Counterpart to CheckIsSingleVoltage: it logs only when no voltage is found. One or more
    ''' voltages pass here, and the more-than-one case is left to CheckIsSingleVoltage.
    ''' </summary>
    Public Overridable Function CheckIsVoltageDetermined(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not Driver.INSTANCE.PRMSettings.WillComputePowerflow Then Return errLog

        Dim foundVoltages = FindAllVoltages(Me.Paths, True)
        If foundVoltages.Count > 0 Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNDETERMINABLE_VOLTAGES, errLog, Me, Driver.LogEntryRegistry)

        Return errLog
    End Function

    ''' <summary>
    ''' The getter recomputes from the current paths on every access, so it follows any change to
    ''' their nodes.
    ''' </summary>
    Public Property Voltage() As Complex Implements IVoltageNode.Voltage
        Get
            Return DetermineVoltageLevel()
        End Get
        Set(ByVal value As Complex)
            ' Wraps the change in a fresh undo pack whose description is built for this voltage
            ' change, then delegates to the undo-pack setter.
            Dim desc = MakeVoltageChangeUndoDesc(Me, value)
            Voltage(New UndoPack(desc)) = value
        End Set
    End Property

    Public WriteOnly Property Voltage(ByVal undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
        Set(ByVal value As Complex)
            ' Passes the implicit event delegate fields so SetVoltage can raise them. The store
            ' action is an empty lambda because the area keeps no voltage of its own; the value
            ' reaches the nodes through me_ChangedVoltage.
            UtilFuncs.SetVoltage(Me.UndoManager, Me, value,
                                 ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent, ChangeVoltageCanceledEvent,
                                 AddressOf MyBase.RaisePropertyChanged, undos,
                                 Sub(v As Complex)
                                 End Sub, False)
        End Set
    End Property

    Public Property RealVoltage() As Double Implements IVoltageNode.RealVoltage
        Get
            Return Me.Voltage.Real
        End Get
        Set(ByVal value As Double)
            ' Uses an undo pack with an empty description and re-reads the reactive part from the
            ' derived voltage. Example: the current value is (7200, 100) and real is set to 7300,
            ' giving Complex(7300, 100).
            Me.Voltage(New UndoPack("")) = New Complex(value, Me.ReactiveVoltage)
        End Set
    End Property

    Public Property ReactiveVoltage() As Double Implements IVoltageNode.ReactiveVoltage
        Get
            Return Me.Voltage.Imaginary
        End Get
        Set(ByVal value As Double)
            ' Mirror of the real setter: the real part is re-read and only the imaginary part is
            ' replaced.
            Me.Voltage(New UndoPack("")) = New Complex(Me.RealVoltage, value)
        End Set
    End Property

    ''' <summary>
    ''' Sets the real part within the given undo pack, keeping the reactive part.
    ''' </summary>
    Public WriteOnly Property RealVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
        Set(ByVal value As Double)
            Me.Voltage(undos) = New Complex(value, Me.ReactiveVoltage)
        End Set
    End Property

    ''' <summary>
    ''' Sets the reactive part within the given undo pack, keeping the real part.
    ''' </summary>
    Public WriteOnly Property ReactiveVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
        Set(ByVal value As Double)
            Me.Voltage(undos) = New Complex(Me.RealVoltage, value)
        End Set
    End Property

    Public Shared ReadOnly Property VoltageDescription() As String
        Get
            Return GetDisplayValue(GetType(VoltageArea), "Voltage")
        End Get
    End Property

#End Region

#Region "IMicrogridFeature"

    ''' <summary>
    ''' Always throws. Only the same-microgrid Clone below is supported.
    ''' </summary>
    Public Overrides Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
        Throw New ApplicationError("Voltage Areas cannot be cloned for other microgrids.")
    End Function

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        Return New VoltageArea(Me, copyUID)
    End Function
    ''' <summary>
    ''' Performs no ownership check; it only prepares and returns the log.
    ''' </summary>
    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Base checks run first. Both voltage checks then append to the same log instance, so one call
    ''' can record both kinds of error.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckIsSingleVoltage(errLog)
        CheckIsVoltageDetermined(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' A reference match returns immediately. Otherwise TryCast turns any non-VoltageArea into
    ''' Nothing, which the typed overload reports as not equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Return Me.Equals(TryCast(obj, VoltageArea))
    End Function

    ''' <summary>
    ''' Equality means overlap: it is true as soon as any path of this area equals any path of the
    ''' other. Two distinct areas with no paths are therefore unequal. Every pair of paths is
    ''' compared until a match is found.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As VoltageArea) As Boolean Implements IEquatable(Of VoltageArea).Equals
        If other Is Me Then Return True
        If other Is Nothing Then Return False

        For Each p In Me.Paths
            For Each q In other.Paths
                If p.Equals(q) Then Return True
            Next
        Next

        Return False
    End Function

#End Region

    ''' <summary>
    ''' Every end node that implements IVoltageNode gets the same value under the same undo pack, so
    ''' the whole area change undoes as one unit. A node shared by several paths is assigned once
    ''' per path it ends.
    ''' </summary>
    Protected Sub SetAllVoltageLevels(ByVal value As Complex, ByVal undos As IUndoPack)

        For Each p In Me.Paths
            Dim voltageNode1 = TryCast(p.Node1, IVoltageNode)
            Dim voltageNode2 = TryCast(p.Node2, IVoltageNode)

            If voltageNode1 IsNot Nothing Then voltageNode1.Voltage(undos) = value
            If voltageNode2 IsNot Nothing Then voltageNode2.Voltage(undos) = value

        Next

    End Sub

    Private Function DetermineVoltageLevel() As Complex
        Return UtilFuncs.DetermineVoltageLevel(Me.Paths)
    End Function

    ''' <summary>
    ''' Runs when SetVoltage raises ChangedVoltage. The new value is distributed to the nodes here,
    ''' inside the undo pack carried by the event.
    ''' </summary>
    Private Sub me_ChangedVoltage(ByVal sender As IVoltageNode, ByVal args As ModifiedValueWithUndoEventArgs(Of Complex)) Handles Me.ChangedVoltage
        SetAllVoltageLevels(args.NewValue, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Adds a warning to the event arguments before the change is applied. It does not cancel the
    ''' change.
    ''' </summary>
    Private Sub me_ChangingVoltage(ByVal sender As IVoltageNode, ByVal args As ModifyingValueEventArgs(Of Complex)) Handles Me.ChangingVoltage
        args.AddEntry("Changing the voltage of an entire area will modify the voltages of all nodes including those of the allowable specifications of any generators, batteries, etc.", LogCategories.WARNING)
    End Sub

End Class
