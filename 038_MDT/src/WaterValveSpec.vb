' Defines a valve specification that holds a diameter, a minor loss coefficient, a valve type, a
' type-specific setting (pressure, flow or TCV loss coefficient) and, for general purpose valves,
' a sorted list of flow versus head loss pairs. Every scalar setter sends its change through the
' undo manager together with four events, so each edit can be undone and observed. The list's own
' events are forwarded as head loss events, and each add or remove is recorded in an undo pack.
' Validation methods write prototype-based entries into a shared Log, and VerifyUsability runs
' them in one pass. Equality, copy, difference, unit conversion and serialization all walk the
' same six scalar fields plus the list.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util



<Util.TypeName("water valve specification")>
Public Class WaterValveSpec : Inherits Specification
    ' Instance-specific logging-related constants and variables
    Private Enum ERRS
        ZERO_DIAMETER
        NEGATIVE_DIAMETER
        NEGATIVE_MINOR_LOSS
        NEGATIVE_TCV_LOSS_COEFF
        NO_HEAD_LOSS_VALUES
        NEGATIVE_GPV_FLOWRATE_VALUE
        NEGATIVE_GPV_HEADLOSS_VALUE
        DUPLICATE_GPV_FLOWRATE_VALUES
        NEGATIVE_PRESSURE
        NEGATIVE_FLOW
        ZERO_PRESSURE
        ZERO_FLOW
    End Enum

    ''' <summary>
    ''' One manager for the whole class, filled once by the shared constructor and read by every
    ''' Check/Test method and by the registration methods.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterValveSpec), False)
    ' Class-related constants
    Private Shared ReadOnly DIAMETER_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty(DIAMETER_TAG, Type.EmptyTypes)
    Private Shared ReadOnly VALVE_TYPE_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty("ValveType", Type.EmptyTypes)
    Private Shared ReadOnly MINOR_LOSS_COEFF_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty("MinorLossCoefficient", Type.EmptyTypes)
    Private Shared ReadOnly PRESSURE_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty(PRESSURE_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TCV_LOSS_COEFF_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty(TCV_LOSS_COEFF_TAG, Type.EmptyTypes)
    Private Shared ReadOnly FLOW_PROP As System.Reflection.PropertyInfo = GetType(WaterValveSpec).GetProperty(FLOW_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Values are saved as Int32 by Serialize and cast back by Deserialize and the database row
    ''' constructor, so reordering or inserting members changes what stored numbers mean. The
    ''' Display names feed the valve type shown in LoadPropertyEntries.
    ''' </summary>
    Public Enum Types
        <System.ComponentModel.DataAnnotations.Display(Name:="Pressure Reducing Valve")> PRV
        <System.ComponentModel.DataAnnotations.Display(Name:="Pressure Sustaining Valve")> PSV
        <System.ComponentModel.DataAnnotations.Display(Name:="Pressure Breaker Valve")> PBV
        <System.ComponentModel.DataAnnotations.Display(Name:="Flow Control Valve")> FCV
        <System.ComponentModel.DataAnnotations.Display(Name:="Throttle Control Valve")> TCV
        <System.ComponentModel.DataAnnotations.Display(Name:="General Purpose Valve")> GPV
    End Enum

    '******************************************************************************************************************************************************
    Shared Sub New()
        ' {0} in each message is filled with the valve's type-and-ID string. Zero values are
        ' warnings and negative values are errors, so a zero diameter, pressure or flow does not
        ' mark the spec as an error.
        LOGENTMGR.Prototype(ERRS.NEGATIVE_DIAMETER) = MakePrototype(LogCategories.Error, "{0} has a negative diameter.", "A valve cannot have a negative diameter.", "The type and name of this valve specification.")
        LOGENTMGR.Prototype(ERRS.ZERO_DIAMETER) = MakePrototype(LogCategories.WARNING, "{0} has a diameter value of zero.", "Valve diameter values should be greater than 0.  They can be equal to zero if you wish to define a valve that costs money but can store no water. However, be aware that such a valve will not be useful in the analyses carried out by the MDT.", "The type and name of this valve specification.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_MINOR_LOSS) = MakePrototype(LogCategories.Error, "{0} has a negative minor loss coefficient.", "The minor loss coefficient must be a non-negative number.", "The type and name of this valve specification.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_FLOW) = MakePrototype(LogCategories.Error, "{0} has a negative flow value assigned.", "Flow through a valve cannot be a negative number.  Generally, it should be greater than 0.", "The type and name of this valve.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_PRESSURE) = MakePrototype(LogCategories.Error, "{0} has a negative pressure value assigned.", "The pressure across a valve cannot be a negative number.  Generally, it should be greater than 0.", "The type and name of this valve.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_TCV_LOSS_COEFF) = MakePrototype(LogCategories.Error, "{0} has a negative loss coefficient value assigned.", "The loss coefficient of a valve cannot be a negative number.  Generally, it should be greater than 0.", "The type and name of this valve.")
        LOGENTMGR.Prototype(ERRS.ZERO_FLOW) = MakePrototype(LogCategories.WARNING, "{0} has a flow value of 0.", "Flow through a valve should be greater than 0.", "The type and name of this valve.")
        LOGENTMGR.Prototype(ERRS.ZERO_PRESSURE) = MakePrototype(LogCategories.WARNING, "{0} has a pressure value of 0.", "The pressure across a valve should be greater than 0.", "The type and name of this valve.")
        ' The four GPV prototypes take no parameter description; the negative-value ones use {1}
        ' for the offending flow or head loss number.
        LOGENTMGR.Prototype(ERRS.NO_HEAD_LOSS_VALUES) = MakePrototype(LogCategories.Error, "{0} is a GPV and has no flow vs. head loss data.", "GPVs must have a flow vs. head loss curve.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_GPV_FLOWRATE_VALUE) = MakePrototype(LogCategories.Error, "{0} has a negative flow rate value in the flow vs. head loss data ({1}).", "All flow rate values must be non-negative for GPVs.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_GPV_HEADLOSS_VALUE) = MakePrototype(LogCategories.Error, "{0} has a negative head loss value in the flow vs. head loss data ({1}).", "All head loss values must be non-negative for GPVs.")
        LOGENTMGR.Prototype(ERRS.DUPLICATE_GPV_FLOWRATE_VALUES) = MakePrototype(LogCategories.Error, "{0} has duplicate flow rate values in the flow vs. head loss data.", "All flow rate values must be unique for GPVs.")
        ' Runs after every prototype is assigned, so the manager is complete before any instance
        ' reports an entry.
        LOGENTMGR.AssertEntityType(GetType(WaterValveSpec))
    End Sub

