Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging


Partial Public Class WNTRSettings
  Inherits SiteEntity
  'This class provides configuration for the WNTR  (Water Network Tool for Resilience) engineering model (https://github.com/USEPA/WNTR).

  Public Enum ERRS
    ''' <summary>
    ''' Each member needs a prototype in the shared constructor. The names encode the rejected
    ''' range: LT is below, LT_EQ is at or below, and LT_0_PT_1 is below 0.1.
    ''' </summary>
    NO_PUMP_OFF_RULE
    NO_PUMP_ON_RULE
    VISCOSITY_LT_0
    EMIT_EXP_LT_0
    TRIALS_LT_EQ_0
    SPEC_GRAV_LT_EQ_0
    ACCURACY_LT_0
    CHECK_FREQ_LT_EQ_0
    DEMAND_MULT_LT_0
    PRESS_EXP_LT_0
    FLOW_CHANGE_LT_0
    HEAD_ERROR_LT_0
    REQ_PRESS_LT_0_PT_1
    MIN_PRESS_LT_0
    DAMP_LIMIT_LT_0
    MAX_CHECKS_LT_EQ_0
  End Enum

  ''' <summary>
  ''' Tyoe names converted to something more palatable to Epanet engineers
  ''' </summary>
  Public Enum HeadlossModelEnum
    ''' <summary>
    ''' Saved files hold the member's position, not its name, so keep HW, DW, CM in this order.
    ''' </summary>
    <[Display](Name:="Hazen-Williams", ShortName:="H-W")> <Description("The Hazen-Williams equation empirically relates the flow of water in a pipe with the physical properties of the pipe and the pressure drop caused by friction.")> HW
    <[Display](Name:="Darcy-Weisbach", ShortName:="D-W")> <Description("The Darcy–Weisbach equation empirically relates the head loss, or pressure loss, due to viscous shear forces along a given length of pipe to the average velocity of the fluid flow for an incompressible fluid.")> DW
    <[Display](Name:="Chezy-Manning", ShortName:="C-M")> <Description("A combination of Chezy's formula (for discharge and velocity) and Manning's formula (for roughness), used to calculate head loss due to friction in open channel conduits.")> CM
  End Enum

  Public Enum DemandModelEnum
    ''' <summary>
    ''' Saved files hold the member's position, so DDA must stay at 0 as the load fallback.
    ''' </summary>
    <[Display](Name:="Demand Driven Analysis", ShortName:="DDA")> <Description("The required nodal demand is assumed to be fully met regardless of the available pressure, even if it leads to physically impossible negative pressures.")> DDA
    <[Display](Name:="Pressure Dependent Analysis", ShortName:="PDA")> <Description("Simulates how water demand and flows in a water distribution system change in response to available pressure.")> PDA
  End Enum

  Public Enum ConditionOperators
    <[Display](Name:="And")> [And]
    <[Display](Name:="Or")> [Or]
    <[Display](Name:="")> NA
  End Enum

  Public Enum LinkStatusEnum
    <[Display](Name:="Open")> Open
    <[Display](Name:="Closed")> Closed
    <[Display](Name:="Active")> Active
  End Enum

  Public Enum ConditionRelationEnum
    ''' <summary>
    ''' The Display names are the comparison symbols shown to users, so edit them together with
    ''' anything that parses or prints these symbols.
    ''' </summary>
    <[Display](Name:="=")> [Is]
    <[Display](Name:="<>")> [Not]
    <[Display](Name:="<")> Below
    <[Display](Name:=">")> Above
    <[Display](Name:="<=")> LessThanOrEqual
    <[Display](Name:=">=")> GreaterThanOrEqual
  End Enum

  ''' <summary>
  ''' Define the logging constants and log base string that this class uses.  When inheriting from another model model, the entity ID
  ''' should not change, but can be specified within the derived classes EntityLogger
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WNTRSettings), False)

  ''' <summary>Property info for properties that will log events that can be undone and redone.</summary>
  Private Shared ReadOnly SPEC_GRAV_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(SPEC_GRAV_TAG, Type.EmptyTypes)
  Private Shared ReadOnly VISCOSITY_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(VISCOSITY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly TRIALS_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(TRIALS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly ACCURACY_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(ACCURACY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly CHECK_FREQ_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(CHECK_FREQ_TAG, Type.EmptyTypes)
  Private Shared ReadOnly EMIT_EXPONENT_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(EMIT_EXPONENT_TAG, Type.EmptyTypes)
  Private Shared ReadOnly HEADLOSS_MODEL_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(HEADLOSS_MODEL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly DEMAND_MODEL_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(DEMAND_MODEL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly DEMAND_MULT_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(DEMAND_MULT_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PRESSURE_EXP_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(PRESSURE_EXP_TAG, Type.EmptyTypes)
  Private Shared ReadOnly FLOW_CHANGE_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(FLOW_CHANGE_TAG, Type.EmptyTypes)
  Private Shared ReadOnly HEAD_ERROR_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(HEAD_ERROR_TAG, Type.EmptyTypes)
  Private Shared ReadOnly EMIT_BACKFLOW_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(EMIT_BACKFLOW_TAG, Type.EmptyTypes)
  Private Shared ReadOnly REQ_PRESS_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(REQ_PRESS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly MIN_PRESS_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(MIN_PRESS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly DAMP_LIMIT_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(DAMP_LIMIT_TAG, Type.EmptyTypes)
  Private Shared ReadOnly MAX_CHECKS_PROP As PropertyInfo = GetType(WNTRSettings).GetProperty(MAX_CHECKS_TAG, Type.EmptyTypes)

#Region "Serialization"
#End Region

#Region "Private Fields"
  Private _specGrav As Double = 1

  Private _viscosity As Double = 1

  ''' <summary>
  ''' The default of 40 is above the lower bound of 1 from TRIALS_LT_EQ_0.
  ''' </summary>
  Private _trials As Integer = 40

  ''' <remarks>accuracy&gt;=0; default=0.001</remarks>
  Private _accuracy As Double = 0.001

  ''' <summary>
  ''' The default of 2 satisfies the strictly positive rule of CHECK_FREQ_LT_EQ_0.
  ''' </summary>
  Private _checkFreq As Double = 2

  ''' <remarks>default=0.5</remarks>
  Private _emitExponent As Double = 0.5

  Private _headlossModel As HeadlossModelEnum = HeadlossModelEnum.HW

  Private _demandModel As DemandModelEnum = DemandModelEnum.DDA

  Private _demandMult As Double = 1

  Private _pressureExponent As Double = 0.5

  ''' <summary>
  ''' 관로 유량에 대한 tolerance 
  ''' </summary>
  Private _flowChange As Double = 0

  ''' <summary>
  ''' The default of 0 sits on the non-negative bound, as does _flowChange.
  ''' </summary>
  Private _headError As Double = 0

  Private _emitBackflow As Boolean = False

  ''' <summary>
  ''' This default equals the 0.1 lower bound, so lowering it makes a fresh object fail its own
  ''' range rule.
  ''' </summary>
  Private _requiredPressure As Double = 0.1

  Private _minimumPressure As Double = 0
  Private _dampingLimit As Double = 0
  ''' <summary>
  ''' The default of 10 satisfies the at-least-1 rule of MAX_CHECKS_LT_EQ_0.
  ''' </summary>
  Private _maxChecks As Integer = 10

