Imports MDT.TMO
Imports System.ComponentModel.DataAnnotations
Imports System.Text.Json.Serialization
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Numerics
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public Class MicrogridSizingCapability
  Inherits SiteEntity

#Region "Attributes"

#Region "WebAPI-publicly settable attributes"

  ''' <summary>The maximum number of years allowed for a payback period on a microGrid investment</summary>
  Public WriteOnly Property MaxPaybackPeriod(ByVal undos As IUndoPack) As Double
    Set
      ' Equal values skip the undo machinery entirely, so reassigning the current value fires no
      ' events and records nothing. Otherwise UndoManager receives the backing field, the four
      ' lifecycle events, a property-changed callback, the property name and a readable
      ' description, and records the change into the given undo pack.
      If (value <> _maxPaybackPeriod) Then _
        UndoManager.ExecuteUndoablePropertyChange(Of MicrogridSizingCapability, Double)(Me, MAX_PAY_PER_TAG, _maxPaybackPeriod, value, _
                                                                      ChangingMaxPaybackPeriodEvent, AfterChangingMaxPaybackPeriodEvent, ChangedMaxPaybackPeriodEvent, ChangeMaxPaybackPeriodCanceledEvent, _
                                                                      New UnarySub(Of String)(AddressOf RaisePropertyChanged), MAXPAYBACKPERIOD_PROP, _
                                                                                            "Maximum number of years to payback microgrid purchases", _
                                                                      Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("maximum number of years to payback microgrid purchases", Me, MaxPaybackPeriod, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>The interest rate used to discount capital costs when calculating payback periods</summary>
  <EventAffiliatedValue()>
  Public Property InterestRate As Double
    Get
      Return _interestRate
    End Get
    Set(value As Double)
      ' Routes through the undoable overload with a new empty pack, so plain assignments still
      ' raise the change events and produce an undo record.
      Me.InterestRate(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Undoable form of the setter; a caller can pass one pack to collect several edits in it.
  ''' </summary>
  Public WriteOnly Property InterestRate(ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' Same no-op guard as the other setters; the description reads the old value through
      ' InterestRate before the backing field changes.
      If (value <> _interestRate) Then _
        UndoManager.ExecuteUndoablePropertyChange(Of MicrogridSizingCapability, Double)(Me, INT_RATE_TAG, _interestRate, value, _
                                                                                       ChangingInterestRateEvent, AfterChangingInterestRateEvent, ChangedInterestRateEvent, ChangeInterestRateCanceledEvent, _
                                                                                       New UnarySub(Of String)(AddressOf RaisePropertyChanged), INTERESTRATE_PROP, "Interest rate for microgrid purchases", _
                                                                        Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("interest rate for microgrid purchases", Me, InterestRate, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>Identify the solver to which to communicate the MILP in native language</summary>
  <EventAffiliatedValue()>
  Public Property Solver As Solvers
    Get
      Return _solver
    End Get
    Set(value As Solvers)
      ' Like InterestRate, the plain setter delegates to the undoable overload with its own empty
      ' pack.
      Me.Solver(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Solver(ByVal undos As IUndoPack) As Solvers
    Set(value As Solvers)
      ' Enum values are compared, so assigning the solver that is already set records nothing and
      ' raises no events.
      If (value <> _solver) Then _
        UndoManager.ExecuteUndoablePropertyChange(Of MicrogridSizingCapability, Solvers)(Me, SOLVER_TAG, _solver, value, _
                                                                                          ChangingSolverEvent, AfterChangingSolverEvent, ChangedSolverEvent, ChangeSolverCanceledEvent, _
                                                                                          New UnarySub(Of String)(AddressOf RaisePropertyChanged), SOLVER_PROP, "Solver for solving the MILP", _
                                                                                          Common.Entities.UtilFuncs.BuildChangeDescription(Of Solvers)("solver for solving the MILP", Me, Me.Solver, value), undos, Nothing, True)
    End Set
  End Property

#End Region 'WebAPI-publicly settable attributes
#End Region 'Attributes

#Region "Public Properties"

  ''' <summary>get the DER data</summary>
  Public ReadOnly Property DERs() As IKeyedCollectionWithUndo(Of Guid, DER)
    Get
      ' Returns the collection held in myDERs; additions and removals on it fire the myDERs
      ' handlers at the end of this class, including the name-uniqueness check.
      Return myDERs
    End Get
  End Property

  ''' <summary>get the wind generator data</summary>
  Public ReadOnly Property WindGenerators() As IKeyedCollectionWithUndo(Of Guid, MSCWindGenerator)
    Get
      Return myWindGenerators
    End Get
  End Property

  ''' <summary>Flag accessor allowing purchase of any kind of power</summary>
  Public ReadOnly Property AllowsAnyInvestments() As Boolean
    Get
      ' Short-circuits: the first DER with UsedSwitch set returns True, so the wind loop and the
      ' solar and battery flags are only read when no DER is switched on.
      For Each der As DER In myDERs
        If der.UsedSwitch Then Return True
      Next
      For Each w As MSCWindGenerator In myWindGenerators
        If w.UsedSwitch Then Return True
      Next
      ' Reached only when no DER or wind generator is in use; solar or battery purchase permission
      ' then decides the result alone.
      Return SolarGenerator.AllowPurchase OrElse Battery.AllowPurchase
    End Get
  End Property

#End Region 'Public Properties

#Region "Public Methods"

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckMicrogridNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    ' Delegates to the child microgrid and passes the caller's log, so its findings join the same
    ' log.
    Return myMicrogrid.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckMarketNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return myMarket.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckDERNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDERs, toDoLog, ignoreCase)
  End Function

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckWindGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myWindGenerators, toDoLog, ignoreCase)
  End Function

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckBatteryNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return myBattery.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>Check specific notes for keyword ToDo</summary>
  Public Overridable Function CheckConstraintNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    toDoLog = BaselineCostConstraint.CheckNotesForToDos(toDoLog, ignoreCase)
    toDoLog = InvestmentsCostConstraint.CheckNotesForToDos(toDoLog, ignoreCase)
    Return toDoLog
  End Function

  ''' <summary>Walk the entity tree and check for notes containing ToDo</summary>
  Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    ' Only the DER check's returned log is kept; the later calls receive that same log object, and
    ' the base class check runs last on it.
    toDoLog = CheckDERNotesForToDos(toDoLog, ignoreCase)
    CheckWindGeneratorNotesForToDos(toDoLog, ignoreCase)
    CheckMicrogridNotesForToDos(toDoLog, ignoreCase)
    CheckMarketNotesForToDos(toDoLog, ignoreCase)
    CheckBatteryNotesForToDos(toDoLog, ignoreCase)
    CheckConstraintNotesForToDos(toDoLog, ignoreCase)
    Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>Walk the entity tree and reinitialize any calculated fields</summary>
  Public Overrides Sub ClearAllData()
    ' Base data is cleared before the DER and wind generator lists are emptied through
    ' ClearListWithDetach.
    MyBase.ClearAllData()
    UtilFuncs.ClearListWithDetach(myDERs)
    UtilFuncs.ClearListWithDetach(myWindGenerators)
  End Sub

  ''' <summary>Clone me, the entity</summary>
  Public Overrides Function Clone(Optional ByVal copyUID As [Boolean] = False) As IEntity
    ' Delegates to the copy constructor and passes copyUID through unchanged.
    Return New MicrogridSizingCapability(Me, copyUID)
  End Function

  ''' <summary>Clone me for another site</summary>
  Public Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As [Boolean] = False) As ISiteEntity
    ' Same as the other Clone, except that the copy constructor also receives the target site.
    Return New MicrogridSizingCapability(Me, forSite, copyUID)
  End Function

#Region "Check usability methods"
  ''' <summary>Check collections for proper members and values</summary>
  Public Overridable Function CheckDERs(Optional ByVal errLog As Log = Nothing) As Log
    ' The log passes through ValidateLog before the list is verified, so callers may pass Nothing.
    Return Common.Entities.UtilFuncs.VerifyEntities(myDERs, Common.Logging.UtilFuncs.ValidateLog(errLog), Nothing)
  End Function

  ''' <summary>Check collections for proper members and values</summary>
  Public Overridable Function CheckWindGenerators(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myWindGenerators, Common.Logging.UtilFuncs.ValidateLog(errLog), Nothing)
  End Function

  ''' <summary>Check maximum payback period for proper value</summary>
  Public Overridable Function CheckMaxPaybackPeriod(Optional ByVal errLog As Log = Nothing) As Log
    ' Checks the stored value by delegating to the Test method, which can also vet a candidate
    ' before it is assigned.
    Return TestMaxPaybackPeriod(_maxPaybackPeriod, errLog)
  End Function

  ''' <summary>Test maximum payback period for proper value</summary>
  Public Overridable Function TestMaxPaybackPeriod(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Only negative values are flagged; zero and any positive period pass, for example 15.0, the
    ' default read in Deserialize, adds no entry.
    If (potential < 0) Then _
      LOGENTMGR.AddEntryIf(ERRS.MAXPAYBACK_LT_0, errLog, Me, Driver.LogEntryRegistry)
    Return errLog
  End Function

  ''' <summary>Check interest rate for proper value</summary>
  Public Overridable Function CheckInterestRate(Optional ByVal errLog As Log = Nothing) As Log
    Return TestInterestRate(_interestRate, errLog)
  End Function

  ''' <summary>Test interest rate for proper value</summary>
  Public Overridable Function TestInterestRate(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Accepts the closed range 0 to 1: 0.075 adds nothing, -0.01 adds the below-zero entry and 1.5
    ' adds the above-one entry. The two tests are separate, but no value can fail both.
    If (potential < 0) Then _
      LOGENTMGR.AddEntryIf(ERRS.INTERESTRATE_LT_0, errLog, Me, Driver.LogEntryRegistry)
    If (potential > 1) Then _
      LOGENTMGR.AddEntryIf(ERRS.INTERESTRATE_GT_1, errLog, Me, Driver.LogEntryRegistry)
    Return errLog
  End Function

  ''' <summary>Check market for usable values</summary>
  Public Overridable Function CheckMarket(Optional ByVal errLog As Log = Nothing) As Log
    Return myMarket.VerifyUsability(errLog)
  End Function

  ''' <summary>Check solver for usable values</summary>
  Public Overridable Function CheckMILPSolver(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Only CPLEX and GUROBI produce an entry, each with its own code; any other solver value,
    ' including value 1 labeled GLPK in Deserialize, leaves the log unchanged.
    If (_solver = Solvers.CPLEX) Then
      LOGENTMGR.AddEntryIf(ERRS.SOLVER_CPLEX, errLog, Me, Driver.LogEntryRegistry)
    ElseIf (_solver = Solvers.GUROBI) Then
      LOGENTMGR.AddEntryIf(ERRS.SOLVER_GUROBI, errLog, Me, Driver.LogEntryRegistry)
    End If
    Return errLog
  End Function

  ''' <summary>Check load data and LoadTier data</summary>
  Public Overridable Function CheckHasLoads(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' A missing bus and a bus without loads add the same NO_LOADS entry; OrElse keeps HasLoads
    ' from being read on Nothing.
    Dim theBus As Bus = Me.Bus
    If (theBus Is Nothing) OrElse (Not theBus.HasLoads) Then _
      LOGENTMGR.AddEntryIf(ERRS.NO_LOADS, errLog, Me, Driver.LogEntryRegistry)
    Return errLog
  End Function

  ''' <summary>Check test object to determine if it can be used for analysis</summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' Base checks run first, and the log they return is the shared log that every later check
    ' appends to.
    errLog = MyBase.VerifyUsability(errLog)

    CheckMaxPaybackPeriod(errLog)
    CheckInterestRate(errLog)
    CheckMarket(errLog)
    ' Battery and solar generator are verified by their own VerifyUsability into the same log.
    myBattery.VerifyUsability(errLog)
    mySolarGenerator.VerifyUsability(errLog)
    CheckMILPSolver(errLog)

    ' check DER and Wind lists for contents
    CheckDERs(errLog)
    CheckWindGenerators(errLog)

    Return errLog
  End Function
#End Region ' Check usability methods

#Region "Equality"
  ''' <summary>
  ''' Reference identity returns True at once. An argument of another type is unequal. A matching
  ''' type is compared with the = operator, which compares children without their GUIDs.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If (obj Is Me) Then Return True
    Dim tObj As MicrogridSizingCapability = TryCast(obj, MicrogridSizingCapability)
    If (tObj Is Nothing) Then Return False
    Return (Me = tObj)
  End Function

  ''' <summary>Compare my value with value in other</summary>
  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    ' GUID-aware comparison: base state must match first, then the scalar fields, and idMap is
    ' passed to every child and list comparison. AndAlso stops at the first mismatch.
    If (other Is Me) Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim typedOther As MicrogridSizingCapability = TryCast(other, MicrogridSizingCapability)
    If (typedOther Is Nothing) Then Return False
    ' compare local fields and child entities
    Return (typedOther._maxPaybackPeriod = _maxPaybackPeriod) _
        AndAlso (typedOther._interestRate = _interestRate) _
        AndAlso (typedOther._solver = _solver) _
        AndAlso Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of Market)(typedOther.myMarket, myMarket, idMap) _
        AndAlso Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of MSCBattery)(typedOther.myBattery, myBattery, idMap) _
        AndAlso Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of MSCSolarGenerator)(typedOther.mySolarGenerator, mySolarGenerator, idMap) _
        AndAlso Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of MSCBaselineCostConstraint)(typedOther.BaselineCostConstraint, BaselineCostConstraint, idMap) _
        AndAlso Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of MSCInvestmentsCostConstraint)(typedOther.InvestmentsCostConstraint, InvestmentsCostConstraint, idMap) _
        AndAlso Common.Entities.UtilFuncs.ItemListEquality(Of DER, DER)(typedOther.myDERs, myDERs, idMap, True) _
        AndAlso Common.Entities.UtilFuncs.ItemListEquality(Of MSCWindGenerator, MSCWindGenerator)(typedOther.myWindGenerators, myWindGenerators, idMap, True)
  End Function

  ''' <summary>Compare my value with value in other excluding ID</summary>
  Public Overloads Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    ' Same structure as the idMap overload, but children and list items are compared through their
    ' NonGUID comparisons, so differing IDs do not break equality.
    If (other Is Me) Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim typedOther As MicrogridSizingCapability = TryCast(other, MicrogridSizingCapability)
    If (typedOther Is Nothing) Then Return False
    ' compare local fields and child entities
    Return (typedOther._maxPaybackPeriod = _maxPaybackPeriod) _
        AndAlso (typedOther._interestRate = _interestRate) _
        AndAlso (typedOther._solver = _solver) _
        AndAlso NonGUIDEqualsMaybeNull(Of Market, Market)(typedOther.myMarket, myMarket) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCBattery, MSCBattery)(typedOther.myBattery, myBattery) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCSolarGenerator, MSCSolarGenerator)(typedOther.mySolarGenerator, mySolarGenerator) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCBaselineCostConstraint, MSCBaselineCostConstraint)(typedOther.BaselineCostConstraint, BaselineCostConstraint) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCInvestmentsCostConstraint, MSCInvestmentsCostConstraint)(typedOther.InvestmentsCostConstraint, InvestmentsCostConstraint) _
        AndAlso Common.Collections.UtilFuncs.ItemListEquality(Of DER, DER)(typedOther.myDERs, myDERs, IUniquelyIdentified.NonGUIDComparer(Of DER).INSTANCE) _
        AndAlso Common.Collections.UtilFuncs.ItemListEquality(Of MSCWindGenerator, MSCWindGenerator)(typedOther.myWindGenerators, myWindGenerators, IUniquelyIdentified.NonGUIDComparer(Of MSCWindGenerator).INSTANCE)
  End Function

  Public Shared Operator =(ByVal o1 As MicrogridSizingCapability, ByVal o2 As MicrogridSizingCapability) As Boolean
    If (o1 Is o2) Then Return True
    ' Inherited state is compared through the Entity operator first. Local fields and children are
    ' compared only if it matches, using the same NonGUID rules as NonGUIDEquals.
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
    ' compare local fields and child entities
    Return (o1._maxPaybackPeriod = o2._maxPaybackPeriod) _
        AndAlso (o1._interestRate = o2._interestRate) _
        AndAlso (o1._solver = o2._solver) _
        AndAlso NonGUIDEqualsMaybeNull(Of Market, Market)(o1.myMarket, o2.myMarket) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCBattery, MSCBattery)(o1.myBattery, o2.myBattery) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCSolarGenerator, MSCSolarGenerator)(o1.mySolarGenerator, o2.mySolarGenerator) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCBaselineCostConstraint, MSCBaselineCostConstraint)(o1.BaselineCostConstraint, o2.BaselineCostConstraint) _
        AndAlso NonGUIDEqualsMaybeNull(Of MSCInvestmentsCostConstraint, MSCInvestmentsCostConstraint)(o1.InvestmentsCostConstraint, o2.InvestmentsCostConstraint) _
       AndAlso Common.Collections.UtilFuncs.ItemListEquality(Of DER, DER)(o1.myDERs, o2.myDERs, IUniquelyIdentified.NonGUIDComparer(Of DER).INSTANCE) _
       AndAlso Common.Collections.UtilFuncs.ItemListEquality(Of MSCWindGenerator, MSCWindGenerator)(o1.myWindGenerators, o2.myWindGenerators, IUniquelyIdentified.NonGUIDComparer(Of MSCWindGenerator).INSTANCE)
  End Operator

  Public Shared Operator <>(ByVal o1 As MicrogridSizingCapability, ByVal o2 As MicrogridSizingCapability) As Boolean
    ' Defined as the negation of =, so the two operators always give opposite results.
    Return Not o1 = o2
  End Operator
#End Region 'Equality
#End Region 'Public Methods

#Region "Serialization"
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog as Log=nothing) As Log

    ' Base state is written first. Children follow in this order: market, battery, solar
    ' generator, DER list, wind list, microgrid. Each single child is keyed by its GUID string,
    ' and the three scalar values come last.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddChild(myMarket, typeTag, myMarket.GUID.ToString, errLog)
    into.AddChild(myBattery, typeTag, myBattery.GUID.ToString, errLog)
    into.AddChild(mySolarGenerator, typeTag, mySolarGenerator.GUID.ToString, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myDERs, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myWindGenerators, typeTag, errLog)
    into.AddChild(myMicrogrid, typeTag, myMicrogrid.GUID.ToString, errLog)

    into.AddDouble(MAX_PAY_PER_TAG, _maxPaybackPeriod)
    into.AddDouble(INT_RATE_TAG, _interestRate)
    ' The solver enum is stored as its integer value; Deserialize casts it back, with 1 as the
    ' default.
    into.AddInt32(SOLVER_TAG, CInt(_solver))
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog as Log=nothing) As Log

    ' Base state is read first; a missing StringID then gets a fixed name, which the extraction
    ' calls below pass along.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    If (String.IsNullOrEmpty(StringID)) Then
      StringID = "Microgrid Sizing Capability"
    End If

    Dim nodes As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode)
    ' Children are found by type, not by the GUID keys written in Serialize. Only the first
    ' matching node is used, and if none exists the current field value is kept.
    nodes = from.ChildrenOfType(GetType(Market), False)
    If nodes.Count > 0 Then
      myMarket = nodes.First.Deserialize(Of Market)(typeTag, errLog, Me).First
    End If

    nodes = from.ChildrenOfType(GetType(MSCBattery), False)
    If nodes.Count > 0 Then
      myBattery = nodes.First.Deserialize(Of MSCBattery)(typeTag, errLog, Me).First
    End If

    nodes = from.ChildrenOfType(GetType(MSCSolarGenerator), False)
    If nodes.Count > 0 Then
      mySolarGenerator = nodes.First.Deserialize(Of MSCSolarGenerator)(typeTag, errLog, Me).First
    End If

    ' Missing tags fall back to defaults: 15.0 years, 0.075 interest and solver value 1, labeled
    ' GLPK in the extraction call.
    _maxPaybackPeriod = ExtractDouble(from, MAX_PAY_PER_TAG, 15.0, errLog, StringID, "")
    _interestRate = ExtractDouble(from, INT_RATE_TAG, 0.075, errLog, StringID, "")
    _solver = CType(ExtractInt32(from, SOLVER_TAG, 1, errLog, StringID, "GLPK"), Solvers)

    ' Both lists are filled from their archive children, with this entity passed along to each
    ' call.
    Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myDERs, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myWindGenerators, False, Me)

    ' MicroGrid
    nodes = from.ChildrenOfType(GetType(Microgrid), False)
    ' With no microgrid in the archive, a default one is built with a bus named Loads, one load
    ' section and one tiered load data set.
    If (nodes.Count > 0) Then
      myMicrogrid = nodes.First.Deserialize(Of Microgrid)(typeTag, errLog, mySite).First
    Else
      myMicrogrid = New Microgrid(mySite, "Microgrid Sizing Capability")
      Dim loadBus As New Bus(myMicrogrid, "Loads")
      Dim section As New LoadSection(loadBus, "Load Section 1") With {.IntervalUnits = CType(7, TimeAccumulation.Units), .PeriodUnits = CType(3, TimeAccumulation.Units)}
      loadBus.LoadSections.Add(section)
      ' The section just added at index 0 is passed as the data set's load container.
      Dim tierData As New LoadDataWithTier("Tier Load Configuration 1", CType(loadBus.LoadSections(0), ILoadContainer), 0.0)
      ' The first load tier is assigned only when the driver exists and holds at least one tier.
      If (Driver.INSTANCE IsNot Nothing) AndAlso (Driver.INSTANCE.LoadTiers.Count > 0) Then
        tierData.LoadTier = Driver.INSTANCE.LoadTiers(0)
      End If
      section.LoadDataSets.Add(tierData)
      myMicrogrid.Busses.Add(loadBus)
    End If

    ' Whenever present, the system-of-systems cost and probability constraints are removed from
    ' its constraint collection at the end of every load.
    If (SystemOfSystems.CostConstraint IsNot Nothing) Then SystemOfSystems.Constraints.Remove(SystemOfSystems.CostConstraint)
    If (SystemOfSystems.ProbabilityConstraint IsNot Nothing) Then SystemOfSystems.Constraints.Remove(SystemOfSystems.ProbabilityConstraint)

    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If (Driver.INSTANCE IsNot Nothing) Then
      ' When a driver exists, the site is rebound to the driver's site before the children resolve
      ' their references.
      mySite = Driver.INSTANCE.Site
    End If
    ' Each single child is resolved only if present; one helper resolves both lists together.
    If (myMicrogrid IsNot Nothing) Then myMicrogrid.ResolveAllReferences()
    If (myMarket IsNot Nothing) Then myMarket.ResolveAllReferences()
    If (myBattery IsNot Nothing) Then myBattery.ResolveAllReferences()
    If (mySolarGenerator IsNot Nothing) Then mySolarGenerator.ResolveAllReferences()
    Common.Entities.UtilFuncs.ResolveAllReferences(myDERs, myWindGenerators)

    ' A loaded microgrid whose first bus has no load sections gets the same default section and
    ' tiered data set that Deserialize builds. No tier is set on the data set at this point.
    If (myMicrogrid IsNot Nothing) AndAlso (myMicrogrid.Busses.Count > 0) AndAlso (myMicrogrid.Busses(0).LoadSections.Count = 0) Then
      Dim firstBus As Bus = myMicrogrid.Busses(0)
      Dim section As New LoadSection(firstBus, "Load Section 1") With {.IntervalUnits = CType(7, TimeAccumulation.Units), .PeriodUnits = CType(3, TimeAccumulation.Units)}
      firstBus.LoadSections.Add(section)
      Dim tierData As New LoadDataWithTier("Tier Load Configuration 1", CType(firstBus.LoadSections(0), ILoadContainer), 0.0)
      section.LoadDataSets.Add(tierData)
    End If

    ' With a driver holding at least one tier, the first tier is applied through SetLoadTier,
    ' after the section repair above.
    If (Driver.INSTANCE IsNot Nothing) AndAlso (Driver.INSTANCE.LoadTiers.Count > 0) Then
      SetLoadTier(Driver.INSTANCE.LoadTiers(0))
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
    ' Adds no checks beyond the base class.
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Return errLog
  End Function
#End Region 'Serialization

#Region "Event handlers"
  Private Sub myDERs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of DER)) Handles myDERs.AddingItem
    ' Rejects a DER whose StringID is already in the list by cancelling the addition with a reason
    ' that quotes the type name and the duplicate name. For example, adding a second DER named
    ' "Gen1" is cancelled.
    If Not CheckIDUniqueness(Of DER)(args.Item.StringID, myDERs) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the MSC.", CType(9, LogCategories))
    End If
    ' The context is built and AddingDER raised only when a handler is attached. This runs whether
    ' or not the uniqueness check above cancelled.
    If (AddingDEREvent IsNot Nothing) Then
      args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of MicrogridSizingCapability, DER)(Me, args)
      RaiseEvent AddingDER(Me, args)
    End If
  End Sub

  Private Sub myDERs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of DER)) Handles myDERs.AfterAddingItem
    RaiseEvent AfterAddingDER(Me, args)
  End Sub

  Private Sub myDERs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of DER)) Handles myDERs.AddedItem
    ' Subscribes DER_ChangingStringID to the new DER's ChangingStringID, then raises
    ' property-changed for DERs.
    AddHandler args.Item.ChangingStringID, AddressOf DER_ChangingStringID
    RaisePropertyChanged("DERs")
    ' The list insert is wrapped as an undo unit; AddedDER is raised only when a unit is produced,
    ' and its args carry that unit.
    Dim undoUnit As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(CType(myDERs, IListWithUndo(Of DER)), AddedDEREvent, args, Me, "")
    If (undoUnit IsNot Nothing) Then RaiseEvent AddedDER(Me, New ModifiedListWithUndoEventArgs(Of DER)(args, undoUnit))
  End Sub

  Private Sub myDERs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DER)) Handles myDERs.AddItemCanceled
    RaiseEvent AddDERCanceled(Me, args)
  End Sub

  Private Sub myDERs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of DER)) Handles myDERs.RemovingItem
    ' Same handler-attached guard as for additions; removals run no name check.
    If (RemovingDEREvent IsNot Nothing) Then
      args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of MicrogridSizingCapability, DER)(Me, args)
      RaiseEvent RemovingDER(Me, args)
    End If
  End Sub

  Private Sub myDERs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of DER)) Handles myDERs.AfterRemovingItem
    RaiseEvent AfterRemovingDER(Me, args)
  End Sub
#End Region 'Event handlers

End Class
