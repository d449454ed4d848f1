Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>A <see cref="GeneratorSpec">GeneratorSpec</see> for <em>fossil fuel</em> powered 
''' <see cref="[Interfaces].IGenerator">Generators</see>.</summary>
''' <remarks>Programmer Notes: fuel use/efficiency vectors via 
''' http://www.epa.gov/simplification/info/pdfs/epa/epaat_5_3g.pdf, Pg.56.</remarks>
<TypeNameAttribute("natural gas generator specification")> _
Public Class NaturalGasGeneratorSpec
  Inherits FossilGeneratorSpec


#Region " UNIT-SPECIFIC DEFAULT EFFICIENCY AND FUEL USE VALUES "

#Region " STATIC DATA "

  ''' <summary>
  ''' Default efficiency keyed by unit capacity. Each array holds five entries for 0, 25, 50, 75 and
  ''' 100% utilization, so index i matches i * 25%. SortedList keeps the keys ascending whatever the
  ''' Add order. The initial capacity of 30 covers the 22 rows added.
  ''' </summary>
  Private Shared ReadOnly DEF_EFF_VALS As New SortedList(Of Double, Double())(30)
  ''' <summary>
  ''' Default fuel use, with the same keys and five-column layout as DEF_EFF_VALS. Only this table
  ''' is read by NumberOfPerformanceValues, so DEF_EFF_VALS rows must keep the same length.
  ''' </summary>
  Private Shared ReadOnly DEF_FUEL_USE_VALS As New SortedList(Of Double, Double())(30)

#End Region ' STATIC DATA

#End Region ' UNIT-SPECIFIC DEFAULT EFFICIENCY AND FUEL USE VALUES

#Region " TYPE IDENTIFICATION "

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of NaturalGasGeneratorSpec)(Me, "Name")
    End Get
  End Property

#End Region ' TYPE IDENTIFICATION

#Region " MAP MANAGEMENT - INSTALLATION AND UPDATING OF SPECIFICATION "

  ''' <summary>Installs this <see cref="Specification">Specification</see> into the <see cref="Driver"/>'s
  ''' Specification mapping. If a <see cref="Specification">Specification</see> with the same name and type exists
  ''' already, this will return False, indicating failure.</summary>
  ''' <param name="undos">(Optional - defaults to Nothing) <see cref="IUndoPack">UndoPack</see> into which to put 
  ''' <see cref="IUndo">Undo</see>s in order to undo this operation.</param>
  ''' <returns>True if the installation succeeds, false if not (such as in the case of name conflict).</returns>
  ''' <seealso cref="IsInstalled"/>
  Public NotOverridable Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Always targets the natural gas specification map. NotOverridable keeps subclasses from
    ' sending installation elsewhere.
    Return ExecuteInstallSelf(Of NaturalGasGeneratorSpec)(Me, Driver.INSTANCE.NaturalGasGeneratorSpecifications, _
                                                          undos)
  End Function

  ''' <summary>Updates the <see cref="Specification">Specification</see> mapping entry for the
  ''' <see cref="Specification">Specification</see> with <see cref=" IUniquelyIdentified.Name">Name</see> and type
  ''' identical to that of this <see cref="Specification">Specification</see>, on condition that such a previously
  ''' installed <see cref="Specification">Specification</see> exists.</summary>
  ''' <param name="undos">(Optional - defaults to Nothing) <see cref="IUndoPack">UndoPack</see> into which to put 
  ''' <see cref="IUndo">Undo</see>s in order to undo this operation.</param>
  ''' <returns>True if the installation succeeds, false if not.</returns>
  ''' <seealso cref="InstallSelf"/>
  Public NotOverridable Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Must use the same map as InstallSelf, or the update would not find the installed entry.
    Return ExecuteUpdateSelf(Of NaturalGasGeneratorSpec)(Me, Driver.INSTANCE.NaturalGasGeneratorSpecifications, _
                                                         undos)
  End Function

#End Region ' MAP MANAGEMENT - INSTALLATION AND UPDATING OF SPECIFICATION

#Region " LOGGING "

  ''' <summary>Lists the <see cref="LogEntryPrototype">LogEntryPrototypes</see> describing the types of pieces of
  ''' information that can be logged within this object.</summary>
  ''' <param name="into">The <see cref="List(Of T)">List</see> into which to place the
  ''' <see cref="LogEntryPrototype">LogEntryPrototypes</see>.</param>
  ''' <remarks>When overriding this method, be sure to also call the overridden method for the base class to ensure
  ''' that <see cref="LogEntryPrototype">LogEntryPrototypes</see> defined <em>there</em> are also listed.</remarks>
  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    ' Base prototypes are added first, so the list runs from the base class down to this type.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

#Region " STATIC MEMBERS "

  ''' <summary>
  ''' Built during type initialization, before the Shared Sub New body runs, in the same way as the
  ''' two default tables.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(NaturalGasGeneratorSpec), False)

  ''' <summary>Registers all <see cref="LogEntryPrototype">LogEntryPrototypes</see> declared by this type using the
  ''' given <se cref="LogEntryRegistry(Of T,U)">LogEntryRegistry</see>.</summary>
  ''' <param name="reg">The <see cref="LogEntryRegistry(Of T,U)">LogEntryRegistry</see> to use to map
  ''' <see cref="LogEntryPrototype">LogEntryPrototypes</see> to a cache.</param>
  ''' <remarks>This must be implemented by any loggable object. This should be done in an overload of the shadows
  ''' <see cref="RegisterAllLogEntries(LogEntryRegistry(Of Integer, String))"/> method. In order to 
  ''' properly maintain layering concensistency, the first line of code contained in that method should be a call to
  ''' the shadowed base-class method.</remarks>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' Base registration must come before this type's entries, as the remarks require. The direct
    ' parent here is FossilGeneratorSpec.
    FossilGeneratorSpec.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region ' STATIC MEMBERS

