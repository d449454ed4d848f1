Imports System.ComponentModel.DataAnnotations
Imports System.Numerics
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Units.Managed
Imports Common.Util

''' <summary>
''' WaterPumpSpec implements a "water pump specification" -- a model of a pump for 
''' use in a "water pump" node. Note that this pump specification can contain enough
''' information to compute an analytical curve for the pump, or to interpolate the 
''' curve from sampled points.
''' </summary>
''' <remarks></remarks>
<Common.Util.TypeName("water pump specification")> _
Public Class WaterPumpSpec
    Inherits Specification
    Implements IVoltageNode

#Region "Errors and Warnings"

    ''' <summary>
    ''' This manager is shared by all instances. Its Integer keys are the ERRS values.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterPumpSpec), False)

    ''' <summary>
    ''' Keys for the log entries of this specification.
    ''' </summary>
    Private Enum ERRS
        ''' <summary>
        ''' The numeric values are the Integer keys under which LOGENTMGR stores prototypes and adds
        ''' entries.
        ''' </summary>
        NEGATIVE_VOLTAGE = 0
        ''' <summary>
        ''' One or more negative flow rate values were detected.
        ''' </summary>
        NEGATIVE_FLOW_VALUE = 1
        ''' <summary>
        ''' One or more negative head values were detected.
        ''' </summary>
        NEGATIVE_HEAD_VALUE = 2
        ''' <summary>
        ''' All flow rate values must be unique.
        ''' </summary>
        DUPLICATE_FLOW_VALUES = 3
        ''' <summary>
        ''' A head vs. flow rate pump has no head vs. flow rate values.
        ''' </summary>
        NO_FLOWRATE_VS_HEAD_VALUES = 4
    End Enum

#End Region

#Region "Pump Types"

    ''' <summary>
    ''' The kinds of pump this specification can describe.
    ''' </summary>
    Public Enum Types As Integer
        ''' <summary>
        ''' These numbers are written to archives as Int32 and cast back from database rows, so they
        ''' must not be renumbered. The Display names are what the property grid shows; Power
        ''' appears as "Constant Energy".
        ''' </summary>
        <Display(Name:="Head")> _
        Head = 0
        <Display(Name:="Constant Energy")> _
        Power = 1
    End Enum

#End Region

#Region "Fields"

    ''' <summary>
    ''' The voltage setting of this pump.
    ''' </summary>
    Private _voltage As Numerics.Complex

    ''' <summary>
    ''' The pump type of this pump.
    ''' </summary>
    Private _type As Types

    ''' <summary>
    ''' The power setting of this pump.
    ''' </summary>
    Private _powSet As Double

#Region " Serialization Strings "

    ''' <summary>
    ''' Tag for serializing and de-serializing the pump type.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PUMP_TYPE_TAG As String = "PumpType"

    ''' <summary>
    ''' Tag for serializing and de-serializing the power setting.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const POW_SET_TAG As String = "PowerSetting"

    ''' <summary>
    ''' Tag for serializing and de-serializing this pump's voltage.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const VOLTAGE_TAG As String = "Voltage"

    ''' <summary>
    ''' Tag for serializing and de-serializing this pump's flowrate-vs-head values.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const HEAD_FLRT_TAG As String = "HeadVals"

#End Region

#End Region

#Region "Private Interface"

#Region " Event Affilicates "

#Region " Voltage "

    ''' <summary> Event triggered before voltage changes. </summary>
    Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Numerics.Complex)) Implements IVoltageNode.ChangingVoltage

    ''' <summary> Event triggered after a voltage change has been approved. </summary>
    Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Numerics.Complex)) Implements IVoltageNode.AfterChangingVoltage

    ''' <summary>
    ''' Event raised after the voltage has been modified.
    ''' </summary>
    Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Numerics.Complex)) Implements IVoltageNode.ChangedVoltage

    ''' <summary> Event triggered if and when a requested voltage change is cancelled. </summary>
    Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Numerics.Complex)) Implements IVoltageNode.ChangeVoltageCanceled

#End Region

    ''' <summary>
    ''' The property is looked up by name. This works only while PUMP_TYPE_TAG spells the
    ''' parameterless PumpType property; EmptyTypes excludes the overload that takes an undo pack.
    ''' If the tag or the property is renamed, the lookup returns Nothing.
    ''' </summary>
    Private Shared ReadOnly PUMP_TYPE_PROP As Reflection.PropertyInfo = GetType(WaterPumpSpec).GetProperty(PUMP_TYPE_TAG, System.Type.EmptyTypes)

#Region " Pump Type "

    ''' <summary> Event triggered before pump type changes. </summary>
    Public Event ChangingPumpType As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingValueEventArgs(Of Types))

    ''' <summary> Event triggered after a pump type change has been approved. </summary>
    Public Event AfterChangingPumpType As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingValueEventArgs(Of Types))

    ''' <summary>
    ''' Event raised after the pump type has been modified.
    ''' </summary>
    Public Event ChangedPumpType As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifiedValueWithUndoEventArgs(Of Types))

    ''' <summary> Event triggered if and when a requested pump type change is cancelled. </summary>
    Public Event ChangePumpTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyValueCanceledEventArgs(Of Types))

#End Region

#Region " Power Setting "

    ''' <summary>
    ''' The same name lookup is used as for PUMP_TYPE_PROP, so POW_SET_TAG must stay equal to the
    ''' parameterless PowerSetting property's name.
    ''' </summary>
    Private Shared ReadOnly POW_SET_PROP As Reflection.PropertyInfo = GetType(WaterPumpSpec).GetProperty(POW_SET_TAG, System.Type.EmptyTypes)

    ''' <summary> Event triggered before Power changes. </summary>
    Public Event ChangingPowerSetting As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary> Event triggered after a Power change has been approved. </summary>
    Public Event AfterChangingPowerSetting As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Event raised after pump power has been modified.
    ''' </summary>
    Public Event ChangedPowerSetting As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary> Event triggered if and when a requested Power setting change is cancelled. </summary>
    Public Event ChangePowerSettingCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region " Head vs. Flowrate Values "

    ''' <summary>
    ''' Event raised before a flowrate-vs-head value is added to this pump.
    ''' </summary>
    Public Event AddingFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised once the addition of a flowrate-vs-head value has been approved.
    ''' </summary>
    Public Event AfterAddingFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised when a flowrate-vs-head value is added to the pump.
    ''' </summary>
    Public Event AddedFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised when a request to add a flowrate-vs-head value fails.
    ''' </summary>
    Public Event AddFlowrateVsHeadValueCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised before a flowrate-vs-head value is removed from the pump.
    ''' </summary>
    Public Event RemovingFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised once the removal of a flowrate-vs-head value has been approved.
    ''' </summary>
    Public Event AfterRemovingFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised when a flowrate-vs-head value is removed from the pump.
    ''' </summary>
    Public Event RemovedFlowrateVsHeadValue As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))

    ''' <summary>
    ''' Event raised when a request to remove a flowrate-vs-head value fails.
    ''' </summary>
    Public Event RemoveFlowrateVsHeadValueCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterPumpSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))

