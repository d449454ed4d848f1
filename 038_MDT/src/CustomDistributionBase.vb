' Supplies a do-nothing distribution that satisfies IDistribution, so a derived custom
' distribution overrides only what it actually computes. The probability functions, moments,
' quantiles and random draws return zero, an empty list, a (0, 0) pair or Nothing. Instance state
' is the units string, a display name cached at construction and a per-instance undo manager.
' Units changes go through that undo manager, which receives the field writer, the four units
' events and the property-changed raiser. Equality is by reference, routed through the class's own
' comparer implementation.
Imports MDT
Imports Common
Imports Common.Distributions
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Namespace Global.MDT
    ''' <summary>Base class for a custom distribution.</summary>
    <TypeName("custom"), System.ComponentModel.DisplayName("Custom")>
    Public Class CustomDistributionBase

        Implements IDistribution, IEqualityComparer(Of CustomDistributionBase), System.ComponentModel.INotifyPropertyChanged

#Region "Members and properties"

        ''' <summary>
        ''' Passing Type.EmptyTypes selects the non-indexed Units property and not the WriteOnly
        ''' Units(undos) overload. It is looked up once per type and handed to the undo manager on
        ''' every units change.
        ''' </summary>
        Private Shared ReadOnly UNITS_PROP As System.Reflection.PropertyInfo =
             GetType(CustomDistributionBase).GetProperty("Units", Type.EmptyTypes)

#Region "Identifiers"
        Private _units As String
        ''' <summary>
        ''' Every detail-string method returns this name, so the display text never changes after
        ''' construction, even when Units changes.
        ''' </summary>
        Private _cachedName As String = ""

        Public Overridable Function ToShortDetailString() As String Implements IDistribution.ToShortDetailString
            ' The delimiter overload ignores its argument here, so ";" only matters to a derived
            ' override.
            Return ToShortDetailString(";")
        End Function
        Public Overridable Function ToShortDetailString(delim As String) As String Implements IDistribution.ToShortDetailString
            Return _cachedName
        End Function
        Public Overridable Function ToDetailString() As String Implements IDistribution.ToDetailString
            Return _cachedName
        End Function
        Public Overridable Function ToDetailString(delim As String) As String Implements IDistribution.ToDetailString
            Return _cachedName
        End Function

        Public Overrides Function ToString() As String
            ' Goes through the overridable ToDetailString, so a subclass that overrides only
            ' ToDetailString also changes ToString and the default constructor's cached name.
            Return ToDetailString()
        End Function

        Public Overridable Function CDF(x As Double) As Double Implements IDistribution.CDF
            Return 0.0
        End Function

        Public Overridable Function CDF_C(x As Double) As Double Implements IDistribution.CDF_C
            Return 0.0
        End Function

        Public Overridable Function CheckDistribution() As Log Implements IDistribution.CheckDistribution
            Return New Log()
        End Function

        Public Overridable Function CheckDistribution(errLog As Log) As Log Implements IDistribution.CheckDistribution
            ' The parameterless overload does not call this one, so overriding one does not affect
            ' the other; IsUsable relies only on the parameterless form.
            Return Common.Logging.UtilFuncs.ValidateLog(errLog)
        End Function

        Public Overridable Function CHF(x As Double) As Double Implements IDistribution.CHF
            Return 0.0
        End Function

        Public Overridable ReadOnly Property TypeName As String Implements IDistribution.TypeName
            Get
                Return Common.Util.UtilFuncs.GetTypeName(Of CustomDistributionBase)(Me, "Name")
            End Get
        End Property

        Public Overridable Function Clone() As IDistribution Implements IDistribution.Clone
            ' Uses the copy constructor, so the clone has the same units and name but its own undo
            ' manager and no event subscribers.
            Return New CustomDistributionBase(Me)
        End Function

        Public Overridable Function CoefficientOfVariation() As Double Implements IDistribution.CoefficientOfVariation
            Return 0.0
        End Function

        Public Overridable Function Hazard(x As Double) As Double Implements IDistribution.Hazard
            Return 0.0
        End Function

        Public Overridable ReadOnly Property IsInvariant As Boolean Implements IDistribution.IsInvariant
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsDiscrete As Boolean Implements IDistribution.IsDiscrete
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsUsable As Boolean Implements IDistribution.IsUsable
            Get
                ' Runs a full check on every read. Unless a subclass overrides the parameterless
                ' CheckDistribution, the result depends only on the fresh Log it returns.
                Return Not CheckDistribution().HasErrors
            End Get
        End Property

        Public Overridable Property Units As String Implements IDistribution.Units
            Get
                Return _units
            End Get
            Set(value As String)
                ' Wraps a plain assignment in a new undo pack, so it follows the same undoable
                ' path as the indexed setter.
                Units(New UndoPack("")) = value
            End Set
        End Property
        Public Overridable WriteOnly Property Units(undos As IUndoPack) As String Implements IDistribution.Units
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so assigning "" while
                ' _units is still Nothing does nothing and raises no events. The backing delegates
                ' of the units events are passed, so only handlers subscribed at call time are
                ' involved. ResetUnits is the only code that writes the field during the change.
                If value <> Units Then _undoManager.ExecuteUndoablePropertyChange(Of IDistribution, String)(Me,
                                      "Custom",
                                      "Units", _units, value,
                                      New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(v) ResetUnits(v)),
                                      ChangingUnitsEvent,
                                      AfterChangingUnitsEvent,
                                      ChangedUnitsEvent,
                                      ChangeUnitsCanceledEvent,
                                      New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s) RaisePropertyChanged(s)), UNITS_PROP, "Units",
                                      Common.Undoing.UtilFuncs.BuildChangeDescription(Of String)("units", "custom", Units, value),
                                      undos, Nothing, True)
            End Set
        End Property

        Public Event ChangingParameter As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.ChangingParameter
        Public Event AfterChangingParameter As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.AfterChangingParameter
        Public Event ChangedParameter As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of Double)) Implements IDistribution.ChangedParameter
        Public Event ChangeParameterCanceled As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of Double)) Implements IDistribution.ChangeParameterCanceled

        Public Event ChangingUnits As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IHasUnits.ChangingUnits
        Public Event AfterChangingUnits As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IHasUnits.AfterChangingUnits
        Public Event ChangedUnits As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of String)) Implements IHasUnits.ChangedUnits
        Public Event ChangeUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of String)) Implements IHasUnits.ChangeUnitsCanceled

        Public Overridable Property CurrentErrorBehavior As IDistribution.ErrorBehavior Implements IDistribution.CurrentErrorBehavior
            Get
                ' The getter always reports Ignore and the setter discards its value, so
                ' assignments have no visible effect in this class.
                Return IDistribution.ErrorBehavior.Ignore
            End Get
            Set(value As IDistribution.ErrorBehavior)
            End Set
        End Property