#End Region ' LOGGING

#Region " CLONING "

  ''' <summary>Provides a shallow copy of this <see cref="IEntity"/>.</summary>
  ''' <param name="copyUID">(Optional - default False) True to make the Clone have the same UID as the original, or 
  ''' False to have the Clone be assigned its own new, randomly-generated UID.</param>
  ''' <remarks>Care must be taken when using this that the resulting object graph is deemed acceptable (i.e. doesn't
  ''' violate the rules of the particular uses).</remarks>
  ''' <seealso cref="clsEntity.Clone(Boolean)">IEntity.Clone</seealso>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    ' Delegates to the copy constructor and passes copyUID through, so the default of False gives
    ' the clone a new UID.
    Return New NaturalGasGeneratorSpec(Me, copyUID)
  End Function

#End Region ' CLONING

#Region " FUEL/EFFICIENCY VALS "

  ''' <summary>Gets the number of bins used for Generator performance data.</summary>
  Public Overrides ReadOnly Property NumberOfPerformanceValues() As Integer
    Get
      ' Reads the length of the lowest-key row (capacity 0), which is 5. This assumes every row in
      ' both default tables has the same length. It also assumes the static constructor has
      ' already filled the table, since First() on an empty list throws.
      Return DEF_FUEL_USE_VALS.First().Value.Count
    End Get
  End Property

  ''' <summary>Gets default fuel consumption values for a natural-gas-fueled generator of given capacity.</summary>
  ''' <param name="forCapacity">The capacity for which to get the default fuel consumption data. Actual returned
  ''' data will be for the closest available capacity.</param>
  ''' <returns>An array of Double values representing the fuel consumption value for % Utilization reported for
  ''' percentiles 0-100% in 25% increments, or a consistently increasing value if percentile data cannot be
  ''' obtained.</returns>
  Public Shared Function GetDefaultFuelUseValues(ByVal forCapacity As Double) As Double()
    ' Shared and independent of any instance. It performs the same table lookup that
    ' DefaultFuelUseValues does for an instance's own Capacity.
    Return GetPerformanceValues(forCapacity, DEF_FUEL_USE_VALS)
  End Function

  ''' <summary>Gets the default fuel consumption value for a natural-gas-fueled generator of given capacity and at the
  ''' at the specified utilization rate.</summary>
  ''' <param name="forCapacity">The capacity for which to get the default fuel consumption data. Actual returned
  ''' data will be for the closest available capacity.</param>
  ''' <param name="forUtilRate">The utilization rate (0-1) for which to get the default fuel consumption
  ''' value.</param>
  ''' <returns>The fuel use value value for the given % utilization rate for a unit of the given capacity, or
  ''' NaN if a value cannot be derived for the input.</returns>
  Public Shared Function GetDefaultFuelUseValue(ByVal forCapacity As Double, ByVal forUtilRate As Double) As Double
    Return GetPerformanceValue(forCapacity, forUtilRate, DEF_FUEL_USE_VALS)
  End Function

  ''' <summary>Gets efficiency values for a natural-gas-fueled generator of given capacity.</summary>
  ''' <param name="forCapacity">The capacity for which to get the default fuel consumption data. Actual returned
  ''' data will be for the closest available capacity.</param>
  ''' <returns>An array of Double values representing the efficiency value for % Utilization reported for
  ''' percentiles 0-100% in 25% increments.</returns>
  Public Shared Function GetDefaultEfficiencyValues(ByVal forCapacity As Double) As Double()
    Return GetPerformanceValues(forCapacity, DEF_EFF_VALS)
  End Function

  ''' <summary>Gets the efficiency value for a natural-gas-fuel powered generator of given capacity or the specified 
  ''' utilization rate.</summary>
  ''' <param name="forCapacity">The capacity for which to get the default fuel consumption data. Actual returned
  ''' data will be for the closest available capacity.</param>
  ''' <param name="forUtilRate">The utilization rate (0-1) for which to get the default fuel consumption
  ''' value.</param>
  ''' <returns>The efficiency value for the given % utilization rate for a unit of the given capacity, or NaN if a 
  ''' value cannot be derived for the input.</returns>
  Public Shared Function GetDefaultEfficiencyValue(ByVal forCapacity As Double, ByVal forUtilRate As Double) As Double
    Return GetPerformanceValue(forCapacity, forUtilRate, DEF_EFF_VALS)
  End Function

#End Region ' FUEL/EFFICIENCY VALS

#Region " EQUALITY CHECKING "

  ''' <summary>
  ''' TryCast yields Nothing for any object that is not a NaturalGasGeneratorSpec, so such objects
  ''' compare unequal. Otherwise the = operator decides.
  ''' </summary>
  Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then
      Return True
    Else
      Dim oObject As NaturalGasGeneratorSpec = TryCast(obj, NaturalGasGeneratorSpec)
      Return ((oObject IsNot Nothing) AndAlso (Me = oObject))
    End If
  End Function

  ''' <summary>
  ''' The base comparison runs first, then a type test. A different FossilGeneratorSpec subtype with
  ''' matching base state is therefore not equal to this one. TypeOf also accepts subclasses of
  ''' NaturalGasGeneratorSpec.
  ''' </summary>
  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.Equals(other, idMap)) Then
      Return False
    Else
      Return (TypeOf other Is NaturalGasGeneratorSpec)
    End If
  End Function

  ''' <summary>
  ''' Same order as the Equals overload above, but through the base NonGUIDEquals. The type test
  ''' again keeps other fossil subtypes from matching.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.NonGUIDEquals(other)) Then
      Return False
    Else
      Return (TypeOf other Is NaturalGasGeneratorSpec)
    End If
  End Function

  Public Overloads Shared Operator =(ByVal o1 As NaturalGasGeneratorSpec, ByVal o2 As NaturalGasGeneratorSpec) _
      As Boolean
    ' Both operands are cast to FossilGeneratorSpec so the compiler picks the base-class operator.
    ' Writing o1 = o2 directly would resolve to this same operator and recurse until the stack
    ' overflows. This class adds no fields of its own, so the base comparison is the whole
    ' comparison.
    Return (CType(o1, FossilGeneratorSpec) = CType(o2, FossilGeneratorSpec))
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As NaturalGasGeneratorSpec, ByVal o2 As NaturalGasGeneratorSpec) _
      As Boolean
    ' Defined through = so the two operators can never disagree.
    Return Not (o1 = o2)
  End Operator