#End Region

#End Region

#Region " Flowrate vs. Head "

    ''' <summary>
    ''' All of the flowrate-vs-head values for this pump.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents myFlowVsHeadVals As New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(32, SortType.Insertion)

#End Region

#End Region

#Region "Public Interface"

#Region "Core Properties"

    ''' <summary>
    ''' Get a string label for this specification consisting of a general description
    ''' of the specification type as well as the specification name.
    ''' </summary>
    ''' <value>Returns a string label for this specification consisting of a description
    ''' of the specification type, as well as the specification's name.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Add this specification to the driver's collection of water pump specifications.
    ''' </summary>
    ''' <param name="undos">an undo pack into which any undoable changes should be placed.</param>
    ''' <returns>true if this specification was successfully added and false otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        Return ExecuteInstallSelf(Me, Driver.INSTANCE.WaterPumpSpecifications, undos)
    End Function

    ''' <summary>
    ''' Update this specification in the driver, ensuring that this specification is
    ''' maintained as the official version of this specification within the driver's
    ''' specification manager.
    ''' </summary>
    ''' <param name="undos">an undo pack into which any undoable changes should be placed.</param>
    ''' <returns>true if the specification is successfully updated, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        Return ExecuteUpdateSelf(Me, Driver.INSTANCE.WaterPumpSpecifications, undos)
    End Function

#End Region

#Region "Property Entries"

    ''' <summary>
    ''' Load the property entries for this specification.
    ''' </summary>
    ''' <param name="pe">the PropertyEntry object into which the 
    ''' entries for this specification are loaded.</param>
    ''' <remarks></remarks>
    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
        ' The base entries come first. A null specification gets nothing more.
        MyBase.LoadPropertyEntries(pe)
        If Not IsNull Then

            'Add the settings.
            If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then _
                UtilFuncs.GetNominalVoltageProperties(pe, Me)

            'Add the pump type
            pe.AddSubProperty("Pump Type", GetEnumDisplayValue(PumpType, "Name"), "", "", Nothing, Nothing, Nothing)

            ' Add the pump settings
            Dim strPumpSet As String = PowerUnits.ToUnitString()
            Dim pumpPowerUnitStyle As PropertyStyle = _
            New PropertyStyle(PropertyEntry.LENGTH_STYLE, strPumpSet)

            ' The power setting is listed only for Power pumps. Head pumps show no power row.
            If PumpType = Types.Power Then _
                pe.AddSubProperty(POW_SET_TAG, PowerSetting, "", "", pumpPowerUnitStyle, Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "Flowrate vs Head Values"

    ''' <summary>
    ''' Get a list of the flowrate vs head values for this pump
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FlowrateVsHeadValues() As IListWithUndo(Of Pair(Of Double, Double))
        Get
            ' This returns the live list, so edits by callers raise this pump's list events and
            ' undo records.
            Return myFlowVsHeadVals
        End Get
    End Property

    ''' <summary>
    ''' Sort the flowrate values from lowest to highest
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortFlowrateVsHeadValues()
        ' This orders the pairs ascending by First, which is the flow rate. Each head value moves
        ' with its flow rate.
        myFlowVsHeadVals.ApplySort(GetSortProp(), System.ComponentModel.ListSortDirection.Ascending)
        myFlowVsHeadVals.ApplySort(CType(Nothing, System.Collections.Generic.IComparer(Of Pair(Of Double, Double))), SortType.Quick, Nothing)
    End Sub

    ''' <summary>
    ''' Validation function that checks whether this head vs. flow rate specification has any
    ''' head vs. flow rate values.
    ''' </summary>
    ''' <param name="errLog">The log into which all generated errors will be registered.</param>
    ''' <returns>The log into which all generated errors will be registered.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckHasFlowrateVsHeadValues(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only Head pumps need points. A Power pump with an empty list logs nothing here.
        If Me.PumpType = Types.Head AndAlso Me.myFlowVsHeadVals.Count = 0 Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_FLOWRATE_VS_HEAD_VALUES, errLog, Driver.LogEntryRegistry, GetTypeAndIDString())

        Return errLog
    End Function

    ''' <summary>
    ''' Check the head and flow rate values in this head vs. flow rate pump for mistakes such
    ''' as negative flow or head values.
    ''' </summary>
    ''' <param name="errLog">The log into which errors will be recorded.</param>
    ''' <returns>The log into which errors have been recorded.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckHeadAndFlowrateValues(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim negativeHeadValue As Double? = Nothing
        Dim negativeFlowValue As Double? = Nothing
        For Each fVH As Pair(Of Double, Double) In FlowrateVsHeadValues
            Dim headValue As Double = fVH.Second
            Dim flowRate As Double = fVH.First

            ' Only whether any negative value was seen matters. One entry per kind is logged
            ' however many pairs are negative; for example, (-1, 5) and (-2, -3) give one flow
            ' entry and one head entry.
            If headValue < 0 Then negativeHeadValue = New Double?(headValue)
            If flowRate < 0 Then negativeFlowValue = New Double?(flowRate)

        Next
        If negativeFlowValue.HasValue Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_FLOW_VALUE, errLog, Driver.LogEntryRegistry, GetTypeAndIDString())

        If negativeHeadValue.HasValue Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_HEAD_VALUE, errLog, Driver.LogEntryRegistry, GetTypeAndIDString())

        ' This is a pairwise exact comparison of flow values. 10.0 and 10.0000001 count as
        ' different. Head values are not compared. It stops at the first match, so at most one
        ' entry is logged, and a list of zero or one pairs never has duplicates.
        Dim hasDupes As Boolean = False
        For ind As Integer = 0 To myFlowVsHeadVals.Count - 1
            Dim curr As Double = myFlowVsHeadVals(ind).First
            For ind2 As Integer = ind + 1 To myFlowVsHeadVals.Count - 1
                Dim other As Double = myFlowVsHeadVals(ind2).First
                If curr = other Then
                    hasDupes = True
                    Exit For
                End If
            Next
            If hasDupes Then Exit For
        Next
        If hasDupes Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.DUPLICATE_FLOW_VALUES, errLog, Driver.LogEntryRegistry, GetTypeAndIDString())

        Return errLog
    End Function

#End Region

