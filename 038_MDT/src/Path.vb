Imports System.Numerics

Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Entities
Imports Common.Databinding
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Represents an infrastructure entity that connects two nodes as well as lines, switches, transformers, and ups's.
''' </summary>
''' <remarks></remarks>
<TypeName("path")>
Public Class Path
  Inherits BasicUniquelyIdentified
  Implements IVerifiable, IEquatable(Of Path)

  ''' <summary>
  ''' This enumeration describes all the errors that may result from performing a usability check on a path.
  ''' </summary>
  ''' <remarks></remarks>
  Private Enum ERRS
    MISSING_1ST_NODE
    MISSING_2ND_NODE
    NO_LINES
    MULTIPLE_TRANSFORMERS_WITH_POWERFLOW
    TRANSFORMER_WITH_NO_EFFECT
    VOLTAGE_NOT_TRANSFORMED
    ZERO_IMPEDANCE_POSSIBLE
    CYCLIC
    TOO_MANY_INVERTERS
    CONNECTS_TWO_BUS_ASSETS
  End Enum

  ''' <summary>
  ''' Keyed by the integer value of ERRS. Each error logged by this class needs a prototype
  ''' registered under its value in the shared constructor.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Path), False)
  Private Shared ReadOnly EMPTY_LINES As New UIDKeyedCollection(Of Line)()
  Private Shared ReadOnly EMPTY_SWITCHES As New UIDKeyedCollection(Of Switch)()
  Private Shared ReadOnly EMPTY_TRANSFORMERS As New UIDKeyedCollection(Of Transformer)()
  Private Shared ReadOnly EMPTY_UPSS As New UIDKeyedCollection(Of UninterruptiblePowerSupply)()
  Private Shared ReadOnly EMPTY_INVERTERS As New UIDKeyedCollection(Of Inverter)()

  ''' <summary>
  ''' Kept separately, not only inside LOGENTMGR, so CompressLogEntries can reach their tags.
  ''' </summary>
  Private Shared ReadOnly Property NoFirstNodePrototype As LogEntryPrototype

  Private Shared ReadOnly Property NoSecondNodePrototype As LogEntryPrototype

  Shared Sub New()
    NoFirstNodePrototype = Common.Logging.UtilFuncs.MakePrototypeWithBulk(LogCategories.Warning _
                                                           , "Path {0} does not have a 1st node assigned." _
                                                           , "Paths must ultimately connect two items.  This path is not fully specified because it is missing one or both terminal nodes." _
                                                           , "{0} paths are missing a first node assignment." _
                                                           , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.MISSING_1ST_NODE) = NoFirstNodePrototype

    NoSecondNodePrototype = Common.Logging.UtilFuncs.MakePrototypeWithBulk(LogCategories.Warning _
                                                            , "Path {0} does not have a 2nd node assigned." _
                                                            , "Paths must ultimately connect two items.  This path is not fully specified because it is missing one or both terminal nodes." _
                                                            , "{0} paths are missing a second node assignment." _
                                                            , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.MISSING_2ND_NODE) = NoSecondNodePrototype

    LOGENTMGR.Prototype(ERRS.MULTIPLE_TRANSFORMERS_WITH_POWERFLOW) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                             , "Path {0} contains more than 1 transformer and powerflow calculations are specified.  You must put a node (or bus) between each transformer." _
                                                                                             , "Because of the way that the devices are specified and the powerflow calculations are done, all transformers must be separated by nodes or busses.  To fix this issue, add a node or bus between all transformers on the path.  Doing so will result in explicit specification of the voltage level between the transformers." _
                                                                                             , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.VOLTAGE_NOT_TRANSFORMED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                , "Path {0} contains no transformers, is attached to nodes of different voltage levels, and powerflow calculations are specified.  You must put a transformer on this path or correct the voltages." _
                                                                                , "Because of the way that the devices are specified and the powerflow calculations are done, nodes of different nominal voltage levels connected together will result in incorrect powerflows.  To fix this issue, add a transformer to the path or change 1 or both of the voltages to be equal." _
                                                                                , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.TRANSFORMER_WITH_NO_EFFECT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning _
                                                                                   , "Path {0} contains at least 1 transformer but the node voltages on either side are the same.  The transformer is not changing the voltage levels." _
                                                                                   , "The transformer on the path is having no effect on voltage. If this is your intent, you can safely ignore this warning. Otherwise, you may need to change the voltage of one of the connecting nodes." _
                                                                                   , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.TOO_MANY_INVERTERS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                , "Path {0} contains more than one inverter. The simulation limits the number of inverters to 0 or 1." _
                                                                                , "The simulation that does performance and reliability currently only supports paths with no more than 1 inverter on them." _
                                                                                , {"The path descriptor."})
    LOGENTMGR.Prototype(ERRS.ZERO_IMPEDANCE_POSSIBLE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                , "Path {0} can be realized with no {1} and powerflow calculations are specified." _
                                                                                , "Considering the lines, switches, and transformers of this path and their allowable specifications, it is possible for this path to be configured in such a way that it has no impedance (or resistance).  This is a problem because powerflow calculations have been specified and they are not able to properly handle the case of zero impedance." _
                                                                                , {"The path descriptor.", "Either ""impedance"" or ""resistance"" depending on powerflow type."})
    LOGENTMGR.Prototype(ERRS.CYCLIC) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                , "Path {0} both begins and ends on the same node {1}." _
                                                                                , "Paths must ultimately connect two different items.  This path connects an item to itself which is not allowed even if it has assets along it." _
                                                                                , {"The path descriptor.", "The name of the node that is both the beginning and end of this path."})

    LOGENTMGR.Prototype(ERRS.CONNECTS_TWO_BUS_ASSETS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error _
                                                                                , "Path {0} directly connects two bus assets ({1} and {2}) which is not allowed." _
                                                                                , "Because of the way the MDT works, bus assets can only be connected to busses with or without intermediate assets (transformers, switches, etc.).  A path with both terminus on bus nodes is invalid." _
                                                                                , {"The path descriptor.", "The type and name of the first bus node of this path.", "The type and name of the second bus node of this path."})

    ' Runs after all prototypes are registered, so every entry this manager produces is tied to
    ' Path.
    LOGENTMGR.AssertEntityType(GetType(Path))
  End Sub

  Public Sub New(Optional ByVal node1 As IMicrogridNode = Nothing _
               , Optional ByVal node2 As IMicrogridNode = Nothing)
    Me.Node1 = node1
    Me.Node2 = node2
    ' The collections are still sentinels here, so the view wraps them until ValidateCol
    ' replaces one.
    MakeAllAssets()
  End Sub

  Public Sub New(ByVal copy As Path)
    Me.Node1 = copy.Node1
    Me.Node2 = copy.Node2
    ' A source that still holds a sentinel passes it on unchanged, so the clone also allocates
    ' only on its first add. Otherwise a separate collection is built from the source's items.
    _lines = If(copy._lines Is EMPTY_LINES, EMPTY_LINES, New UIDKeyedCollection(Of Line)(copy.Lines, 0))
    _switches = If(copy._switches Is EMPTY_SWITCHES, EMPTY_SWITCHES, New UIDKeyedCollection(Of Switch)(copy.Switches, 0))
    _transformers = If(copy._transformers Is EMPTY_TRANSFORMERS, EMPTY_TRANSFORMERS, New UIDKeyedCollection(Of Transformer)(copy.Transformers, 0))
    _upss = If(copy._upss Is EMPTY_UPSS, EMPTY_UPSS, New UIDKeyedCollection(Of UninterruptiblePowerSupply)(copy.UPSs, 0))
    _inverters = If(copy._inverters Is EMPTY_INVERTERS, EMPTY_INVERTERS, New UIDKeyedCollection(Of Inverter)(copy.Inverters, 0))
    Me.Priority = copy.Priority
    ' Must run after all collection fields are assigned, because the view captures whichever
    ' instances the fields hold at this moment.
    MakeAllAssets()
  End Sub