#End Region ' EQUALITY CHECKING

#Region " CONSTRUCTION "

  ''' <summary>Create a new, default <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpec</see>.</summary>
  Public Sub New()
    MyBase.New(String.Empty)
  End Sub

  ''' <summary>Create a new <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpec</see> with the given 
  ''' <paramref name="name">name</paramref>.</summary>
  ''' <param name="name">The <see cref="IUniquelyIdentified.Name">name</see> for this 
  ''' <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpecs</see></param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>Create a new <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpec</see> based upon a data table 
  ''' row.</summary>
  ''' <param name="specRow">The <see cref="SpecificationDBDataSet.NaturalGasGeneratorSpecsRow">Data Table Row</see> 
  ''' from which this Spec is to be created.</param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.NaturalGasGeneratorSpecsRow)
    ' must call the String-based ctor to make sure the Name and ID Match.
    Me.New(specRow.StringID)
    ' Replaces the UID assigned during construction with the stored GUID. A spec loaded from the
    ' database thus keeps the same identity on every load, and GUID-based comparison and mapping
    ' see the row's GUID rather than a fresh one.
    Me.ResetUID(specRow.GUID)

    ' Read basic properties
    Me.Notes = specRow.Notes
    Me.Capacity = specRow.Capacity
    Me.StartupTime = specRow.StartupTime
    Me.RecoverableHeatRate = specRow.RecoverableHeatRate
    Dim oProbabilities() As Double = UtilFuncs.ParseDoubleList(specRow.StartProbabilities)

    ' Cleared first so the parsed list replaces, rather than extends, whatever the constructor
    ' chain put there.
    Me.StartProbabilities.Clear()

    For Each prob As Double In oProbabilities
      Me.StartProbabilities.Add(prob)
    Next
    Me.StartFailureMTTR = UtilFuncs.ParseDistributionDBString(specRow.StartFailMTTRDistStr, False)

    Me.OperationalCost = specRow.OpCost
    Me.Cost = specRow.Cost

    ' The five row columns fill indices 0 to 4 in utilization order, matching the layout of the
    ' default tables. FuelUseValues must already hold at least five slots when these assignments
    ' run.
    Me.FuelUseValues(0) = specRow.FUse0
    Me.FuelUseValues(1) = specRow.FUse25
    Me.FuelUseValues(2) = specRow.FUse50
    Me.FuelUseValues(3) = specRow.FUse75
    Me.FuelUseValues(4) = specRow.FUse100
    ' Same index layout as the fuel values: index 0 is 0% utilization and index 4 is 100%.
    Me.EfficiencyValues(0) = specRow.Eff0
    Me.EfficiencyValues(1) = specRow.Eff25
    Me.EfficiencyValues(2) = specRow.Eff50
    Me.EfficiencyValues(3) = specRow.Eff75
    Me.EfficiencyValues(4) = specRow.Eff100

    Me.Volume = specRow.Volume
    Me.Weight = specRow.Weight
    ' Stored as a complex value, with the real part from VoltageReal and the imaginary part from
    ' VoltageReactive.
    Me.Voltage = New System.Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)

    Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)

  End Sub

  ''' <summary>Copy constructor. Creates a new <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpec</see> with the 
  ''' same values as the given <paramref name="copy">original</paramref>.</summary>
  ''' <param name="copy">The <see cref="NaturalGasGeneratorSpec">NaturalGenratorSpec</see> to copy.</param>
  Public Sub New(ByVal copy As NaturalGasGeneratorSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#Region " STATIC CONSTRUCTION "

  ''' <summary>Static constructor.</summary>
  Shared Sub New()
    ' Populate the efficiency table, keyed by capacity, with values for utilization rates: 0, 25, 50, 75, 100%
    DEF_EFF_VALS.Add(0, New Double() {0, 0.104789737, 0.175021156, 0.199821725, 0.227709186})
    ' The 0 row is a copy of the 20 row. Keys must stay unique, because a duplicate key makes Add
    ' throw ArgumentException. That surfaces as a TypeInitializationException on first use of the
    ' class. The 0% column is always 0. For example, at capacity 100 the 50% entry is 0.213385067.
    DEF_EFF_VALS.Add(20, New Double() {0, 0.104789737, 0.175021156, 0.199821725, 0.227709186})
    DEF_EFF_VALS.Add(30, New Double() {0, 0.122168233, 0.189830638, 0.212741233, 0.237288298})
    DEF_EFF_VALS.Add(40, New Double() {0, 0.133756005, 0.197621486, 0.219848401, 0.242386573})
    DEF_EFF_VALS.Add(60, New Double() {0, 0.147772353, 0.20607919, 0.227098003, 0.247398326})
    DEF_EFF_VALS.Add(75, New Double() {0, 0.154237394, 0.209846794, 0.230491747, 0.249272556})
    DEF_EFF_VALS.Add(100, New Double() {0, 0.161294007, 0.213385067, 0.233693021, 0.25155946})
    DEF_EFF_VALS.Add(125, New Double() {0, 0.165579596, 0.215792086, 0.235836994, 0.252796384})
    DEF_EFF_VALS.Add(135, New Double() {0, 0.16699387, 0.216473535, 0.236446253, 0.253251821})
    DEF_EFF_VALS.Add(150, New Double() {0, 0.168796053, 0.217427163, 0.237136288, 0.25362778})
    DEF_EFF_VALS.Add(175, New Double() {0, 0.171171107, 0.218610328, 0.238204469, 0.254337281})
    DEF_EFF_VALS.Add(200, New Double() {0, 0.172815007, 0.219359849, 0.238896254, 0.254773344})
    DEF_EFF_VALS.Add(230, New Double() {0, 0.17453678, 0.220253632, 0.239592068, 0.255241645})
    DEF_EFF_VALS.Add(250, New Double() {0, 0.175469162, 0.220654354, 0.239964829, 0.255465663})
    DEF_EFF_VALS.Add(300, New Double() {0, 0.177157093, 0.221426496, 0.240682539, 0.255929303})
    DEF_EFF_VALS.Add(350, New Double() {0, 0.178382777, 0.222066951, 0.241197823, 0.256204495})
    DEF_EFF_VALS.Add(400, New Double() {0, 0.179411, 0.222474492, 0.241585737, 0.256461242})
    DEF_EFF_VALS.Add(500, New Double() {0, 0.180711651, 0.223108064, 0.242130916, 0.256781468})
    DEF_EFF_VALS.Add(600, New Double() {0, 0.181656113, 0.223532455, 0.242456031, 0.257028856})
    DEF_EFF_VALS.Add(750, New Double() {0, 0.182583479, 0.223978789, 0.242829799, 0.257249901})
    DEF_EFF_VALS.Add(1000, New Double() {0, 0.18353401, 0.224386098, 0.243204721, 0.257464611})
    DEF_EFF_VALS.Add(2000, New Double() {0, 0.185664153, 0.22622005, 0.245125063, 0.259313325})

    ' Populate the fuel use table, keyed by capacity, with values for utilization rates: 0, 25, 50, 75, 100%
    DEF_FUEL_USE_VALS.Add(0, New Double() {0.067430925, 0.0325618, 0.0194956, 0.017075933, 0.01498465})
    ' Here too the 0 row copies the 20 row. The 0% column rises with capacity, from 0.067430925 at
    ' 20 to 5.83239285 at 2000, while the 25 to 100% columns fall as units get larger. At capacity
    ' 100 the row runs from 0.3051891 at 0% to 0.01356396 at 100%.
    DEF_FUEL_USE_VALS.Add(20, New Double() {0.067430925, 0.0325618, 0.0194956, 0.017075933, 0.01498465})
    DEF_FUEL_USE_VALS.Add(30, New Double() {0.0970632, 0.027929867, 0.017974667, 0.016038933, 0.014379733})
    DEF_FUEL_USE_VALS.Add(40, New Double() {0.126695475, 0.0255102, 0.01726605, 0.015520433, 0.014077275})
    DEF_FUEL_USE_VALS.Add(60, New Double() {0.18619335, 0.023090533, 0.016557433, 0.015024978, 0.0137921})
    DEF_FUEL_USE_VALS.Add(75, New Double() {0.23099175, 0.022122667, 0.01626016, 0.014803751, 0.0136884})
    DEF_FUEL_USE_VALS.Add(100, New Double() {0.3051891, 0.0211548, 0.01599054, 0.01460096, 0.01356396})
    DEF_FUEL_USE_VALS.Add(125, New Double() {0.379619775, 0.020607264, 0.015812176, 0.014468224, 0.013497592})
    DEF_FUEL_USE_VALS.Add(135, New Double() {0.40925205, 0.020432741, 0.0157624, 0.014430943, 0.013473319})
    DEF_FUEL_USE_VALS.Add(150, New Double() {0.45405045, 0.020214587, 0.015693267, 0.014388951, 0.013453347})
    DEF_FUEL_USE_VALS.Add(175, New Double() {0.5282478, 0.019934103, 0.015608331, 0.014324427, 0.013415817})
    DEF_FUEL_USE_VALS.Add(200, New Double() {0.602678475, 0.01974448, 0.015555, 0.014282947, 0.013392855})
    DEF_FUEL_USE_VALS.Add(230, New Double() {0.691808625, 0.019549704, 0.015491878, 0.014241467, 0.013368283})
    DEF_FUEL_USE_VALS.Add(250, New Double() {0.7513065, 0.019445824, 0.015463744, 0.014219344, 0.01335656})
    DEF_FUEL_USE_VALS.Add(300, New Double() {0.899934525, 0.019260547, 0.01540982, 0.014176942, 0.013332363})
    DEF_FUEL_USE_VALS.Add(350, New Double() {1.048795875, 0.019128206, 0.015365377, 0.014146655, 0.013318043})
    DEF_FUEL_USE_VALS.Add(400, New Double() {1.1974239, 0.01901858, 0.01533723, 0.01412394, 0.01330471})
    DEF_FUEL_USE_VALS.Add(500, New Double() {1.494913275, 0.018881696, 0.015293676, 0.014092139, 0.013288118})
    DEF_FUEL_USE_VALS.Add(600, New Double() {1.792169325, 0.018783527, 0.01526464, 0.014073242, 0.013275328})
    DEF_FUEL_USE_VALS.Add(750, New Double() {2.238286725, 0.018688123, 0.015234221, 0.01405158, 0.013263921})
    DEF_FUEL_USE_VALS.Add(1000, New Double() {2.9818935, 0.018591336, 0.015206568, 0.014029919, 0.01325286})
    DEF_FUEL_USE_VALS.Add(2000, New Double() {5.83239285, 0.018102187, 0.014856893, 0.013711071, 0.012960873})
  End Sub

