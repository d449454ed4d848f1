Imports Common
Imports Common.Logging
Imports Common.Entities
Imports Common.Identified
Imports Common.Util

''' <summary>
''' A specification for a Diesel Generator
''' </summary>
<TypeNameAttribute("diesel generator specification")>
Public Class DieselGeneratorSpec
    Inherits FossilGeneratorSpec

#Region "ENTITY SERVICE STUFF"

    ''' <summary>
    ''' TYPENAME FOR XML FILES
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of DieselGeneratorSpec)(Me, "Name")
        End Get
    End Property

#Region "INSTALLING/UPDATING"

    ''' <summary>
    ''' Installs this DieselGenerator into the simulation as a fresh copy
    ''' Returns True for success, False for failure of installation
    ''' </summary>
    Public Overrides Function InstallSelf(Optional undos As Common.Undoing.IUndoPack = Nothing) As Boolean
        ' Installs into the diesel-specific collection on the driver, not a general
        ' fossil-generator collection.
        Return ExecuteInstallSelf(Me, Driver.INSTANCE.DieselGeneratorSpecifications, undos)
    End Function

    ''' <summary>
    ''' Updates this DieselGeneratorSpec within the simulation
    ''' Returns True for success, False for failure of update
    ''' </summary>
    ''' <param name="undos">Optional parameter, collects undo operations if provided</param>
    Public Overrides Function UpdateSelf(Optional undos As Common.Undoing.IUndoPack = Nothing) As Boolean
        ' Updates against the same collection InstallSelf uses, so the spec must live there
        ' for the update to find it.
        Return ExecuteUpdateSelf(Me, Driver.INSTANCE.DieselGeneratorSpecifications, undos)
    End Function

#End Region 'INSTALLING/UPDATING

    ''' <summary>
    ''' Helps compile a Prototype of every LogEntry that this class can produce
    ''' </summary>
    ''' <param name="into">List of prototypes to put this object's prototypes into</param>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        ' Base prototypes go in first, then this class's, so the list covers every entry the
        ' full hierarchy can log.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all LogEntries that can be logged by DieselGeneratorSpecs
    ''' </summary>
    ''' <param name="reg">Registry into which this class' entries will be registered</param>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As Common.Logging.LogEntryRegistry(Of Integer, String))
        ' A Shared method cannot call MyBase, so the base class registration is invoked by
        ' name. It runs before this class adds its own entries.
        MDT.FossilGeneratorSpec.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Creates a deep-copy of this Diesel Generator Specification
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' Cloning goes through the copy constructor, so copyUID governs the identity exactly
        ' as it does there.
        Return New DieselGeneratorSpec(Me, copyUID)
    End Function

#End Region 'ENTITY SERVICE STUFF