#Region "Publicly Available Events"
    'Changing Diameter Event
    Public Event ChangingDiameter As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Each watched value has four events in this order: Changing, AfterChanging, Changed (carries
    ''' the undo pack) and Canceled. The setters pass all four to the undo manager as a set, and the
    ''' head loss groups below are raised by the list handlers at the end of the class.
    ''' </summary>
    Public Event AfterChangingDiameter As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedDiameter As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeDiameterCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Double))
    'Changing Minor Loss Coefficient Event
    Public Event ChangingMinorLossCoefficient As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingMinorLossCoefficient As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedMinorLossCoefficient As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeMinorLossCoefficientCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Double))
    'Changing Valve Type Event
    Public Event ChangingValveType As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Types))
    Public Event AfterChangingValveType As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Types))
    Public Event ChangedValveType As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Types))
    Public Event ChangeValveTypeCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Types))
    'Changing Pressure Event
    Public Event ChangingPressure As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPressure As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedPressure As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePressureCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Double))
    'Changing Flow Event
    Public Event ChangingFlow As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingFlow As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedFlow As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeFlowCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Double))
    'Adding Item to HeadLoss Event
    Public Event AddingHeadLossValue As EventHandler(Of WaterValveSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))
    Public Event AfterAddingHeadLossValue As EventHandler(Of WaterValveSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))
    Public Event AddedHeadLossValue As EventHandler(Of WaterValveSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))
    Public Event AddHeadLossValueCanceled As EventHandler(Of WaterValveSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))
    'Removing Item from HeadLoss Event
    Public Event RemovingHeadLossValue As EventHandler(Of WaterValveSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))
    Public Event AfterRemovingHeadLossValue As EventHandler(Of WaterValveSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))
    Public Event RemovedHeadLossValue As EventHandler(Of WaterValveSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))
    Public Event RemoveHeadLossValueCanceled As EventHandler(Of WaterValveSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))
    'Changing TCV Loss Coefficient Event
    Public Event ChangingTCVLossCoefficient As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingTCVLossCoefficient As EventHandler(Of WaterValveSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedTCVLossCoefficient As EventHandler(Of WaterValveSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeTCVLossCoefficientCanceled As EventHandler(Of WaterValveSpec, ModifyValueCanceledEventArgs(Of Double))
#End Region

    ' Instance-specific class-related constants
    Private Const DIAMETER_TAG As String = "Diameter"
    Private Const VALVE_TYPE_TAG As String = "Valve Type"
    Private Const MINOR_LOSS_COEFF_TAG As String = "MinorLossCoeff"
    Private Const PRESSURE_TAG As String = "Pressure"
    Private Const FLOW_TAG As String = "Flow"
    Private Const TCV_LOSS_COEFF_TAG As String = "TCVLossCoefficient"
    Private Const HEAD_LOSS_TAG As String = "HeadLossVals"

    ''' <summary>
    ''' These six scalars are compared one by one in Equals, NonGUIDEquals, the = operator and
    ''' Difference, and copied in CopyFrom and the copy constructor; a new field must be added to
    ''' all of them.
    ''' </summary>
    Private _diameter As Double
    Private _minorLossCoeff As Double
    Private _type As Types
    Private _pressure As Double = 0.0
    Private _flow As Double = 0.0
    Private _tcvLossCoeff As Double = 0.0
    'sorted list of flow-head loss pairs where the first value of the pair is the flow in a pipe and second is the head loss associated with this flow.
    Private WithEvents myHeadLoss As New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(32, Common.Collections.SortType.QUICK_SORT) ' GPV Specific

    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Supplies the readable type name under the "Name" key rather than the CLR class name.
            Return Util.UtilFuncs.GetTypeName(Of WaterValveSpec)(Me, "Name")
        End Get
    End Property

    Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Delegates to the shared Specification helper, which works against the driver's
        ' WaterValveSpecifications collection and records into the optional undo pack.
        Return Specification.ExecuteInstallSelf(Of WaterValveSpec)(Me, Driver.INSTANCE.WaterValveSpecifications, undos)
    End Function

    Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Same pattern as InstallSelf, using the update helper on the same collection.
        Return Specification.ExecuteUpdateSelf(Of WaterValveSpec)(Me, Driver.INSTANCE.WaterValveSpecifications, undos)
    End Function

#Region "Class Specific Functions"

#Region "Diameter"
    ''' <summary>
    ''' The getter reads the field directly; every write goes through the undo-aware indexed
    ''' overload below.
    ''' </summary>
    <EventAffiliatedValue()>
    Public Overloads Property Diameter As Double
        Get
            Return Me._diameter
        End Get
        Set(value As Double)
            ' The plain setter wraps each change in a new, unnamed undo pack. Use the
            ' Diameter(undos) form to put several changes into a caller's pack.
            Diameter(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Diameter(undos) = x sets the diameter within the given pack, as in ConvertAllUnits and
    ''' CopyFrom.
    ''' </summary>
    Public Overloads WriteOnly Property Diameter(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Hands the old and new values, the four diameter events, the PropertyChanged callback
            ' and the reflected property to the undo manager, which applies and records the change
            ' inside the given pack; the description string is built from the value before the
            ' change.
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, Double)(Me, DIAMETER_TAG, Me._diameter, value, _
                                                  Me.ChangingDiameterEvent, Me.AfterChangingDiameterEvent, Me.ChangedDiameterEvent, _
                                                  Me.ChangeDiameterCanceledEvent, (Sub(s As String) Me.RaisePropertyChanged(s)), DIAMETER_PROP, _
                                                  "diameter change", _
                                                  Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(DIAMETER_TAG, Me, Me._diameter, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' A null spec yields no entries; otherwise negative and zero diameters are tested separately,
    ''' so at most one entry is added for a given value.
    ''' </summary>
    Public Overridable Function CheckDiameter(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        If Me.IsNull Then Return errLog
        ' Example: a diameter of -2 adds only NEGATIVE_DIAMETER, since -2 = 0 is false on the next
        ' line.
        If Me._diameter < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_DIAMETER, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        If Me._diameter = 0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_DIAMETER, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function
#End Region

#Region "ValveType"
    <EventAffiliatedValue()>
    Public Overloads Property ValveType As Types
        Get
            Return Me._type
        End Get
        Set(value As Types)
            ' As with Diameter, the plain setter wraps each change in a new, unnamed undo pack.
            Me.ValveType(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property ValveType(ByVal undos As IUndoPack) As Types
        Set(ByVal value As Types)
            ' The property name string must stay "ValveType" to match VALVE_TYPE_PROP, while the
            ' description uses the spaced tag. Changing the type switches which of Pressure, Flow
            ' and TCVLossCoefficient the checks and property entries use.
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, Types)(Me, "ValveType", Me._type, value, _
                                                   Me.ChangingValveTypeEvent, Me.AfterChangingValveTypeEvent, Me.ChangedValveTypeEvent, Me.ChangeValveTypeCanceledEvent, _
                                                   (Sub(s As String) Me.RaisePropertyChanged(s)), VALVE_TYPE_PROP, "valve type change", _
                                                   Common.Entities.UtilFuncs.BuildChangeDescription(Of Types)(VALVE_TYPE_TAG, Me, Me._type, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckValveType(Optional ByVal errLog As Log = Nothing) As Log
        ' Every Types value is accepted, so this only makes sure a log exists and returns it.
        Return ValidateLog(errLog)
    End Function

#End Region

#Region "MinorLossCoefficient"
    <EventAffiliatedValue()>
    Public Overloads Property MinorLossCoefficient As Double
        Get
            Return Me._minorLossCoeff
        End Get
        Set(value As Double)
            Me.MinorLossCoefficient(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property MinorLossCoefficient(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Same undoable change path as Diameter, with a readable label in the change
            ' description.
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, Double)(Me, "MinorLossCoefficient", Me._minorLossCoeff, value, _
                Me.ChangingMinorLossCoefficientEvent, Me.AfterChangingMinorLossCoefficientEvent, Me.ChangedMinorLossCoefficientEvent, _
                Me.ChangeMinorLossCoefficientCanceledEvent, (Sub(s As String) Me.RaisePropertyChanged(s)), MINOR_LOSS_COEFF_PROP, _
                "minor loss coefficient change", _
                Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Minor Loss Coefficient", Me, Me._minorLossCoeff, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckMinorLossCoefficient(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        If Me.IsNull Then Return errLog
        If Me._minorLossCoeff < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_MINOR_LOSS, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function
#End Region

#Region "TCVLossCoefficient"
    <EventAffiliatedValue()>
    Public Overloads Property TCVLossCoefficient As Double
        Get
            Return Me._tcvLossCoeff
        End Get
        Set(value As Double)
            Me.TCVLossCoefficient(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property TCVLossCoefficient(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)

            ' Unlike the other setters, this call uses the overload with an extra type argument
            ' and an explicit write-back delegate, ResetTCVLossCoefficient, through which the undo
            ' manager writes the field.
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, WaterValveSpec, Double)(Me, Me, TCV_LOSS_COEFF_TAG, Me._tcvLossCoeff, value, _
                                                               Sub(v As Double) Me.ResetTCVLossCoefficient(v), Me.ChangingTCVLossCoefficientEvent, Me.AfterChangingTCVLossCoefficientEvent, Me.ChangedTCVLossCoefficientEvent, _
                                                               Me.ChangeTCVLossCoefficientCanceledEvent, (Sub(s As String) Me.RaisePropertyChanged(s)), TCV_LOSS_COEFF_PROP, _
                                                               "TCV loss coefficient change", _
                                                               Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("TCV Loss Coefficient", Me, Me._tcvLossCoeff, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckTCVLossCoefficient(Optional ByVal errLog As Log = Nothing) As Log
        ' Check* validates the stored field; Test* accepts any candidate value, so a value can be
        ' checked before it is assigned.
        Return Me.TestTCVLossCoefficient(Me._tcvLossCoeff, errLog)
    End Function

    ''' <summary>
    ''' Returns without entries unless the type is TCV, so a negative coefficient on, for example, a
    ''' PRV is not reported.
    ''' </summary>
    Public Overridable Function TestTCVLossCoefficient(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        If Not Me.IsTCV Then Return errLog
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_TCV_LOSS_COEFF, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function
#End Region

#Region "HeadLossValues"
    'Property Definition
    Public ReadOnly Property HeadLossValues As IListWithUndo(Of Pair(Of Double, Double))
        Get
            ' Exposes the live list, so adds and removes by callers raise the head loss events and
            ' are recorded by the handlers below.
            Return Me.myHeadLoss
        End Get
    End Property

    Public Overridable Function CheckHasHeadLossValues(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        If Me.IsNull Then Return errLog
        ' An empty curve is an error only for GPVs; other types may leave the list empty.
        If Me.IsGPV AndAlso Me.myHeadLoss.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_HEAD_LOSS_VALUES, errLog, Driver.LogEntryRegistry, Me.GetTypeAndIDString)
        Return errLog
    End Function

    Public Overridable Function CheckHeadLossValues(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        If Me.IsNull Then Return errLog
        ' Only GPVs use the curve, so other types skip every check below even if they hold pairs.
        If Me._type <> Types.GPV Then Return errLog

        Dim negHead As Double? = Nothing
        Dim negFlow As Double? = Nothing

        ' Each negative value overwrites the last one, so at most one entry per kind is logged and
        ' it quotes the last negative value found. Example: pairs (-1, 2), (-3, 4) report only -3.
        For Each hlPair As Pair(Of Double, Double) In Me.HeadLossValues
            Dim flow As Double = hlPair.First
            Dim head As Double = hlPair.Second
            If flow < 0.0 Then negFlow = flow
            If head < 0.0 Then negHead = head
        Next

        If negFlow IsNot Nothing Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_GPV_FLOWRATE_VALUE, errLog, Driver.LogEntryRegistry, Me.GetTypeAndIDString, negFlow.Value)
        If negHead IsNot Nothing Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_GPV_HEADLOSS_VALUE, errLog, Driver.LogEntryRegistry, Me.GetTypeAndIDString, negHead.Value)

        Dim dupExists As Boolean = False
        ' Compares every flow with every later flow and stops at the first match; equality is
        ' exact, so 1.0 and 1.0000001 count as distinct. Example: flows 2, 5, 2 set dupExists on
        ' the pair at indexes 0 and 2.
        For firstPairEl As Integer = 0 To myHeadLoss.Count - 1
            Dim val1 As Double = myHeadLoss(firstPairEl).First
            For secEl As Integer = firstPairEl + 1 To myHeadLoss.Count - 1
                Dim val2 As Double = myHeadLoss(secEl).First
                If val1 = val2 Then
                    dupExists = True
                    Exit For
                End If
            Next
            If dupExists Then Exit For
        Next

        ' Only one duplicate entry is logged however many repeats exist.
        If dupExists Then LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_GPV_FLOWRATE_VALUES, errLog, Driver.LogEntryRegistry, Me.GetTypeAndIDString)
        Return errLog
    End Function

#End Region

#Region "Pressure"
    <EventAffiliatedValue()>
    Public Overloads Property Pressure As Double
        Get
            Return Me._pressure
        End Get
        Set(value As Double)
            Me.Pressure(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property Pressure(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, Double)(Me, PRESSURE_TAG, Me._pressure, value, _
                                          Me.ChangingPressureEvent, Me.AfterChangingPressureEvent, Me.ChangedPressureEvent, _
                                          Me.ChangePressureCanceledEvent, (Sub(s As String) Me.RaisePropertyChanged(s)), PRESSURE_PROP, _
                                          "pressure change", _
                                          Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(PRESSURE_TAG, Me, Me._pressure, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' For a null spec the log is still created and returned, without testing.
    ''' </summary>
    Public Overridable Function CheckPressure(Optional ByVal errLog As Log = Nothing) As Log
        If Me.IsNull Then Return ValidateLog(errLog)
        Return Me.TestPressure(Me._pressure, errLog)
    End Function

    Public Overridable Function TestPressure(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        ' Pressure matters only for PRV, PSV and PBV; for the other types any value, even
        ' negative, passes. Zero gives a warning and a negative value an error.
        If Not Me.IsPressureValve Then Return errLog
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_PRESSURE, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        If potential = 0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_PRESSURE, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function

#End Region

#Region "Flow"

    <EventAffiliatedValue()>
    Public Overloads Property Flow As Double
        Get
            Return Me._flow
        End Get
        Set(value As Double)
            Me.Flow(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property Flow(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValveSpec, Double)(Me, FLOW_TAG, Me._flow, value, _
                                          Me.ChangingFlowEvent, Me.AfterChangingFlowEvent, Me.ChangedFlowEvent, _
                                          Me.ChangeFlowCanceledEvent, (Sub(s As String) Me.RaisePropertyChanged(s)), FLOW_PROP, _
                                          "flow change", _
                                          Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(FLOW_TAG, Me, Me._flow, value), undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckFlow(Optional ByVal errLog As Log = Nothing) As Log
        ' Delegates to TestFlow, which only applies to FCVs.
        If Me.IsNull Then Return errLog
        Return Me.TestFlow(Me._flow, errLog)
    End Function

    Public Overridable Function TestFlow(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog) 'Ensure log will be present.
        ' Only FCVs use Flow; the zero case is a warning, the negative case an error, mirroring
        ' TestPressure.
        If Not Me.IsFlowValve Then Return errLog
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_FLOW, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        If potential = 0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_FLOW, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString))
        Return errLog
    End Function

#End Region

#Region "Pressure Valve Logic"

    Public ReadOnly Property IsPressureValve As Boolean
        Get
            ' The four Is* properties divide Types into pressure valves (PRV, PSV, PBV), the flow
            ' valve (FCV), TCV and GPV, and each check, along with LoadPropertyEntries, uses them
            ' to skip settings that do not apply to the current type.
            Return Me._type = Types.PRV OrElse Me._type = Types.PSV OrElse Me._type = Types.PBV
        End Get
    End Property

    Public ReadOnly Property IsFlowValve As Boolean
        Get
            Return Me._type = Types.FCV
        End Get
    End Property

    Public ReadOnly Property IsTCV As Boolean
        Get
            Return Me._type = Types.TCV
        End Get
    End Property

    Public ReadOnly Property IsGPV As Boolean
        Get
            Return Me._type = Types.GPV
        End Get
    End Property

#End Region


#End Region

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyUsability(errLog) 'Passes errLog to the base classes and initializes errLog if it's null
        ' Runs the checks in a fixed order on the same log after the base checks;
        ' TCVLossCoefficient is checked by its own method.
        CheckDiameter(errLog)
        CheckMinorLossCoefficient(errLog)
        CheckValveType(errLog)
        CheckPressure(errLog)
        CheckFlow(errLog)
        CheckHasHeadLossValues(errLog)
        CheckHeadLossValues(errLog)
        Return errLog
    End Function

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        ' Uses the copy constructor, so the clone gets its own head loss list rather than sharing
        ' this one.
        Return New WaterValveSpec(Me, copyUID)
    End Function

    '_____________________________________________________________________

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
        MyBase.LoadPropertyEntries(pe)
        ' Diameter, minor loss coefficient and the type's display name are always listed; then
        ' only the one setting that applies to the type is added, so a GPV shows none of pressure,
        ' flow or TCV coefficient.
        If Not Me.IsNull Then
            Dim u As String = Me.DiameterUnits.ToUnitString
            Dim ps As New PropertyStyle(PropertyEntry.LENGTH_STYLE, u)
            pe.AddSubProperty(DIAMETER_TAG, Me.Diameter, "", "", ps, Nothing, Nothing)
            pe.AddSubProperty("MinorLossCoefficient", Me.MinorLossCoefficient, "", "", Nothing, Nothing, Nothing)
            pe.AddSubProperty(VALVE_TYPE_TAG, Util.UtilFuncs.GetEnumDisplayValue(Me.ValveType, "Name"), "", "", Nothing, Nothing, Nothing)
            ' Each unit string comes from this spec's own unit system through the instance unit
            ' properties.
            If Me.IsPressureValve Then
                u = Me.PressureUnits.ToUnitString
                ps = New PropertyStyle(PropertyEntry.LENGTH_STYLE, u)
                pe.AddSubProperty(PRESSURE_TAG, Me.Pressure, "", "", ps, Nothing, Nothing)
            ElseIf Me.IsFlowValve Then
                u = Me.FlowUnits.ToUnitString
                ps = New PropertyStyle(PropertyEntry.LENGTH_STYLE, u)
                pe.AddSubProperty(FLOW_TAG, Me.Flow, "", "", ps, Nothing, Nothing)
            ElseIf Me.IsTCV Then
                ' The TCV coefficient is unitless, so no style is attached.
                pe.AddSubProperty("TCV Loss Coefficient", Me.TCVLossCoefficient, "", "", Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first ApplySort orders pairs ascending by flow, found through the "First" property
    ''' descriptor; the second call passes no comparer with MERGE_SORT.
    ''' </summary>
    Public Sub SortHeadLossValues()
        'Sort the head loss data so it is always perfectly ordered.  This will allow copies of data to be more easily compared from file state to file state.
        myHeadLoss.ApplySort(GetSortProp(), System.ComponentModel.ListSortDirection.Ascending)
        myHeadLoss.ApplySort(CType(Nothing, System.Collections.Generic.IComparer(Of Pair(Of Double, Double))), Common.Collections.SortType.MERGE_SORT, Nothing)
    End Sub

    ''' <summary>
    ''' Gets all of the log entry prototypes that help classify the log entries that can be produced by the water valve specification class' error checking functions.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes come first, then this class's, so a caller gets the whole inheritance
        ' chain in one list.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Add all of the entries in the class's log entry manager to the input registry.  Can be used from the outside by the 
    ''' class that is registering all its log entries. Helps isolate the registration task by allowing each class's setup
    ''' to remain local to the class itself.
    ''' </summary>
    ''' <param name="reg">The registry to add entries to.</param>
    ''' <remarks></remarks>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Specification.RegisterAllLogEntries(reg)
        ' Registers the Specification entries before this class's own, matching
        ' GetEntryPrototypes.
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#Region "Conversion functions"
    Public Shared ReadOnly Property DiameterUnits(ByVal inSys As Common.Units.Managed.System) As Common.Units.Managed.Unit
        Get
            ' Diameter uses the system's pipe diameter unit; the instance overload below applies
            ' it to this spec's UnitSystem.
            Return inSys.UnitOf(Driver.Units.PipeDiameter)
        End Get
    End Property

    Public ReadOnly Property DiameterUnits As Common.Units.Managed.Unit
        Get
            Return DiameterUnits(Me.UnitSystem)
        End Get
    End Property


    Public Shared ReadOnly Property FlowUnits(ByVal inSys As Common.Units.Managed.System) As Common.Units.Managed.Unit
        Get
            Return inSys.UnitOf(Driver.Units.Flow)
        End Get
    End Property

    Public ReadOnly Property FlowUnits As Common.Units.Managed.Unit
        Get
            Return FlowUnits(Me.UnitSystem)
        End Get
    End Property

    Public Shared ReadOnly Property PressureUnits(ByVal inSys As Common.Units.Managed.System) As Common.Units.Managed.Unit
        Get
            ' Pressure comes straight from the unit system; ConvertHeadValue also uses this unit
            ' for head loss values.
            Return inSys.Pressure
        End Get
    End Property

    Public ReadOnly Property PressureUnits As Common.Units.Managed.Unit
        Get
            Return PressureUnits(Me.UnitSystem)
        End Get
    End Property


    Public Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
        MyBase.ConvertAllUnits(fromSys, toSys, undos)
        ' Each scalar goes through the undoable setter into the caller's pack, so a unit
        ' conversion is undone as one step with the rest.
        Diameter(undos) = Me.ConvertDiameter(fromSys, toSys)
        Me.Flow(undos) = Me.ConvertFlow(fromSys, toSys)
        Me.Pressure(undos) = Me.ConvertPressure(fromSys, toSys)
        ' Takes a snapshot before Clear, since the loop below would otherwise read a list it has
        ' just emptied.
        Dim myUndoHLVals As New Common.Collections.List(Of Pair(Of Double, Double))(Me.myHeadLoss)
        ' The list rebuild goes into its own sequential pack, nested into the caller's pack when
        ' one is given, so its clear and re-adds undo in order.
        Dim myUndos As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        If undos IsNot Nothing Then undos.Add(myUndos)
        Me.myHeadLoss.Clear(myUndos)
        For Each hlPairVal As Pair(Of Double, Double) In myUndoHLVals
            ' Each pair is converted from the spec's current UnitSystem to toSys. Example: with
            ' two pairs the pack holds one clear followed by two inserts.
            Me.myHeadLoss.Add(Me.ConvertHeadLossValues(hlPairVal, toSys), myUndos)
        Next
    End Sub

    Public Shared Function ConvertHeadLossValues(ByVal hlVals As Pair(Of Double, Double), fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Pair(Of Double, Double)
        ' Flow is converted with flow units and head loss with pressure units; the pair keeps its
        ' (flow, head) order.
        Dim f As Double = ConvertFlowValue(hlVals.First, fromSys, toSys)
        Dim h As Double = ConvertHeadValue(hlVals.Second, fromSys, toSys)
        Return MakePair(f, h)
    End Function

    Public Function ConvertHeadLossValues(ByVal hlVals As Pair(Of Double, Double), toSys As Common.Units.Managed.System) As Pair(Of Double, Double)
        Return ConvertHeadLossValues(hlVals, Me.UnitSystem, toSys)
    End Function


    Public Function ConvertHead(ByVal value As Double, toSys As Common.Units.Managed.System) As Double
        Return ConvertHeadValue(value, Me.UnitSystem, toSys)
    End Function

    Public Shared Function ConvertHeadValue(value As Double, fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        ' Head values are converted with the pressure unit of each system, through the shared
        ' ConvertValue helper.
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) PressureUnits(sys), -1)
    End Function

    Public Function ConvertDiameter(toSys As Common.Units.Managed.System) As Double
        Return ConvertDiameterValue(Me.Diameter, Me.UnitSystem, toSys)
    End Function

    Public Function ConvertDiameter(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        Return ConvertDiameterValue(Me.Diameter, fromSys, toSys)
    End Function

    Public Shared Function ConvertDiameterValue(value As Double, fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        ' Each Convert*Value passes a selector that picks the matching unit from either system, so
        ' one helper serves diameter, flow, pressure and head.
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) DiameterUnits(sys), -1)
    End Function


    Public Function ConvertFlow(toSys As Common.Units.Managed.System) As Double
        Return ConvertFlowValue(Me.Flow, Me.UnitSystem, toSys)
    End Function

    Public Function ConvertFlow(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        Return ConvertFlowValue(Me.Flow, fromSys, toSys)
    End Function

    Public Shared Function ConvertFlowValue(value As Double, fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) FlowUnits(sys), -1)
    End Function


    Public Function ConvertPressure(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        Return ConvertPressureValue(Me.Pressure, fromSys, toSys)
    End Function

    Public Shared Function ConvertPressureValue(value As Double, fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
        Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) PressureUnits(sys), -1)
    End Function

#End Region

    '_____________________________________________________________________
    Public Overrides Sub CopyFrom(other As Entities.IEntity, Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)
        ' Copying onto itself would clear myHeadLoss before the loop reads from it, leaving the
        ' list empty; this early return prevents that.
        If other Is Me Then Return

        ' Without a caller's pack a fresh one is built so the whole copy, base fields included,
        ' undoes as a unit.
        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
        MyBase.CopyFrom(other, copyUID, undos)

        ' A non-valve source only gets the base Specification fields copied.
        Dim otherWVS As WaterValveSpec = TryCast(other, WaterValveSpec)
        If otherWVS IsNot Nothing Then

            ' Every field goes through its undoable setter, so each copy step raises the usual
            ' change events and is recorded in undos.
            Diameter(undos) = otherWVS._diameter
            Me.MinorLossCoefficient(undos) = otherWVS._minorLossCoeff
            Me.ValveType(undos) = otherWVS._type
            Me.Pressure(undos) = otherWVS._pressure
            Me.Flow(undos) = otherWVS._flow
            Me.TCVLossCoefficient(undos) = otherWVS._tcvLossCoeff
            ' Clear then re-add keeps the source's order and records a removal and an insert for
            ' each pair in the pack.
            Me.myHeadLoss.Clear(undos)
            For Each pvKVP As Pair(Of Double, Double) In otherWVS.myHeadLoss
                Me.myHeadLoss.Add(pvKVP, undos)
            Next

        End If
    End Sub

    '____________________________________________________________________
    Public Overrides Function Difference(other As Specification, Optional intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))
        ' The base class adds its own differing fields first; each entry maps a label to (this
        ' value, other value).
        intoDict = MyBase.Difference(other, intoDict)
        If other Is Nothing Then Return intoDict
        Dim otherWVS As WaterValveSpec = TryCast(other, WaterValveSpec)
        If otherWVS Is Nothing Then Return intoDict

        ' Uses exact Double comparison, so any difference at all is reported.
        If Not Me.Diameter = otherWVS.Diameter Then
            intoDict.Add(DIAMETER_TAG, New Pair(Of Object, Object)(Me.Diameter, otherWVS.Diameter))
        End If
        If Not Me.MinorLossCoefficient = otherWVS.MinorLossCoefficient Then
            intoDict.Add("Minor Loss Coefficient", New Pair(Of Object, Object)(Me.MinorLossCoefficient, otherWVS.MinorLossCoefficient))
        End If
        If Not Me.ValveType = otherWVS.ValveType Then
            intoDict.Add("Type", New Pair(Of Object, Object)(Me.ValveType, otherWVS.ValveType))
        End If
        If Not Me.Pressure = otherWVS.Pressure Then
            intoDict.Add(PRESSURE_TAG, New Pair(Of Object, Object)(Me.Pressure, otherWVS.Pressure))
        End If
        If Not Me.Flow = otherWVS.Flow Then
            intoDict.Add(FLOW_TAG, New Pair(Of Object, Object)(Me.Flow, otherWVS.Flow))
        End If
        If Not Me.TCVLossCoefficient = otherWVS.TCVLossCoefficient Then
            intoDict.Add("TCV Loss Coefficient", New Pair(Of Object, Object)(Me.TCVLossCoefficient, otherWVS.TCVLossCoefficient))
        End If
        ' The curves are compared item by item, and when they differ both are rendered as strings
        ' so the difference can be shown as text.
        If Not Common.Collections.UtilFuncs.ItemListEquality(Me.myHeadLoss, otherWVS.myHeadLoss, Nothing) Then
            Dim s1 As String = MakeHeadLossValList(Me.myHeadLoss)
            Dim s2 As String = MakeHeadLossValList(otherWVS.myHeadLoss)
            intoDict.Add("Head Loss Values", New Pair(Of Object, Object)(s1, s2))
        End If

        Return intoDict
    End Function

    '_________________________________________________
    '**************************************************
    Private Function MakeHeadLossValList(ByVal fvl As Common.Collections.IReadOnlyList(Of Pair(Of Double, Double))) As String
        Dim retStr As String = ""
        ' A null or empty list yields an empty string.
        If Common.Collections.UtilFuncs.IsNullOrEmpty(fvl) Then Return retStr
        ' Joins all but the last pair with ";" and appends the last one separately to avoid a
        ' trailing separator. Example: (1, 2), (3, 4) gives "[1, 2];[3, 4]".
        For i As Integer = 0 To fvl.Count - 2
            retStr += PairToString(fvl(i)) & ";"
        Next
        ' Numbers use Double.ToString, so the text follows the current culture's number format.
        Return retStr & PairToString(fvl.Last)
    End Function

    Private Shared Function PairToString(ByVal pr As Pair(Of Double, Double)) As String
        Return "[" & pr.First.ToString & ", " & pr.Second.ToString & "]"
    End Function

    '**************************************************
    Private Shared Function GetSortProp() As PropertyDescriptor
        ' Finds the "First" property of the pair type, which SortHeadLossValues uses as the sort
        ' key (the flow).
        Return TypeDescriptor.GetProperties(GetType(Pair(Of Double, Double))).Find("First", False)
    End Function

#Region "Equality and Equivalence"
    '_________________________________________________________
    '*********************************************************

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As WaterValveSpec = TryCast(obj, WaterValveSpec)
        ' Defers to the = operator, which compares the base part, all six scalars and the head
        ' loss lists.
        Return Not other Is Nothing AndAlso Me = other
    End Function

    '_________________________________________________________
    '*********************************************************
    Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' The base comparison uses idMap to match identifiers; the valve fields are compared only
        ' after it passes.
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim otherVS As WaterValveSpec = TryCast(other, WaterValveSpec)
        If otherVS Is Nothing Then Return False
        ' Fields are compared exactly; any mismatch stops before the list comparison.
        If Not Me._diameter = otherVS._diameter OrElse _
            Not Me._minorLossCoeff = otherVS._minorLossCoeff OrElse _
            Not Me._type = otherVS._type OrElse _
            Not Me._pressure = otherVS._pressure OrElse _
            Not Me._flow = otherVS._flow OrElse _
            Not Me._tcvLossCoeff = otherVS._tcvLossCoeff Then

            Return False
        End If

        Return Common.Collections.UtilFuncs.ItemListEquality(Me.myHeadLoss, otherVS.myHeadLoss, Nothing)

    End Function


    '_____________________________________________________________
    '*************************************************************
    Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then
            Return False
        End If

        Dim otherVS As WaterValveSpec = TryCast(other, WaterValveSpec)

        If otherVS Is Nothing Then
            Return False
        End If

        If Not Me._diameter = otherVS._diameter OrElse _
            Not Me._minorLossCoeff = otherVS._minorLossCoeff OrElse _
            Not Me._type = otherVS._type OrElse _
            Not Me._pressure = otherVS._pressure OrElse _
            Not Me._flow = otherVS._flow OrElse _
            Not Me._tcvLossCoeff = otherVS._tcvLossCoeff Then
            Return False
        End If

        Return Common.Collections.UtilFuncs.ItemListEquality(Me.myHeadLoss, otherVS.myHeadLoss, Nothing)

    End Function

    '_________________________________________________________
    '*********************************************************
    Public Shared Operator =(ByVal o1 As WaterValveSpec, ByVal o2 As WaterValveSpec) As Boolean
        If o1 Is o2 Then
            Return True
        End If
        ' Casting both operands to Specification invokes the base class operator for the inherited
        ' fields before the valve fields are checked.
        If Not (DirectCast(o1, Specification) = DirectCast(o2, Specification)) Then
            Return False
        End If
        If Not o1._diameter = o2._diameter OrElse _
            Not o1._minorLossCoeff = o2._minorLossCoeff OrElse _
            Not o1._type = o2._type OrElse _
            Not o1._pressure = o2._pressure OrElse _
            Not o1._flow = o2._flow OrElse _
            Not o1._tcvLossCoeff = o2._tcvLossCoeff Then
            Return False
        End If
        Return Common.Collections.UtilFuncs.ItemListEquality(o1.myHeadLoss, o2.myHeadLoss, Nothing)
    End Operator

    '_________________________________________________________
    '*********************************************************
    Public Shared Operator <>(ByVal o1 As WaterValveSpec, ByVal o2 As WaterValveSpec) As Boolean
        ' Defined as the exact negation of =, so both operators stay consistent.
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"
    '___________________________________________________________________________________
    Public Overrides Function Serialize(typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Base fields are written first; Deserialize reads in the same base-then-valve order.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        into.AddDouble(DIAMETER_TAG, _diameter)
        into.AddDouble(MINOR_LOSS_COEFF_TAG, _minorLossCoeff)
        ' The valve type is stored by its numeric enum value; see the note on Types.
        into.AddInt32(VALVE_TYPE_TAG, Me._type)
        into.AddDouble(PRESSURE_TAG, Me._pressure)
        into.AddDouble(FLOW_TAG, Me._flow)
        into.AddDouble(TCV_LOSS_COEFF_TAG, Me._tcvLossCoeff)
        ' An empty curve is not written at all; Deserialize then falls back to a new empty list.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Me.myHeadLoss) Then
            into.AddObject(HEAD_LOSS_TAG, Me.myHeadLoss)
        End If
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Me._diameter = Serialization.UtilFuncs.ExtractDouble(from, DIAMETER_TAG, 0.0, errLog, Me.StringID, "")
        Me._minorLossCoeff = Serialization.UtilFuncs.ExtractDouble(from, MINOR_LOSS_COEFF_TAG, 0.0, errLog, Me.StringID, "")
        ' A missing type tag reads as FCV.
        Me._type = CType(Serialization.UtilFuncs.ExtractInt32(from, VALVE_TYPE_TAG, CInt(Types.FCV), errLog, Me.StringID, ""), Types)
        Me._pressure = Serialization.UtilFuncs.ExtractDouble(from, PRESSURE_TAG, 0.0, errLog, Me.StringID, "")
        ' A missing flow tag reads as 1.0, while the other missing scalars read as 0.0.
        Me._flow = Serialization.UtilFuncs.ExtractDouble(from, FLOW_TAG, 1.0, errLog, Me.StringID, "")
        Me._tcvLossCoeff = Serialization.UtilFuncs.ExtractDouble(from, TCV_LOSS_COEFF_TAG, 0.0, errLog, Me.StringID, "")
        ' Assigning a new list to the WithEvents field moves the Handles subscriptions to it, so
        ' list events keep reaching this spec.
        Me.myHeadLoss = Serialization.UtilFuncs.ExtractObject(Of ObservableBindingListWithUndo(Of Pair(Of Double, Double)))(from, HEAD_LOSS_TAG, New ObservableBindingListWithUndo(Of Pair(Of Double, Double)), Nothing, Me.StringID, "No Values")
        Return errLog
    End Function
#End Region

#Region "Constructors and CloneAs"
    Public Sub New()
        ' A new spec starts with an empty name, zero scalars, the default Types value and an empty
        ' curve.
        MyBase.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    '_________________________________________________________
    '*********************************************************        
    Public Sub New(ByVal specRow As SpecificationDBDataSet.WaterValveSpecsRow)
        Me.New(specRow.StringID)
        ' Takes the row's GUID so the spec keeps the identity stored in the database.
        Me.ResetUID(specRow.Guid)
        Me.Notes = specRow.Notes
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        ' Fields are set directly, so loading from a row raises no change events and records no
        ' undo; the head loss list stays at its initial empty value.
        Me._diameter = specRow.Diameter
        Me._minorLossCoeff = specRow.MinorLossCoeff
        ' The row's integer type is cast to Types the same way Deserialize does.
        Me._type = CType(specRow.Type, Types)
        Me._flow = specRow.Flow
        Me._pressure = specRow.Pressure
        Me._tcvLossCoeff = specRow.TCVLossCoefficient
        ' The unit system is looked up from the row's stored value.
        Me.UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)
    End Sub

    '___________________________________________________________________________________________________
    Public Sub New(ByVal copy As WaterValveSpec, Optional ByVal copyUID As Boolean = False)
        ' The base copy runs first; the valve fields are then copied directly, without events or
        ' undo.
        MyBase.New(copy, copyUID) 'Constructs all of super classes' the components deeper in the hierarchy get constructed first.
        Me._diameter = copy._diameter
        Me._minorLossCoeff = copy._minorLossCoeff
        Me._type = copy._type
        Me._pressure = copy._pressure
        Me._flow = copy._flow
        Me._tcvLossCoeff = copy._tcvLossCoeff
        ' A new list is built from the source's items, so later edits to either spec's curve do
        ' not affect the other.
        Me.myHeadLoss = New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(copy.myHeadLoss, Common.Collections.SortType.QUICK_SORT)
        'Events will stay synced in the copy
    End Sub

    '_____________________________________________________
    '*****************************************************
    Protected Sub ResetTCVLossCoefficient(ByVal newLC As Double)
        ' Plain field write with no events or undo; the TCV setter hands it to the undo manager as
        ' the write-back delegate.
        Me._tcvLossCoeff = newLC
    End Sub

#End Region

#Region "Custom Event Handlers"

#Region "MyHeadLoss Handlers"
    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.AddingItem
        ' The context is built and the event raised only when someone subscribes, so unobserved
        ' adds skip MakeAdditionContext.
        If Not Me.AddingHeadLossValueEvent Is Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args)
            RaiseEvent AddingHeadLossValue(Me, args)
        End If
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.AfterAddingItem
        RaiseEvent AfterAddingHeadLossValue(Me, args)
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.AddedItem
        Me.RaisePropertyChanged("HeadLossValues")
        ' ResolveUndoPack decides which pack, if any, records this insert; with no pack no undo is
        ' recorded and AddedHeadLossValue is not raised.
        Dim undos As IUndoPack = ResolveUndoPack(Me.myHeadLoss, AddedHeadLossValueEvent)
        If Not undos Is Nothing Then
            ' Records the item together with its index so undoing removes it from the same
            ' position.
            undos.Add(New UndoableListInsert(Of Pair(Of Double, Double))(Me.myHeadLoss, args.Item, args.Index, "Add " & PairToString(args.Item) & " to " & Me.GetTypeAndIDString & "."))

            ' Wraps the list's arguments together with the pack, so subscribers receive the undo
            ' information as well.
            RaiseEvent AddedHeadLossValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, undos))
        End If
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.AddItemCanceled
        RaiseEvent AddHeadLossValueCanceled(Me, args)
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.RemovingItem
        ' Mirrors the adding handler: the removal context is built only when there are
        ' subscribers.
        If Not Me.RemovingHeadLossValueEvent Is Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, args)
            RaiseEvent RemovingHeadLossValue(Me, args)
        End If
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.AfterRemovingItem
        RaiseEvent AfterRemovingHeadLossValue(Me, args)
    End Sub
    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.RemovedItem
        Me.RaisePropertyChanged("HeadLossValues")
        ' The helper builds the undo record for the removal; as with adds, the removed event fires
        ' only when it returns a pack.
        Dim undos As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Me.myHeadLoss, Me.RemovedHeadLossValueEvent, args, PairToString(args.Item), Me, "")
        If Not undos Is Nothing Then
            RaiseEvent RemovedHeadLossValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, undos))
        End If
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) Handles myHeadLoss.RemoveItemCanceled
        RaiseEvent RemoveHeadLossValueCanceled(Me, args)
    End Sub

    '_______________________________________________________________________________
    '*******************************************************************************
    Private Sub myHeadLoss_CreateNewItem(ByVal forList As Object, ByRef item As Pair(Of Double, Double)) Handles myHeadLoss.CreateNewItem
        ' Items created by the binding list start as a (0, 0) pair.
        item = New Pair(Of Double, Double)(0.0, 0.0)
    End Sub

#End Region

#End Region
End Class