#End Region ' STATIC CONSTRUCTION

#End Region ' CONSTRUCTION

#Region " DEFAULT PERFORMANCE VALUES "

  ''' <summary>
  ''' Looked up from the current Capacity on every read, so changing Capacity changes the defaults
  ''' returned.
  ''' </summary>
  Protected Overrides ReadOnly Property DefaultFuelUseValues() As Double()
    Get
      Return GetPerformanceValues(Me.Capacity, DEF_FUEL_USE_VALS)
    End Get
  End Property

  ''' <summary>
  ''' Same lookup as DefaultFuelUseValues, but against the efficiency table.
  ''' </summary>
  Protected Overrides ReadOnly Property DefaultEfficiencyValues() As Double()
    Get
      Return GetPerformanceValues(Me.Capacity, DEF_EFF_VALS)
    End Get
  End Property

#End Region ' DEFAULT PERFORMANCE VALUES

End Class

''' <summary>A <see cref="GeneratorSpec">GeneratorSpec</see> for <em>renewable</em> powered
''' <see cref="[Interfaces].IGenerator">Generators</see>.</summary>
<TypeNameAttribute("renewable generator specification")> _
Public MustInherit Class RenewableGeneratorSpec
  Inherits GeneratorSpec


#Region " TYPE IDENTIFICATION "

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of RenewableGeneratorSpec)(Me, "Name")
    End Get
  End Property

#End Region ' TYPE IDENTIFICATION

#Region " EQUALITY CHECKING "

  Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then
      Return True
    Else
      Dim oObject As RenewableGeneratorSpec = TryCast(obj, RenewableGeneratorSpec)
      Return ((oObject IsNot Nothing) AndAlso (Me = oObject))
    End If
  End Function

  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.Equals(other, idMap)) Then
      Return False
    Else
      ' Keeps a GeneratorSpec that is not renewable from matching on base state alone.
      Return (TypeOf other Is RenewableGeneratorSpec)
    End If
  End Function

  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.NonGUIDEquals(other)) Then
      Return False
    Else
      Return (TypeOf other Is RenewableGeneratorSpec)
    End If
  End Function

  Public Overloads Shared Operator =(ByVal o1 As RenewableGeneratorSpec, ByVal o2 As RenewableGeneratorSpec) _
      As Boolean
    ' As in the derived classes, the cast to GeneratorSpec selects the base operator and avoids
    ' self-recursion.
    Return (CType(o1, GeneratorSpec) = CType(o2, GeneratorSpec))
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As RenewableGeneratorSpec, ByVal o2 As RenewableGeneratorSpec) _
      As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region ' EQUALITY CHECKING

#Region " CONSTRUCTION "

  ''' <summary>Create a new, default <see cref="RenewableGeneratorSpec">RenewableGenratorSpec</see> only to be
  ''' called by inheritors.</summary>
  Public Sub New()
    ' Because the class is MustInherit, these constructors run only as part of a derived class's
    ' construction.
    MyBase.New(String.Empty)
  End Sub

  ''' <summary>Create a new <see cref="RenewableGeneratorSpec">RenewableGenratorSpec</see> only to be called
  ''' by inheritors.</summary>
  ''' <param name="name">The <see cref="IUniquelyIdentified.Name">name</see> for this 
  ''' <see cref="RenewableGeneratorSpec">RenewableGenratorSpec</see>.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>Copy constructor to only be called by inheritors.</summary>
  Public Sub New(ByVal copy As RenewableGeneratorSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#End Region ' CONSTRUCTION

End Class

''' <summary>A <see cref="Specification">Specification</see> for <see cref="Generator">Generators</see> based upon 
''' the <em>Solar</em> interaction type.</summary>
<TypeNameAttribute("solar generator specification")> _
Public Class SolarGeneratorSpec
  Inherits RenewableGeneratorSpec


#Region " TYPE IDENTIFICATION "

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SolarGeneratorSpec)(Me, "Name")
    End Get
  End Property

#End Region ' TYPE IDENTIFICATION

#Region " MAP MANAGEMENT - INSTALLATION AND UPDATING OF SPECIFICATION "

  ''' <summary>Installs this <see cref="Specification">Specification</see> into the <see cref="Driver"/>'s
  ''' Specification mapping. If a <see cref="Specification">Specification</see> with the same name and type exists
  ''' already, this will return False, indicating failure.</summary>
  ''' <param name="undos">(Optional - defaults to Nothing) <see cref="IUndoPack">UndoPack</see> into which to put 
  ''' <see cref="IUndo">Undo</see>s in order to undo this operation.</param>
  ''' <returns>True if the installation succeeds, false if not (such as in the case of name conflict).</returns>
  ''' <seealso cref="IsInstalled"/>
  Public NotOverridable Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Always targets the solar specification map, which is separate from the natural gas one.
    Return ExecuteInstallSelf(Of SolarGeneratorSpec)(Me, Driver.INSTANCE.SolarGeneratorSpecifications, undos)
  End Function

  ''' <summary>Updates the <see cref="Specification">Specification</see> mapping entry for the
  ''' <see cref="Specification">Specification</see> with <see cref=" IUniquelyIdentified.Name">Name</see> and type
  ''' identical to that of this <see cref="Specification">Specification</see>, on condition that such a previously
  ''' installed <see cref="Specification">Specification</see> exists.</summary>
  ''' <param name="undos">(Optional - defaults to Nothing) <see cref="IUndoPack">UndoPack</see> into which to put 
  ''' <see cref="IUndo">Undo</see>s in order to undo this operation.</param>
  ''' <returns>True if the installation succeeds, false if not.</returns>
  ''' <seealso cref="InstallSelf"/>
  Public NotOverridable Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Must use the same map as InstallSelf in this class.
    Return ExecuteUpdateSelf(Of SolarGeneratorSpec)(Me, Driver.INSTANCE.SolarGeneratorSpecifications, undos)
  End Function