#Region "Properties and Inidivdual Modifiers"

  ''' <summary>
  ''' Gets or sets the first terminal.
  ''' </summary>
  Public Property Node1 As IMicrogridNode
  ''' <summary>
  ''' Gets or sets the second terminal.
  ''' </summary>
  Public Property Node2 As IMicrogridNode
  ''' <summary>
  ''' Gets or sets the priority of this path. 1 is the highest priority, counting down as the value gets larger from there.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Priority As Integer = 0

  Public Overridable ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Every asset collection starts as a shared, empty sentinel instance. It is swapped for a
  ''' private collection only on the first add, so paths that never hold a kind of asset allocate
  ''' nothing for it. The sentinels must stay empty, because every such path sees the same
  ''' instance.
  ''' </summary>
  Private _lines As IKeyedCollection(Of Guid, Line) = EMPTY_LINES
  ''' <summary>
  ''' Gets a read only reference to the lines.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Lines As IReadOnlyKeyedCollection(Of Guid, Line)
    Get
      Return _lines
    End Get
  End Property

  ''' <summary>
  ''' Add a Line.
  ''' </summary>
  ''' <param name="l"></param>
  ''' <remarks></remarks>
  Public Sub AddLine(ByVal l As Line)
    ValidateCol(Me._lines, EMPTY_LINES).Add(l)
  End Sub

  Private _switches As IKeyedCollection(Of Guid, Switch) = EMPTY_SWITCHES
  ''' <summary>
  ''' Gets a read only reference to the switches.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Switches As IReadOnlyKeyedCollection(Of Guid, Switch)
    Get
      Return _switches
    End Get
  End Property

  ''' <summary>
  ''' Add a Switch.
  ''' </summary>
  ''' <param name="s"></param>
  ''' <remarks></remarks>
  Public Sub AddSwitch(ByVal s As Switch)
    ValidateCol(Me._switches, EMPTY_SWITCHES).Add(s)
  End Sub

  Private _transformers As IKeyedCollection(Of Guid, Transformer) = EMPTY_TRANSFORMERS
  ''' <summary>
  ''' Gets a read only reference to the transformers.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Transformers As IReadOnlyKeyedCollection(Of Guid, Transformer)
    Get
      Return _transformers
    End Get
  End Property

  ''' <summary>
  ''' Add a Transformer.
  ''' </summary>
  ''' <param name="t"></param>
  ''' <remarks></remarks>
  Public Sub AddTransformer(ByVal t As Transformer)
    ValidateCol(Me._transformers, EMPTY_TRANSFORMERS).Add(t)
  End Sub

  Private _upss As IKeyedCollection(Of Guid, UninterruptiblePowerSupply) = EMPTY_UPSS
  ''' <summary>
  ''' Gets a read only reference to the ups's.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property UPSs As IReadOnlyKeyedCollection(Of Guid, UninterruptiblePowerSupply)
    Get
      Return _upss
    End Get
  End Property

  ''' <summary>
  ''' Add a UPS.
  ''' </summary>
  ''' <param name="u"></param>
  ''' <remarks></remarks>
  Public Sub AddUPS(ByVal u As UninterruptiblePowerSupply)
    ValidateCol(Me._upss, EMPTY_UPSS).Add(u)
  End Sub

  Private _inverters As IKeyedCollection(Of Guid, Inverter) = EMPTY_INVERTERS
  ''' <summary>
  ''' Gets a read only reference to the inverters.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Inverters As IReadOnlyKeyedCollection(Of Guid, Inverter)
    Get
      Return _inverters
    End Get
  End Property

  ''' <summary>
  ''' Add a Inverters.
  ''' </summary>
  ''' <param name="i"></param>
  ''' <remarks></remarks>
  Public Sub AddInverter(ByVal i As Inverter)
    ValidateCol(Me._inverters, EMPTY_INVERTERS).Add(i)
  End Sub

  ''' <summary>
  ''' Gets the node on the other end of this path given one end of the path.
  ''' </summary>
  ''' <param name="otherThan">The end that must not be referred to by this method.</param>
  ''' <returns>The node on the other end of this path.</returns>
  ''' <remarks></remarks>
  Default Public ReadOnly Property OtherNode(ByVal otherThan As IMicrogridNode) As IMicrogridNode
    Get
      ' Compared by reference. Any argument that is not Node1, including Nothing or a node not
      ' on this path, yields Node1.
      If otherThan Is Node1 Then
        Return Node2
      Else
        Return Node1
      End If
    End Get
  End Property

  ''' <summary>
  ''' Does this path connect to the specfied node?
  ''' </summary>
  ''' <param name="n">The node in question.</param>
  ''' <returns>True if either terminal node is the specified node. False otherwise.</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property ConnectsTo(ByVal n As IMicrogridNode) As Boolean
    Get
      ' By reference. Passing Nothing returns True while either terminal is still unassigned.
      Return (n Is Node1 OrElse n Is Node2)
    End Get
  End Property

  ''' <summary>
  ''' Does this path connect the two specified nodes?
  ''' </summary>
  ''' <param name="n1"></param>
  ''' <param name="n2"></param>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Connects(ByVal n1 As IMicrogridNode, ByVal n2 As IMicrogridNode) As Boolean
    Get
      ' The order of n1 and n2 does not matter, since each is tested against both ends.
      Return ConnectsTo(n1) AndAlso ConnectsTo(n2)
    End Get
  End Property

  ''' <summary>
  ''' Does this path have an assigned node 1?
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property HasNode1 As Boolean
    Get
      ' A node that reports IsBlank counts as unassigned, the same as Nothing.
      Return ((Not Node1 Is Nothing) AndAlso (Not Node1.IsBlank))
    End Get
  End Property

  ''' <summary>
  ''' Is this path a cyclic path? I.e., does it connect a node to itself?
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckIsCyclic(Optional ByVal errLog As Log = Nothing) As Log
    'General var setup.
    ValidateLog(errLog)

    'If there is no first or second node then we've got the wrong function to test that.
    'It's a different error.
    If Not HasNode1 OrElse Not HasNode2 Then
      Return errLog
    End If

    ' Cyclic means both ends are the same object by reference. Two distinct nodes that happen to
    ' be equal are not caught.
    If Node1 Is Node2 Then
      LOGENTMGR.AddEntryIf(ERRS.CYCLIC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()), Node1.StringID)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Does this path have a node 1? If not, flag an error.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckHasNode1(Optional ByVal errLog As Log = Nothing) As Log
    'General var setup.
    ValidateLog(errLog)

    'If there is a node, we're OK.
    If HasNode1 Then
      Return errLog
    End If

    LOGENTMGR.AddEntryIf(ERRS.MISSING_1ST_NODE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
    Return errLog
  End Function

  ''' <summary>
  ''' Does this path have an assigned node 2?
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property HasNode2 As Boolean
    Get
      Return ((Not Node2 Is Nothing) AndAlso (Not Node2.IsBlank))
    End Get
  End Property

  ''' <summary>
  ''' Does this path have a node 2? If not, flag an error.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckHasNode2(Optional ByVal errLog As Log = Nothing) As Log
    'General var setup.
    ValidateLog(errLog)

    'If there is a node, we're OK.
    If HasNode2 Then
      Return errLog
    End If

    LOGENTMGR.AddEntryIf(ERRS.MISSING_2ND_NODE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
    Return errLog
  End Function

  Public Overridable Function CheckHasNoMoreThanOneInverter(Optional ByVal errLog As Log = Nothing) As Log
    'General var setup.
    ValidateLog(errLog)

    If Inverters.Count <= 1 Then
      Return errLog
    End If

    LOGENTMGR.AddEntryIf(ERRS.TOO_MANY_INVERTERS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
    Return errLog
  End Function

  Public Overridable Function CheckConnectsConnectableAssets(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If Not HasNode1 OrElse Not HasNode2 Then
      Return errLog
    End If

    ' Only the case where both terminals are bus entities is reported. One bus end plus any
    ' other node passes.
    Dim isBus1 As Boolean = TypeOf (Node1) Is IBusEntity
    Dim isBus2 As Boolean = TypeOf (Node2) Is IBusEntity
    If isBus1 Then
      If isBus2 Then
        LOGENTMGR.AddEntryIf(ERRS.CONNECTS_TWO_BUS_ASSETS, errLog, Me, Driver.LogEntryRegistry,
                             FirstCharUpper(Me.MakeName()), Node1.GetTypeAndIDString, Node2.GetTypeAndIDString)
      End If
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Is this path guaranteed to have some impedance
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckHasImpedance(Optional ByVal errLog As Log = Nothing) As Log
    'General var setup.
    ValidateLog(errLog)

    ' Zero impedance only matters to powerflow, so without powerflow nothing is checked.
    Select Case Driver.INSTANCE.PRMSettings.PowerflowType
      Case PRMSettings.PowerflowTypeEnum.None : Return errLog
      Case Else
        'Do nothing
    End Select

    'If every line on this path always has impedance, so does the path.
    If CheckAllHaveImpedance(Me.Lines, Function(a As Line) a.AllAllowableSpecsHaveImpedance) Then
      Return errLog
    End If

    'If every transformer on this path always has impedance, so does the path.
    If CheckAllHaveImpedance(Me.Transformers, Function(a As Transformer) a.AllAllowableSpecsHaveImpedance) Then
      Return errLog
    End If

    'If every switch on this path always has impedance, so does the path.
    If CheckAllHaveImpedance(Me.Switches, Function(a As Switch) a.AllAllowableSpecsHaveImpedance) Then
      Return errLog
    End If

    'Determine what we call impedance based on powerflow settings.
    Dim impOrRes As String = If(Driver.INSTANCE.PRMSettings.PowerflowType = PRMSettings.PowerflowTypeEnum.DC,
                                "resistance", "impedance")

    LOGENTMGR.AddEntryIf(ERRS.ZERO_IMPEDANCE_POSSIBLE, errLog, Me, Driver.LogEntryRegistry,
                                FirstCharUpper(Me.MakeName()), impOrRes)
    Return errLog
  End Function

  ''' <summary>
  ''' Gets the total impedance of the path.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Impedance As Complex
    Get
      Dim res As Complex = New Complex(0, 0)

      For Each l As Line In Lines
        Dim baselineSpec As LineSpec = l.BaselineSpecification
        If baselineSpec Is Nothing Then
          Continue For
        End If
        res += baselineSpec.Impedance * l.Length
      Next

      SumBaselineImpedances(Of Transformer, TransformerSpec)(Me.Transformers, res)
      SumBaselineImpedances(Of Switch, SwitchSpec)(Me.Switches, res)

      Return res
    End Get
  End Property

  ''' <summary>
  ''' Finds the voltage level for this path. The path must connect at least one node that has a voltage level.
  ''' </summary>
  ''' <returns>The voltage level of the first node that has a voltage level. If one terminal has a voltage level and the other one doesn't then the voltage level of the one that does is used.</returns>
  ''' <remarks></remarks>
  Public Function DetermineVoltageLevel() As Complex
    Dim vNode1 As IVoltageNode = TryCast(Node1, IVoltageNode)
    Dim vNode2 As IVoltageNode = TryCast(Node2, IVoltageNode)
    If vNode1 Is Nothing AndAlso vNode2 Is Nothing Then
      Return UtilFuncs.MIXED_VOLTAGE
    End If

    ' NaN marks "no voltage yet". Only the real part is tested below, so a node1 voltage with a
    ' NaN real part is treated as absent and node2's voltage wins.
    Dim res As Complex = New Complex(Double.NaN, Double.NaN)

    If Not vNode1 Is Nothing Then
      res = vNode1.Voltage
    End If

    If Not vNode2 Is Nothing Then
      'If we get here we have 2 nodes with a voltage level between them.
      If Double.IsNaN(res.Real) Then
        Return vNode2.Voltage
      End If
      If Not UtilFuncs.VoltageCompare(vNode2.Voltage, res) Then
        Return UtilFuncs.MIXED_VOLTAGE
      End If
    End If
    Return res
  End Function

  ''' <summary>
  ''' Is this an asset path, i.e. does it associate to an asset?
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IsAssetPath() As Boolean
    Return (Not GetAssetNode() Is Nothing)
  End Function

  ''' <summary>
  ''' Gets the asset node associated with this path.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetAssetNode() As IMicrogridNode
    ' Anything that is not a plain Node counts as an asset node. Node1 is checked first, so it
    ' wins when both ends qualify. Blank or unassigned terminals are skipped.
    If HasNode1 AndAlso Not TypeOf (Node1) Is Node Then
      Return Node1
    ElseIf HasNode2 AndAlso Not TypeOf (Node2) Is Node Then
      Return Node2
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Does this path contain the specified asset.
  ''' </summary>
  ''' <param name="asset"></param>
  ''' <returns>true if the asset is on the path, false if it is not</returns>
  ''' <remarks></remarks>
  Public Overridable Function Contains(ByVal asset As IUniquelyIdentified) As Boolean
    If asset Is Nothing Then
      Return False
    End If
    ' Terminals are matched by reference, and assets along the path by GUID through the combined
    ' view.
    Return ((Node1 Is asset) OrElse (Node2 Is asset) OrElse AllAssets.ContainsKey(asset.GUID))
  End Function

  ''' <summary>
  ''' Does this path contain any of the specified set of assets?
  ''' </summary>
  ''' <param name="assets"></param>
  ''' <returns>True if any of the specified assets are on the path.</returns>
  ''' <remarks></remarks>
  Public Overridable Function ContainsAnyOf(ByVal assets As IEnumerable(Of IUniquelyIdentified)) As Boolean
    ' A null or empty set of assets matches nothing.
    If Common.Collections.UtilFuncs.IsNullOrEmpty(assets) Then
      Return False
    End If

    For Each asset As IUniquelyIdentified In assets
      If Contains(asset) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Gets the log entry prototypes that paths may produce.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetEntryPrototypes() As Common.Collections.IReadOnlyList(Of LogEntryPrototype)
    ' The capacity of 2 is only an initial size, and the list grows to hold every prototype.
    Dim res As New Common.Collections.List(Of LogEntryPrototype)(2)
    GetEntryPrototypes(res)
    Return res
  End Function

  ''' <summary>
  ''' Adds the log entry prototypes that paths may produce to the specified list.
  ''' </summary>
  ''' <param name="into"></param>
  ''' <remarks></remarks>
  Public Overridable Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all log entries of paths with the specified registry.
  ''' </summary>
  ''' <param name="reg"></param>
  ''' <remarks></remarks>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  ''' <summary>
  ''' Compresses the missing node messages in the log when there are too many of them.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <param name="entTypeName"></param>
  ''' <param name="threshold"></param>
  ''' <remarks></remarks>
  Public Shared Sub CompressLogEntries(ByVal errLog As Log, Optional ByVal entTypeName As String = "paths", Optional ByVal threshold As Integer = 10)
    UtilFuncs.CompressMessagesInLogThreshold(errLog, NoFirstNodePrototype.Tag.ToString(), threshold, entTypeName)
    UtilFuncs.CompressMessagesInLogThreshold(errLog, NoSecondNodePrototype.Tag.ToString(), threshold, entTypeName)
  End Sub

  ''' <summary>
  ''' Do the transformers on this path change the voltage between its nodes?
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckTransformersHaveEffect(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If Driver.INSTANCE.PRMSettings.WillComputePowerflow AndAlso Transformers.Count > 0 Then
      Dim nodeVoltages = GetNodeVoltages()
      Dim voltages As Pair(Of Complex, Complex) = nodeVoltages.voltages
      If nodeVoltages.has1 AndAlso nodeVoltages.has2 AndAlso UtilFuncs.VoltageCompare(voltages.First, voltages.Second) Then
        LOGENTMGR.AddEntryIf(ERRS.TRANSFORMER_WITH_NO_EFFECT, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
      End If
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Does this path hold no more than one transformer when powerflow is computed?
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckTransformersForPowerflow(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If Driver.INSTANCE.PRMSettings.WillComputePowerflow AndAlso Transformers.Count > 1 Then
      LOGENTMGR.AddEntryIf(ERRS.MULTIPLE_TRANSFORMERS_WITH_POWERFLOW, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Does a path without transformers connect nodes of the same voltage?
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckVoltagesProperlyTransformed(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If Driver.INSTANCE.PRMSettings.WillComputePowerflow AndAlso Transformers.Count = 0 Then
      Dim nodeVoltages = GetNodeVoltages()
      Dim voltages As Pair(Of Complex, Complex) = nodeVoltages.voltages
      If nodeVoltages.has1 AndAlso nodeVoltages.has2 AndAlso Not UtilFuncs.VoltageCompare(voltages.First, voltages.Second) Then
        LOGENTMGR.AddEntryIf(ERRS.VOLTAGE_NOT_TRANSFORMED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.MakeName()))
      End If
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Makes a copy of this path.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function Clone() As Path
    Return New Path(Me)
  End Function

  ''' <summary>
  ''' Does this path have a single inverter?
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property HasInverter As Boolean
    Get
      Return Not Me.Inverter Is Nothing
    End Get
  End Property

  ''' <summary>
  ''' Gets a representation of this path to be inserted into a string where "<>" must be escaped as "&lt;&gt;".
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function MakeName(Optional ByVal htmlify As Boolean = False) As String
    Common.Util.UtilFuncs.HTML.Newline(htmlify, 1)
    Dim l As String = Common.Util.UtilFuncs.HTML.LessThan(htmlify)
    Dim g As String = Common.Util.UtilFuncs.HTML.GreaterThan(htmlify)
    Common.Util.UtilFuncs.HTML.Tab(htmlify, 1)
    Dim n1Str As String = l + "unspecified" + g
    If Not Node1 Is Nothing Then
      n1Str = Node1.GetTypeAndIDString()
    End If
    Dim n2Str As String = l + "unspecified" + g
    If Not Node2 Is Nothing Then
      n2Str = Node2.GetTypeAndIDString()
    End If

    Return "From: " + n1Str + " To: " + n2Str
  End Function

  Public Overridable Function ToNodeOnlyString(ByVal htmlify As Boolean) As String
    Return MakeName(htmlify)
  End Function

  ''' <summary>
  ''' Produces a string representation of the path.
  ''' </summary>
  ''' <param name="htmlify">Is this an html string?</param>
  ''' <returns>A string representation of the path.</returns>
  ''' <remarks></remarks>
  Public Overridable Overloads Function ToString(ByVal htmlify As Boolean) As String
    Dim nl As String = Common.Util.UtilFuncs.HTML.Newline(htmlify, 1)
    Dim l As String = Common.Util.UtilFuncs.HTML.LessThan(htmlify)
    Dim g As String = Common.Util.UtilFuncs.HTML.GreaterThan(htmlify)
    Dim tb As String = Common.Util.UtilFuncs.HTML.Tab(htmlify, 1)

    Dim n1Str As String = l + "unspecified" + g
    If Not Node1 Is Nothing Then
      n1Str = Node1.GetTypeAndIDString()
    End If
    Dim n2Str As String = l + "unspecified" + g
    If Not Node2 Is Nothing Then
      n2Str = Node2.GetTypeAndIDString()
    End If

    Dim result As String = "From: " + n1Str + nl

    For Each ent In AllAssets
      result += tb + ent.GetTypeAndIDString() + nl
    Next

    result += "To: " + n2Str

    Return result
  End Function

  ''' <summary>
  ''' Loads the property map with entries for this path.
  ''' </summary>
  ''' <param name="pe"></param>
  ''' <remarks></remarks>
  Public Overridable Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
    pe.AddSubProperty("First Node", Node1, "Nodes", "The first terminal node of this path.", Nothing _
                      , Node2?.GetTypeAndIDString(), Nothing)
    pe.AddSubProperty("Second Node", Node2, "Nodes", "The second terminal node of this path.", Nothing _
                      , Node1?.GetTypeAndIDString(), Nothing)
    pe.AddSubProperty("Line Count", Lines.Count, "Counts", "The number of lines on this path.", Nothing, Nothing, Nothing)
    pe.AddSubProperty("Transformer Count", Transformers.Count, "Counts", "The number of transformers on this path.", Nothing, Nothing, Nothing)
    pe.AddSubProperty("Switch Count", Switches.Count, "Counts", "The number of switches on this path.", Nothing, Nothing, Nothing)
    pe.AddSubProperty("UPS Count", UPSs.Count, "Counts", "The number of UPSs on this path.", Nothing, Nothing, Nothing)
    pe.AddSubProperty("Inverter Count", Inverters.Count, "Counts", "The number of inverters on this path.", Nothing, Nothing, Nothing)
    pe.AddSubProperty("Priority", Priority, "", "The priority of this path.", Nothing, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Runs every check into one log, so every problem is reported rather than only the first. The
  ''' missing-node checks come before the checks that silently skip paths without both nodes.
  ''' </summary>
  Public Overridable Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log Implements IVerifiable.VerifyUsability
    ValidateLog(errLog)

    Me.CheckHasNode1(errLog)
    Me.CheckHasNode2(errLog)
    Me.CheckIsCyclic(errLog)
    Me.CheckHasImpedance(errLog)
    Me.CheckHasNoMoreThanOneInverter(errLog)
    Me.CheckTransformersHaveEffect(errLog)
    Me.CheckTransformersForPowerflow(errLog)
    Me.CheckVoltagesProperlyTransformed(errLog)
    Me.CheckConnectsConnectableAssets(errLog)
    Return errLog
  End Function

#End Region

#Region "Path Equality Functions"

  ''' <summary>
  ''' Compares for object equality, not content equality.
  ''' </summary>
  ''' <param name="obj"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If (obj Is Me) Then
      Return True
    End If


    Dim other As Path = TryCast(obj, Path)

    If (other Is Nothing) Then
      Return False
    End If

    Return Equals(other)

  End Function

  ''' <summary>
  ''' Compares for content equality.
  ''' </summary>
  ''' <param name="other"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Function Equals(ByVal other As Path) As Boolean Implements IEquatable(Of Path).Equals
    If other Is Me Then
      Return True
    End If

    If other Is Nothing Then
      Return False
    End If

    ' A blank node and a missing node both count as absent here, so a path with a blank terminal
    ' has the same HasNode flag as one with an unassigned terminal.
    If other.HasNode1 <> HasNode1 Then
      Return False
    End If

    If other.HasNode2 <> HasNode2 Then
      Return False
    End If

    If Not other.Node1 Is Node1 AndAlso Not other.Node1 Is Node2 Then
      Return False
    End If

    If Not other.Node2 Is Node1 AndAlso Not other.Node2 Is Node2 Then
      Return False
    End If

    If (Not Common.Collections.UtilFuncs.ItemSetEquality(Lines, other.Lines) OrElse
        Not Common.Collections.UtilFuncs.ItemSetEquality(Transformers, other.Transformers) OrElse
        Not Common.Collections.UtilFuncs.ItemSetEquality(Switches, other.Switches) OrElse
        Not Common.Collections.UtilFuncs.ItemSetEquality(Inverters, other.Inverters) OrElse
        Not Common.Collections.UtilFuncs.ItemSetEquality(UPSs, other.UPSs)) Then
      Return False
    End If

    Return True
  End Function

#End Region

#Region "Microgrid finding Function "

  ''' <summary>
  ''' Uses the first terminal that is not Nothing, even if its Microgrid is Nothing. It then falls
  ''' back to the first asset found, checking lines, transformers, switches, UPSs and inverters in
  ''' that order. Each loop returns on its first element.
  ''' </summary>
  Public Function FindMicrogrid() As Microgrid

    If Not Node1 Is Nothing Then
      Return Node1.Microgrid
    End If

    If Not Node2 Is Nothing Then
      Return Node2.Microgrid
    End If

    For Each ln In Lines
      Return ln.Microgrid
    Next

    For Each tnf In Transformers
      Return tnf.Microgrid
    Next

    For Each swt In Switches
      Return swt.Microgrid
    Next

    For Each ups In UPSs
      Return ups.Microgrid
    Next

    For Each inv In Inverters
      Return inv.Microgrid
    Next

    Return Nothing

  End Function

#End Region

#Region "Hash Code Helper Functions"

  ''' <summary>
  ''' Swaps the shared empty sentinel for a private collection before anything is added, and
  ''' writes the new instance back through ByRef. The cached AllAssets view wraps the old
  ''' instances, so it is dropped here and rebuilt lazily. Without this, adds would land in the
  ''' shared sentinel, and AllAssets would miss the new assets.
  ''' </summary>
  Private Function ValidateCol(Of T As IUniquelyIdentified)(ByRef col As IKeyedCollection(Of Guid, T) _
                                                            , ByVal empty As UIDKeyedCollection(Of T)) As IKeyedCollection(Of Guid, T)
    If col Is empty Then
      col = New UIDKeyedCollection(Of T)()
      ' The view was built over the sentinel, so it must be recreated to see the new collection.
      _allAssets = Nothing
    End If

    Return col
  End Function

  ''' <summary>
  ''' Adds each baseline spec impedance into result in place through ByRef. Entities with no
  ''' baseline spec are skipped.
  ''' </summary>
  Private Shared Sub SumBaselineImpedances(Of EntT As ISpecified(Of SpecT), SpecT As {Specification, IImpedes})(ByVal ents As IEnumerable(Of EntT), ByRef result As Complex)
    For Each ent In ents
      Dim baselineSpec As SpecT = ent.BaselineSpecification
      If baselineSpec Is Nothing Then
        Continue For
      End If
      result += baselineSpec.Impedance
    Next
  End Sub

  ''' <summary>
  ''' Folds in the hash of every asset in iteration order, then each terminal only when it is
  ''' assigned and not blank.
  ''' </summary>
  Public ReadOnly Property PropertyHash() As Integer
    Get
      Dim result As Integer = 0

      result = HashCombine(result, _lines)
      result = HashCombine(result, _switches)
      result = HashCombine(result, _transformers)
      result = HashCombine(result, _upss)
      result = HashCombine(result, _inverters)

      If HasNode1() Then
        result = Common.Util.UtilFuncs.HashCombine(result, Node1)
      End If

      If HasNode2() Then
        result = Common.Util.UtilFuncs.HashCombine(result, Node2)
      End If

      Return result
    End Get
  End Property

#End Region

#Region "Inverter Path functions"
  ''' <summary>
  ''' Builds one read-only view over all five asset collections. It holds the current collection
  ''' instances, so it must be rebuilt whenever one of the fields is replaced, as ValidateCol
  ''' does.
  ''' </summary>
  Private Sub MakeAllAssets()
    _allAssets = Common.Collections.UtilFuncs.MakeMultiKeyedCollectionView(Of Guid, IEntity)(
        {New KeyedCollectionBaseView(Of Guid, Line, IEntity)(Me._lines),
        New KeyedCollectionBaseView(Of Guid, Switch, IEntity)(Me._switches),
        New KeyedCollectionBaseView(Of Guid, Transformer, IEntity)(Me._transformers),
        New KeyedCollectionBaseView(Of Guid, UninterruptiblePowerSupply, IEntity)(Me._upss),
        New KeyedCollectionBaseView(Of Guid, Inverter, IEntity)(Me._inverters)})
  End Sub

  ''' <summary>
  ''' An empty collection counts as not guaranteeing impedance, so a path with no lines cannot
  ''' pass on lines alone. A nonempty collection passes only if every element passes.
  ''' </summary>
  Private Function CheckAllHaveImpedance(Of AssetT)(assetCol As IEnumerable(Of AssetT), checkFunc As Func(Of AssetT, Boolean)) As Boolean
    'An empty asset collection guarantees no impedance, so return false.
    If assetCol.Count = 0 Then
      Return False
    End If

    For Each asset In assetCol
      If Not checkFunc.Invoke(asset) Then
        Return False
      End If
    Next

    Return True
  End Function

#End Region

#Region "Verification Helper Functions"
  ''' <summary>
  ''' The has flags tell which voltage fields were set. A field whose flag is False keeps its
  ''' default and must not be compared. Both checks that use this only compare when both flags are
  ''' True.
  ''' </summary>
  Private Function GetNodeVoltages() As (voltages As Pair(Of Complex, Complex), has1 As Boolean, has2 As Boolean)
    Dim has1, has2 As Boolean
    Dim voltages As Pair(Of Complex, Complex)

    has1 = False
    has2 = False
    If Not Node1 Is Nothing Then
      Dim volEnt As IVoltageNode = TryCast(Node1, IVoltageNode)
      If Not volEnt Is Nothing Then
        has1 = True
        voltages.First = volEnt.Voltage
      End If
    End If

    If Not Node2 Is Nothing Then
      Dim volEnt As IVoltageNode = TryCast(Node2, IVoltageNode)
      If Not volEnt Is Nothing Then
        has2 = True
        voltages.Second = volEnt.Voltage
      End If
    End If
    Return (voltages, has1, has2)
  End Function

  ''' <summary>
  ''' Chains each element's hash into the seed. An empty collection leaves the seed unchanged.
  ''' </summary>
  Private Function HashCombine(Of T)(ByVal seed As Integer, ByVal elems As IEnumerable(Of T)) As Integer
    For Each elem As T In elems
      seed = Common.Util.UtilFuncs.HashCombine(seed, elem.GetHashCode())
    Next

    Return seed
  End Function
#End Region

  ''' <summary>
  ''' Yields an inverter only when exactly one is present. With zero or several it returns
  ''' Nothing, which is also why HasInverter is False for a path holding two.
  ''' </summary>
  Public Property Inverter As Inverter
    Get
      If Inverters.Count <> 1 Then
        Return Nothing
      End If

      Return Inverters.First()
    End Get
    Set(inverter_in As Inverter)
      ' Setting Nothing removes every inverter, not just one. The following check then sees
      ' Nothing on both sides and adds nothing.
      If inverter_in Is Nothing Then
        Me._inverters.Clear()
      End If

      ' If several inverters are held, the getter returns Nothing, so assigning one of them
      ' still clears the rest and leaves exactly that one.
      If Not Me.Inverter Is inverter_in Then
        Me._inverters.Clear()
        Me.AddInverter(inverter_in)
      End If

    End Set
  End Property

  ''' <summary>
  ''' Gets a read only reference to all assets on the line.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property AllAssets As IReadOnlyKeyedCollection(Of Guid, IEntity)
    Get
      If _allAssets Is Nothing Then
        MakeAllAssets()
      End If

      Return _allAssets
    End Get
  End Property
  Private _allAssets As MultiKeyedCollectionView(Of Guid, IEntity)


  ''' <summary>
  ''' Is this a normally closed path?
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsNormallyClosed As Boolean
    Get
      For Each sw As Switch In Switches
        If sw.IsNormallyOpen Then
          Return False
        End If
      Next

      'If we get here, all switches (if any) are normally closed.
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Is this a normally opened path?
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IsNormallyOpen As Boolean
    Get
      Return (Not IsNormallyClosed)
    End Get
  End Property

  ''' <summary>
  ''' Produces a string representation of the path.
  ''' </summary>
  ''' <returns>A string representation of the path.</returns>
  ''' <remarks></remarks>
  Public Overrides Function ToString() As String
    Return ToString(False)
  End Function

End Class
