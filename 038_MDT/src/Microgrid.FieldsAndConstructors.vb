' Sets up the Microgrid class: shared reflection handles, a shared log-entry manager, default
' operating values, two diagnostics helpers and the constructors. The shared constructor registers
' one message prototype per ERRS code on LOGENTMGR. The diagnostics helpers later fill those
' prototypes through AddEntryIf, so each placeholder list must match the arguments its helper
' passes. The main instance constructor creates every keyed collection first, then ties them
' together, replaces the base cost constraint, drops the probability constraint and finally loads
' the dummy option. The copy constructor only forwards to another overload, passing the source's
' own Site.
Imports System.Reflection
Imports MDT.Microgrid.ConnectivityAnalyzer
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Util
Imports DRANONO

Partial Public Class Microgrid
  Inherits DRANONO.Model
  Implements ISiteEntity

#Region "Fields"

  ''' <summary>
  ''' Looks up the property whose name is held in SPIN_RESERVE_TAG. Type.EmptyTypes restricts the
  ''' match to a non-indexed property, and GetProperty yields Nothing if no such property exists.
  ''' </summary>
  Private Shared ReadOnly SPIN_RES_PROP As PropertyInfo = GetType(Microgrid).GetProperty(SPIN_RESERVE_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' NameOf keeps this reflection lookup in step with the MinRunningFossilGenerators property if
  ''' that property is renamed.
  ''' </summary>
  Private Shared ReadOnly MIN_RUN_FOS_GEN_PROP As PropertyInfo = GetType(Microgrid).GetProperty(NameOf(MinRunningFossilGenerators), Type.EmptyTypes)
  ''' <summary>
  ''' One manager shared by all Microgrid instances, keyed by the integer ERRS codes. Its prototypes
  ''' are filled once in the shared constructor below.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Microgrid), False)
  Private Shared ReadOnly PRE_NEC_VAR As Version = New Version(1, 2, 1406, 0)
  Private Shared ReadOnly PRE_SITE_DEPS As Version = New Version(1, 4, 2730, 0)

#End Region ' Fields

#Region "Micro-operation backing fields"
  ''' <summary>
  ''' Spinning reserve is a fraction, so 0.15 means 15%. The prototypes registered below make values
  ''' above 1 or below 0 errors and exactly 1 a warning, so the default sits inside the quiet range
  ''' from 0 up to but not including 1.
  ''' </summary>
  Private _spinReserve As Double = 0.15R
  ''' <summary>
  ''' UInteger rules out negative counts. With the default of 1, the
  ''' MIN_GENS_NON_ZERO_WITH_FOSSIL_OFF_METRIC warning can apply whenever a fossil-off-time metric
  ''' is present.
  ''' </summary>
  Private _minRunningFossilGens As UInteger = 1UI
#End Region 'Micro-operation backing fields

#Region "State Vars"
  Private _validateNames As Boolean = True

#End Region ' State Vars

#Region "Logging"

  ''' <summary>
  ''' Logs BUS_ENTITY_CONNECTIVITY for a bus entity found on path pth. Both busEntity and pth are
  ''' dereferenced, so neither may be Nothing. The text naming the other node(s) depends on where
  ''' the entity sits on the path.
  ''' </summary>
  Private Sub AddBusEntityError(busEntity As IBusEntity, pth As Path, Optional errLog As Log = Nothing)
    ValidateLog(errLog)
    Dim numNodeDups As Integer = 0
    Dim otherIDstr As String = Nothing
    ' The Is checks compare references. If the entity is one terminal of the path, only the
    ' opposite terminal is reported and the count is 1, so PluralizeIf gets 1.
    If busEntity Is pth.Node1 Then
      numNodeDups = 1
      otherIDstr = Common.Entities.UtilFuncs.GetTypeAndIDString(pth.Node2)
    ElseIf busEntity Is pth.Node2 Then
      numNodeDups = 1
      otherIDstr = Common.Entities.UtilFuncs.GetTypeAndIDString(pth.Node1)
    Else
      ' The entity is not a terminal here, so both terminals are reported. The count is the number
      ' of non-null ends: with two real ends the count is 2, which is passed to PluralizeIf.
      If pth.Node1 IsNot Nothing Then numNodeDups += 1
      If pth.Node2 IsNot Nothing Then numNodeDups += 1
      Dim IdStr1 As String = Common.Entities.UtilFuncs.GetTypeAndIDString(pth.Node1)
      Dim IdStr2 As String = Common.Entities.UtilFuncs.GetTypeAndIDString(pth.Node2)
      ' The " and " separator is inserted only when the first ID string is non-empty. For example,
      ' a Nothing Node1 yields just IdStr2.
      otherIDstr = IdStr1 & If(String.IsNullOrEmpty(IdStr1), "", " and ") & IdStr2
    End If

    ' These five arguments fill placeholders {0} to {4} of the BUS_ENTITY_CONNECTIVITY prototype
    ' in order. {2} is the entity's own bus and is used twice by the format string.
    LOGENTMGR.AddEntryIf(ERRS.BUS_ENTITY_CONNECTIVITY, errLog, Me, Driver.LogEntryRegistry,
                         Common.Entities.UtilFuncs.GetTypeAndIDString(busEntity),
                         Me.GetTypeAndIDString(),
                         Common.Entities.UtilFuncs.GetTypeAndIDString(busEntity.Bus),
                         PluralizeIf("node", numNodeDups),
                         otherIDstr)
  End Sub


  ''' <summary>
  ''' Reports each set of lines that share both the same FirstNode and the same SecondNode.
  ''' Direction matters: A→B and B→A fall into different groups. The same errLog is returned to the
  ''' caller.
  ''' </summary>
  Private Function FindDuplicateLines(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' The Key modifiers make the anonymous type compare and hash by both node values, which is
    ' what makes GroupBy merge lines with equal endpoints. The query is deferred and is only
    ' evaluated by the loop below.
    Dim groups = myLines.GroupBy(Function(x) New With {Key x.FirstNode, Key x.SecondNode}) ' Probably an O(N) operation.
    Dim badGroups = groups.Where(Function(group) group.Count > 1)

    For Each badGroup In badGroups
      ' Every member of a group shares the same key, so checking the first line covers the whole
      ' group. Groups with a missing end are skipped, so unconnected lines are never reported as
      ' duplicates.
      If badGroup(0).FirstNode IsNot Nothing AndAlso badGroup(0).SecondNode IsNot Nothing Then
        ' Example: L1 and L2, both running N1→N2, give one entry whose last argument is "L1, L2"
        ' (as type-and-ID strings).
        Dim lineNames As String = String.Join(", ", badGroup.Select(Function(a) Common.Entities.UtilFuncs.GetTypeAndIDString(a)))
        LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_LINES, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString(), Common.Entities.UtilFuncs.GetTypeAndIDString(badGroup(0).FirstNode), Common.Entities.UtilFuncs.GetTypeAndIDString(badGroup(0).SecondNode), lineNames)
      End If
    Next
    Return errLog
  End Function


#End Region ' Logging

#Region "Static Constructor"

  ''' <summary>
  ''' The shared constructor runs once, before the first instance or shared member of Microgrid is
  ''' used. Each MakePrototype call takes a category, a format string, an explanation and then one
  ''' description per placeholder in index order. Those descriptions must line up with the arguments
  ''' the callers pass.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NODE_NO_EDGES) = MakePrototype(LogCategories.Warning,
                                           "{0}, of {1}{2} is not connected to any lines that have non-null specifications assigned.",
                                           "The node is not connected to any lines that have non-null specifications assigned and therefore is not in any path. If the node is not in any path, performance or reliability of solutions will not be affected, but would cost would be affected.",
                                           "The type and name of the node.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the bus this node is defined by, if applicable.")
    LOGENTMGR.Prototype(ERRS.NODE_TOO_FEW_EDGES) = MakePrototype(LogCategories.Warning,
                                           "{0}, of {1}{2} is connected to fewer lines than expected. {3} usually have at least {4} connections.",
                                           "Different nodes have different connection requirements.  If a node has too few connections (a switch that is only connected to one other node for example) then this message is generated.",
                                           "The type and name of the node.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the bus this node belongs to, if applicable.",
                                           "The type of node.",
                                           "The expected minimum number of connections for nodes of this type.")
    LOGENTMGR.Prototype(ERRS.NULL_NODE) = MakePrototype(LogCategories.Warning,
                                           "{0}, of {1}{2} has only the null specification assigned.",
                                           "Nodes that only have the null specification assigned will not be included in any path. Having them will not affect performance or reliability of solutions, but would affect cost.",
                                           "The type and name of the node.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the bus this node is defined by, if applicable.")
    LOGENTMGR.Prototype(ERRS.NODE_NOT_IN_PATH) = MakePrototype(LogCategories.Warning,
                                           "{0}, of {1}{2} is not part of any path. {3}",
                                           "Nodes that are not part of a path will not affect performance or reliability of solutions, but would affect cost.",
                                           "The type and name of the node.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the bus this node is defined by, if applicable.",
                                           "The possible reasons.")
    ' AddBusEntityError supplies the five arguments for this prototype. The format string reuses
    ' {2}, so only indices 0 to 4 are filled.
    LOGENTMGR.Prototype(ERRS.BUS_ENTITY_CONNECTIVITY) = MakePrototype(LogCategories.Warning,
                                           "Bus Entity {0} of {1}/{2} can only exist within the bus that defined it. It was defined by {2} but exists in the path with terminal {3} {4}.",
                                           "Loads, Generators, Batteries, Inverters and Uninterruptible Power Supplies are all bus entities, they are defined as part of a bus. When a bus entity is connected to a bus, the bus should be the one that defined the entity.",
                                           "The type and name of the bus entity.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the bus that defined the bus entity.",
                                           "The type and name of the path start node. The path on which the bus entity is actually on.",
                                           "The type and name of the path end node. The path on which the bus entity is actually on.")
    ' Filled by FindDuplicateLines with the microgrid, the shared start node, the shared end node
    ' and the comma-joined line list.
    LOGENTMGR.Prototype(ERRS.DUPLICATE_LINES) = MakePrototype(LogCategories.Warning,
                                           "The following lines in {0} start at {1} and end at {2}: {3}.",
                                           "Multiple lines which have the same start node and the same end node were probably added unintentionally.",
                                           "The type and name of this microgrid.",
                                           "The type and name of the start node.",
                                           "The type and name of the end node.",
                                           "The list of lines which have the same start and end nodes."
                                           )
    ' Together with the two prototypes that follow, this defines the spinning reserve range. A
    ' value of exactly 1 is only a warning, while values above 1 or below 0 are errors.
    LOGENTMGR.Prototype(ERRS.SPIN_RESERVE_EQ_1) = MakePrototype(LogCategories.Warning,
                                           "The required generation spinning reserve for {0} should not be equal to 1 (100%).",
                                           "A spinning reserve requirement of 100% would cause the simulation to believe that it's spinning reserve requirement is violated at all times.",
                                           "The type and name of this microgrid.")
    LOGENTMGR.Prototype(ERRS.SPIN_RESERVE_GT_1) = MakePrototype(LogCategories.Error,
                                           "The required generation spinning reserve for {0} cannot be greater than 1 (100%).",
                                           "A spinning reserve requirement greater than 100% would cause the simulation to believe that it's spinning reserve requirement is violated at all times and is not usable by this application.",
                                           "The type and name of this microgrid.")

    LOGENTMGR.Prototype(ERRS.SPIN_RESERVE_LT_0) = MakePrototype(LogCategories.Error,
                                           "The target spinning reserve for {0} cannot be less than 0 (0%).",
                                           "A negative spinning reserve requirement is not usable by this application.  If you do not require spinning reserve, use the value 0 (0%).",
                                           "The type and name of this microgrid.")

    ' Registered as a warning rather than an error, because the explanation text allows the
    ' condition to be intended.
    LOGENTMGR.Prototype(ERRS.TOO_FEW_FOSSIL_GENS) = MakePrototype(LogCategories.Warning,
                                           "{0} has {1} non-null fossil generators which is too few to meet the specified minimum running generators of {2}.",
                                           "The input that stipulates the minimum allowable number of fossil generators that must be running at any time is a value that is larger than the total number of non-null generators that could exist.  The effect of this will be that the islanded simulator will run all available fossil generators at all times.  This will not cause an error so if this is the desired behavior, then this error can be safely ignored.",
                                           "The type and name of this microgrid.",
                                           "The number of fossil generators available.",
                                           "The current minimum allowable number of running fossil generators.")
    LOGENTMGR.Prototype(ERRS.MIN_GENS_NON_ZERO_WITH_FOSSIL_OFF_METRIC) = MakePrototype(LogCategories.Warning,
                                            "{0} has a fossil-off-time metric and a minimum number of running fossil generators that is greater than 0.",
                                            "These inputs may be opposed to one anther.  The desire to run without any fossil generators may be subverted by the requirement that 1 or more be running at all times.",
                                            "The type and name of this microgrid.",
                                            "The current minimum allowable number of running fossil generators.")
    LOGENTMGR.Prototype(ERRS.NO_LOADS) = MakePrototype(LogCategories.Warning,
                                            "{0} has no loads defined.",
                                            "There are no loads defined within the microgrid or any complex design options for the microgrid.  As such, it may be impossible for the optimizer to make sensible design recommendations",
                                            "The type and name of this microgrid.")


    ' Placeholder {1} here is the load or generator that the transformer is attached to, not the
    ' microgrid.
    LOGENTMGR.Prototype(ERRS.UNDERSIZE_TRANSFORMER) = MakePrototype(LogCategories.Warning,
                                            "{0} attached to {1} has one or more allowable specifications that are too small.",
                                            "The transformer capacity is not sufficient to pass the amount of power required for the load or generator (for at least 1 specification) to which it is attached.",
                                            "The type and name of the transformer.",
                                            "The type and name of this load or generator to which the transformer is attached.")

    LOGENTMGR.Prototype(ERRS.UNDERSIZE_LINE) = MakePrototype(LogCategories.Warning,
                                            "{0} attached to {1} has one or more allowable specifications that could be too small.",
                                            "The line capacity is not sufficient to pass the amount of power required for the load or generator (for at least 1 specification) to which it is attached.",
                                            "The type and name of the line.",
                                            "The type and name of this load or generator to which the transformer is attached.")

    ' Runs after every prototype above has been registered on the shared manager.
    LOGENTMGR.AssertEntityType(GetType(Microgrid))

  End Sub
