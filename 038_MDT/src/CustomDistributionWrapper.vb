' Wraps a CustomDistributionBase so that a distribution built at runtime can be binary-serialized,
' forwarding the IDistribution queries, sampling and Units to it. The wrapped object and the event
' declarations are NonSerialized, so only the string form in _toStrCache is written. ValidateImpl
' keeps the two in step: before saving it takes a fresh string from the wrapped object, and after
' loading it rebuilds the wrapped object from that string. Equality is decided by the wrapped
' objects, and CurrentErrorBehavior is answered here without consulting the wrapped object.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.Serialization
Imports Common.Distributions
Imports Common.Events
Imports Common.Logging
Imports Common.Random
Imports Common.Undoing
Imports Common.Util

''' <summary>This class is a copy of CustomDistribution from MASCOT-Eval Tool, to allow serialization of custom distributions. This allows for distributions created at runtime to be used in scenarios in this app. </summary>
''' <remarks>To understand the contracts of the methods in this class, see the documentation of the interface that this class implements. You will not find documentation of the members on the interfaces implemented by the CustomDistributionBase class.</remarks>
<Common.Util.TypeName("custom distribution wrapper"),
 ComponentModel.DisplayName("Custom Distribution Wrapper"),
 Serializable>
Public Class CustomDistributionWrapper
    Inherits PropertyChangedBase
    Implements IDistribution, IDeserializationCallback, IEqualityComparer(Of CustomDistributionWrapper)

    ''' <summary>
    ''' Holds the real distribution. It is never serialized, so it is Nothing right after
    ''' deserialization until OnDeserialization rebuilds it. Every forwarding member dereferences
    ''' it, so it must be set before any of them is called.
    ''' </summary>
    <NonSerialized>
    Private _impl As CustomDistributionBase = Nothing

    ''' <summary>
    ''' NonSerialized on the event keeps the subscribers' delegates out of the stream, so handlers
    ''' and the objects that own them are not saved with the wrapper.
    ''' </summary>
    <NonSerialized>
    Public Event ChangingParameter(sender As IDistribution, e As ModifyingValueEventArgs(Of Double)) Implements IDistribution.ChangingParameter
    <NonSerialized>
    Public Event AfterChangingParameter(sender As IDistribution, e As ModifyingValueEventArgs(Of Double)) Implements IDistribution.AfterChangingParameter
    <NonSerialized>
    Public Event ChangedParameter(sender As IDistribution, e As ModifiedValueWithUndoEventArgs(Of Double)) Implements IDistribution.ChangedParameter
    <NonSerialized>
    Public Event ChangeParameterCanceled(sender As IDistribution, e As ModifyValueCanceledEventArgs(Of Double)) Implements IDistribution.ChangeParameterCanceled
    <NonSerialized>
    Public Event ChangeUnitsCanceled(sender As IDistribution, e As ModifyValueCanceledEventArgs(Of String)) Implements IDistribution.ChangeUnitsCanceled
    <NonSerialized>
    Public Event ChangedUnits(sender As IDistribution, e As ModifiedValueWithUndoEventArgs(Of String)) Implements IDistribution.ChangedUnits
    <NonSerialized>
    Public Event AfterChangingUnits(sender As IDistribution, e As ModifyingValueEventArgs(Of String)) Implements IDistribution.AfterChangingUnits
    <NonSerialized>
    Public Event ChangingUnits(sender As IDistribution, e As ModifyingValueEventArgs(Of String)) Implements IDistribution.ChangingUnits

    Public Overridable Function ToShortDetailString() As String Implements IDistribution.ToShortDetailString
        ' The parameterless overload supplies ";" as the delimiter, so it matches
        ' ToShortDetailString(";").
        Return _impl.ToShortDetailString(";")
    End Function

    Public Overridable Function ToShortDetailString(delim As String) As String Implements IDistribution.ToShortDetailString
        Return _impl.ToShortDetailString(delim)
    End Function

    Public Overridable Function ToDetailString() As String Implements IDistribution.ToDetailString
        ' As with the short form, ";" is the delimiter used when none is given.
        Return _impl.ToDetailString(";")
    End Function

    Public Overridable Function ToDetailString(delim As String) As String Implements IDistribution.ToDetailString
        Return _impl.ToDetailString(delim)
    End Function

    Public Overrides Function ToString() As String
        Return _impl.ToString
    End Function

    Public Overridable Function CDF(x As Double) As Double Implements IDistribution.CDF
        Return _impl.CDF(x)
    End Function

    Public Overridable Function CDF_C(x As Double) As Double Implements IDistribution.CDF_C
        Return _impl.CDF_C(x)
    End Function

    Public Overridable Function CheckDistribution() As Log Implements IDistribution.CheckDistribution
        Return _impl.CheckDistribution
    End Function

    Public Overridable Function CheckDistribution(errLog As Log) As Log Implements IDistribution.CheckDistribution
        Return _impl.CheckDistribution(errLog)
    End Function

    Public Overridable Function CHF(x As Double) As Double Implements IDistribution.CHF
        Return _impl.CHF(x)
    End Function

    Public Overridable ReadOnly Property TypeName As String Implements IDistribution.TypeName
        Get
            Return _impl.TypeName
        End Get
    End Property

    Public Overridable Function Clone() As IDistribution Implements IDistribution.Clone
        ' The copy constructor clones the wrapped object, so the returned wrapper and this one do
        ' not share a distribution and can change independently.
        Return New CustomDistributionWrapper(Me)
    End Function

    Public Overridable Function CoefficientOfVariation() As Double Implements IDistribution.CoefficientOfVariation
        Return _impl.CoefficientOfVariation()
    End Function

    Public Overridable Function Hazard(x As Double) As Double Implements IDistribution.Hazard
        Return _impl.Hazard(x)
    End Function

    Public Overridable ReadOnly Property IsInvariant As Boolean Implements IDistribution.IsInvariant
        Get
            Return _impl.IsInvariant
        End Get
    End Property

    Public Overridable ReadOnly Property IsDiscrete As Boolean Implements IDistribution.IsDiscrete
        Get
            Return _impl.IsDiscrete
        End Get
    End Property

    Public Overridable ReadOnly Property IsUsable As Boolean Implements IDistribution.IsUsable
        Get
            Return _impl.IsUsable
        End Get
    End Property

    Public Overridable Property Units As String Implements IDistribution.Units
        Get
            Return _impl.Units
        End Get
        Set(value As String)
            ' Setting Units without an undo pack routes through the indexed setter with a new
            ' UndoPack(""), so both paths reach the wrapped object the same way.
            Me.Units(New UndoPack("")) = value
        End Set
    End Property


    Public Overridable WriteOnly Property Units(undos As IUndoPack) As String Implements IDistribution.Units
        Set(value As String)
            ' _toStrCache is not refreshed here. The new units reach the saved string only when
            ' OnSerializingWrapper calls ValidateImpl just before saving.
            _impl.Units(undos) = value
        End Set
    End Property

    Public Overridable Property CurrentErrorBehavior As IDistribution.ErrorBehavior Implements IDistribution.CurrentErrorBehavior
        Get
            ' Always reports Ignore (bad values pass through as NaN), and the setter ignores any value given, whatever the
            ' wrapped distribution does.
            Return IDistribution.ErrorBehavior.Ignore
        End Get
        Set(value As IDistribution.ErrorBehavior)
            'don't do anything
        End Set
    End Property

    Public Overridable Function CriticalPoints() As IReadOnlyList(Of Pair(Of Double, Double)) Implements IDistribution.CriticalPoints
        Return _impl.CriticalPoints()
    End Function

    Public Overridable Function Kurtosis() As Double Implements IDistribution.Kurtosis
        Return _impl.Kurtosis()
    End Function

    Public Overridable Function KurtosisExcess() As Double Implements IDistribution.KurtosisExcess
        Return _impl.KurtosisExcess()
    End Function

    Public Overridable Function Mean() As Double Implements IDistribution.Mean
        Return _impl.Mean()
    End Function

    Public Overridable Function Median() As Double Implements IDistribution.Median
        Return _impl.Median()
    End Function

    Public Overridable Function Mode() As Double Implements IDistribution.Mode
        Return _impl.Mode()
    End Function

    Public Overridable Function PDF(x As Double) As Double Implements IDistribution.PDF
        Return _impl.PDF(x)
    End Function

    Public Overridable Function Quantile(p As Double) As Double Implements IDistribution.Quantile
        Return _impl.Quantile(p)
    End Function

    Public Overridable Function Quantile_C(p As Double) As Double Implements IDistribution.Quantile_C
        Return _impl.Quantile_C(p)
    End Function

    Public Overridable Function Skewness() As Double Implements IDistribution.Skewness
        Return _impl.Skewness()
    End Function

    Public Overridable Function StandardDeviation() As Double Implements IDistribution.StandardDeviation
        Return _impl.StandardDeviation()
    End Function

    Public Overridable Function Support() As Pair(Of Double, Double) Implements IDistribution.Support
        Return _impl.Support()
    End Function

    Public Overridable Function Variance() As Double Implements IDistribution.Variance
        Return _impl.Variance()
    End Function

    Public Overridable Function PreferredDisplayRange() As Pair(Of Double, Double) Implements IDistribution.PreferredDisplayRange
        Return _impl.PreferredDisplayRange()
    End Function

    Public Overridable Function NextRandom(gen As IRandomNumberGenerator) As Double Implements IDistribution.NextRandom
        Return _impl.NextRandom(gen)
    End Function

    Public Overridable Function VariateGenerator(gen As IRandomNumberGenerator) As IRandomNumberGenerator Implements IDistribution.VariateGenerator
        Return _impl.VariateGenerator(gen)
    End Function

    Public Overridable Function Range() As Pair(Of Double, Double) Implements IDistribution.Range
        Return _impl.Range
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' TryCast gives Nothing for any object that is not an IDistribution, and that Nothing is
        ' then handed to the wrapped object's Equals to decide.
        Return Equals(TryCast(obj, IDistribution))
    End Function

    ''' <summary>
    ''' The wrapped distribution decides, and receives the wrapped distribution of other when other
    ''' is a wrapper, so a wrapper equals itself.
    ''' </summary>
    Public Overridable Overloads Function Equals(other As IDistribution) As Boolean Implements IEquatable(Of IDistribution).Equals
        ' Unwrapping lets two wrappers compare by their wrapped objects. Otherwise the wrapped
        ' object would be compared against a wrapper, a different type.
        Dim otherWrapper As CustomDistributionWrapper = TryCast(other, CustomDistributionWrapper)
        If otherWrapper IsNot Nothing Then Return _impl.Equals(otherWrapper._impl)
        Return _impl.Equals(other)
    End Function

    Public Overridable Overloads Function Equals(x As CustomDistributionWrapper, y As CustomDistributionWrapper) As Boolean Implements IEqualityComparer(Of CustomDistributionWrapper).Equals
        ' When x is Nothing the pair is equal only if y is also Nothing. Otherwise x's
        ' IDistribution overload decides, which unwraps y if it is a wrapper.
        If x IsNot Nothing Then
            Return x.Equals(CType(y, IDistribution))
        End If
        Return y Is Nothing
    End Function

    Public Overridable Overloads Function GetHashCode(obj As CustomDistributionWrapper) As Integer Implements IEqualityComparer(Of CustomDistributionWrapper).GetHashCode
        ' Uses obj's own hash code, so obj must not be Nothing because it is dereferenced.
        Return obj.GetHashCode()
    End Function

    'Note: To get this working with deserialization, I can't find any way to re-add transient fields after deserialization.
    'So instead, I intercept the IODeserialization callback here and instantiate the impl based on the toString
    'NOTE: the custom dist type creator has to be able to parse the output of this ToString from a NYI overload
    Private _toStrCache As String = "" 'Used for serialization
    ''' <summary>
    ''' Works in both directions depending on whether _impl exists. After loading, _impl is Nothing
    ''' because it was not saved, so it is parsed back from the string that was saved. When _impl
    ''' exists, the string is refreshed from it so the next save writes the current state.
    ''' </summary>
    Private Sub ValidateImpl()
        If _impl Is Nothing Then
            ' Needs CustomDistributionBase to accept the text that its own ToString produced. If
            ' _toStrCache was never filled, the text it receives is the initial "".
            _impl = New CustomDistributionBase(_toStrCache)
        Else
            _toStrCache = _impl.ToString() 'for late serialization
        End If
    End Sub

    ''' <summary>
    ''' Called once the whole object graph has been read. _impl is still Nothing at that point, so
    ''' ValidateImpl takes the rebuild branch.
    ''' </summary>
    Public Overridable Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        ValidateImpl()
    End Sub

    ''' <summary>
    ''' Runs just before the object is saved, so _toStrCache reflects the current state of _impl.
    ''' </summary>
    <OnSerializing>
    Private Sub OnSerializingWrapper(context As StreamingContext)
        ' In normal use _impl is set when this runs, so the Else branch refreshes _toStrCache
        ' before the field is written.
        ValidateImpl()
    End Sub

    ''' <summary>
    ''' Keeps the given instance itself rather than a copy, so changes made to inner through other
    ''' references also appear through this wrapper. inner must not be Nothing, because ToString is
    ''' called on it at once to seed the cached string.
    ''' </summary>
    Public Sub New(inner As CustomDistributionBase)
        _impl = inner
        _toStrCache = inner.ToString()
    End Sub

    ''' <summary>Instantiate as a copy of another PMF.</summary>
    ''' <param name="copy">The <see cref="CustomDistributionWrapper"/> to copy.</param>
    Public Sub New(copy As CustomDistributionWrapper)
        ' The clone is cast back to CustomDistributionBase, and an InvalidCastException results if
        ' Clone returns another type. ValidateImpl then takes its Else branch to fill _toStrCache,
        ' which would otherwise keep its initial "".
        _impl = CType(copy._impl.Clone, CustomDistributionBase)
        ValidateImpl()
    End Sub


End Class