#End Region 'Identification

#Region "Descriptive statistics"

        Public Overridable Function CriticalPoints() As IReadOnlyList(Of Pair(Of Double, Double)) Implements IDistribution.CriticalPoints
            ' An empty list whose capacity is 1; callers see zero critical points.
            Return New List(Of Pair(Of Double, Double))(1)
        End Function

        Public Overridable Function Kurtosis() As Double Implements IDistribution.Kurtosis
            Return 0.0
        End Function

        Public Overridable Function KurtosisExcess() As Double Implements IDistribution.KurtosisExcess
            Return 0.0
        End Function

        Public Overridable Function Mean() As Double Implements IDistribution.Mean
            Return 0.0
        End Function

        Public Overridable Function Median() As Double Implements IDistribution.Median
            ' Derived from Quantile at p = 0.5, so overriding Quantile alone is enough to give a
            ' correct Median.
            Return Quantile(0.5)
        End Function

        Public Overridable Function Mode() As Double Implements IDistribution.Mode
            Return 0.0
        End Function

        Public Overridable Function PDF(x As Double) As Double Implements IDistribution.PDF
            Return 0.0
        End Function

        Public Overridable Function Quantile(p As Double) As Double Implements IDistribution.Quantile
            Return 0.0
        End Function

        Public Overridable Function Quantile_C(p As Double) As Double Implements IDistribution.Quantile_C
            Return 0.0
        End Function

        Public Overridable Function Skewness() As Double Implements IDistribution.Skewness
            Return 0.0
        End Function

        Public Overridable Function StandardDeviation() As Double Implements IDistribution.StandardDeviation
            ' Derived from Variance. Here it is Sqrt(0) = 0, and a negative Variance from an
            ' override would give NaN.
            Return System.Math.Sqrt(Variance())
        End Function

        Public Overridable Function Support() As Pair(Of Double, Double) Implements IDistribution.Support
            Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(0.0, 0.0)
        End Function

        Public Overridable Function Variance() As Double Implements IDistribution.Variance
            Return 0.0
        End Function

        Public Overridable Function PreferredDisplayRange() As Pair(Of Double, Double) Implements IDistribution.PreferredDisplayRange
            ' Reuses Support, so a subclass that overrides only Support gets the same display
            ' range. Here that is (0, 0).
            Return Support()
        End Function