#Region " Voltage "


    ''' <summary>
    ''' Get or set the voltage setting at which to model this specification's component.
    ''' </summary>
    ''' <value>a complex number whose real and imaginary parts are the real and
    ''' reactive parts of the voltage.</value>
    ''' <returns>the voltage setting at which to model this specification's component.</returns>
    ''' <remarks></remarks>
    Public Property Voltage() As Numerics.Complex Implements IVoltageNode.Voltage
        Get
            Return _voltage
        End Get
        Set(ByVal value As Numerics.Complex)
            ' This path has no caller pack, so a fresh pack is created that nobody keeps. The
            ' change still runs through the undo helper and raises the voltage events.
            Me.Voltage(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the voltage setting of this specification.  This action is undoable.
    ''' </summary>
    ''' <param name="undos">An undo pack into which undoable changes may be entered.</param>
    ''' <remarks></remarks>
    Public WriteOnly Property Voltage(ByVal undos As IUndoPack) As Numerics.Complex Implements IVoltageNode.Voltage
        Set(ByVal value As Numerics.Complex)
            ' _voltage is written only by the lambda passed here. The event summaries describe
            ' ChangeVoltageCanceled as raised when a requested change is cancelled.
            UtilFuncs.SetVoltage(Of WaterPumpSpec)(UndoManager, Me, value, ChangingVoltageEvent, AfterChangingVoltageEvent,
                                 ChangedVoltageEvent, ChangeVoltageCanceledEvent, Sub(s As String) MyBase.RaisePropertyChanged(s),
                                 undos, Sub(v As Numerics.Complex) _voltage = v, True)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the nominal voltage's real part (known
    ''' as either the real voltage's itself or as the active voltage.)
    ''' </summary>
    ''' <value>The real part of the nominal voltage.</value>
    ''' <returns>the real part of the nominal voltage.</returns>
    ''' <remarks></remarks>
    Public Property RealVoltage() As Double Implements IVoltageNode.RealVoltage
        Get
            Return _voltage.Real
        End Get
        Set(ByVal value As Double)
            ' The imaginary part is kept. For example, 480+10i with RealVoltage set to 240 becomes
            ' 240+10i. Going through Voltage raises the same events.
            Voltage = New Numerics.Complex(value, _voltage.Imaginary)
        End Set
    End Property
    ''' <summary>
    ''' Set the real part of the nominal voltage with a new setting.  This action is undoable.
    ''' </summary> 
    ''' <param name="undos">An undo pack into which undoable changes may be entered.</param>
    ''' <remarks></remarks>
    Public WriteOnly Property RealVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
        Set(ByVal value As Double)
            Me.Voltage(undos) = New Numerics.Complex(value, _voltage.Imaginary)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the nominal voltage's imaginary part (known
    ''' as the reactive voltage.)
    ''' </summary>
    ''' <value>The reactive part of the nominal voltage.</value>
    ''' <returns>the reactive part of the nominal voltage.</returns>
    ''' <remarks></remarks>
    Public Property ReactiveVoltage() As Double Implements IVoltageNode.ReactiveVoltage
        Get
            Return _voltage.Imaginary
        End Get
        Set(ByVal value As Double)
            ' The real part is kept. For example, 480+10i with ReactiveVoltage set to 0 becomes
            ' 480+0i.
            Voltage = New Numerics.Complex(_voltage.Real, value)
        End Set

    End Property
    ''' <summary>
    ''' Set the imaginary part of the nominal voltage with a new setting.  This action is undoable.
    ''' </summary>
    ''' <param name="undos">An undo pack into which undoable changes may be entered.</param>
    ''' <remarks></remarks>
    Public WriteOnly Property ReactiveVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
        Set(ByVal value As Double)
            Me.Voltage(undos) = New Numerics.Complex(_voltage.Real, value)
        End Set
    End Property

    ''' <summary>
    ''' Validates this pump's voltage.
    ''' </summary>
    ''' <param name="errLog">The log into which all generated errors will be registered.</param>
    ''' <returns>The log into which all generated errors will be registered.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckVoltage(Optional ByVal errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

#End Region

#Region " Pump Type "


    ''' <summary>
    ''' Get or set the head vs. flow pump type associated with this pump specification's node.
    ''' </summary>
    ''' <value>the head vs. flow pump type as a WaterPumpSpec.Types value.</value>
    ''' <returns>the head vs. flow pump type as a WaterPumpSpec.Types value.</returns>
    ''' <remarks></remarks>
    <EventAffiliatedValue()>
    Public Property PumpType() As Types
        Get
            Return _type
        End Get
        Set(ByVal value As Types)
            Me.PumpType(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the head vs. flow pump type associated with this pump specification's node.
    ''' Note that this is an undoable action.
    ''' </summary>
    ''' <param name="undos">An undo pack into which any undoable changes may be placed.</param>
    ''' <remarks></remarks>
    Public WriteOnly Property PumpType(ByVal undos As IUndoPack) As Types
        Set(ByVal value As Types)
            UndoManager.ExecuteUndoablePropertyChange(Me, PUMP_TYPE_TAG, _type, _
                value, ChangingPumpTypeEvent, AfterChangingPumpTypeEvent, _
                ChangedPumpTypeEvent, ChangePumpTypeCanceledEvent, _
                Sub(s As String) MyBase.RaisePropertyChanged(s), PUMP_TYPE_PROP, _
                "pump type change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Types)("Pump Type", Me, _type, value), _
                undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Validates whether the pump type is valid
    ''' </summary>
    ''' <param name="errLog">The log into which all generated errors will be registered.</param>
    ''' <returns>The log into which all generated errors will be registered.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckPumpType(Optional ByVal errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

#End Region

#Region " Power Setting "

    ''' <summary>
    ''' Get or set the power setting associated with this pump.
    ''' </summary>
    ''' <value>the new power setting for the pump.</value>
    ''' <returns>the power setting of the pump.</returns>
    ''' <remarks></remarks>
    <EventAffiliatedValue()>
    Public Property PowerSetting() As Double
        Get
            Return _powSet
        End Get
        Set(ByVal value As Double)
            Me.PowerSetting(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Set the power setting of this pump.  This action is undoable.
    ''' </summary>
    ''' <param name="undos">An undo pack into which any undoable changes may be placed.</param>
    ''' <remarks></remarks>
    Public WriteOnly Property PowerSetting(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            UndoManager.ExecuteUndoablePropertyChange(Me, POW_SET_TAG, _powSet, _
                value, ChangingPowerSettingEvent, AfterChangingPowerSettingEvent, _
                ChangedPowerSettingEvent, ChangePowerSettingCanceledEvent, _
                Sub(s As String) MyBase.RaisePropertyChanged(s), POW_SET_PROP, _
                "pump power setting change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Pump Power Setting", Me, _powSet, value), _
                undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Determines whether this PowerSetting is set
    ''' correctly for the pump type.
    ''' </summary>
    ''' <param name="errLog">The log into which all generated errors will be registered.</param>
    ''' <returns>the Log to which error entries were added.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckPowerSetting(Optional ByVal errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

#End Region

#Region " Copying and Cloning "

    ''' <summary>
    ''' Makes a new copy of this specification except that we are allowed to 
    ''' specify whether or not each of this specification's entities is
    ''' to have the same UID.
    ''' </summary>
    ''' <param name="copyUID">Used to copy() specifies whether or not the cloned scenario
    ''' object's UID is equal to this specification's.</param>
    ''' <returns>A copy of this specification except with a different UID
    ''' for each new entity created but with all of the same data fields
    ''' and references (shallow copy.)</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Cloning goes through the copy constructor, so it raises no events and records no undo
        ' steps.
        Return New WaterPumpSpec(Me, copyUID)
    End Function
#End Region

#Region " Property Verification "

    ''' <summary>
    ''' Validation function that checks whether this specification
    ''' contains the correct settings for this specification's PumpType 
    ''' </summary>
    ''' <param name="errLog">A Log on to which the validation function must
    ''' add error entries.</param>
    ''' <returns> A reference to the same ErrorLog as is in the arguments list (errLog) 
    ''' with errors added to that log.</returns>
    ''' <remarks></remarks>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' The base may supply the log, so its result is kept and each check below appends to that
        ' same log.
        errLog = MyBase.VerifyUsability(errLog)
        CheckPowerSetting(errLog)
        CheckHasFlowrateVsHeadValues(errLog)
        CheckHeadAndFlowrateValues(errLog)
        Return errLog
    End Function

#End Region

#Region " Log Entries "

    ''' <summary>
    ''' Adds the prototypes for the log entries that may be used by objects of this 
    ''' type into the given collection.
    ''' </summary>
    ''' <param name="into">the collection into which to place the prototypes for this
    ''' object's log entries.</param>
    ''' <remarks></remarks>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' This type's prototypes are appended after the base ones.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the messages for this object's basic log entries along with 
    ''' all superclass entries into the given registry, reg.
    ''' </summary>
    ''' <param name="reg">the log entry registry into which to register this
    ''' object's log entries.</param>
    ''' <remarks></remarks>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' The base entries are registered before this type's.
        Specification.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region " Units "

    ''' <summary>
    ''' Get the units in which flow values are stored based on this component's unit system.
    ''' </summary>
    ''' <value>The unit that stores flow values for this component based on its unit system.</value>
    ''' <returns>The unit that stores flow values for this component based on its unit system.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FlowUnits() As Unit
        Get
            ' Instance units follow this spec's own UnitSystem.
            Return WaterPumpSpec.FlowUnits(UnitSystem)
        End Get
    End Property
    ''' <summary>
    ''' Get the units in which flow values are based 
    ''' </summary>
    ''' <param name="inSys">The unit system whose flow units we are after.</param>
    ''' <value>The unit that stores flow values for this unit system.</value>
    ''' <returns>The unit that stores flow values for this unit system.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property FlowUnits(ByVal inSys As Common.Units.Managed.System) As Unit
        Get
            ' Flow uses the system's unit for Driver.Units.Flow, while head is held in the
            ' system's pressure unit.
            Return inSys.UnitOf(Driver.Units.Flow)
        End Get
    End Property

    ''' <summary>
    ''' Get the units in which pressure-head values is stored based on this component's unit system.
    ''' </summary>
    ''' <value>The unit that stores pressure-head values for this component based on its unit system.</value>
    ''' <returns>The unit that stores pressure-head values for this component based on its unit system.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PressureUnits() As Unit
        Get
            Return WaterPumpSpec.PressureUnits(UnitSystem)
        End Get
    End Property
    ''' <summary>
    ''' Get the units in which pressure-head values is stored
    ''' </summary>
    ''' <param name="inSys">The unit system whose pressure-head units we are after.</param>
    ''' <value>The unit that stores pressure-head values for this unit system.</value>
    ''' <returns>The unit that stores pressure-head values for this unit system.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PressureUnits(ByVal inSys As Common.Units.Managed.System) As Unit
        Get
            ' Head values are stored in pressure units, not length units.
            Return inSys.Pressure
        End Get
    End Property

    ''' <summary>
    ''' Get the units in which power is stored based on this component's unit system.
    ''' </summary>
    ''' <value>The unit that stores Power values for this component based on its unit system.</value>
    ''' <returns>The unit that stores Power values for this component based on its unit system.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PowerUnits() As Unit
        Get
            Return WaterPumpSpec.PowerUnits(UnitSystem)
        End Get
    End Property
    ''' <summary>
    ''' Get the units in which power is stored
    ''' </summary>
    ''' <param name="inSys">The unit system whose power units we are after.</param>
    ''' <value>The unit that stores power values for this unit system.</value>
    ''' <returns>The unit that stores power values for this unit system.</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property PowerUnits(ByVal inSys As Common.Units.Managed.System) As Unit
        Get
            Return inSys.Power
        End Get
    End Property

    ''' <summary>
    ''' Convert the units of the information on this component to other units.  Using this method
    ''' may be more effective and accurate than retrieving values that are automatically
    ''' in a certain unit system and then converting manually.
    ''' </summary>
    ''' <param name="fromSys">a unit system that represents the current units of this component</param>
    ''' <param name="toSys">a unit system to which to convert all units for this component</param>
    ''' <param name="undos">an undo pack into which changes may be placed.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System, _
                                         Optional ByVal undos As IUndoPack = Nothing)

        ' convert this pump's power setting
        MyBase.ConvertAllUnits(fromSys, toSys, undos)
        ' The power setting is converted from the value currently stored, after the base
        ' conversion.
        Me.PowerSetting(undos) = ConvertPower(fromSys, toSys)

        ' The pairs are snapshotted first because the live list is cleared on the next lines and
        ' then refilled with converted values.
        Dim fvhvs As New Common.Collections.List(Of Pair(Of Double, Double))(myFlowVsHeadVals)
        ' All list changes go into one nested pack so that undoing the conversion restores the
        ' whole curve together. When undos is Nothing, this pack is attached to nothing the caller
        ' holds.
        Dim packForFvhvChangesOnly As New UndoPack
        If undos IsNot Nothing Then undos.Add(packForFvhvChangesOnly)
        Me.myFlowVsHeadVals.Clear(packForFvhvChangesOnly)

        ' convert all values on the head vs. flowrate curve
        For Each fvhPr As Pair(Of Double, Double) In fvhvs
            ' Each converted pair is added individually, so the add events fire once per point.
            Me.myFlowVsHeadVals.Add(Me.ConvertFlowrateVsHeadValues(fvhPr, toSys), packForFvhvChangesOnly)
        Next

    End Sub

#Region " Flow vs head "

    ''' <summary>
    ''' Convert a head-vs-flowrate value from one unit system to another.
    ''' </summary>
    ''' <param name="hvfVals">a head-vs-flowrate value, stored as a Pair(Of FlowrateValue, HeadValue), 
    ''' to be converted.</param>
    ''' <param name="fromSys">a unit system that represents the current units of the value.</param>
    ''' <param name="toSys">a unit system to which to convert the value.</param>
    ''' <returns>a new head-vs-flowrate value, stored as a Pair(Of FlowrateValue, HeadValue) in the 
    ''' specified units.</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFlowrateVsHeadValues(ByVal hvfVals As Pair(Of Double, Double), _
                                           ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) _
                                           As Pair(Of Double, Double)
        ' Pairs are (flow, head). Flow converts through FlowUnits and head through PressureUnits.
        Return MakePair(ConvertFlowValue(hvfVals.First, fromSys, toSys), _
                        ConvertHeadValue(hvfVals.Second, fromSys, toSys))
    End Function

    ''' <summary>
    ''' Convert a head-vs-flowrate value from one unit system to another.
    ''' </summary>
    ''' <param name="hvfVals">a head-vs-flowrate value, stored as a Pair(Of FlowrateValue, HeadValue), 
    ''' to be converted.</param>
    ''' <param name="toSys">a unit system to which to convert the value.</param>
    ''' <returns>a new head-vs-flowrate value, stored as a Pair(Of FlowrateValue, HeadValue) in the 
    ''' specified units.</returns>
    ''' <remarks></remarks>
    Public Function ConvertFlowrateVsHeadValues(ByVal hvfVals As Pair(Of Double, Double), _
                                                ByVal toSys As Common.Units.Managed.System) As Pair(Of Double, Double)
        Return ConvertFlowrateVsHeadValues(hvfVals, Me.UnitSystem, toSys)
    End Function

#End Region

#Region " Power "

    ''' <summary>
    ''' Convert this pump's power setting to another unit system
    ''' </summary>
    ''' <param name="toSys">a unit system to which to convert this pump's power setting.</param>
    ''' <remarks></remarks>
    Public Function ConvertPower(ByVal toSys As Common.Units.Managed.System) As Double
        ' The conversion starts from this spec's current UnitSystem.
        Return ConvertPowerValue(PowerSetting, UnitSystem, toSys)
    End Function
    ''' <summary>
    ''' Convert this pump's power setting from one unit system to another.
    ''' </summary>
    ''' <param name="fromSys">a unit system that represents the current units of this pump</param>
    ''' <param name="toSys">a unit system to which to convert this pump's power setting.</param>
    ''' <remarks></remarks>
    Public Function ConvertPower(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double
        Return ConvertPowerValue(PowerSetting, fromSys, toSys)
    End Function
    ''' <summary>
    ''' Convert this pump's power setting value from one unit system to another.
    ''' </summary>
    ''' <param name="value">a power setting value for a pump.</param>
    ''' <param name="fromSys">a unit system that represents the current units of the value.</param>
    ''' <param name="toSys">a unit system to which to convert the value.</param>
    ''' <returns>a pump's power setting value in the specified units.</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertPowerValue(ByVal value As Double, _
                                             ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double
        ' The selector picks the power unit of each system, so the same value is read in fromSys
        ' units and returned in toSys units.
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) PowerUnits(sys), -1)
    End Function

#End Region

#Region " Head "

    ''' <summary>
    ''' Convert another head value from the current unit system to another unit system.
    ''' </summary>
    ''' <param name="value">the head value to be converted.</param>
    ''' <param name="toSys">a unit system to which to convert the given value.</param>
    ''' <returns>a new head value in the specified units.</returns>
    ''' <remarks></remarks>
    Public Function ConvertHead(ByVal value As Double, ByVal toSys As Common.Units.Managed.System) As Double
        Return ConvertHeadValue(value, Me.UnitSystem, toSys)
    End Function
    ''' <summary>
    ''' Convert another head value from one unit system to another.
    ''' </summary>
    ''' <param name="value">the head value to be converted.</param>
    ''' <param name="fromSys">a unit system that represents the current units of the given value.</param>
    ''' <param name="toSys">a unit system to which to convert the given value.</param>
    ''' <returns>a new head value in the specified units.</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertHeadValue(ByVal value As Double, _
                              ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) PressureUnits(sys), -1)
    End Function

#End Region

#Region " Flow "

    ''' <summary>
    ''' Convert another flow value from the current unit system to another unit system.
    ''' </summary>
    ''' <param name="value">the flow value to be converted.</param>
    ''' <param name="toSys">a unit system to which to convert the given value.</param>
    ''' <returns>a new flow value in the specified units.</returns>
    ''' <remarks></remarks>
    Public Function ConvertFlow(ByVal value As Double, ByVal toSys As Common.Units.Managed.System) As Double
        Return ConvertFlowValue(value, Me.UnitSystem, toSys)
    End Function
    ''' <summary>
    ''' Convert another flow value from one unit system to another.
    ''' </summary>
    ''' <param name="value">the flow value to be converted.</param>
    ''' <param name="fromSys">a unit system that represents the current units of the given value.</param>
    ''' <param name="toSys">a unit system to which to convert the given value.</param>
    ''' <returns>a new flow value in the specified units.</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFlowValue(ByVal value As Double, _
                              ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) FlowUnits(sys), -1)
    End Function

#End Region

#End Region

#End Region

#Region "Operators, Equals, and So On"

#Region " Copy From "

    ''' <summary>
    ''' Copies the state of the given supersubclass, entity, to this 
    ''' object overwriting all of the data fields and references including 
    ''' the given copy's UID in the case that they are both the same type.
    ''' </summary>
    ''' <param name="other">An object whose state we are replacing this object's
    ''' state with.</param>
    ''' <param name="copyUID">Used to copy() specifies whether or not the cloned scenario
    ''' object's UID is equal to this specification's.</param>
    ''' <param name="undos">An object used to record undoable changes.</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyFrom(ByVal other As IEntity, Optional ByVal copyUID As Boolean = False, _
                                  Optional ByVal undos As IUndoPack = Nothing)

        ' Copying from itself must stop here. Otherwise the Clear below would empty the source
        ' list before the loop reads it, and every flow-vs-head point would be lost.
        If other Is Me Then Return

        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
        MyBase.CopyFrom(other, copyUID, undos)

        Dim wpOther As WaterPumpSpec = TryCast(other, WaterPumpSpec)
        If wpOther IsNot Nothing Then

            ' Copy all other properties.
            Me.Voltage(undos) = wpOther._voltage
            Me.PumpType(undos) = wpOther._type
            Me.PowerSetting(undos) = wpOther._powSet

            ' The list contents are replaced in place rather than the list itself, so the
            ' WithEvents handlers stay attached. Each Add is recorded separately in undos and
            ' raises the add events.
            myFlowVsHeadVals.Clear(undos)
            For Each pr As Pair(Of Double, Double) In wpOther.myFlowVsHeadVals
                myFlowVsHeadVals.Add(pr, undos)
            Next

        End If

    End Sub

#End Region

#Region " Difference "

    ''' <summary>
    ''' Check if there are any differences between the fields or references 
    ''' of this basic Specification and another.
    ''' </summary>
    ''' <param name="other">the specification to compare to this one.</param>
    ''' <param name="intoDict">a dictionary to put the differences between
    ''' other and this specification or nothing to have the dictionary generated automatically.</param>
    ''' <returns>a dictionary of the differences between this specification and other
    ''' guaranteed to contain any differences found in intoDict.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Difference(ByVal other As Specification, _
            Optional ByVal intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing) _
            As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))

        ' Base differences are always collected. A null or non-pump other adds nothing more.
        intoDict = MyBase.Difference(other, intoDict)
        If other Is Nothing Then Return intoDict
        Dim wp As WaterPumpSpec = TryCast(other, WaterPumpSpec)
        If wp Is Nothing Then Return intoDict

        ' Both voltage parts are compared exactly.
        If Voltage <> wp.Voltage Then intoDict.Add(VOLTAGE_TAG, New Pair(Of Object, Object)(Voltage, wp.Voltage))
        If Me.PumpType <> wp.PumpType Then intoDict.Add("Type", _
                                                          New Pair(Of Object, Object)(Me.PumpType, wp.PumpType))
        If Me.PowerSetting <> wp.PowerSetting Then intoDict.Add("Power Settings", _
                                                          New Pair(Of Object, Object)(Me.PowerSetting, wp.PowerSetting))
        ' Lists are compared with ItemListEquality and reported as strings built by
        ' MakeFlowValueList.
        If Not Common.Collections.UtilFuncs.ItemListEquality(Me.myFlowVsHeadVals, wp.myFlowVsHeadVals) Then intoDict.Add("Power Settings", _
                                                                                            New Pair(Of Object, Object)(MakeFlowValueList(Me.myFlowVsHeadVals),
                                                                                            MakeFlowValueList(wp.myFlowVsHeadVals)))

        Return intoDict
    End Function

#End Region

#Region " Equality "

    ''' <summary>
    ''' Determine whether this WaterPumpSpec and obj are equal.
    ''' </summary>
    ''' <param name="obj">The water pump specification to 
    ''' compare to this specification.</param>
    ''' <returns>True if this WaterPumpSpec and specification are equal. False otherwise.
    ''' Specifications are equal if all of their data fields, references, UIDs, and units
    ''' are the same.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim item As WaterPumpSpec = TryCast(obj, WaterPumpSpec)
        ' Equality uses the = operator, which includes base fields and UIDs.
        Return item IsNot Nothing AndAlso Me = item
    End Function
    ''' <summary>
    ''' Determines if two water pump specifications are equal if a user ID map is used.
    ''' </summary>
    ''' <param name="other">The other specification of a pump.</param>
    ''' <param name="idMap">The user ID map to be used for the equality test</param>
    ''' <returns>Returns true if equal, and false if not.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' The base comparison, which uses the id map, runs first. This type's fields are checked
        ' only if it passes.
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim item As WaterPumpSpec = TryCast(other, WaterPumpSpec)
        If item Is Nothing Then Return False
        If Me._voltage <> item._voltage _
            OrElse Me._type <> item._type _
            OrElse Me._powSet <> item._powSet _
            Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Me.myFlowVsHeadVals, item.myFlowVsHeadVals)
    End Function
    ''' <summary>
    ''' Determines if two water pump specifications are equal.
    ''' </summary>
    ''' <param name="other">The other water pump specification.</param>
    ''' <returns>Returns true if equal, and false if not.</returns>
    ''' <remarks></remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' The same fields as Equals are compared, but the base check ignores GUIDs.
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim item As WaterPumpSpec = TryCast(other, WaterPumpSpec)
        If item Is Nothing Then Return False
        If Me._voltage <> item._voltage _
            OrElse Me._type <> item._type _
            OrElse Me._powSet <> item._powSet _
            Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Me.myFlowVsHeadVals, item.myFlowVsHeadVals)
    End Function
    ''' <summary>
    ''' Compares the water pump specifications to see if they are equal.
    ''' </summary>
    ''' <param name="o1">A water pump specification</param>
    ''' <param name="o2">A water pump specification</param>
    ''' <returns>Returns true if equal, and returns false if not.</returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal o1 As WaterPumpSpec, ByVal o2 As WaterPumpSpec) As Boolean
        ' This also returns True when both are Nothing.
        If o1 Is o2 Then Return True
        ' The casts make this call the Specification operator, not this one, which avoids
        ' recursion. Base fields and UIDs are compared first.
        If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False
        If o1._voltage <> o2._voltage _
            OrElse o1._type <> o2._type _
            OrElse o1._powSet <> o2._powSet _
            Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(o1.myFlowVsHeadVals, o2.myFlowVsHeadVals)
    End Operator
    ''' <summary>
    ''' Compares the two water pump specifications to see if they are not equal.
    ''' </summary>
    ''' <param name="o1">A water pump specification</param>
    ''' <param name="o2">A water pump specification</param>
    ''' <returns>Returns true if not equal, and returns false if equal.</returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal o1 As WaterPumpSpec, ByVal o2 As WaterPumpSpec) As Boolean
        ' Defined as the negation of =, so the two operators cannot disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

