' Validates, compares, serializes and clones a battery entity whose energy and power sides each
' carry costs, a lifetime and capacity limits, along with charge, discharge, decay, minimum-charge
' and power-to-energy settings. Each rule lives in a Test method that judges a candidate value.
' The matching Check method feeds it the stored field, and VerifyUsability runs the Check methods
' into one log after the base class's own checks. The Changing event handlers run the same Test
' methods on a proposed new value so the change can be cancelled. Equality and serialization cover
' the same eighteen fields after deferring to the base class, and turning off purchase permission
' also clears the must-purchase flag.
Partial Public Class MSCBattery
    Inherits MSCEntity


#Region "Logging"
#End Region

#Region "Serialization Fields"

    'Energy characteristics

    'Power characteristics

#End Region

#Region "General Costs"
#End Region


#Region "Energy Fields"
    '       Fields

#End Region

#Region "Power Fields"

    '       Fields

#End Region

#Region "Methods"

#Region "Error Checking"

    ' Power Min and Max Purchases
    Public Overridable Function TestPowerMinPurchase(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' errLog is optional and may arrive as Nothing; ValidateLog runs on it before any entry is
        ' added, and the same reference is returned so callers can pass it on to further checks.
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)

        'value should be nonnegative
        If (potential < 0.0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERMINPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        'must be consistent with whether it has to be purchased
        If (potential = 0.0 AndAlso MustPurchase) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.MUST_PURCHASE_0_MIN, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        ' The two rules are checked independently: -2.0 logs only the negative entry, 0.0 with
        ' MustPurchase set logs the must-purchase entry, and 5.0 logs nothing.
        Return errLog
    End Function

    ''' <summary>
    ''' Compares the stored capacities through their properties rather than a candidate value, so it
    ''' only works as a whole-object check; equal bounds, e.g. min 10 and max 10, pass.
    ''' </summary>
    Public Overridable Function CheckPowerMinMaxPurchase(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)

        'max should not be below min
        If (PowerMaxCapacity < PowerMinCapacity) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERMIN_GT_POWERMAX, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        Return errLog
    End Function


    ' Charging Efficiency
    Public Overridable Function CheckChargingEfficiency(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Check and Test pairs split the work: the Check method passes the stored
        ' charging-efficiency field, while the same Test method is reused by the change handler
        ' with a proposed value.
        Return TestChargingEfficiency(_flowBatteryEffCharge, errLog)
    End Function

    ''' <summary>
    ''' Accepts the closed range 0 to 1: 0 and 1 pass, -0.1 logs the below-zero entry and 1.2 logs
    ''' the above-one entry; at most one of the two can fire for a given value.
    ''' </summary>
    Public Overridable Function TestChargingEfficiency(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)

        'value should be nonnegative    
        If (potential < 0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.CHARGINGEFF_LT_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        'value should be at most one   
        If (potential > 1) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.CHARGINGEFF_GT_1, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ' Discharging Efficiency
    Public Overridable Function CheckDischargingEfficiency(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Validates the stored discharge efficiency with the same test the change handler uses.
        Return TestDischargingEfficiency(_flowBatteryEffDischarge, errLog)

    End Function

    ''' <summary>
    ''' Same closed 0 to 1 range as charging efficiency, but with its own error identifiers so the
    ''' two are reported separately.
    ''' </summary>
    Public Overridable Function TestDischargingEfficiency(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        'value should be nonnegative
        If (potential < 0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.DISCHARGINGEFF_LT_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        'value should be at most one   
        If (potential > 1) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.DISCHARGINGEFF_GT_1, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ' Charge Lost
    Public Overridable Function CheckChargeLost(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The charge-lost rule is checked against the stored decay field.
        Return TestChargeLost(_flowBatteryEffDecay, errLog)
    End Function

    ''' <summary>
    ''' Decay is treated as a fraction from 0 to 1; the deserialized fallback of 0.0 passes.
    ''' </summary>
    Public Overridable Function TestChargeLost(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        'value should be nonnegative
        If (potential < 0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.CHARGELOST_LT_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        'value should be at most one   
        If (potential > 1) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.CHARGELOST_GT_1, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ' Minimum state of charge
    Public Overridable Function CheckMinStateOfCharge(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Checks the stored minimum state of charge.
        Return TestMinStateOfCharge(_flowBatteryMinStateOfCharge, errLog)
    End Function

    ''' <summary>
    ''' Also a 0 to 1 fraction; both 0.0 (the deserialized fallback) and 1.0 pass.
    ''' </summary>
    Public Overridable Function TestMinStateOfCharge(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        'value should be nonnegative
        If (potential < 0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.MINSTATEOFCHARGE_LT_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        'value should be at most one   
        If (potential > 1) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.MINSTATEOFCHARGE_GT_1, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ' Power Energy Ratio
    Public Overridable Function CheckPowerEnergyRatio(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Checks the stored power-to-energy ratio.
        Return TestPowerEnergyRatio(_powerEnergyRatio, errLog)
    End Function

    ''' <summary>
    ''' Unlike the fraction checks, zero is rejected here because the test is &lt;= 0, so 0.0 logs
    ''' an entry while 0.001 and the deserialized fallback 1.0 pass; there is no upper bound.
    ''' </summary>
    Public Overridable Function TestPowerEnergyRatio(ByVal potential As Double, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        'value should be positive
        If (potential <= 0) Then Call LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERENERGYRATIO_LTE_0, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        Return errLog
    End Function

    ' Must Purchase
    Public Overridable Function CheckMustPurchase(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Checks the stored must-purchase flag against the current allow-purchase field.
        Return TestMustPurchase(_mustPurchase, errLog)
    End Function

    ''' <summary>
    ''' Only one combination fails: must-purchase True while _allowPurchase is False. A value of
    ''' False always passes, and the allow-purchase change handler relies on that.
    ''' </summary>
    Public Overridable Function TestMustPurchase(ByVal potential As Boolean, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        If (potential AndAlso Not _allowPurchase) Then
            Call LOGENTMGR.AddEntryIf(Of String)(ERRS.MUST_PURCHASE_NO_ALLOW, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If
        Return errLog
    End Function
#End Region


#Region "Log Entry and serialization"

    ''' <summary>
    ''' errLog is replaced by the log the base class returns. Every check below then adds to that
    ''' same log and its return value is dropped, so entries appear in this order: base, energy,
    ''' power, the four fraction checks, ratio, must-purchase.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log


        errLog = MyBase.VerifyUsability(errLog)
        'energy
        Call CheckEnergyFixedCost(errLog)
        Call CheckEnergyVariableCost(errLog)
        Call CheckEnergyMaintCost(errLog)
        Call CheckEnergyLifetime(errLog)
        Call CheckEnergyMaxPurchase(errLog)

        'power
        Call CheckPowerFixedCost(errLog)
        Call CheckPowerVariableCost(errLog)
        Call CheckPowerMaintCost(errLog)
        Call CheckPowerLifetime(errLog)
        Call CheckPowerMinPurchase(errLog)
        Call CheckPowerMaxPurchase(errLog)
        ' The min/max relation is checked after each bound on its own, so a pair such as min 5,
        ' max 3 gets its own entry even when neither bound alone is flagged.
        Call CheckPowerMinMaxPurchase(errLog)

        ' Each of these four reads its stored field and forwards it to the Test method that the
        ' change handlers also use.
        Call CheckChargingEfficiency(errLog)
        Call CheckDischargingEfficiency(errLog)
        Call CheckChargeLost(errLog)
        Call CheckMinStateOfCharge(errLog)

        Call CheckPowerEnergyRatio(errLog)
        ' Placed last; it depends on both purchase flags.
        Call CheckMustPurchase(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Appends the base class's prototypes before this class's own, so a caller building one list
    ''' gets both sets.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        Call MyBase.GetEntryPrototypes(into)
        Call into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shared, so registration can happen before any battery exists; MSCEntity's entries are
    ''' registered first, then this class's.
    ''' </summary>
    Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As Common.Logging.LogEntryRegistry(Of Integer, String))
        MSCEntity.RegisterAllLogEntries(reg)
        Call LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region
#Region "Notes to To-Dos"

    ' Checks if any part of notes are such that they must be converted to todos
    Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        ' Delegates to the entity-level notes scan with the same log and case flag; case is
        ' ignored unless the caller passes False.
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

#End Region

#Region "Equality-Cloning"

    ''' <summary>
    ''' Copies through the copy constructor; copyUID is passed through unchanged and defaults to
    ''' False.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New MSCBattery(Me, copyUID)
    End Function

    ''' <summary>
    ''' Variant that also hands the target sizing capability to the copy constructor.
    ''' </summary>
    Public Overloads Overrides Function Clone(forMG As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity
        Return New MSCBattery(Me, forMG, copyUID)
    End Function

    ''' <summary>
    ''' Short-circuits on the same reference and returns False for Nothing or a non-battery.
    ''' Otherwise it defers to the = operator, which compares the base entity and then every battery
    ''' field.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then Return True
        Dim o As MSCBattery = TryCast(obj, MSCBattery)
        ' Me = o runs the custom operator defined below, not reference equality.
        Return o IsNot Nothing AndAlso Me = o
    End Function

    ''' <summary>
    ''' The base class compares its part using idMap, and then the battery fields are compared
    ''' exactly with =. On Double a NaN field never equals itself, so two distinct objects holding
    ''' NaN compare unequal.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If (other Is Me) Then Return True
        Dim o As MSCBattery = TryCast(other, MSCBattery)
        If (o Is Nothing) Then Return False
        If (Not MyBase.Equals(other, idMap)) Then Return False
        Return o._allowPurchase = Me._allowPurchase AndAlso
               o._mustPurchase = Me._mustPurchase AndAlso
               o._energyMaxCapacity = Me._energyMaxCapacity AndAlso
               o._energyLifetime = Me._energyLifetime AndAlso
               o._energyFixedCost = Me._energyFixedCost AndAlso
               o._energyFixedMaintenance = Me._energyFixedMaintenance AndAlso
               o._energyVariableCost = Me._energyVariableCost AndAlso
               o._powerMaxCapacity = Me._powerMaxCapacity AndAlso
               o._powerMinCapacity = Me._powerMinCapacity AndAlso
               o._powerLifetime = Me._powerLifetime AndAlso
               o._powerFixedCost = Me._powerFixedCost AndAlso
               o._powerFixedMaintenance = Me._powerFixedMaintenance AndAlso
               o._powerVariableCost = Me._powerVariableCost AndAlso
               o._flowBatteryEffCharge = Me._flowBatteryEffCharge AndAlso
               o._flowBatteryEffDischarge = Me._flowBatteryEffDischarge AndAlso
               o._flowBatteryEffDecay = Me._flowBatteryEffDecay AndAlso
               o._flowBatteryMinStateOfCharge = Me._flowBatteryMinStateOfCharge AndAlso
               o._powerEnergyRatio = Me._powerEnergyRatio
    End Function

    ''' <summary>
    ''' Same field list as the idMap overload, but the base part is compared with NonGUIDEquals
    ''' instead of an idMap.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True
        Dim o As MSCBattery = TryCast(other, MSCBattery)
        If (o Is Nothing) Then Return False
        If (Not MyBase.NonGUIDEquals(other)) Then Return False
        Return o._allowPurchase = Me._allowPurchase AndAlso
               o._mustPurchase = Me._mustPurchase AndAlso
               o._energyMaxCapacity = Me._energyMaxCapacity AndAlso
               o._energyLifetime = Me._energyLifetime AndAlso
               o._energyFixedCost = Me._energyFixedCost AndAlso
               o._energyFixedMaintenance = Me._energyFixedMaintenance AndAlso
               o._energyVariableCost = Me._energyVariableCost AndAlso
               o._powerMaxCapacity = Me._powerMaxCapacity AndAlso
               o._powerMinCapacity = Me._powerMinCapacity AndAlso
               o._powerLifetime = Me._powerLifetime AndAlso
               o._powerFixedCost = Me._powerFixedCost AndAlso
               o._powerFixedMaintenance = Me._powerFixedMaintenance AndAlso
               o._powerVariableCost = Me._powerVariableCost AndAlso
               o._flowBatteryEffCharge = Me._flowBatteryEffCharge AndAlso
               o._flowBatteryEffDischarge = Me._flowBatteryEffDischarge AndAlso
               o._flowBatteryEffDecay = Me._flowBatteryEffDecay AndAlso
               o._flowBatteryMinStateOfCharge = Me._flowBatteryMinStateOfCharge AndAlso
               o._powerEnergyRatio = Me._powerEnergyRatio
    End Function

    ''' <summary>
    ''' Reference equality comes first and also covers two Nothing operands. The casts to Entity
    ''' make the base type's = operator compare the inherited state, and then the eighteen battery
    ''' fields are compared in the same order as the Equals overloads. A new field has to be added
    ''' here, in both Equals overloads, in Serialize and in Deserialize.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As MSCBattery, ByVal o2 As MSCBattery) As Boolean
        If (o1 Is o2) Then Return True
        If (Not (CType(o1, Common.Entities.Entity) = CType(o2, Common.Entities.Entity))) Then Return False
        Return o1._allowPurchase = o2._allowPurchase AndAlso
               o1._mustPurchase = o2._mustPurchase AndAlso
               o1._energyMaxCapacity = o2._energyMaxCapacity AndAlso
               o1._energyLifetime = o2._energyLifetime AndAlso
               o1._energyFixedCost = o2._energyFixedCost AndAlso
               o1._energyFixedMaintenance = o2._energyFixedMaintenance AndAlso
               o1._energyVariableCost = o2._energyVariableCost AndAlso
               o1._powerMaxCapacity = o2._powerMaxCapacity AndAlso
               o1._powerMinCapacity = o2._powerMinCapacity AndAlso
               o1._powerLifetime = o2._powerLifetime AndAlso
               o1._powerFixedCost = o2._powerFixedCost AndAlso
               o1._powerFixedMaintenance = o2._powerFixedMaintenance AndAlso
               o1._powerVariableCost = o2._powerVariableCost AndAlso
               o1._flowBatteryEffCharge = o2._flowBatteryEffCharge AndAlso
               o1._flowBatteryEffDischarge = o2._flowBatteryEffDischarge AndAlso
               o1._flowBatteryEffDecay = o2._flowBatteryEffDecay AndAlso
               o1._flowBatteryMinStateOfCharge = o2._flowBatteryMinStateOfCharge AndAlso
               o1._powerEnergyRatio = o2._powerEnergyRatio
    End Operator

    ''' <summary>
    ''' Defined as the negation of =, so it stays consistent with any change made there.
    ''' </summary>
    Public Shared Operator <>(ByVal o1 As MSCBattery, ByVal o2 As MSCBattery) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' The base class writes its part first, and each battery value is then written under its own
    ''' tag. forAppVersion only goes to the base call, so every version gets the same eighteen
    ''' values.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, into As Common.Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        Call into.AddBoolean(ALLOW_PUR_TAG, _allowPurchase)
        Call into.AddBoolean(MUST_PUR_TAG, _mustPurchase)
        Call into.AddDouble(ENG_MAX_TAG, _energyMaxCapacity)
        Call into.AddDouble(ENG_LIFE_TAG, _energyLifetime)
        Call into.AddDouble(ENG_FIXED_COST_TAG, _energyFixedCost)
        Call into.AddDouble(ENG_FIXED_MAINT_TAG, _energyFixedMaintenance)
        Call into.AddDouble(ENG_VAR_COST_TAG, _energyVariableCost)
        Call into.AddDouble(POW_MAX_CAP_TAG, _powerMaxCapacity)
        Call into.AddDouble(POW_MIN_CAP_TAG, _powerMinCapacity)
        Call into.AddDouble(POW_LIFE_TAG, _powerLifetime)
        Call into.AddDouble(POW_FIXED_COST_TAG, _powerFixedCost)
        Call into.AddDouble(POW_FIXED_MAINT_TAG, _powerFixedMaintenance)
        Call into.AddDouble(POW_VAR_COST_TAG, _powerVariableCost)
        Call into.AddDouble(FLOW_BAT_EFF_CHRG_TAG, _flowBatteryEffCharge)
        Call into.AddDouble(FLOW_BAT_EFF_DISCHRG_TAG, _flowBatteryEffDischarge)
        Call into.AddDouble(FLOW_BAT_EFF_DECAY_TAG, _flowBatteryEffDecay)
        Call into.AddDouble(FLOW_BAT_MIN_SOC_TAG, _flowBatteryMinStateOfCharge)
        Call into.AddDouble(POW_ENG_RAT_TAG, _powerEnergyRatio)
        Return errLog
    End Function

    ''' <summary>
    ''' Reads the base part first, then looks up each value by tag with the third argument as
    ''' fallback: False for both flags, 20.0 for both lifetimes, 1.0 for both efficiencies and the
    ''' power-energy ratio, and 0.0 otherwise. The efficiency, decay, state-of-charge and ratio
    ''' fallbacks all pass their Test rules, e.g. 1.0 lies within 0 to 1 and ratio 1.0 is above 0.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        _allowPurchase = Common.Serialization.UtilFuncs.ExtractBoolean(from, ALLOW_PUR_TAG, False, errLog, StringID, "")
        _mustPurchase = Common.Serialization.UtilFuncs.ExtractBoolean(from, MUST_PUR_TAG, False, errLog, StringID, "")
        _energyMaxCapacity = Common.Serialization.UtilFuncs.ExtractDouble(from, ENG_MAX_TAG, 0.0, errLog, StringID, "")
        _energyLifetime = Common.Serialization.UtilFuncs.ExtractDouble(from, ENG_LIFE_TAG, 20.0, errLog, StringID, "")
        _energyFixedCost = Common.Serialization.UtilFuncs.ExtractDouble(from, ENG_FIXED_COST_TAG, 0.0, errLog, StringID, "")
        _energyFixedMaintenance = Common.Serialization.UtilFuncs.ExtractDouble(from, ENG_FIXED_MAINT_TAG, 0.0, errLog, StringID, "")
        _energyVariableCost = Common.Serialization.UtilFuncs.ExtractDouble(from, ENG_VAR_COST_TAG, 0.0, errLog, StringID, "")

        _powerMinCapacity = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_MIN_CAP_TAG, 0.0, errLog, StringID, "")

        _powerMaxCapacity = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_MAX_CAP_TAG, 0.0, errLog, StringID, "")

        _powerLifetime = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_LIFE_TAG, 20.0, errLog, StringID, "")
        _powerFixedCost = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_FIXED_COST_TAG, 0.0, errLog, StringID, "")
        _powerFixedMaintenance = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_FIXED_MAINT_TAG, 0.0, errLog, StringID, "")
        _powerVariableCost = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_VAR_COST_TAG, 0.0, errLog, StringID, "")

        _flowBatteryEffCharge = Common.Serialization.UtilFuncs.ExtractDouble(from, FLOW_BAT_EFF_CHRG_TAG, 1.0, errLog, StringID, "")
        _flowBatteryEffDischarge = Common.Serialization.UtilFuncs.ExtractDouble(from, FLOW_BAT_EFF_DISCHRG_TAG, 1.0, errLog, StringID, "")
        _flowBatteryEffDecay = Common.Serialization.UtilFuncs.ExtractDouble(from, FLOW_BAT_EFF_DECAY_TAG, 0.0, errLog, StringID, "")
        _flowBatteryMinStateOfCharge = Common.Serialization.UtilFuncs.ExtractDouble(from, FLOW_BAT_MIN_SOC_TAG, 0.0, errLog, StringID, "")

        _powerEnergyRatio = Common.Serialization.UtilFuncs.ExtractDouble(from, POW_ENG_RAT_TAG, 1.0, errLog, StringID, "")
        Return errLog
    End Function

    ' Resetting values as the user wants

    Protected Sub ResetEnergyFixedCost(ByVal toVal As Double)
        ' The Reset methods assign the backing field directly rather than going through a
        ' property, so none of the Changing handlers below run and the value is not tested. An
        ' out-of-range value is only reported by a later VerifyUsability.
        _energyFixedCost = toVal
    End Sub

    Protected Sub ResetEnergyVariableCost(ByVal toVal As Double)
        _energyVariableCost = toVal
    End Sub

    Protected Sub ResetEnergyMaintCost(ByVal toVal As Double)
        ' Maint maps to the fixed-maintenance field.
        _energyFixedMaintenance = toVal
    End Sub


    Protected Sub ResetEnergyLifetime(ByVal toVal As Double)
        _energyLifetime = toVal
    End Sub


    ''' <summary>
    ''' MaxPurchase maps to the capacity field; the power bounds below follow the same naming.
    ''' </summary>
    Protected Sub ResetEnergyMaxPurchase(ByVal toVal As Double)
        _energyMaxCapacity = toVal
    End Sub


    Protected Sub ResetPowerFixedCost(ByVal toVal As Double)
        _powerFixedCost = toVal
    End Sub

    Protected Sub ResetPowerVariableCost(ByVal toVal As Double)
        _powerVariableCost = toVal
    End Sub

    Protected Sub ResetPowerMaintCost(ByVal toVal As Double)
        _powerFixedMaintenance = toVal
    End Sub


    Protected Sub ResetPowerLifetime(ByVal toVal As Double)
        _powerLifetime = toVal
    End Sub


    Protected Sub ResetPowerMaxPurchase(ByVal toVal As Double)
        _powerMaxCapacity = toVal
    End Sub

    ''' <summary>
    ''' Setting min directly skips both the min test and the min-versus-max comparison.
    ''' </summary>
    Protected Sub ResetPowerMinPurchase(ByVal toVal As Double)
        _powerMinCapacity = toVal
    End Sub


    Protected Sub ResetChargingEfficiency(ByVal toVal As Double)
        _flowBatteryEffCharge = toVal
    End Sub

    Protected Sub ResetDischargingEfficiency(ByVal toVal As Double)
        _flowBatteryEffDischarge = toVal
    End Sub

    ''' <summary>
    ''' ChargeLost maps to the decay field, matching TestChargeLost.
    ''' </summary>
    Protected Sub ResetChargeLost(ByVal toVal As Double)
        _flowBatteryEffDecay = toVal
    End Sub


    Protected Sub ResetMinStateOfCharge(ByVal toVal As Double)
        _flowBatteryMinStateOfCharge = toVal
    End Sub

    Protected Sub ResetPowerEnergyRatio(ByVal toVal As Double)
        _powerEnergyRatio = toVal
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Each Changing handler tests the proposed value with a Nothing log and hands the resulting
    ''' log to CancelIfErrors on the event args. The stored value is therefore judged before it is
    ''' replaced, rather than after.
    ''' </summary>
    Private Sub me_ChangingEnergyFixedCost(ByVal sender As MSCBattery,
                                              ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingEnergyFixedCost
        'make sure the purchase cost is nonnegative
        args.CancelIfErrors(TestEnergyFixedCost(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingEnergyVariableCost(ByVal sender As MSCBattery,
                                              ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingEnergyVariableCost
        'make sure the purchase cost is nonnegative
        args.CancelIfErrors(TestEnergyVariableCost(args.NewValue, Nothing))

    End Sub

    ''' <summary>
    ''' Routes the fixed-maintenance change event to the maintenance-cost test.
    ''' </summary>
    Private Sub me_ChangingEnergyMaintenanceCost(ByVal sender As MSCBattery,
                                         ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingEnergyFixedMaintenance
        args.CancelIfErrors(TestEnergyMaintCost(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingEnergyLifetime(ByVal sender As MSCBattery,
                                         ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingEnergyLifetime
        'make sure the lifetime is nonnegative
        args.CancelIfErrors(TestEnergyLifetime(args.NewValue, Nothing))
    End Sub

    ''' <summary>
    ''' The energy max-capacity event is checked with the max-purchase test.
    ''' </summary>
    Private Sub me_ChangingEnergyMaxPurchase(ByVal sender As MSCBattery,
                                          ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingEnergyMaxCapacity
        'make sure the max purchase isn't negative
        args.CancelIfErrors(TestEnergyMaxPurchase(args.NewValue, Nothing))
    End Sub

    '' power
    Private Sub me_ChangingPowerFixedCost(ByVal sender As MSCBattery,
                                             ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerFixedCost
        'make sure the purchase cost is nonnegative
        args.CancelIfErrors(TestPowerFixedCost(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingPowerVariableCost(ByVal sender As MSCBattery,
                                             ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerVariableCost
        'make sure the purchase cost is nonnegative
        args.CancelIfErrors(TestPowerVariableCost(args.NewValue, Nothing))

    End Sub

    Private Sub me_ChangingPowerMaintenanceCost(ByVal sender As MSCBattery,
                                        ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerFixedMaintenance
        args.CancelIfErrors(TestPowerMaintCost(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingPowerLifetime(ByVal sender As MSCBattery,
                                        ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerLifetime
        'make sure the lifetime is nonnegative
        args.CancelIfErrors(TestPowerLifetime(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingPowerMaxPurchase(ByVal sender As MSCBattery,
                                         ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerMaxCapacity
        'make sure the max purchase isn't negative
        args.CancelIfErrors(TestPowerMaxPurchase(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingPowerMinPurchase(ByVal sender As MSCBattery,
                                         ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerMaxCapacity
        args.CancelIfErrors(TestPowerMinPurchase(args.NewValue, Nothing))
    End Sub


    ''' <summary>
    ''' The flow-battery charge event is tested against the 0 to 1 range.
    ''' </summary>
    Private Sub me_ChangingChargingEfficiency(ByVal sender As MSCBattery,
                                         ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingFlowBatteryEffCharge
        'make sure the charging efficiency is in the right range
        args.CancelIfErrors(TestChargingEfficiency(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingDischargingEfficiency(ByVal sender As MSCBattery,
                                        ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingFlowBatteryEffDischarge
        'make sure the discharging efficiency is in the right range
        args.CancelIfErrors(TestDischargingEfficiency(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingChargeLost(ByVal sender As MSCBattery,
                                        ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingFlowBatteryEffDecay
        'make sure the battery decay  is in the right range
        args.CancelIfErrors(TestChargeLost(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingMinStateOfCharge(ByVal sender As MSCBattery,
                                        ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingFlowBatteryMinStateOfCharge
        'make sure the minimum state of charge is in the right range
        args.CancelIfErrors(TestMinStateOfCharge(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingPowerEnergyRatio(ByVal sender As MSCBattery,
                                      ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingPowerEnergyRatio
        'make sure the power energy ratio is positive
        args.CancelIfErrors(TestPowerEnergyRatio(args.NewValue, Nothing))
    End Sub

    ''' <summary>
    ''' A change to True is tested against the current allow-purchase field, while a change to False
    ''' always passes this test.
    ''' </summary>
    Private Sub me_ChangingMustPurchase(ByVal sender As MSCBattery,
                                      ByVal args As Common.Events.ModifyingValueEventArgs(Of Boolean)) _
        Handles Me.ChangingMustPurchase
        args.CancelIfErrors(TestMustPurchase(args.NewValue, Nothing))
    End Sub

    ''' <summary>
    ''' Runs after allow-purchase has changed. When it becomes False, must-purchase is cleared
    ''' through its property with the same undo pack, so both changes are recorded together and the
    ''' rule in TestMustPurchase keeps holding. When it becomes True, must-purchase is left as it
    ''' was.
    ''' </summary>
    Private Sub me_ChangedAllowPurchase(ByVal sender As MSCBattery,
                                                       ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) _
         Handles Me.ChangedAllowPurchase
        If Not args.NewValue Then
            Me.MustPurchase(args.UndoPack) = False
        End If
    End Sub

#End Region

#End Region
End Class