#Region "PROPERTIES"

    ''' <summary>
    ''' Gets the number of Fuel Use Performance Values for this DieselGeneratorSpec.
    ''' </summary>
    Public Overrides ReadOnly Property NumberOfPerformanceValues As Integer
        Get
            ' The count is read from the first fuel-use row, so it assumes every row in both
            ' tables has the same length. Each row holds five values, matching the five
            ' database columns named for 0, 25, 50, 75 and 100 that the row constructor copies
            ' into indices 0 to 4.
            Return DEF_FUEL_USE_VALS.First.Value.Count
        End Get
    End Property

#End Region 'PROPERTIES

#Region "DEFAULT VALUE MANAGEMENT"

    ''' <summary>
    ''' Gets default fuel use values for the given diesel capacity.
    ''' </summary>
    ''' <param name="forCapacity">Diesel capacity to get values for</param>
    ''' <returns>Array of values for given capacity, determined by rounding
    ''' up to nearest capacity concerning DEF_FUEL_USE_VALS. Return null if
    ''' forCapacity is higher than max capacity concerning DEF_FUEL_USE_VALS.</returns>
    Public Shared Function GetDefaultFuelUseValues(forCapacity As Double) As Double()
        ' Both tables are SortedLists keyed by capacity in ascending order. The keys 0 and 20
        ' carry identical rows, so every capacity from 0 up to 20 gets the same defaults.
        Return GetPerformanceValues(forCapacity, DEF_FUEL_USE_VALS)
    End Function 'GetDefaultFuelUseValues

    ''' <summary>
    ''' Gets default fuel use value for diesel of given capacity and
    ''' utilization rate.
    ''' </summary>
    ''' <param name="forCapacity">Diesel capacity to get value for</param>
    ''' <param name="forUtilRate">Utilization rate in [0,1] result should be
    ''' appropriate for</param>
    ''' <returns>Double value for given capacity and utilization rate, determined
    ''' by rounding up due to interpolateType Ceiling concerning
    ''' DEF_FUEL_USE_VALS. Return -1 if forCapacity is higher than max capacity
    ''' concerning DEF_FUEL_USE_VALS.</returns>
    Public Shared Function GetDefaultFuelUseValue(forCapacity As Double, forUtilRate As Double) As Double
        Return GetPerformanceValue(forCapacity, forUtilRate, DEF_FUEL_USE_VALS)
    End Function 'GetDefaultFuelUseValue

    ''' <summary>
    ''' Gets default efficiency values for a diesel of given specification.
    ''' </summary>
    ''' <param name="forCapacity">Diesel capacity to get values for</param>
    ''' <returns>Array of values for given capacity, determined by rounding
    ''' up to nearest capacity concerning DEF_EFF_VALS. Return null if
    ''' forCapacity is higher than max capacity concerning DEF_EFF_VALS.</returns>
    Public Shared Function GetDefaultEfficiencyValues(forCapacity As Double) As Double()
        Return GetPerformanceValues(forCapacity, DEF_EFF_VALS)
    End Function

    ''' <summary>
    ''' Gets default efficiency value for diesel of given capacity and
    ''' utilization rate.
    ''' </summary>
    ''' <param name="forCapacity">Diesel capacity to get value for</param>
    ''' <param name="forUtilRate">Utilization rate in [0,1] result should be
    ''' appropriate for</param>
    ''' <returns>Double value for given capacity and utilization rate, determined
    ''' by rounding up due to interpolateType Ceiling concerning
    ''' DEF_EFF_VALS. Return -1 if forCapacity is higher than max capacity
    ''' concerning DEF_EFF_VALS.</returns>
    Public Shared Function GetDefaultEfficiencyValue(forCapacity As Double, forUtilRate As Double) As Double
        Return GetPerformanceValue(forCapacity, forUtilRate, DEF_EFF_VALS)
    End Function 'GetDefaultEfficiencyValue

#End Region 'DEFAULT VALUE MANAGEMENT

#Region "EQUALITY COMPARISON"

    ''' <summary>
    ''' Implements NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) method from
    ''' Common.Identified.IUniquelyIdentified and Equals(other As IEntity, idMap As GUIDMapManager)
    ''' from Common.Entities.IEntity for equality comparison.
    ''' Two Diesel Generator Specifications are equal if:
    ''' 1) they are both Nothing (null), as null = null
    ''' 2) they are the same object (reference equality)
    ''' 3) they are of the same type
    ''' 4) they have the same uid
    ''' 5) all their field values are the same
    ''' By 5), it is implied that all their components
    ''' are equal, and all their ops are equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim o As DieselGeneratorSpec = TryCast(obj, DieselGeneratorSpec)
            ' TryCast yields Nothing for any object that is not a DieselGeneratorSpec, which
            ' makes the result False. Otherwise both sides are typed as DieselGeneratorSpec,
            ' so Me = o uses the operator defined below.
            Return o IsNot Nothing AndAlso Me = o
        End If
    End Function
    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean

        If other Is Me Then
            Return True
        Else
            If Not MyBase.Equals(other, idMap) Then
                Return False
            End If

            ' The base comparison runs first. The type test then stops a spec of another
            ' fossil-generator type from comparing equal here, even when the base check
            ' passes.
            Return TypeOf other Is DieselGeneratorSpec
        End If
    End Function
    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            If Not MyBase.NonGUIDEquals(other) Then
                Return False
            End If

            ' Same rule as the IEntity overload above: the base fields must match and the
            ' other object must also be a DieselGeneratorSpec.
            Return TypeOf other Is DieselGeneratorSpec
        End If
    End Function

    Public Overloads Shared Operator =(o1 As DieselGeneratorSpec, o2 As DieselGeneratorSpec) As Boolean
        ' Both operands are cast to FossilGeneratorSpec so the base class operator is chosen.
        ' Without the casts, o1 = o2 would resolve to this same operator and recurse until the
        ' stack overflows.
        Return CType(o1, FossilGeneratorSpec) = CType(o2, FossilGeneratorSpec)
    End Operator
    Public Overloads Shared Operator <>(o1 As DieselGeneratorSpec, o2 As DieselGeneratorSpec) As Boolean
        ' Defined as the negation of this class's = operator, so the two can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

    ''' <summary>
    ''' Default fuel use values, taken from Navy 410
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultFuelUseValues() As Double()
        Get
            ' The row is chosen from the current Capacity on every read. Changing Capacity can
            ' therefore switch these defaults to a different table row.
            Return GetPerformanceValues(Me.Capacity, DEF_FUEL_USE_VALS)
        End Get
    End Property
    ''' <summary>
    ''' Default Efficiency values, taken from Matlab project
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultEfficiencyValues() As Double()
        Get
            Return GetPerformanceValues(Me.Capacity, DEF_EFF_VALS)
        End Get
    End Property

#Region "CONSTRUCTION"

    ''' <summary>
    ''' Constructs a default [unnamed] DieselGeneratorSpec
    ''' </summary>
    Public Sub New()
        ' An unnamed spec is simply a named one whose name is an empty string.
        Me.New(String.Empty)
    End Sub
    ''' <summary>
    ''' Constructs a default [named] DieselGeneratorSpec
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub
    ''' <summary>
    ''' Initializes a DieselGeneratorSpec to values in a row in a Specifications table
    ''' </summary>
    ''' <param name="specRow"></param>
    Public Sub New(specRow As SpecificationDBDataSet.DieselGeneratorSpecsRow)
        ' The row's StringID becomes the name and goes through the same path as the named
        ' constructor.
        Me.New(specRow.StringID)
        'use ResetUID to avoid triggering UIDChanged event
        Me.ResetUID(specRow.GUID)


        Me.Notes = specRow.Notes
        ' Capacity is set before the performance arrays are filled. The default-value
        ' properties read Capacity to pick their table row.
        Me.Capacity = specRow.Capacity
        Me.StartupTime = specRow.StartupTime
        Me.RecoverableHeatRate = specRow.RecoverableHeatRate
        ' The list is cleared first so that any start probabilities from the base constructor
        ' are replaced, not extended. The parsed values are added in the order they appear in
        ' the stored string.
        Dim vals() As Double = UtilFuncs.ParseDoubleList(specRow.StartProbabilities)
        Me.StartProbabilities.Clear()
        For Each val As Double In vals
            Me.StartProbabilities.Add(val)
        Next
        Me.StartFailureMTTR = UtilFuncs.ParseDistributionDBString(specRow.StartFailMTTRDistStr, False)
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        ' Indices 0 to 4 follow the column suffixes in order. FuelUseValues and
        ' EfficiencyValues must already hold at least five slots, since they are assigned by
        ' index rather than appended.
        Me.FuelUseValues(0) = specRow.FUse0
        Me.FuelUseValues(1) = specRow.FUse25
        Me.FuelUseValues(2) = specRow.FUse50
        Me.FuelUseValues(3) = specRow.FUse75
        Me.FuelUseValues(4) = specRow.FUse100
        Me.EfficiencyValues(0) = specRow.Eff0
        Me.EfficiencyValues(1) = specRow.Eff25
        Me.EfficiencyValues(2) = specRow.Eff50
        Me.EfficiencyValues(3) = specRow.Eff75
        Me.EfficiencyValues(4) = specRow.Eff100
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight

        ' The unit system is resolved from the stored value before the voltage is set. The
        ' voltage is built from the separate real and reactive columns as one complex value.
        Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)
        Me.Voltage = New System.Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)
    End Sub
    ''' <summary>
    ''' Clones the given DieselGeneratorSpec
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    Public Sub New(copy As DieselGeneratorSpec, Optional copyUID As Boolean = False)
        ' The cast selects the FossilGeneratorSpec copy constructor. This class adds no fields
        ' of its own, so the base copy carries all the state. copyUID is passed through
        ' unchanged.
        MyBase.New(CType(copy, FossilGeneratorSpec), copyUID)
    End Sub