#End Region 'Descriptive statistics

#Region "Random variate generation"

        Public Overridable Function NextRandom(gen As Common.Random.IRandomNumberGenerator) As Double Implements IDistribution.NextRandom
            Return 0.0
        End Function

        Public Overridable Function VariateGenerator(gen As Common.Random.IRandomNumberGenerator) As Common.Random.IRandomNumberGenerator Implements IDistribution.VariateGenerator
            Return Nothing
        End Function

        Public Overridable Function Range() As Pair(Of Double, Double) Implements IDistribution.Range
            Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(0.0, 0.0)
        End Function

#End Region 'Random variate generation

#Region "Equality"

        Public Overrides Function Equals(obj As Object) As Boolean
            If (obj Is Me) Then Return True
            Dim other As CustomDistributionBase = TryCast(obj, CustomDistributionBase)
            ' Delegates to the comparer overload below, so two distinct instances with equal units
            ' and names still compare unequal.
            Return (other IsNot Nothing AndAlso Equals(Me, other))
        End Function

        Public Overridable Overloads Function Equals(other As IDistribution) As Boolean Implements IEquatable(Of IDistribution).Equals
            If (other Is Me) Then Return True
            Dim oth As CustomDistributionBase = TryCast(other, CustomDistributionBase)
            Return (oth IsNot Nothing AndAlso Equals(Me, oth))
        End Function

        Public Overridable Overloads Function Equals(x As CustomDistributionBase, y As CustomDistributionBase) _
                   As Boolean Implements IEqualityComparer(Of CustomDistributionBase).Equals

            ' Reference identity only, which matches GetHashCode(obj) using the object's own hash
            ' code, because this class does not override the parameterless GetHashCode.
            Return x Is y
        End Function

        Public Overridable Overloads Function GetHashCode(obj As CustomDistributionBase) As Integer Implements IEqualityComparer(Of CustomDistributionBase).GetHashCode
            Return obj.GetHashCode()

        End Function

#End Region

#End Region 'Members and properties

#Region "callbacks"

        ' callback for updating a distribution if properties change
        Protected Sub ResetUnits(u As String)
            ' Writes the field directly with no events or undo record. It is the writer handed to
            ' the undo manager, so calling it from elsewhere would bypass change notification.
            _units = u
        End Sub

        ' raise property changed event
        Protected Sub RaisePropertyChanged(propName As String)
            ' Raising the event with no subscribers does nothing in VB, so this is safe to call
            ' before anyone listens.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
        End Sub

#End Region 'callbacks

#Region "Constructors"

        Public Sub New()
            ' In this class ToString returns _cachedName, which at this point still holds its
            ' field initializer, so the name stays empty unless a subclass overrides ToString or
            ' ToDetailString.
            _cachedName = ToString()
        End Sub

        Public Sub New(ByVal givenName As String)
            ' Units remain Nothing, which the units setter treats the same as "".
            _cachedName = givenName
        End Sub

        Public Sub New(copy As CustomDistributionBase)
            ' Copies the fields directly, so no change events fire and the undo history is not
            ' carried over.
            _units = copy._units
            _cachedName = copy._cachedName
        End Sub

#End Region 'Constructors

#Region "Implement INotifyPropertyChanged"
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Created once per instance. It is declared here but used only by the indexed Units
        ''' setter.
        ''' </summary>
        Private ReadOnly _undoManager As New DataManagement.UndoManager()

#End Region 'Implement INotifyPropertyChanged

    End Class

End Namespace