#End Region ' MAP MANAGEMENT - INSTALLATION AND UPDATING OF SPECIFICATION

#Region " LOGGING "

  ''' <summary>Lists the <see cref="LogEntryPrototype">LogEntryPrototypes</see> describing the types of pieces of
  ''' information that can be logged within this object.</summary>
  ''' <param name="into">The <see cref="List(Of T)">List</see> into which to place the
  ''' <see cref="LogEntryPrototype">LogEntryPrototypes</see>.</param>
  ''' <remarks>When overriding this method, be sure to also call the overridden method for the base class to ensure
  ''' that <see cref="LogEntryPrototype">LogEntryPrototypes</see> defined <em>there</em> are also listed.</remarks>
  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

#Region " STATIC MEMBERS "

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SolarGeneratorSpec), False)

  ''' <summary>Registers all <see cref="LogEntryPrototype">LogEntryPrototypes</see> declared by this type using the
  ''' given <se cref="LogEntryRegistry(Of T,U)">LogEntryRegistry</see>.</summary>
  ''' <param name="reg">The <see cref="LogEntryRegistry(Of T,U)">LogEntryRegistry</see> to use to map
  ''' <see cref="LogEntryPrototype">LogEntryPrototypes</see> to a cache.</param>
  ''' <remarks>This must be implemented by any loggable object. This should be done in an overload of the shadows
  ''' <see cref="RegisterAllLogEntries(LogEntryRegistry(Of Integer, String))"/> method. In order to 
  ''' properly maintain layering concensistency, the first line of code contained in that method should be a call to
  ''' the shadowed base-class method.</remarks>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' Registers GeneratorSpec's entries first, then this type's own.
    GeneratorSpec.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region ' STATIC MEMBERS