#End Region ' "Static Constructor"

#Region "Constructor(s)"
  ''' <summary>
  ''' Delegates to the two-argument constructor with String.Empty as the name.
  ''' </summary>
  Public Sub New(s As Site)
    Me.New(s, String.Empty)
  End Sub

  ''' <summary>
  ''' Every keyed list is created, with the same arguments, before TieAllCollections runs, so that
  ''' call finds none of them Nothing.
  ''' </summary>
  Public Sub New(s As Site, name As String)
    MyBase.New(s, name)
    myLines = New UIDObservableKeyedBindingListWithUndo(Of Line)(8, SortType.Ascending)
    myNodes = New UIDObservableKeyedBindingListWithUndo(Of Node)(8, SortType.Ascending)
    myBusses = New UIDObservableKeyedBindingListWithUndo(Of Bus)(8, SortType.Ascending)
    mySwitches = New UIDObservableKeyedBindingListWithUndo(Of Switch)(8, SortType.Ascending)
    myTransformers = New UIDObservableKeyedBindingListWithUndo(Of Transformer)(8, SortType.Ascending)
    myThermLoads = New UIDObservableKeyedBindingListWithUndo(Of ThermalLoad)(8, SortType.Ascending)
    myDesOpts = New UIDObservableKeyedBindingListWithUndo(Of MicrogridDesignOption)(8, SortType.Ascending)
    myDieselTanks = New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8, SortType.Ascending)
    myPropaneTanks = New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, SortType.Ascending)
    myNecDeps = New UIDObservableKeyedBindingListWithUndo(Of MicrogridNecessitationDependency)(8, SortType.Ascending)
    myGroups = New UIDObservableKeyedBindingListWithUndo(Of MicrogridNodeGroup)(8, SortType.Ascending)
    FreezeLineNames = False
    ' Created before the constraint swap below, which adds this class's CostConstraint in place of
    ' the base one.
    myCostConstraint = New MDTModelCostConstraint(Me)
    TieAllCollections()
    UseTechnologyAreas = False

    ' A probability constraint left in Constraints by the base class is removed, so a Microgrid
    ' starts without one.
    If ProbabilityConstraint IsNot Nothing Then
      Constraints.Remove(ProbabilityConstraint)
    End If

    ' The swap happens only when the base class put a cost constraint in place. Otherwise no cost
    ' constraint is added to Constraints here.
    If MyBase.CostConstraint IsNot Nothing Then
      Constraints.Remove(MyBase.CostConstraint)
      Constraints.Add(CostConstraint)
    End If

    ' Runs last, after the collections and constraints above are ready.
    LoadDummyOption()
  End Sub

  ''' <summary>
  ''' Forwards to the overload that takes a Site, using the source's own Site. By default the copy's
  ''' UID is not copied.
  ''' </summary>
  Public Sub New(copy As Microgrid, Optional copyUID As Boolean = False) 'base copy ctor
    Me.New(copy, copy.Site, copyUID)
  End Sub

#End Region ' Constructor(s)

End Class ' Microgrid