#End Region

    ''' <summary>
    ''' Entry Manager for Diesel Generator
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of Integer)(GetType(DieselGeneratorSpec), False)

    ''' <summary>
    ''' Default mapping from capacity -> efficiency values
    ''' </summary>
    Private Shared ReadOnly DEF_EFF_VALS As New Common.Collections.SortedList(Of Double, Double())(30) From {
        {0.0, {0, 0.217900528, 0.290534038, 0.301708424, 0.326850793}},
        {20, {0, 0.217900528, 0.290534038, 0.301708424, 0.326850793}},
        {30, {0, 0.150854212, 0.217900528, 0.245138094, 0.270497208}},
        {40, {0, 0.163425396, 0.227374464, 0.245138094, 0.261480634}},
        {60, {0, 0.217900528, 0.270497208, 0.309648119, 0.326850793}},
        {75, {0, 0.204281745, 0.288397758, 0.319745341, 0.321492583}},
            {100, {0, 0.251423687, 0.318878822, 0.33812151, 0.353352208}},
            {125, {0, 0.263589349, 0.326850793, 0.345264922, 0.359176695}},
            {135, {0, 0.267423376, 0.326850793, 0.348354134, 0.360202914}},
            {150, {0, 0.272375661, 0.332390637, 0.350197278, 0.359835735}},
            {175, {0, 0.279018969, 0.336464051, 0.353807559, 0.36030796}},
            {200, {0, 0.278170887, 0.339585239, 0.356564501, 0.363167547}},
            {230, {0, 0.28368182, 0.341707647, 0.360843275, 0.362292445}},
            {250, {0, 0.286711222, 0.344053466, 0.360497198, 0.363167547}},
            {300, {0, 0.288397758, 0.347098187, 0.365423246, 0.364856699}},
            {350, {0, 0.289614626, 0.349306191, 0.367051692, 0.36461443}},
            {400, {0, 0.293798465, 0.350980717, 0.368282583, 0.365707181}},
            {500, {0, 0.297137084, 0.353352208, 0.371421355, 0.366219375}},
            {600, {0, 0.297137084, 0.356564501, 0.373543763, 0.366561637}},
            {750, {0, 0.300782938, 0.357865831, 0.374256633, 0.367248082}},
            {1000, {0, 0.302639623, 0.359176695, 0.376411661, 0.367764605}},
            {1250, {0, 0.303764677, 0.360762464, 0.37713553, 0.368075217}},
            {1500, {0, 0.304519372, 0.361161097, 0.37810503, 0.368282583}},
            {1750, {0, 0.30506074, 0.362018283, 0.378382946, 0.368430845}},
            {2000, {0, 0.30546803, 0.362161543, 0.378957441, 0.36854212}},
            {2250, {0, 0.305785565, 0.362719745, 0.379079528, 0.368628713}}
                }

    ''' <summary>
    '''  Default mapping from capacity -> fuel-use values
    ''' </summary>
    Private Shared ReadOnly DEF_FUEL_USE_VALS As New Common.Collections.SortedList(Of Double, Double())(30) From {
        {0, {0.385, 0.12, 0.09, 0.087, 0.08}},
        {20.0, {0.385, 0.12, 0.09, 0.087, 0.08}},
        {30, {0.63, 0.173, 0.12, 0.107, 0.097}},
        {40, {0.81, 0.16, 0.115, 0.107, 0.1}},
        {60, {1.08, 0.12, 0.097, 0.084, 0.08}},
        {75.0, {1.42, 0.128, 0.091, 0.082, 0.081}},
            {100.0, {1.645, 0.104, 0.082, 0.077, 0.074}},
            {125.0, {2.16, 0.099, 0.08, 0.076, 0.073}},
            {135.0, {2.52, 0.098, 0.08, 0.075, 0.073}},
            {150.0, {3.04, 0.098, 0.08, 0.075, 0.073}},
            {175.0, {3.33, 0.094, 0.078, 0.074, 0.073}},
            {200.0, {3.825, 0.094, 0.077, 0.073, 0.072}},
            {230.0, {4.165, 0.092, 0.077, 0.072, 0.072}},
            {250.0, {4.975, 0.091, 0.076, 0.073, 0.072}},
            {300.0, {5.695, 0.091, 0.075, 0.072, 0.072}},
            {350.0, {6.255, 0.09, 0.075, 0.071, 0.072}},
            {400.0, {7.2, 0.089, 0.075, 0.071, 0.072}},
            {500.0, {9.315, 0.088, 0.074, 0.07, 0.071}},
            {600.0, {11.185, 0.088, 0.073, 0.07, 0.071}},
            {750.0, {14.625, 0.087, 0.073, 0.07, 0.071}},
            {1000.0, {15.03, 0.086, 0.073, 0.069, 0.071}},
            {1250.0, {15.19, 0.086, 0.072, 0.069, 0.071}},
            {1500.0, {21.06, 0.086, 0.072, 0.069, 0.071}},
            {1750.0, {29.925, 0.086, 0.072, 0.069, 0.071}},
            {2000.0, {31.86, 0.086, 0.072, 0.069, 0.071}},
            {2250.0, {37.6, 0.086, 0.072, 0.069, 0.071}}
                }
End Class