#End Region ' LOGGING

#Region " CLONING "

  ''' <summary>Provides a shallow copy of this <see cref="IEntity"/>.</summary>
  ''' <param name="copyUID">(Optional - default False) True to make the Clone have the same UID as the original, or 
  ''' False to have the Clone be assigned its own new, randomly-generated UID.</param>
  ''' <remarks>Care must be taken when using this that the resulting object graph is deemed acceptable (i.e. doesn't
  ''' violate the rules of the particular uses).</remarks>
  ''' <seealso cref="clsEntity.Clone(Boolean)">IEntity.Clone</seealso>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New SolarGeneratorSpec(Me, copyUID)
  End Function

#End Region ' CLONING

#Region " EQUALITY CHECKING "

  Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then
      Return True
    Else
      Dim oObject As SolarGeneratorSpec = TryCast(obj, SolarGeneratorSpec)
      Return ((oObject IsNot Nothing) AndAlso (Me = oObject))
    End If
  End Function

  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.Equals(other, idMap)) Then
      Return False
    Else
      ' Keeps a different renewable subtype with the same base state from matching a solar spec.
      Return (TypeOf other Is SolarGeneratorSpec)
    End If
  End Function

  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then
      Return True
    ElseIf (Not MyBase.NonGUIDEquals(other)) Then
      Return False
    Else
      Return (TypeOf other Is SolarGeneratorSpec)
    End If
  End Function

  Public Overloads Shared Operator =(ByVal o1 As SolarGeneratorSpec, ByVal o2 As SolarGeneratorSpec) As Boolean
    ' The cast to RenewableGeneratorSpec selects that class's operator, which casts again to
    ' GeneratorSpec. Equality therefore climbs the hierarchy one level at a time. An uncast
    ' comparison here would call this operator forever.
    Return (CType(o1, RenewableGeneratorSpec) = CType(o2, RenewableGeneratorSpec))
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As SolarGeneratorSpec, ByVal o2 As SolarGeneratorSpec) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region ' EQUALITY CHECKING