#End Region

#Region "Methods - Serialization"
  'Discrete parameters first, to create other entities to reference.
  'Then entities that are referenced so they are available.

  ''' <inheritdoc />
  ''' <summary>Serializes object data into the specified <paramref name="into"/>.</summary>
  ''' <param name="typeTag">The Type Tag as recorded for this object in the Core.</param>
  ''' <param name="into">The archive node into which this object will serialize its data.</param>
  ''' <param name="forAppVersion">This object will serialize its data so that it has the greatest chance of being
  ''' imported by the specified version of the application.</param>
  ''' <param name="errLog">The error log to which messages are logged.</param>
  Public Overrides Function Serialize(typeTag As Object, into As Common.Serialization.IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' The base class writes first; every field written here must also be read by Deserialize
    ' under the same tag and copied by the copy constructor.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddDouble(SPEC_GRAV_TAG, _specGrav)
    into.AddDouble(VISCOSITY_TAG, _viscosity)
    into.AddInt32(TRIALS_TAG, _trials)
    into.AddDouble(ACCURACY_TAG, _accuracy)
    into.AddDouble(CHECK_FREQ_TAG, _checkFreq)
    into.AddDouble(EMIT_EXPONENT_TAG, _emitExponent)
    ' Enums are written by their integer position (HW=0, DW=1, CM=2), so members must only be
    ' added at the end or existing files will load as a different model.
    into.AddInt32(HEADLOSS_MODEL_TAG, _headlossModel)
    into.AddInt32(DEMAND_MODEL_TAG, _demandModel)
    into.AddDouble(DEMAND_MULT_TAG, _demandMult)
    into.AddDouble(PRESSURE_EXP_TAG, _pressureExponent)
    into.AddDouble(FLOW_CHANGE_TAG, _flowChange)
    into.AddDouble(HEAD_ERROR_TAG, _headError)
    into.AddBoolean(EMIT_BACKFLOW_TAG, _emitBackflow)
    into.AddDouble(REQ_PRESS_TAG, _requiredPressure)
    into.AddDouble(MIN_PRESS_TAG, _minimumPressure)
    into.AddDouble(DAMP_LIMIT_TAG, _dampingLimit)
    into.AddInt32(MAX_CHECKS_TAG, _maxChecks)

    Return errLog
  End Function

  ''' <inheritdoc />
  ''' <summary>
  ''' Deserializes object data from the specified <paramref name="from"/>.
  ''' <para/>It should be implemented as "MyBase.Deserialize()" immediately after verification of being passed an entity (not a reference).
  ''' <para/>It should be implemented at the end of the derived class' Deserialize() method.
  ''' </summary>
  ''' <param name="typeTag">The Type Tag as recorded for this object in the Core.</param>
  ''' <param name="from">The archive node tree structure from which this object will deserialize its state.</param>
  ''' <param name="forAppVersion">The version of the application for which this object should deserialize its data.  
  ''' Serialization code can/should handle older file formats.</param>
  ''' <param name="errLog">The error log to which messages are logged.</param>
  Public Overrides Function Deserialize(typeTag As Object, from As Common.Serialization.IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' The base state is read first, as in Serialize, so StringID is available for the log
    ' entries written by the extract calls below.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Each fallback must equal the field initializer, so a file without the tag loads the same
    ' value a new object starts with. Keep the tag, the initializer and this fallback in step.
    _specGrav = Common.Serialization.UtilFuncs.ExtractDouble(from, SPEC_GRAV_TAG, 1.0, errLog, StringID, "")
    _viscosity = Common.Serialization.UtilFuncs.ExtractDouble(from, VISCOSITY_TAG, 1.0, errLog, StringID, "")
    _trials = Common.Serialization.UtilFuncs.ExtractInt32(from, TRIALS_TAG, 40, errLog, StringID, "")
    _accuracy = Common.Serialization.UtilFuncs.ExtractDouble(from, ACCURACY_TAG, 0.001, errLog, StringID, "")
    _checkFreq = Common.Serialization.UtilFuncs.ExtractDouble(from, CHECK_FREQ_TAG, 2.0, errLog, StringID, "")
    _emitExponent = Common.Serialization.UtilFuncs.ExtractDouble(from, EMIT_EXPONENT_TAG, 0.5, errLog, StringID, "")

    ' The stored integer is cast with no range check, so an unknown value gives a
    ' HeadlossModelEnum with no named member. The fallback 0 is HW because HW is the first
    ' member, so reordering the enum changes both saved files and this default.
    _headlossModel = CType(Common.Serialization.UtilFuncs.ExtractInt32(from, HEADLOSS_MODEL_TAG, 0, errLog, StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.HeadlossModelEnum)(WNTRSettings.HeadlossModelEnum.HW, "Name")), WNTRSettings.HeadlossModelEnum)
    ' The same applies here: the fallback 0 is DDA as the first member, and an out-of-range
    ' stored integer is cast without a check.
    _demandModel = CType(Common.Serialization.UtilFuncs.ExtractInt32(from, DEMAND_MODEL_TAG, 0, errLog, StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.DemandModelEnum)(WNTRSettings.DemandModelEnum.DDA, "Name")), WNTRSettings.DemandModelEnum)

    _demandMult = Common.Serialization.UtilFuncs.ExtractDouble(from, DEMAND_MULT_TAG, 1.0, errLog, StringID, "")
    _pressureExponent = Common.Serialization.UtilFuncs.ExtractDouble(from, PRESSURE_EXP_TAG, 0.5, errLog, StringID, "")
    _flowChange = Common.Serialization.UtilFuncs.ExtractDouble(from, FLOW_CHANGE_TAG, 0, errLog, StringID, "")
    _headError = Common.Serialization.UtilFuncs.ExtractDouble(from, HEAD_ERROR_TAG, 0, errLog, StringID, "")
    _emitBackflow = Common.Serialization.UtilFuncs.ExtractBoolean(from, EMIT_BACKFLOW_TAG, False, errLog, StringID, "")
    _requiredPressure = Common.Serialization.UtilFuncs.ExtractDouble(from, REQ_PRESS_TAG, 0.1, errLog, StringID, "")
    _minimumPressure = Common.Serialization.UtilFuncs.ExtractDouble(from, MIN_PRESS_TAG, 0.0, errLog, StringID, "")
    _dampingLimit = Common.Serialization.UtilFuncs.ExtractDouble(from, DAMP_LIMIT_TAG, 0.0, errLog, StringID, "")
    _maxChecks = Common.Serialization.UtilFuncs.ExtractInt32(from, MAX_CHECKS_TAG, 10, errLog, StringID, "")

    Return errLog
  End Function

  ''' <inheritdoc />
  ''' <summary>This should be used after deserialization to tie up any loose references.</summary>
  Public Overrides Sub ResolveAllReferences()
    'base incorporates super class references that should be done first.
    MyBase.ResolveAllReferences()
    ' The base references are resolved first, and the rules afterwards, so a rule that refers to
    ' base-level entities finds them already tied.
    Common.Entities.UtilFuncs.ResolveAllReferences(myRules)
  End Sub

