Imports Common.Logging
Imports Common.Undoing
Imports Common.Entities
Imports Common.Identified

''' <summary>
''' Represents a propane-fueled generator specification.
''' </summary>
''' <seealso cref="FossilGeneratorSpec"/>
''' <seealso cref="PropaneGeneratorSpecGenerator"/>
<Global.Common.Util.TypeName("propane generator specification")>
Public Class PropaneGeneratorSpec
  Inherits FossilGeneratorSpec

#Region "Fields"

  ''' <summary>
  ''' This holds this class's log entry prototypes, which GetEntryPrototypes returns and
  ''' RegisterAllLogEntries registers.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(PropaneGeneratorSpec), False)
  ''' <summary>
  ''' The table is keyed by capacity. Each row holds five values for 0%, 25%, 50%, 75% and 100%
  ''' load, the order the database constructor reads Eff0 to Eff100. The initial size of 30 leaves
  ''' room beyond the 15 rows added.
  ''' </summary>
  Private Shared ReadOnly DEF_EFF_VALS As New Global.Common.Collections.SortedList(Of Double, Double())(30)
  ''' <summary>
  ''' This uses the same keys and row layout as DEF_EFF_VALS, mapped to the columns FUse0 to
  ''' FUse100.
  ''' </summary>
  Private Shared ReadOnly DEF_FUEL_USE_VALS As New Global.Common.Collections.SortedList(Of Double, Double())(30)

#End Region ' Fields

#Region "Constructors"

  Shared Sub New()
    ' Efficiency at 0% load is 0 in every row. The rows for 0 and 20 are identical, so the table
    ' is flat across that span.
    DEF_EFF_VALS.Add(0.0, New Double() {0.0, 0.103586571, 0.177576978, 0.1997741, 0.233069784})
    DEF_EFF_VALS.Add(20.0, New Double() {0.0, 0.103586571, 0.177576978, 0.1997741, 0.233069784})
    DEF_EFF_VALS.Add(30.0, New Double() {0.0, 0.127128973, 0.192885338, 0.215141339, 0.243203253})
    DEF_EFF_VALS.Add(40.0, New Double() {0.0, 0.133182734, 0.201573867, 0.223746992, 0.248607769})
    DEF_EFF_VALS.Add(60.0, New Double() {0.0, 0.1511804, 0.207173141, 0.233069784, 0.251401115})
    DEF_EFF_VALS.Add(75.0, New Double() {0.0, 0.155379856, 0.211881622, 0.235688545, 0.254257946})
    DEF_EFF_VALS.Add(100.0, New Double() {0.0, 0.163557743, 0.216809101, 0.237020119, 0.255418941})
    DEF_EFF_VALS.Add(150.0, New Double() {0.0, 0.172644284, 0.220223418, 0.241106673, 0.256590588})
    DEF_EFF_VALS.Add(200.0, New Double() {0.0, 0.175901724, 0.223300392, 0.242150425, 0.258966426})
    DEF_EFF_VALS.Add(250.0, New Double() {0.0, 0.182085769, 0.229625403, 0.248828951, 0.264852027})
    DEF_EFF_VALS.Add(300.0, New Double() {0.0, 0.184002461, 0.229248968, 0.248976624, 0.265103072})
    DEF_EFF_VALS.Add(400.0, New Double() {0.0, 0.186455827, 0.230905049, 0.250276278, 0.265890662})
    DEF_EFF_VALS.Add(500.0, New Double() {0.0, 0.187204646, 0.231334773, 0.251062604, 0.265985488})
    DEF_EFF_VALS.Add(750.0, New Double() {0.0, 0.189487629, 0.232295466, 0.251816093, 0.266873798})
    DEF_EFF_VALS.Add(1000.0, New Double() {0.0, 0.190261048, 0.23277881, 0.252194536, 0.266937476})
    ' Both tables must keep the same keys and five entries per row, because
    ' NumberOfPerformanceValues takes its count from the first row of this table.
    DEF_FUEL_USE_VALS.Add(0.0, New Double() {0.72, 0.36, 0.21, 0.186666667, 0.16})
    DEF_FUEL_USE_VALS.Add(20.0, New Double() {0.72, 0.36, 0.21, 0.186666667, 0.16})
    DEF_FUEL_USE_VALS.Add(30.0, New Double() {1.035, 0.293333333, 0.193333333, 0.173333333, 0.153333333})
    DEF_FUEL_USE_VALS.Add(40.0, New Double() {1.35, 0.28, 0.185, 0.166666667, 0.15})
    DEF_FUEL_USE_VALS.Add(60.0, New Double() {2.005, 0.246666667, 0.18, 0.16, 0.148333333})
    DEF_FUEL_USE_VALS.Add(75.0, New Double() {2.475, 0.24, 0.176, 0.158222222, 0.146666667})
    DEF_FUEL_USE_VALS.Add(100.0, New Double() {3.285, 0.228, 0.172, 0.157333333, 0.146})
    DEF_FUEL_USE_VALS.Add(150.0, New Double() {4.905, 0.216, 0.169333333, 0.154666667, 0.145333333})
    DEF_FUEL_USE_VALS.Add(200.0, New Double() {6.48, 0.212, 0.167, 0.154, 0.144})
    DEF_FUEL_USE_VALS.Add(250.0, New Double() {7.92, 0.2048, 0.1624, 0.149866667, 0.1408})
    DEF_FUEL_USE_VALS.Add(300.0, New Double() {9.495, 0.202666667, 0.162666667, 0.149777778, 0.140666667})
    DEF_FUEL_USE_VALS.Add(400.0, New Double() {12.625, 0.2, 0.1615, 0.149, 0.14025})
    DEF_FUEL_USE_VALS.Add(500.0, New Double() {15.775, 0.1992, 0.1612, 0.148533333, 0.1402})
    DEF_FUEL_USE_VALS.Add(750.0, New Double() {23.58, 0.1968, 0.160533333, 0.148088889, 0.139733333})
    DEF_FUEL_USE_VALS.Add(1000.0, New Double() {31.435, 0.196, 0.1602, 0.147866667, 0.1397})
  End Sub

  ''' <summary>
  ''' Creates a new, unnamed propane generator specification.
  ''' </summary>
  Public Sub New()
    ' MakeSpecs needs this constructor for its New constraint; specs made this way start with an
    ' empty name.
    MyBase.New(String.Empty)
  End Sub

  ''' <summary>
  ''' Creates a new propane generator specification with the given name.
  ''' </summary>
  ''' <param name="name">The name of the specification.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>
  ''' Creates a new propane generator specification from the given database row.
  ''' </summary>
  ''' <param name="specRow">The row from which to read the values.</param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.PropaneGeneratorSpecsRow)
    ' StringID becomes the name, and the stored GUID replaces the fresh one, so the loaded spec
    ' keeps its stored identity.
    Me.New(specRow.StringID)
    Me.ResetUID(specRow.GUID)
    Notes = specRow.Notes
    Capacity = specRow.Capacity
    StartupTime = specRow.StartupTime
    RecoverableHeatRate = specRow.RecoverableHeatRate
    Dim probs As Double() = UtilFuncs.ParseDoubleList(specRow.StartProbabilities)
    ' The list is cleared first so the stored probabilities replace any existing ones instead of
    ' extending them.
    StartProbabilities.Clear()
    For Each prob As Double In probs
      StartProbabilities.Add(prob)
    Next prob
    StartFailureMTTR = UtilFuncs.ParseDistributionDBString(specRow.StartFailMTTRDistStr, False)
    OperationalCost = specRow.OpCost
    Cost = specRow.Cost
    ' Indices 0 to 4 match the 0%, 25%, 50%, 75% and 100% columns, in the same order as the
    ' default tables. These values are written after Capacity, so the stored values are the last
    ' ones assigned.
    FuelUseValues(0) = specRow.FUse0
    FuelUseValues(1) = specRow.FUse25
    FuelUseValues(2) = specRow.FUse50
    FuelUseValues(3) = specRow.FUse75
    FuelUseValues(4) = specRow.FUse100
    EfficiencyValues(0) = specRow.Eff0
    EfficiencyValues(1) = specRow.Eff25
    EfficiencyValues(2) = specRow.Eff50
    EfficiencyValues(3) = specRow.Eff75
    EfficiencyValues(4) = specRow.Eff100
    Volume = specRow.Volume
    Weight = specRow.Weight
    ' The real and reactive parts are stored in separate columns and joined here.
    Voltage = New System.Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)
    UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)
  End Sub

  ''' <summary>
  ''' Creates a copy of the given propane generator specification.
  ''' </summary>
  ''' <param name="copy">The specification to copy.</param>
  ''' <param name="copyUID">Whether to copy the unique identifier as well.</param>
  Public Sub New(ByVal copy As PropaneGeneratorSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#End Region ' Constructors

#Region "Properties"

  ''' <summary>
  ''' Overridden.  Gets the type name of the specification.
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Global.Common.Util.UtilFuncs.GetTypeName(Of PropaneGeneratorSpec)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Gets the number of performance values per capacity.
  ''' </summary>
  ''' <value><see cref="Integer"/></value>
  Public Overrides ReadOnly Property NumberOfPerformanceValues() As Integer
    Get
      ' This reads the first fuel-use row, so it returns 5 for the tables above.
      Return DEF_FUEL_USE_VALS.First().Value.Count()
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Gets the default fuel use values for the current capacity.
  ''' </summary>
  Protected Overrides ReadOnly Property DefaultFuelUseValues() As Double()
    Get
      ' This follows the current Capacity, so the defaults change whenever the capacity does.
      Return GetPerformanceValues(Capacity, DEF_FUEL_USE_VALS)
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Gets the default efficiency values for the current capacity.
  ''' </summary>
  Protected Overrides ReadOnly Property DefaultEfficiencyValues() As Double()
    Get
      Return GetPerformanceValues(Capacity, DEF_EFF_VALS)
    End Get
  End Property

#End Region ' Properties

#Region "Overrides"

  ''' <summary>
  ''' Overridden.  Installs this specification into the driver's list of propane generator specifications.
  ''' </summary>
  ''' <param name="undos">The undo pack to add to (may be Nothing).</param>
  ''' <returns>Whether the install succeeded.</returns>
  Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' The spec is added to the driver's propane list, and the given undo pack is passed through.
    Return Specification.ExecuteInstallSelf(Of PropaneGeneratorSpec)(Me, Driver.INSTANCE.PropaneGeneratorSpecifications, undos)
  End Function

  ''' <summary>
  ''' Overridden.  Updates this specification in the driver's list of propane generator specifications.
  ''' </summary>
  ''' <param name="undos">The undo pack to add to (may be Nothing).</param>
  ''' <returns>Whether the update succeeded.</returns>
  Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    Return Specification.ExecuteUpdateSelf(Of PropaneGeneratorSpec)(Me, Driver.INSTANCE.PropaneGeneratorSpecifications, undos)
  End Function

  ''' <summary>
  ''' Overridden.  Adds the log entry prototypes of this class to the given list.
  ''' </summary>
  ''' <param name="into">The list to add to.</param>
  Public Overrides Sub GetEntryPrototypes(ByVal into As Global.Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Overridden.  Makes a copy of this specification.
  ''' </summary>
  ''' <param name="copyUID">Whether to copy the unique identifier as well.</param>
  ''' <returns>The copy.</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New PropaneGeneratorSpec(Me, copyUID)
  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then
      Return True
    End If
    Dim other As PropaneGeneratorSpec = TryCast(obj, PropaneGeneratorSpec)
    ' A reference match returns early. Otherwise the shared = operator compares the values.
    Return other IsNot Nothing AndAlso Me = other
  End Function

  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then
      Return True
    ElseIf Not MyBase.Equals(other, idMap) Then
      Return False
    Else
      ' After the base comparison, this type test keeps a spec of another fossil type from
      ' counting as equal.
      Return TypeOf other Is PropaneGeneratorSpec
    End If
  End Function

  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If other Is Me Then
      Return True
    ElseIf Not MyBase.NonGUIDEquals(other) Then
      Return False
    Else
      ' This applies the same type test to the comparison that ignores identifiers.
      Return TypeOf other Is PropaneGeneratorSpec
    End If
  End Function

#End Region ' Overrides

#Region "Operators"

  Public Shared Operator =(ByVal o1 As PropaneGeneratorSpec, ByVal o2 As PropaneGeneratorSpec) As Boolean
    ' Casting both sides selects the FossilGeneratorSpec operator; without the casts this
    ' operator would call itself.
    Return DirectCast(o1, FossilGeneratorSpec) = DirectCast(o2, FossilGeneratorSpec)
  End Operator

  Public Shared Operator <>(ByVal o1 As PropaneGeneratorSpec, ByVal o2 As PropaneGeneratorSpec) As Boolean
    ' This is defined as the negation of =, so the two operators cannot disagree.
    Return Not (o1 = o2)
  End Operator

#End Region ' Operators

#Region "Shared Methods"

  ''' <summary>
  ''' Registers all log entries of this class (and its bases) with the given registry.
  ''' </summary>
  ''' <param name="reg">The registry.</param>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' The base entries are registered before this class's own.
    FossilGeneratorSpec.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  ''' <summary>
  ''' Gets the default fuel use values for the given capacity.
  ''' </summary>
  Public Shared Function GetDefaultFuelUseValues(ByVal forCapacity As Double) As Double()
    ' These shared lookups let callers read the defaults for any capacity without creating a
    ' spec.
    Return GetPerformanceValues(forCapacity, DEF_FUEL_USE_VALS)
  End Function

  ''' <summary>
  ''' Gets the default fuel use value for the given capacity and utilization rate.
  ''' </summary>
  Public Shared Function GetDefaultFuelUseValue(ByVal forCapacity As Double, ByVal forUtilRate As Double) As Double
    Return GetPerformanceValue(forCapacity, forUtilRate, DEF_FUEL_USE_VALS)
  End Function

  ''' <summary>
  ''' Gets the default efficiency values for the given capacity.
  ''' </summary>
  Public Shared Function GetDefaultEfficiencyValues(ByVal forCapacity As Double) As Double()
    Return GetPerformanceValues(forCapacity, DEF_EFF_VALS)
  End Function

  ''' <summary>
  ''' Gets the default efficiency value for the given capacity and utilization rate.
  ''' </summary>
  Public Shared Function GetDefaultEfficiencyValue(ByVal forCapacity As Double, ByVal forUtilRate As Double) As Double
    Return GetPerformanceValue(forCapacity, forUtilRate, DEF_EFF_VALS)
  End Function

#End Region ' Shared Methods

End Class ' PropaneGeneratorSpec