#Region " CONSTRUCTION "

  ''' <summary>Create a new, default <see cref="SolarGeneratorSpec">SolargenratorSpec</see>.</summary>
  Public Sub New()
    MyBase.New(String.Empty)
  End Sub

  ''' <summary>Create a new <see cref="SolarGeneratorSpec">SolargenratorSpec</see> with the given 
  ''' <paramref name="name">name</paramref>.</summary>
  ''' <param name="name">The <see cref="IUniquelyIdentified.Name">name</see> for this 
  ''' <see cref="SolarGeneratorSpec">SolargenratorSpec</see>.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>Create a new <see cref="SolarGeneratorSpec">SolargenratorSpec</see> based upon a data table row.
  ''' This is generally called as a result of the 
  ''' <see cref="Driver.FillSolarGeneratorSpecs(MDTDBDataSet)">Driver.FillSolarGeneratorSpecs</see> method.</summary>
  ''' <param name="specRow">The <see cref="SpecificationDBDataSet.SolarGeneratorSpecsRow">Data Table Row</see> 
  ''' from which this Spec is to be created.</param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.SolarGeneratorSpecsRow)

    ' must call the String-based ctor to make sure the Name and ID Match.
    Me.New(specRow.StringID)

    ' As in the natural gas row constructor, this must follow the name-based constructor so the
    ' stored GUID replaces the newly assigned one.
    Me.ResetUID(specRow.GUID)

    'Set BasicProperties
    Me.Notes = specRow.Notes
    ' The solar row has no startup, heat-rate, start-probability or performance columns. Only the
    ' fields below are read, and everything else keeps the value the constructor chain gave it.
    Me.Capacity = specRow.Capacity
    Me.OperationalCost = specRow.OpCost
    Me.Cost = specRow.Cost
    Me.Volume = specRow.Volume
    Me.Weight = specRow.Weight
    Me.Voltage = New System.Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)

    Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)

  End Sub

  ''' <summary>Copy constructor. Creates a new <see cref="SolarGeneratorSpec">SolargenratorSpec</see> with the same 
  ''' values as the given <paramref name="copy">original</paramref>.</summary>
  ''' <param name="copy">The <see cref="SolarGeneratorSpec">SolargenratorSpec</see> to copy.</param>
  Public Sub New(ByVal copy As SolarGeneratorSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#End Region ' CONSTRUCTION

End Class