#End Region

  ''' <summary>
  ''' This assigns directly with no range check; the ERRS messages give the accepted ranges
  ''' (emitter exponent &gt;= 0).
  ''' </summary>
  Protected Sub ResetEmitterExponent(emitCoeff As Double)
    _emitExponent = emitCoeff
  End Sub
  ''' <summary>
  ''' Change the Check Frequency value. It must be a strictly positive value.
  ''' </summary>
  ''' <param name="checkFreq"> Check Frequency must be greater than zero.</param>
  Protected Sub ResetCheckFrequency(checkFreq As Double)
    ' No check here; values <= 0 are what CHECK_FREQ_LT_EQ_0 reports.
    _checkFreq = checkFreq
  End Sub
  ''' <summary>
  ''' Change the Specific Gravty value. It must be greater than zero.
  ''' </summary>
  ''' <param name="specGrav">Specific Gravty must be greater than zero.</param>
  Protected Sub ResetSpecificGravity(specGrav As Double)
    ' No check here; values <= 0 are what SPEC_GRAV_LT_EQ_0 reports.
    _specGrav = specGrav
  End Sub
  ''' <summary>
  ''' Change the Accuracy value. It must be non-negative.
  ''' </summary>
  ''' <param name="accuracy">Accuracy must be non-negative.</param>
  Protected Sub ResetAccuracy(accuracy As Double)
    ' No check here; negative values are what ACCURACY_LT_0 reports.
    _accuracy = accuracy
  End Sub
  ''' <summary>
  ''' Change the Viscosity value. It must be non-negative value.
  ''' </summary>
  ''' <param name="visc">Viscosity must be greater than or equal to zero.</param>
  Protected Sub ResetViscosity(visc As Double)
    ' No check here; negative values are what VISCOSITY_LT_0 reports.
    _viscosity = visc
  End Sub
  ''' <summary>
  ''' Change the Number of Trials value. It must be a strictly positive value.
  ''' </summary>
  ''' <param name="trials">Number of Trials must be  a strictly positive value.</param>
  Protected Sub ResetTrials(trials As Integer)
    ' No check here; values <= 0 are what TRIALS_LT_EQ_0 reports.
    _trials = trials
  End Sub
  ''' <summary>
  ''' Change the Headloss Model value. It must be H-W, D-W and C-M value.
  ''' </summary>
  ''' <param name="hm">BR property value</param>
  Protected Sub ResetHeadlossModel(hm As HeadlossModelEnum)
    _headlossModel = hm
  End Sub
  ''' <summary>
  ''' Change the Demand Model value. It must be DDA and PDA.value It must be DDA and PDA value.
  ''' </summary>
  ''' <param name="dm">BR property value</param>
  Protected Sub ResetDemandModel(dm As DemandModelEnum)
    _demandModel = dm
  End Sub
  ''' <summary>
  ''' Change the Demand Multiplier value. It must be non-negative.
  ''' </summary>
  ''' <param name="dm">Demand Multiplier must be non-negative.</param>
  Protected Sub ResetDemandMultiplier(dm As Double)
    ' No check here; negative values are what DEMAND_MULT_LT_0 reports.
    _demandMult = dm
  End Sub
  ''' <summary>
  ''' Change the Pressure Exponent value. It must be non-negative.
  ''' </summary>
  ''' <param name="pe">Pressure Exponent must be greater than or equal to zero.</param>
  Protected Sub ResetPressureExponent(pe As Double)
    ' No check here; negative values are what PRESS_EXP_LT_0 reports.
    _pressureExponent = pe
  End Sub
  ''' <summary>
  ''' Change the Flow Change value. it must be non-negative.
  ''' </summary>
  ''' <param name="fc">Flow Change must be non-negative</param>
  Protected Sub ResetFlowChange(fc As Double)
    ' No check here; negative values are what FLOW_CHANGE_LT_0 reports.
    _flowChange = fc
  End Sub
  ''' <summary>
  ''' Change the Head Error value. It must be non-negative.
  ''' </summary>
  ''' <param name="he">Head Error must be greater than or equal to zero.</param>
  Protected Sub ResetHeadError(he As Double)
    ' No check here; negative values are what HEAD_ERROR_LT_0 reports.
    _headError = he
  End Sub
  ''' <summary>
  ''' Change the Emitter Backflow value. It must be true or false.
  ''' </summary>
  ''' <param name="eb">BR property value</param>
  Protected Sub ResetEmitterBackflow(eb As Boolean)
    _emitBackflow = eb
  End Sub
  ''' <summary>
  ''' Change the Required Pressure value. It must be greater than or equal to 0.1.
  ''' </summary>
  ''' <param name="rp">Required Pressure must be greater than or equal to 0.1.</param>
  Protected Sub ResetRequiredPressure(rp As Double)
    ' No check here; values below 0.1 are what REQ_PRESS_LT_0_PT_1 reports.
    _requiredPressure = rp
  End Sub
  ''' <summary>
  ''' Change the Minimum Pressure value. It must be non-negative.
  ''' </summary>
  ''' <param name="mp">Minimum Pressure must be non-negative.</param>
  Protected Sub ResetMinimumPressure(mp As Double)
    ' No check here; negative values are what MIN_PRESS_LT_0 reports.
    _minimumPressure = mp
  End Sub
  ''' <summary>
  ''' Change the Damping Limit value. It must be non-negative.
  ''' </summary>
  ''' <param name="dl">Damping Limit must be non-negative.</param>
  Protected Sub ResetDampingLimit(dl As Double)
    ' No check here; negative values are what DAMP_LIMIT_LT_0 reports.
    _dampingLimit = dl
  End Sub
  ''' <summary>
  ''' Change the Maximum Checks value. It must be a strictly positive value.
  ''' </summary>
  ''' <param name="mc">Maximum Checks must be greater than or equal to 1.</param>
  Protected Sub ResetMaximumChecks(mc As Integer)
    ' No check here; values <= 0 are what MAX_CHECKS_LT_EQ_0 reports.
    _maxChecks = mc
  End Sub

  Private Shared Function AllPropCompare(o1 As WNTRSettings, o2 As WNTRSettings) As Boolean
    ' This compares only the scalar settings. Rules and base-class state are ignored. Doubles
    ' are compared exactly, so 0.1 computed two ways may differ, and a NaN field never compares
    ' equal.
    Return o1._specGrav = o2._specGrav AndAlso
        o1._viscosity = o2._viscosity AndAlso
        o1._trials = o2._trials AndAlso
        o1._accuracy = o2._accuracy AndAlso
        o1._checkFreq = o2._checkFreq AndAlso
        o1._emitExponent = o2._emitExponent AndAlso
        o1._headlossModel = o2._headlossModel AndAlso
        o1._demandModel = o2._demandModel AndAlso
        o1._demandMult = o2._demandMult AndAlso
        o1._pressureExponent = o2._pressureExponent AndAlso
        o1._flowChange = o2._flowChange AndAlso
        o1._headError = o2._headError AndAlso
        o1._emitBackflow = o2._emitBackflow AndAlso
        o1._requiredPressure = o2._requiredPressure AndAlso
        o1._minimumPressure = o2._minimumPressure AndAlso
        o1._dampingLimit = o2._dampingLimit AndAlso
        o1._maxChecks = o2._maxChecks
  End Function ' AllPropCompare

  ''' <summary>
  ''' Find the rule (ON) for a specific pump.
  ''' </summary>
  ''' <param name="forPump">The pump of interest</param>
  Private Function FindOnRule(forPump As WaterPump) As WaterRule
    ' An "on" rule is one whose true actions set STATUS to Open; Active is never treated as on.
    Return FindStatusRule(forPump, LinkStatusEnum.Open)

  End Function

  ''' <summary>
  ''' Find the rule (OFF) for a specific pump.
  ''' </summary>
  ''' <param name="forPump">The pump of interest</param>
  Private Function FindOffRule(forPump As WaterPump) As WaterRule
    ' An "off" rule is one whose true actions set STATUS to Closed.
    Return FindStatusRule(forPump, LinkStatusEnum.Closed)

  End Function

  ''' <summary>
  ''' Find a Status rule for a specific pump and user specified status value.
  ''' </summary>
  ''' <param name="forPump">The pump of interest</param>
  ''' <param name="status">The link status of interest</param>
  Private Function FindStatusRule(forPump As WaterPump, status As LinkStatusEnum) As WaterRule
    ' The first matching rule in collection order is returned, and the list is kept in ascending
    ' order, so with several rules for one pump only that first one is found.
    For Each existingRule As WaterRule In myRules
      For Each action As WaterAction In existingRule.TrueActions
        ' Target is compared by reference with Is, so a separate pump object with the same
        ' identity does not match. Value.Equals on a boxed enum only matches a value of the same
        ' enum type, not its integer.
        If (action.Target Is forPump) AndAlso
            (action.Attribute IsNot Nothing) AndAlso (action.Attribute.StringID = "STATUS") AndAlso
            (action.Value IsNot Nothing) AndAlso (action.Value.Equals(status)) Then
          Return existingRule
        End If
      Next
    Next

    ' Nothing means no rule sets this pump to the given status; the NO_PUMP_ON_RULE and
    ' NO_PUMP_OFF_RULE messages describe that case.
    Return Nothing
  End Function

  ''' <summary>
  ''' Any object that has collections that it controls must set the references between parent and child collections in this
  ''' method.  It may also need to set references between objects not in the same collection.  It should plan on being called
  ''' multiple times during the undo and redo process due to certain actions that may change some values to their defaults.
  ''' </summary>
  Private Sub TieAllCollections()


  End Sub

  ''' <summary>
  ''' Duplicate every item in a ReadOnlyCollection and tie them and their children together.
  ''' </summary>
  Private Sub DuplicateAll(Of ET As {IEntity, IWaterEntity})(from As Common.Collections.IReadOnlyCollection(Of ET), into As IKeyedCollection(Of Guid, ET), copyUID As Boolean)

  End Sub

#Region "Constructors"
  Shared Sub New()
    ' Every ERRS member gets a prototype here; adding a member to ERRS needs a matching line.
    ' {0} is filled with the value described by the string array.
    LOGENTMGR.Prototype(ERRS.NO_PUMP_OFF_RULE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "There is no rule defined that can turn off {0}.", "This means that short of power outages or failures (wearout or fragility), there will be no way to shut this pump down.  This may cause problems in the water network as it is typical to need to shut pumps down under some system conditions (full tanks and low demand for example).", New String() {"The type and name of the pump for which there is no off rule."})
    ' Missing pump rules are logged as warnings, while the range checks below are errors.
    LOGENTMGR.Prototype(ERRS.NO_PUMP_ON_RULE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "There is no rule defined that can turn on {0}.", "This means that if for any reason this pump gets shut off (wearout failure, power outage, rule), it cannot be turned back on.  This may not be what you expect or desire.", New String() {"The type and name of the pump for which there is no off rule."})
    LOGENTMGR.Prototype(ERRS.VISCOSITY_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative viscosity.", "Viscosity values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.EMIT_EXP_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a negative emitter exponent.", "Emitter exponent values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.TRIALS_LT_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a trials value less than or equal to 0.", "There must be allowed at least 1 trial, typically more.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.SPEC_GRAV_LT_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a specific gravity value less than or equal to 0.", "Specific gravity must be a strictly positive value.", New String() {"The type of this settings object."})
    ' The check is "less than 0", so an accuracy of exactly 0 is accepted, matching the remarks
    ' on _accuracy.
    LOGENTMGR.Prototype(ERRS.ACCURACY_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have an accuracy value less than 0.", "Accuracy must be a strictly positive value.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.CHECK_FREQ_LT_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a check frequency value less than or equal to 0.", "Check frequency must be a strictly positive value.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.DEMAND_MULT_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a demand multiplier value less than 0.", "The demand multiplier must be non-negative.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.PRESS_EXP_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a pressure exponent value less than 0.", "The pressure exponent must be non-negative.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.FLOW_CHANGE_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a flow change value less than 0.", "The flow change must be non-negative.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.HEAD_ERROR_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a head error value less than 0.", "The head error must be non-negative.", New String() {"The type of this settings object."})
    ' The bound is 0.1 inclusive, so the default _requiredPressure of 0.1 sits exactly on the
    ' limit.
    LOGENTMGR.Prototype(ERRS.REQ_PRESS_LT_0_PT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a required pressure value less than 0.1.", "The required pressure must be greater than or equal to 0.1.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.MIN_PRESS_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a minimum pressure value less than 0.", "The minimum pressure must be non-negative.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.DAMP_LIMIT_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a damping limit value less than 0.", "The damping limit must be non-negative.", New String() {"The type of this settings object."})
    LOGENTMGR.Prototype(ERRS.MAX_CHECKS_LT_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot have a maximum checks value less than or equal to 0.", "The maximum checks value must be a positive integer.", New String() {"The type of this settings object."})
    ' This runs after all prototypes are set, once per type, before any instance is built.
    LOGENTMGR.AssertEntityType(GetType(WNTRSettings))
  End Sub

  ''' <summary>
  ''' Creates a new data reference object (not registered) that has every possible setting set to default values.
  ''' </summary>
  Public Sub New()
    ' Without a site the settings belong to no site until one is assigned elsewhere.
    Me.New(Nothing, "Water Network Controller Settings")
  End Sub

  ''' <summary>
  ''' Creates a new data reference object (not registered) that has every possible setting set to default values.
  ''' </summary>
  ''' <param name="forSite">The site to which this settings belongs.</param>
  Public Sub New(forSite As Site)
    Me.New(forSite, "Water Network Controller Settings")
  End Sub
  ''' <summary>
  ''' Creates a new data reference object (not registered) that has the specified name
  ''' and every other possible setting set to default values.
  ''' </summary>
  ''' <param name="forSite">The site to which this settings belongs.</param>
  ''' <param name="name">The name of the water network settings.</param>
  Public Sub New(forSite As Site, name As String)
    MyBase.New(forSite, name, True, True)
    ' The collection starts with capacity 8 and sorted ascending. This order decides which rule
    ' FindStatusRule returns first.
    myRules = New UIDObservableKeyedBindingListWithUndo(Of WaterRule)(8, SortType.Ascending)
    ' myRules must exist before this call so the tie step sees the collection.
    TieAllCollections()
  End Sub

  ''' <summary>
  ''' Copy constructor for data reference object and all its children, but it does not register the newly created object and its children,
  ''' allowing previously registered objects to be replaced by this reference.
  ''' </summary>
  ''' <param name="copy">The WNTRSettings object to copy.</param>
  ''' <param name="copyUID">Indicates if unique IDs should be carried over from the source.</param>
  Public Sub New(copy As WNTRSettings, Optional copyUID As Boolean = False)
    ' The copy stays on the source's site; use the overload with forSite to move it.
    Me.New(copy, copy.Site, copyUID)
  End Sub
  ''' <summary>
  ''' Copy constructor for data reference object and all its children, but it does not register the newly created object and its children,
  ''' allowing previously registered objects to be replaced by this reference.
  ''' </summary>
  ''' <param name="copy">The WNTRSettings object to copy.</param>
  ''' <param name="forSite">The site to which the new settings will belong.</param>
  ''' <param name="copyUID">Indicates if unique IDs should be carried over from the source.</param>
  Public Sub New(copy As WNTRSettings, forSite As Site, Optional copyUID As Boolean = False)
    MyBase.New(copy, forSite, copyUID)
    ' A new empty collection is made rather than sharing copy.myRules, so edits to one object's
    ' rules do not touch the other's.
    myRules = New UIDObservableKeyedBindingListWithUndo(Of WaterRule)(8, SortType.Ascending)

    'else this copy will not be tied correctly
    TieAllCollections()

    ' copyUID is passed through so the duplicated rules keep or renew their IDs consistently
    ' with this object.
    DuplicateAll(copy.myRules, myRules, copyUID)

    'copy over the internal variable from the old to the new
    _specGrav = copy._specGrav
    ' Every private field must be listed here; a field left out keeps its initializer value in
    ' the copy instead of the source value.
    _viscosity = copy._viscosity
    _trials = copy._trials
    _accuracy = copy._accuracy
    _checkFreq = copy._checkFreq
    _emitExponent = copy._emitExponent
    _headlossModel = copy._headlossModel
    _demandModel = copy._demandModel
    _demandMult = copy._demandMult
    _pressureExponent = copy._pressureExponent
    _flowChange = copy._flowChange
    _headError = copy._headError
    _emitBackflow = copy._emitBackflow
    _requiredPressure = copy._requiredPressure
    _minimumPressure = copy._minimumPressure
    _dampingLimit = copy._dampingLimit
    _maxChecks = copy._maxChecks


  End Sub
#End Region

End Class

''' <summary>
''' Site level engineering model resource for the simple hydro model engineering model.
''' </summary>
''' <seealso cref="SiteDataResource" />
<Common.Util.TypeName("hydro resource")>
Public Class HydroResource
  Inherits SiteDataResource

#Region "Properties"

  ''' <summary>Gets the name of this type formatted for the UI (contains no '_' and spaces between Pascal case).</summary>
  ''' <value>A string.</value>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' The name comes from the TypeName attribute on this class, so edit that attribute rather
      ' than this getter to change the UI text.
      Return Common.Util.UtilFuncs.GetTypeName(Of HydroResource)(Me, "Name")
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Creates a new site data resource for Hy model that has every possible setting set to default values.
  ''' </summary>
  Public Sub New()
    ' An empty name is passed on as is; the base constructor decides how it is shown.
    Me.New(String.Empty)
  End Sub
  ''' <summary>
  ''' Creates a new data resource for Hy model that has every possible setting set to default values.
  ''' </summary>
  ''' <param name="name">The name of the site data resource.</param>
  Public Sub New(name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>
  ''' Copy constructor for data reference object and all its children, but it does not register the newly created object and its children,
  ''' allowing previously registered objects to be replaced by this reference.
  ''' </summary>
  ''' <param name="copy">The HydroResource object to copy.</param>
  ''' <param name="copyUID">Indicates if unique IDs should be carried over from the source.</param>
  Public Sub New(copy As HydroResource, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub

#End Region

End Class