#End Region

#Region "Serialization and Deserialization "

    ''' <summary>
    ''' Serializes to specification's information into the given XmlElement and ReferenceMap
    ''' using the typeTag as the XmlName of the outer XmlElement.
    ''' </summary>
    ''' <param name="typeTag">A tag for the XmlElement.</param>
    ''' <param name="into">the node into which to serialize this object.</param>
    ''' <param name="forAppVersion">the version of the application for which this serialization
    ''' is meant.</param>
    ''' <returns>the Log to which error entries were added.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
             ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The pump type is stored as its integer value; see the Types enum.
        into.AddInt32(PUMP_TYPE_TAG, CInt(_type))
        into.AddDouble(POW_SET_TAG, _powSet)
        into.AddComplex(VOLTAGE_TAG, _voltage)

        ' An empty or missing list writes no HeadVals tag at all.
        If Not IsNullOrEmpty(myFlowVsHeadVals) Then _
        into.AddObject(HEAD_FLRT_TAG, myFlowVsHeadVals)

        Return errLog
    End Function

    ''' <summary>
    ''' Fills in the information for the given specification from another Xml. This information
    ''' tells how to deserialize this object's members from an Xml.
    ''' </summary>
    ''' <param name="typeTag">A tag for the IInputArchiveNode.</param>
    ''' <param name="from">A node for the source node.</param>
    ''' <param name="forAppVersion">Application Version for parsing this object.</param>
    ''' <returns>the Log to which error entries were added.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
                ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

        ' Missing tags fall back to a Power pump, a power setting of 0.0 and zero voltage.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        '' Get type of pump 
        Me._type = CType(ExtractInt32(from, PUMP_TYPE_TAG, CInt(Types.Power), errLog, StringID, ""), Types)

        'Get the power setting of this pump
        _powSet = ExtractDouble(from, POW_SET_TAG, 0.0, errLog, StringID, "")

        '' Get the voltage of the pump
        _voltage = ExtractComplex(from, VOLTAGE_TAG, Numerics.Complex.Zero, errLog, StringID, _
            UtilFuncs.VoltageString(Numerics.Complex.Zero, "No", "No", Nothing))

        '' Get the flowrate-vs-head values of the pump
        myFlowVsHeadVals = ExtractObject(from, HEAD_FLRT_TAG, myFlowVsHeadVals, Nothing, StringID, "No Values")

        Return errLog
    End Function

#End Region

#Region " Head vs. Flowrate Values Functions "

    ''' <summary>
    ''' Prepare this pump for an "add flowrate-vs-head value" request by setting the context 
    ''' of the event raised to reflect the addition of the given value to the default 
    ''' (and single) flowrate-vs-head values collection.
    ''' </summary>
    ''' <param name="sender">the entity performing the addition request.</param>
    ''' <param name="args">information about the addition request.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_AddingItem(ByVal sender As Object, _
        ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
        Handles myFlowVsHeadVals.AddingItem
        ' With no subscribers, the context is not built at all.
        If AddingFlowrateVsHeadValueEvent Is Nothing Then Return
        ' The context is set before raising, so handlers can tell which pump the addition belongs
        ' to.
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args)
        RaiseEvent AddingFlowrateVsHeadValue(Me, args)
    End Sub

    ''' <summary>
    ''' Perform any "after add" work for a flowrate-vs-head value.
    ''' </summary>
    ''' <param name="sender">the entity performing the addition operation.</param>
    ''' <param name="args">information about the add operation.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_AfterAddingItem(ByVal sender As Object, _
        ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
        Handles myFlowVsHeadVals.AfterAddingItem
        RaiseEvent AfterAddingFlowrateVsHeadValue(Me, args)
    End Sub

    ''' <summary>
    ''' Record the addition of a flowrate-vs-head value to the default 
    ''' flowrate-vs-head values collection then fire an add
    ''' event to notify handlers that a flowrate-vs-head value has been added.
    ''' </summary>
    ''' <param name="sender">the entity adding the flowrate-vs-head value.</param>
    ''' <param name="args">information about the item added.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) _
        Handles myFlowVsHeadVals.AddedItem
        MyBase.RaisePropertyChanged("HeadVsFlowrateValues")
        ' If no pack is resolved, nothing is recorded and AddedFlowrateVsHeadValue is not raised.
        ' The property-changed notice above has already gone out either way.
        Dim undos As IUndoPack = ResolveUndoPack(myFlowVsHeadVals, AddedFlowrateVsHeadValueEvent)
        If undos Is Nothing Then Return
        ' The record keeps both the item and its index in the list.
        undos.Add(New UndoableListInsert(Of Pair(Of Double, Double))(myFlowVsHeadVals, _
                                                                     args.Item, args.Index, "Add " & PairToString(args.Item) & " to " & GetTypeAndIDString() & "."))
        RaiseEvent AddedFlowrateVsHeadValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, undos))
    End Sub

    ''' <summary>
    ''' Cancel an "add" operation on the default, flowrate-vs-head values collection.
    ''' This is typically triggered when validation fails (generally, uniqueness.)
    ''' </summary>
    ''' <param name="sender">the entity canceling the add operation.</param>
    ''' <param name="args">information about the cancellation.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_AddItemCanceled(ByVal sender As Object, _
                                     ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) _
                                     Handles myFlowVsHeadVals.AddItemCanceled
        RaiseEvent AddFlowrateVsHeadValueCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Prepare this pump for a "remove flowrate-vs-head value" request by setting the context 
    ''' of the event raised to reflect the removal of the given value from the default 
    ''' (and single) flowrate-vs-head values collection.
    ''' </summary>
    ''' <param name="sender">the entity performing the removal request.</param>
    ''' <param name="args">information about the removal request.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_RemovingItem(ByVal sender As Object, _
                                              ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
                                              Handles myFlowVsHeadVals.RemovingItem
        ' With no subscribers, the removal context is not built.
        If RemovingFlowrateVsHeadValueEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, args)
        RaiseEvent RemovingFlowrateVsHeadValue(Me, args)
    End Sub

    ''' <summary>
    ''' Perform any "after Remove" work for a flowrate-vs-head value.
    ''' </summary>
    ''' <param name="sender">the entity performing the Remove operation.</param>
    ''' <param name="args">information about the Remove operation.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_AfterRemovingItem(ByVal sender As Object, _
        ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
        Handles myFlowVsHeadVals.AfterRemovingItem
        RaiseEvent AfterRemovingFlowrateVsHeadValue(Me, args)
    End Sub

    ''' <summary>
    ''' Record the removal of a FlowrateVsHead value from the default, flowrate-vs-head values collection then 
    ''' fire an event to notify handlers that a flowrate-vs-head value has been removed.
    ''' </summary>
    ''' <param name="sender">the entity removing the flowrate-vs-head value.</param>
    ''' <param name="args">information about the flowrate-vs-head value removed.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) _
        Handles myFlowVsHeadVals.RemovedItem
        MyBase.RaisePropertyChanged("HeadVsFlowrateValues")
        ' A Nothing result means nothing was recorded, and RemovedFlowrateVsHeadValue is then not
        ' raised.
        Dim undos As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(myFlowVsHeadVals, RemovedFlowrateVsHeadValueEvent, _
            args, PairToString(args.Item), Me, "")
        If undos Is Nothing Then Return
        RaiseEvent RemovedFlowrateVsHeadValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, undos))
    End Sub

    ''' <summary>
    ''' Cancel a "Remove" operation on the default, flowrate-vs-head values collection.
    ''' </summary>
    ''' <param name="sender">the entity canceling the Remove operation.</param>
    ''' <param name="args">information about the cancellation.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_RemoveItemCanceled(ByVal sender As Object, _
                                         ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) _
                                         Handles myFlowVsHeadVals.RemoveItemCanceled
        RaiseEvent RemoveFlowrateVsHeadValueCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Set the item to a proper instance before being added in this water pump specification's
    ''' default flowrate-vs-head values collection.
    ''' </summary>
    ''' <param name="forList">the list into which the object will be added.</param>
    ''' <param name="item">the default object with which to fill-in a set of default values
    '''         for the item to be added into the list.</param>
    ''' <remarks></remarks>
    Private Sub myFlowVsHeadVals_CreateNewItem(ByVal forList As Object, ByRef item As Pair(Of Double, Double)) _
        Handles myFlowVsHeadVals.CreateNewItem
        ' Every new row starts at flow 0 and head 0. Two new rows left unedited share flow 0 and
        ' will log DUPLICATE_FLOW_VALUES.
        item = New Pair(Of Double, Double)(0.0, 0.0)
    End Sub

    ''' <summary>
    ''' A helper to put the flow values into a list.
    ''' </summary>
    ''' <param name="fvl">A list of flow values.</param>
    ''' <returns>Return the lists of flow values concatenated into one string.</returns>
    ''' <remarks></remarks>
    Private Function MakeFlowValueList(ByVal fvl As Common.Collections.IReadOnlyList(Of Pair(Of Double, Double))) As String
        ' Nothing or an empty list gives "". Otherwise pairs are joined with ";" with no trailing
        ' separator; for example, (0, 50) and (10, 40) give "[0, 50];[10, 40]".
        Dim ret As String = ""
        If IsNullOrEmpty(fvl) Then Return ret
        ' The last pair is appended after the loop so that no ";" follows it. With a single pair
        ' the loop does not run.
        For ind As Integer = 0 To fvl.Count - 2
            ret &= PairToString(fvl(ind)) & ";"
        Next
        ret &= PairToString(fvl.Last)

        Return ret
    End Function

    ''' <summary>
    ''' A string representation of a pair.
    ''' </summary>
    ''' <param name="pr">The pair that will be represented as a string</param>
    ''' <returns>A string representation of the pair.</returns>
    ''' <remarks></remarks>
    Private Shared Function PairToString(ByVal pr As Pair(Of Double, Double)) As String
        ' Doubles are formatted with the current culture, so the decimal separator may be a comma.
        Return "[" & pr.First.ToString & ", " & pr.Second.ToString & "]"
    End Function

    ''' <summary>
    ''' Method for sorting flowrate values.
    ''' </summary>
    ''' <returns>Returns a property descriptor</returns>
    ''' <remarks></remarks>
    Private Shared Function GetSortProp() As System.ComponentModel.PropertyDescriptor
        ' Find is case-sensitive here and returns Nothing if Pair has no property named "First".
        Return System.ComponentModel.TypeDescriptor.GetProperties(GetType(Pair(Of Double, Double))).Find("First", False)
    End Function

