Imports MDT
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Distributions
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Logging
Imports Common.Random
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util


Namespace Global.MDT
    ''' <summary>
    ''' A distribution that holds one stored value. CDF returns that value whatever x is, and
    ''' equality compares only that value. Most statistics throw instead of returning a result.
    ''' </summary>
    <Serializable> _
    <TypeNameAttribute("fixed CDF")> _
    <DisplayName("Fixed CDF")> _
    Public Class FixedCDFDist
        Inherits PropertyChangedBase
        Implements IDistribution
        Implements System.Runtime.Serialization.ISerializable
        Implements IDeserializationCallback
        Implements IEqualityComparer(Of FixedCDFDist)

        '
        ' events
        '

#Region "events"

        ''' <summary>
        ''' Raised just before the value of a parameter is changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised just before the value of a parameter is changed. Handlers for this event
        ''' can prevent the change by setting Cancel to true in the ModifyValueEventArgs object that is passed
        ''' to handlers. If this event is subsequently canceled, no further event (e.g. ChangedParameter,
        ''' AfterChangingParameter) is raised.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangingParameter As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.ChangingParameter

        ''' <summary>
        ''' Raised immediately after a parameter value has been changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised immediately after the value of the specified parameter has been changed
        ''' i.e. following a successful call to ChangingParameter. However, the code for this event should 
        ''' NOT CHANGE THE VALUE OF A PARAMETER. Handlers for this event are not able to cancel the 
        ''' modification of the parameter. Improper changes to the value of a parameter may cause infinite 
        ''' recursion if the parameter value is changed back to the original parameter value which results 
        ''' in this event being raised again.
        ''' </remarks>
        <NonSerialized()> _
        Public Event AfterChangingParameter As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.AfterChangingParameter

        ''' <summary>
        ''' Raised after the value of a parameter has been successfully changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised following a successful change in the value of a parameter. Handlers for this event
        ''' are not able to cancel the modification of the parameter. Improper changes to the value of a parameter
        ''' may cause infinite recursion if the parameter value is changed back to the original value, which
        ''' results in this event being raised again.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangedParameter As EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of Double)) Implements IDistribution.ChangedParameter

        ''' <summary>
        ''' Raised when an attempt to modify the value of a parameter has been canceled.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised when an attempt to modify the value of a parameter has been canceled.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangeParameterCanceled As EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of Double)) Implements IDistribution.ChangeParameterCanceled

        ''' <summary>
        ''' Raised when an attempt to modify the value of the fixed value has been canceled.
        ''' </summary>
        <NonSerialized()> _
        Public Event ChangeFixedValueCanceled As EventHandler(Of FixedCDFDist, ModifyValueCanceledEventArgs(Of Double))

        ''' <summary>
        ''' Raised following a successful change to the fixed value of the fixed CDF distribution.
        ''' </summary>
        <NonSerialized()> _
        Public Event ChangedFixedValue As EventHandler(Of FixedCDFDist, ModifiedValueWithUndoEventArgs(Of Double))

        ''' <summary>
        ''' Raised immediately after the fixed value of the fixed CDF distribution has been changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised immediately after the fixed value of the fixed CDF distribution has been changed
        ''' i.e. following a successful call to ChangingFixedValue. However, the code for this event should 
        ''' NOT CHANGE THE VALUE OF THE FIXED VALUE. Handlers for this event are not able to cancel the 
        ''' modification of the fixed value. Improper changes to the fixed value of a fixed CDF distribution
        ''' may cause infinite recursion if the value is changed back to the original value which results in
        ''' this event being raised again.
        ''' </remarks>
        <NonSerialized()> _
        Public Event AfterChangingFixedValue As EventHandler(Of FixedCDFDist, ModifyingValueEventArgs(Of Double))

        ''' <summary>
        ''' Raised just before the fixed value of the fixed CDF distribution is changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised just before the fixed value of the fixed CDF distribution is changed. Handlers for this event
        ''' can prevent the change by setting Cancel to true in the ModifyValueEventArgs object that is passed
        ''' to handlers. If this event is subsequently canceled, no further event (e.g. ChangedFixedValue,
        ''' AfterChangingFixedValue) is raised.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangingFixedValue As EventHandler(Of FixedCDFDist, ModifyingValueEventArgs(Of Double))

        ''' <summary>
        ''' Raised when an attempt to modify the units of the fixed CDF distribution has been canceled.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised when an attempt to modify the units of the fixed CDF distribution
        ''' has been canceled.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangeUnitsCanceled As EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of String)) Implements IDistribution.ChangeUnitsCanceled

        ''' <summary>
        ''' Raised following a successful change to the units of the fixed CDF distribution.
        ''' </summary>
        <NonSerialized()> _
        Public Event ChangedUnits As EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of String)) Implements IDistribution.ChangedUnits

        ''' <summary>
        ''' Raised immediately after the units of the fixed CDF distribution have been successfully changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised following successful completion of changing the units of the fixed CDF distribution, 
        ''' and handlers for this event are not able to cancel the change. Any improper changes to the units of the 
        ''' fixed CDF distribution may cause infinite recursion if the units are changed back to the original units
        ''' which results in this event being raised again.
        ''' </remarks>
        <NonSerialized()> _
        Public Event AfterChangingUnits As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IDistribution.AfterChangingUnits

        ''' <summary>
        ''' Raised just before the units of the fixed CDF distribution are changed.
        ''' </summary>
        ''' 
        ''' <remarks>
        ''' This event is raised just before the units are changed. Handlers for this event
        ''' can prevent the change by setting Cancel to true in the ModifyValueEventArgs object that is passed
        ''' to handlers. If this event is subsequently canceled, no further event (e.g. ChangedUnits,
        ''' AfterChangingUnits) is raised.
        ''' </remarks>
        <NonSerialized()> _
        Public Event ChangingUnits As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IDistribution.ChangingUnits

#End Region ' events

        ''' <summary>
        ''' The display name followed by the value in brackets; for example, a value of 0.25 ends in
        ''' "[0.25]". The number is formatted by string concatenation, so it follows the current
        ''' culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.ToValueString(Common.Util.UtilFuncs.GetDisplayName(Of FixedCDFDist)(Me, "DisplayName"))
        End Function

        Public Function ToShortDetailString() As String Implements IDistribution.ToShortDetailString
            Return Me.ToShortDetailString(";")
        End Function

        ''' <summary>
        ''' Always produces "D[value]"; for example, 0.25 gives "D[0.25]".
        ''' </summary>
        Public Function ToShortDetailString(delim As String) As String Implements IDistribution.ToShortDetailString
            Return Me.ToValueString("D")
        End Function

        Public Function ToDetailString() As String Implements IDistribution.ToDetailString
            Return Me.ToDetailString(";")
        End Function

        Public Function ToDetailString(delim As String) As String Implements IDistribution.ToDetailString
            ' Same bracketed form as ToString, built from the display name and the value.
            Return Common.Util.UtilFuncs.GetDisplayName(Of FixedCDFDist)(Me, "DisplayName") & "[" & Me._fixedValue & "]"
        End Function

        ''' <summary>
        ''' x is never read; every argument gives the stored value.
        ''' </summary>
        Public Function CDF(x As Double) As Double Implements ICDF.CDF
            Return Me._fixedValue
        End Function

        Public Function CDF_C(x As Double) As Double Implements ICDF.CDF_C
            Return 1.0 - Me._fixedValue
        End Function

        Public Function CheckDistribution() As Log Implements IDistribution.CheckDistribution
            Return Me.CheckDistribution(New Log())
        End Function

        ''' <summary>
        ''' Overridable hook for value checks, called by CheckDistribution. Anything it logs as an
        ''' error makes IsUsable False.
        ''' </summary>
        Public Overridable Function CheckFixedValue(Optional errLog As Log = Nothing) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' The log is validated before the fixed-value check writes to it, and the same log is
        ''' returned to the caller.
        ''' </summary>
        Public Function CheckDistribution(errLog As Log) As Log Implements IDistribution.CheckDistribution
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Me.CheckFixedValue(errLog)
            Return errLog
        End Function

        Public Function CHF(x As Double) As Double Implements ICDF.CHF
            Throw New Exception("CHF cannot be computed for a fixed CDF distribution")
        End Function

        Public ReadOnly Property TypeName As String Implements IDistribution.TypeName
            Get
                Return Common.Util.UtilFuncs.GetTypeName(Of FixedCDFDist)(Me, "Name")
            End Get
        End Property

        Public Function Clone() As IDistribution Implements IDistribution.Clone
            Return New FixedCDFDist(Me)
        End Function

        Public Function CoefficientOfVariation() As Double Implements IDistribution.CoefficientOfVariation
            Throw New Exception("CoefficientOfVariation cannot be computed for a fixed CDF distribution")
        End Function

        Public Function Hazard(x As Double) As Double Implements ICDF.Hazard
            Throw New Exception("Hazard cannot be computed for a fixed CDF distribution")
        End Function

        Public ReadOnly Property IsInvariant As Boolean Implements IDistribution.IsInvariant
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsDiscrete As Boolean Implements IDistribution.IsDiscrete
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds a new Log on every call, so all checks run again each time. The result is True
        ''' unless CheckFixedValue, or an override of it, logs an error.
        ''' </summary>
        Public ReadOnly Property IsUsable() As Boolean Implements IDistribution.IsUsable
            Get
                Return Not Me.CheckDistribution().HasErrors
            End Get
        End Property

        ''' <summary>
        ''' A plain assignment goes through the undoable overload with a new UndoPack, so changes
        ''' made this way still raise the cancelable event sequence.
        ''' </summary>
        <EventAffiliatedValueAttribute()> _
        Public Property FixedValue As Double
            Get
                Return Me._fixedValue
            End Get
            Set(value As Double)
                Me.FixedValue(New UndoPack("")) = value
            End Set
        End Property
        Public WriteOnly Property FixedValue(undos As IUndoPack) As Double
            Set(value As Double)
                ' Assigning the current value raises no events and records no undo entry. NaN is
                ' never equal to itself, so assigning NaN over NaN still goes through the full
                ' change sequence.
                If value <> FixedValue Then
                    ' FIXED_VALUE_PROP looks the property up with an empty parameter-type list, so
                    ' it resolves to the parameterless FixedValue and not this indexed overload.
                    ' Without that, the name alone would match both and reflection would throw an
                    ' ambiguous-match error. The old value is read from the field before the
                    ' change, and ResetFixedValue is the callback that writes it.
                    Me.UndoManager.ExecuteUndoablePropertyChange(Of FixedCDFDist, Double)(Me, "FixedCDFDist", "FixedValue",
                                                                              Me._fixedValue, value,
                                                                              AddressOf Me.ResetFixedValue,
                                                                              Me.ChangingFixedValueEvent,
                                                                              Me.AfterChangingFixedValueEvent,
                                                                              Me.ChangedFixedValueEvent,
                                                                              Me.ChangeFixedValueCanceledEvent,
                                                                              AddressOf Me.RaisePropertyChanged, FIXED_VALUE_PROP,
                                                                              "FixedValue", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("fixed value", "fixed CDF", FixedValue, value),
                                                                              undos, Nothing, True)
                End If
            End Set
        End Property

        Public Property Units As String Implements IDistribution.Units
            Get
                Return Me._units
            End Get
            Set(value As String)
                ' As with FixedValue, a plain assignment is routed through the undoable overload
                ' with a new pack.
                Me.Units(New UndoPack("")) = value
            End Set
        End Property

        Public WriteOnly Property Units(undos As IUndoPack) As String Implements IDistribution.Units
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so setting "" when the
                ' units are Nothing does nothing and raises no events. UNITS_PROP uses an empty
                ' type list for the same reason FIXED_VALUE_PROP does, because Units also has an
                ' indexed overload.
                If value <> Me.Units Then
                    Me.UndoManager.ExecuteUndoablePropertyChange(Of IDistribution, String)(Me, "FixedCDFDist", "Units",
                                                                 Me._units, value,
                                                                 AddressOf Me.ResetUnits,
                                                                 Me.ChangingUnitsEvent,
                                                                 Me.AfterChangingUnitsEvent,
                                                                 Me.ChangedUnitsEvent,
                                                                 Me.ChangeUnitsCanceledEvent,
                                                                 AddressOf Me.RaisePropertyChanged, UNITS_PROP,
                                                                 "Units", Common.Undoing.UtilFuncs.BuildChangeDescription(Of String)("units", "fixed CDF", Me.Units, value),
                                                                 undos, Nothing, True)
                End If
            End Set
        End Property


        ''' <summary>
        ''' The getter always reports throwing, which matches the methods here that throw. Assigned
        ''' values are discarded.
        ''' </summary>
        Public Property CurrentErrorBehavior() As IDistribution.ErrorBehavior _
                                               Implements IDistribution.CurrentErrorBehavior
            Get
                Return IDistribution.ErrorBehavior.Throw
            End Get
            Set(value As IDistribution.ErrorBehavior)
                ' does not permit change
            End Set
        End Property

        ''' <summary>
        ''' Exactly one point, with both halves equal to the fixed value; for example, 0.4 gives
        ''' (0.4, 0.4).
        ''' </summary>
        Public Function CriticalPoints() As System.Collections.Generic.IReadOnlyList(Of Pair(Of Double, Double)) Implements IContinuousDistribution.CriticalPoints
            Dim critPoints As List(Of Pair(Of Double, Double)) = New List(Of Pair(Of Double, Double))()
            critPoints.Add(Common.Util.UtilFuncs.MakePair(Of Double, Double)(Me._fixedValue, Me._fixedValue))
            Return critPoints
        End Function

        Public Function Kurtosis() As Double Implements IContinuousDistribution.Kurtosis
            Throw New Exception("Kurtosis cannot be computed for a fixed CDF distribution")
        End Function

        Public Function KurtosisExcess() As Double Implements IContinuousDistribution.KurtosisExcess
            Throw New Exception("KurtosisExcess cannot be computed for a fixed CDF distribution")
        End Function

        ''' <summary>
        ''' A single stored value has no spread, so the mean and mode are that value, and
        ''' StandardDeviation and Variance return 0.
        ''' </summary>
        Public Function Mean() As Double Implements ICDF.Mean
            Return Me._fixedValue
        End Function

        ''' <summary>
        ''' Goes through Quantile, which always throws, so Median throws as well.
        ''' </summary>
        Public Function Median() As Double Implements ICDF.Median
            Return Me.Quantile(0.5)
        End Function

        Public Function Mode() As Double Implements ICDF.Mode
            Return Me._fixedValue
        End Function

        Public Function PDF(x As Double) As Double Implements ICDF.PDF
            Throw New Exception("PDF cannot be computed for a fixed CDF distribution")
        End Function

        Public Function Quantile(p As Double) As Double Implements ICDF.Quantile
            Throw New Exception("Quantile cannot be computed for a fixed CDF distribution")
        End Function

        Public Function Quantile_C(p As Double) As Double Implements ICDF.Quantile_C
            Throw New Exception("Quantile_C cannot be computed for a fixed CDF distribution")
        End Function

        Public Function Skewness() As Double Implements IContinuousDistribution.Skewness
            Throw New Exception("Skewness cannot be computed for a fixed CDF distribution")
        End Function

        Public Function StandardDeviation() As Double Implements ICDF.StandardDeviation
            Return 0.0
        End Function

        Public Function Support() As Pair(Of Double, Double) Implements ICDF.Support
            Throw New Exception("Support cannot be computed for a fixed CDF distribution")
        End Function

        Public Function Variance() As Double Implements ICDF.Variance
            Return 0.0
        End Function

        ''' <summary>
        ''' One unit either side of the value; for example, 0.3 gives (-0.7, 1.3).
        ''' </summary>
        Public Function PreferredDisplayRange() As Pair(Of Double, Double) Implements IContinuousDistribution.PreferredDisplayRange
            Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(Me._fixedValue - 1.0, Me._fixedValue + 1.0)
        End Function

        Public Function NextRandom(gen As IRandomNumberGenerator) As Double Implements IDistribution.NextRandom
            Throw New Exception("NextRandom is currently not implemented for the fixed CDF distribution")
        End Function

        Public Function VariateGenerator(gen As IRandomNumberGenerator) As IRandomNumberGenerator Implements IDistribution.VariateGenerator
            Throw New Exception("VariateGenerator is currently not implemented for the fixed CDF distribution")
        End Function

        Public Function Range() As Pair(Of Double, Double) Implements IDistribution.Range
            Throw New Exception("Range is currently not implemented for the fixed CDF distribution")
        End Function

        ''' <summary>
        ''' Two instances are equal when their fixed values are equal; the units are not compared.
        ''' With a NaN value, only the same reference compares equal, because NaN = NaN is false.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Me Then Return True
            Dim that As FixedCDFDist = TryCast(obj, FixedCDFDist)
            Return (that IsNot Nothing) AndAlso Me.Equals(Me, that)
        End Function
        Public Overloads Function Equals(other As IDistribution) As Boolean Implements IEquatable(Of IDistribution).Equals
            If other Is Me Then Return True
            Dim that As FixedCDFDist = TryCast(other, FixedCDFDist)
            Return (that IsNot Nothing) AndAlso Me.Equals(Me, that)
        End Function
        ''' <summary>
        ''' Returns True for the same reference even when the value is NaN. Otherwise it compares
        ''' only _fixedValue.
        ''' </summary>
        Public Overloads Function Equals(x As FixedCDFDist, y As FixedCDFDist) As Boolean Implements IEqualityComparer(Of FixedCDFDist).Equals
            If x Is y Then Return True
            Return x._fixedValue = y._fixedValue
        End Function
        Public Overloads Function GetHashCode(obj As FixedCDFDist) As Integer Implements IEqualityComparer(Of FixedCDFDist).GetHashCode
            Return obj._fixedValue.GetHashCode()
        End Function

        ''' <summary>
        ''' The key "FixedValue" must match the one read by the deserialization constructor. Only
        ''' the fixed value is written.
        ''' </summary>
        Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            info.AddValue("FixedValue", Me._fixedValue)
        End Sub

        Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        End Sub

        ''' <summary>
        ''' Creates the manager again whenever the field is Nothing, so callers never receive
        ''' Nothing from this property.
        ''' </summary>
        Protected ReadOnly Property UndoManager() As UndoManager
            Get
                If Me._undoManager Is Nothing Then Me._undoManager = New UndoManager()
                Return Me._undoManager
            End Get
        End Property

        ''' <summary>
        ''' Reset the value of the fixedValue
        ''' </summary>
        Protected Sub ResetFixedValue(v As Double)
            ' Writes the field directly with no events and no undo recording. This lets the undo
            ' manager apply and revert changes without re-entering the setter, and lets
            ' deserialization set the value silently.
            Me._fixedValue = v
        End Sub

        ''' <summary>
        ''' Reset the value of the units
        ''' </summary>
        Protected Sub ResetUnits(u As String)
            ' Same as ResetFixedValue: a direct write with no events, used as the apply and revert
            ' callback for Units.
            Me._units = u
        End Sub

        ''' <summary>
        ''' Shared formatter for the text forms: the lead text followed by the value in brackets.
        ''' </summary>
        Private Overloads Function ToValueString(lead As String) As String
            Return lead & "[" & Me._fixedValue & "]"
        End Function

        Public Sub New()
        End Sub

        Public Sub New(fixedValue As Double)
            Me._fixedValue = fixedValue
        End Sub

        ''' <summary>
        ''' Rebuilds the instance from the "FixedValue" entry only, through ResetFixedValue, so no
        ''' change events fire. The units are left as Nothing.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            Me._undoManager = New UndoManager()
            Me.ResetFixedValue(info.GetDouble("FixedValue"))
        End Sub

        ''' <summary>
        ''' Copies the value and units only. Event handlers and undo history stay with the source,
        ''' so a clone starts with no subscribers.
        ''' </summary>
        Public Sub New(copy As FixedCDFDist)
            Me._fixedValue = copy._fixedValue
            Me._units = copy._units
        End Sub

        ''' <summary>
        ''' The fixed value
        ''' </summary>
        Private _fixedValue As Double

        ''' <summary>
        ''' The units of this distribution.
        ''' </summary>
        Private _units As String

        ''' <summary>
        ''' Not serialized, so every instance, including copies and deserialized ones, gets its own
        ''' manager and undo history.
        ''' </summary>
        <NonSerialized()> _
        Private _undoManager As UndoManager = New UndoManager()

        ''' <summary>
        ''' The meta-data for property FixedValue.
        ''' </summary>
        <NonSerialized()> _
        Private Shared ReadOnly FIXED_VALUE_PROP As System.Reflection.PropertyInfo = _
            GetType(FixedCDFDist).GetProperty("FixedValue", Type.EmptyTypes)

        ''' <summary>
        ''' The meta-data for parameter Units.
        ''' </summary>
        <NonSerialized()> _
        Private Shared ReadOnly UNITS_PROP As System.Reflection.PropertyInfo = _
            GetType(FixedCDFDist).GetProperty("Units", Type.EmptyTypes)

    End Class

End Namespace