#End Region
    'Define all constructors
#Region "Constructors "

    ''' <summary>
    ''' Registers the log entry prototypes of this specification type.
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' Each key added through AddEntryIf needs its prototype registered here. {0} is filled
        ' with GetTypeAndIDString.
        LOGENTMGR.Prototype(ERRS.NEGATIVE_FLOW_VALUE) = MakePrototype(LogCategories.Error, _
            "{0} has one or more negative flow rate values.", _
            "The flow rate values specified for a Flow Rate vs. Head pump must be non-negative.", _
            New String() {"The type and name of this water pump specification."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_HEAD_VALUE) = MakePrototype(LogCategories.Error, _
            "{0} has one or more negative head values.", _
            "The head values specified for a Flow Rate vs. Head pump must be non-negative.", _
            New String() {"The type and name of this water pump specification."})
        LOGENTMGR.Prototype(ERRS.DUPLICATE_FLOW_VALUES) = MakePrototype(LogCategories.Error, _
            "{0} has one or more duplicate flow rate values.", _
            "The flow rate values specified for a Flow Rate vs. Head pump must be unique.", _
            New String() {"The type and name of this water pump specification."})
        LOGENTMGR.Prototype(ERRS.NO_FLOWRATE_VS_HEAD_VALUES) = MakePrototype(LogCategories.Error, _
            "{0} is a head vs. flow rate pump but has no head vs. flow rate values.", _
            "The head vs. flow rate pump type must have at least 1 head vs. flow rate value.", _
            New String() {"The type and name of this water pump specification."})
        LOGENTMGR.AssertEntityType(GetType(WaterPumpSpec))
    End Sub

    ''' <summary>
    ''' Creates a new specification from a database row. Assumes 
    ''' the row comes from the WaterPumpSpecs table.
    ''' </summary>
    ''' <param name="specRow">The row from which to create a 
    ''' specification.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal specRow As SpecificationDBDataSet.WaterPumpSpecsRow)
        Me.New(specRow.StringID)
        ' The row's Guid replaces the UID assigned by the constructor, so this spec keeps the
        ' row's identity.
        ResetUID(specRow.Guid)
        Me.Notes = specRow.Notes
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        ' Voltage goes through the public setter and so through the voltage events. _type and
        ' _powSet below are written straight to the fields with no events or undo records. No
        ' flow-vs-head points come from the row, so the list starts empty.
        Me.Voltage = New Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)
        'Set the unit system
        Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)
        ' Set pump type information.
        Me._type = CType(specRow.Type, Types)
        Me._powSet = specRow.PowerSetting
    End Sub

    ''' <summary>
    ''' Default constructor creates a new specification with an empty name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The name starts empty; this matches the summary.
        MyBase.New(String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new specification with the given name.
    ''' </summary>
    ''' <param name="name">The string name for the new specification.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">the specification to copy into this one.</param>
    ''' <param name="copyUID">indicates whether the copy should or should not get the same 
    ''' UID as its source.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As WaterPumpSpec, Optional ByVal copyUID As Boolean = False)
        ' These fields are copied directly, with no events and no undo records.
        MyBase.New(copy, copyUID)
        ' Copy pump type information.
        Me._type = copy._type
        Me._powSet = copy._powSet
        Me._voltage = copy._voltage
        ' This gives the copy its own list instance, so adding or removing points on one spec does
        ' not change the other's list. Assigning the WithEvents field attaches this instance's
        ' handlers to the new list.
        Me.myFlowVsHeadVals = _
            New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(copy.myFlowVsHeadVals, SortType.Insertion)
    End Sub

#End Region

End Class
