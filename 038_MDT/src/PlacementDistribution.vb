' Combines an initial distribution and a subsequent distribution into one IDistribution, with undo
' support on the sub-distributions and the time units. Nearly all statistics and sampling go only
' to the subsequent distribution, while Support and PreferredDisplayRange merge both. Mean is
' instead estimated by averaging simulated draws and cached until a sub-distribution changes.
' Setters route through a per-instance UndoManager that writes fields back through the Reset
' methods and raises this class's events. Handlers on those events keep the sub-distributions'
' units in step with this object's Units, and sub-distribution parameter and property events are
' re-raised with this object as the source.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Common.DataManagement
Imports Common.Distributions
Imports Common.Events
Imports Common.Logging
Imports Common.Random
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Serializable so whole instances, including both sub-distributions and the units, can be
''' persisted; fields marked NonSerialized are rebuilt in OnDeserialization or recomputed lazily.
''' </summary>
<Serializable(), DisplayName("Placement"), TypeNameAttribute("placement")>
Public Class PlacementDistribution
    Inherits PropertyChangedBase
    Implements IDistribution, IEqualityComparer(Of PlacementDistribution), IDeserializationCallback

#Region "Events"

#Region "Parameter Change Events"

    ''' <summary>
    ''' These parameter events are never raised for this object's own state; they are re-raised from
    ''' whichever sub-distribution fired them, by the subDist_ handlers near the end of the class.
    ''' </summary>
    Public Event ChangingParameter As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.ChangingParameter
    Public Event AfterChangingParameter As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of Double)) Implements IDistribution.AfterChangingParameter
    Public Event ChangedParameter As EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of Double)) Implements IDistribution.ChangedParameter
    Public Event ChangeParameterCanceled As EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of Double)) Implements IDistribution.ChangeParameterCanceled

#End Region

#Region "Sub-distribution Change Events"

    ''' <summary>
    ''' The Changing/AfterChanging/Changed/Canceled groups for each sub-distribution are passed as
    ''' delegates to the UndoManager by the matching indexed setter, so their subscribers are
    ''' notified around each undoable replacement.
    ''' </summary>
    Public Event ChangingInitialDistribution As EventHandler(Of PlacementDistribution, ModifyingValueEventArgs(Of IDistribution))

    Public Event AfterChangingInitialDistribution As EventHandler(Of PlacementDistribution, ModifyingValueEventArgs(Of IDistribution))

    Public Event ChangedInitialDistribution As EventHandler(Of PlacementDistribution, ModifiedValueWithUndoEventArgs(Of IDistribution))

    Public Event ChangeInitialDistributionCanceled As EventHandler(Of PlacementDistribution, ModifyValueCanceledEventArgs(Of IDistribution))

    Public Event ChangingSubsequentDistribution As EventHandler(Of PlacementDistribution, ModifyingValueEventArgs(Of IDistribution))

    Public Event AfterChangingSubsequentDistribution As EventHandler(Of PlacementDistribution, ModifyingValueEventArgs(Of IDistribution))

    Public Event ChangedSubsequentDistribution As EventHandler(Of PlacementDistribution, ModifiedValueWithUndoEventArgs(Of IDistribution))

    Public Event ChangeSubsequentDistributionCanceled As EventHandler(Of PlacementDistribution, ModifyValueCanceledEventArgs(Of IDistribution))

#End Region

#Region "Units Change Events"

    ''' <summary>
    ''' The units events are also handled internally: me_ChangedUnits listens to ChangedUnits to
    ''' push the new units into both sub-distributions.
    ''' </summary>
    Public Event ChangeUnitsCanceled As EventHandler(Of IDistribution, ModifyValueCanceledEventArgs(Of String)) Implements IDistribution.ChangeUnitsCanceled

    Public Event ChangedUnits As EventHandler(Of IDistribution, ModifiedValueWithUndoEventArgs(Of String)) Implements IDistribution.ChangedUnits

    Public Event AfterChangingUnits As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IDistribution.AfterChangingUnits

    Public Event ChangingUnits As EventHandler(Of IDistribution, ModifyingValueEventArgs(Of String)) Implements IDistribution.ChangingUnits

#End Region

#End Region

#Region "Fields"

    <NonSerialized>
    Private Const MEAN_SIM_ITERS As Integer = 1000

    ''' <summary>
    ''' WithEvents means that every assignment to this field, including the one in ResetInitDist,
    ''' moves the Handles subscriptions below from the old distribution to the new one.
    ''' </summary>
    Private WithEvents myInitDist As IDistribution

    ''' <summary>
    ''' Also WithEvents, so parameter and PropertyChanged events from whichever subsequent
    ''' distribution is current are forwarded without manual subscribe and unsubscribe code.
    ''' </summary>
    Private WithEvents mySubseqDist As IDistribution

    <NonSerialized>
    Private Shared ReadOnly INIT_DIST_PROP As PropertyInfo = GetType(PlacementDistribution).GetProperty("InitialDistribution", Type.EmptyTypes)

    <NonSerialized>
    Private Shared ReadOnly SUBSEQ_DIST_PROP As PropertyInfo = GetType(PlacementDistribution).GetProperty("SubsequentDistribution", Type.EmptyTypes)

    <NonSerialized>
    Private _undoManager As UndoManager

    ''' <summary>
    ''' Backing field for Units; it is serialized and copied by the copy constructor, and it is the
    ''' only field used by GetHashCode.
    ''' </summary>
    Private _units As String

    <NonSerialized>
    Private Shared ReadOnly UNITS_PROP As PropertyInfo = GetType(PlacementDistribution).GetProperty("Units", Type.EmptyTypes)

    ''' <summary>
    ''' This is a cached simulated mean. It is not serialized, so after deserialization it is
    ''' recomputed on the next Mean call. It is cleared when the subsequent distribution is
    ''' replaced or a sub-distribution raises PropertyChanged, and by Mean when not usable.
    ''' </summary>
    <NonSerialized>
    Private _mean As Double?

    ''' <summary>
    ''' Type names accepted by CheckDistribution for either sub-distribution, compared against each
    ''' sub-distribution's TypeName; a type not listed is reported as an error even if it would
    ''' validate on its own.
    ''' </summary>
    Public Shared ReadOnly ALLOWED_SUB_DISTS As String() = {Common.Util.UtilFuncs.GetTypeName(Of Discrete)(),
        Common.Util.UtilFuncs.GetTypeName(Of Exponential)(),
        Common.Util.UtilFuncs.GetTypeName(Of Triangular)(),
        Common.Util.UtilFuncs.GetTypeName(Of Normal)(),
        Common.Util.UtilFuncs.GetTypeName(Of LogNormal)(),
        Common.Util.UtilFuncs.GetTypeName(Of Common.Distributions.Fixed)(),
        Common.Util.UtilFuncs.GetTypeName(Of Uniform)()}

#End Region

#Region "Properties"

    Public ReadOnly Property TypeName As String Implements IDistribution.TypeName
        Get
            ' The name comes from the shared UtilFuncs helper for this type rather than a literal,
            ' so it follows whatever that helper derives for PlacementDistribution.
            Return Common.Util.UtilFuncs.GetTypeName(Of PlacementDistribution)(Me)
        End Get
    End Property

    Public Function Clone() As IDistribution Implements IDistribution.Clone
        ' The copy constructor clones both sub-distributions, so the clone can be edited without
        ' affecting this instance, and it starts with its own empty undo history.
        Return New PlacementDistribution(Me)
    End Function

    <EventAffiliatedValue>
    Public Property InitialDistribution As IDistribution
        Get
            Return myInitDist
        End Get
        Set(value As IDistribution)
            ' A plain assignment records the change in a new, separate UndoPack; callers that want
            ' several edits grouped should use the indexed overload with a shared pack.
            InitialDistribution(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property InitialDistribution(undos As IUndoPack) As IDistribution
        Set(value As IDistribution)
            ' The wrapped value, not the original argument, is what is compared, stored and
            ' described in the undo entry.
            value = UtilFuncs.WrapCustomDistributionIfNeeded(value)
            ' ResetInitDist is the delegate that writes the field, so the same path serves the
            ' initial change, undo and redo; RaisePropertyChanged is supplied for the
            ' property-change notification.
            _undoManager.ExecuteUndoablePropertyChange(Me,
                                                       "Placement Distribution",
                                                       "InitialDistribution",
                                                       myInitDist,
                                                       value,
                                                       New UnarySub(Of IDistribution)(AddressOf ResetInitDist),
                                                       ChangingInitialDistributionEvent,
                                                       AfterChangingInitialDistributionEvent,
                                                       ChangedInitialDistributionEvent,
                                                       ChangeInitialDistributionCanceledEvent,
                                                       New UnarySub(Of String)(AddressOf RaisePropertyChanged),
                                                       INIT_DIST_PROP,
                                                       "Initial Distribution Change",
                                                       Common.Undoing.UtilFuncs.BuildChangeDescription("initial distribution",
                                                                                                       "Placement Distribution",
                                                                                                       myInitDist,
                                                                                                       value),
                                                       undos)
        End Set
    End Property

    <EventAffiliatedValue>
    Public Property SubsequentDistribution As IDistribution
        Get
            Return mySubseqDist
        End Get
        Set(value As IDistribution)
            ' Same single-change UndoPack pattern as InitialDistribution.
            SubsequentDistribution(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property SubsequentDistribution(undos As IUndoPack) As IDistribution
        Set(dist As IDistribution)
            ' Wrapped before the undo call so the stored and described value is the wrapped one.
            dist = UtilFuncs.WrapCustomDistributionIfNeeded(dist)
            ' Uses ResetSubseqDist, which also clears the cached mean, because the mean estimate
            ' is drawn only from the subsequent distribution.
            _undoManager.ExecuteUndoablePropertyChange(Me,
                                                           "Placement Distribution",
                                                           "SubsequentDistribution",
                                                           mySubseqDist,
                                                           dist,
                                                           New UnarySub(Of IDistribution)(AddressOf ResetSubseqDist),
                                                           ChangingSubsequentDistributionEvent,
                                                           AfterChangingSubsequentDistributionEvent,
                                                           ChangedSubsequentDistributionEvent,
                                                           ChangeSubsequentDistributionCanceledEvent,
                                                           New UnarySub(Of String)(AddressOf RaisePropertyChanged),
                                                           SUBSEQ_DIST_PROP,
                                                           "Subsequent Distribution Change",
                                                           Common.Undoing.UtilFuncs.BuildChangeDescription("subsequent distribution",
                                                                                                           "Placement Distribution",
                                                                                                           mySubseqDist,
                                                                                                           dist),
                                                           undos)
        End Set
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Reference shortcut; otherwise the value comparison is done by the IEqualityComparer
        ' overload.
        If obj Is Me Then
            Return True
        Else
            Dim dist As PlacementDistribution = TryCast(obj, PlacementDistribution)

            Return dist IsNot Nothing AndAlso Equals(Me, dist)
        End If
    End Function

    Public Overloads Function Equals(other As IDistribution) As Boolean Implements IDistribution.Equals
        ' Any IDistribution that is not a PlacementDistribution is unequal, even if it would
        ' produce identical values.
        Dim otherD As PlacementDistribution = TryCast(other, PlacementDistribution)
        If otherD Is Nothing Then
            Return False
        Else
            Return Equals(Me, otherD)
        End If
    End Function

    Public Overloads Function Equals(x As PlacementDistribution, y As PlacementDistribution) As Boolean Implements IEqualityComparer(Of PlacementDistribution).Equals
        ' Two placements are equal when units, initial distribution and subsequent distribution
        ' all match, each compared with EqualsMaybeNull so unset members on both sides count as
        ' matching.
        Return Common.Util.UtilFuncs.EqualsMaybeNull(x._units, y._units) AndAlso
            Common.Util.UtilFuncs.EqualsMaybeNull(x?.InitialDistribution, y?.InitialDistribution) AndAlso
            Common.Util.UtilFuncs.EqualsMaybeNull(x?.SubsequentDistribution, y?.SubsequentDistribution)
    End Function

    Public Overloads Function GetHashCode(obj As PlacementDistribution) As Integer Implements IEqualityComparer(Of PlacementDistribution).GetHashCode
        ' Hashes only the units, which keeps the hash consistent with Equals, since equal objects
        ' share units; Nothing units hash the same as empty units.
        Return If(obj?._units, String.Empty).GetHashCode()
    End Function

    Public Overrides Function ToString() As String
        Return ToDetailString()
    End Function

    Public Function ToShortDetailString() As String Implements IDistribution.ToShortDetailString
        Return ToShortDetailString(",")
    End Function

    Public Function ToShortDetailString(delim As String) As String Implements IDistribution.ToShortDetailString
        ' Each part falls back to "Undefined" when its sub-distribution is unset; the delimiter is
        ' passed down to the sub-distributions, while the separator between the two parts here is
        ' always a comma.
        Dim iSt As String = GetShortDistString(myInitDist, delim)

        Dim sSt As String = GetShortDistString(mySubseqDist, delim)

        Return String.Format("I: {0}, S: {1}", iSt, sSt)
    End Function

    Public Function ToDetailString() As String Implements IDistribution.ToDetailString
        Return ToDetailString(",")
    End Function

    Public Function ToDetailString(delim As String) As String Implements IDistribution.ToDetailString
        Dim iSt As String = GetShortDistString(myInitDist, delim)

        Dim sSt As String = GetShortDistString(mySubseqDist, delim)

        ' For example, with both parts set this yields the display name followed by [Initial: ...,
        ' Subsequent: ...] holding each sub-distribution's short detail string.
        Dim dispName As String = Common.Util.UtilFuncs.GetDisplayName(Me)

        Return $"{dispName}[Initial: {iSt}, Subsequent: {sSt}]"
    End Function

    Public Function CheckDistribution() As Log Implements IDistribution.CheckDistribution
        Return CheckDistribution(New Log())
    End Function

    Public Function CheckDistribution(errLog As Log) As Log Implements IDistribution.CheckDistribution
        ' Entries from both checks and from both sub-distributions' own checks are appended to
        ' this same log, which is returned to the caller.
        ValidateLog(errLog)

        If myInitDist IsNot Nothing Then
            ' A disallowed type is reported and its own CheckDistribution is skipped, so one log
            ' entry per bad sub-distribution is produced rather than its internal errors.
            If Not ALLOWED_SUB_DISTS.Contains(myInitDist.TypeName) Then
                errLog.AddEntry(LogCategories.Error,
                                "A placement distribution cannot have " & Common.Util.UtilFuncs.MakeAorAnPhrase(myInitDist.TypeName) &
                                " distribution as an initial distribution.")
            Else
                myInitDist.CheckDistribution(errLog)
            End If
        Else
            errLog.AddEntry(LogCategories.Error,
                            "An initial distribution has not yet been defined.")
        End If

        ' Checked independently of the initial distribution, so a placement missing both
        ' sub-distributions gets two errors.
        If mySubseqDist IsNot Nothing Then
            If Not ALLOWED_SUB_DISTS.Contains(mySubseqDist.TypeName) Then
                errLog.AddEntry(LogCategories.Error,
                                "A placement distribution cannot have " & Common.Util.UtilFuncs.MakeAorAnPhrase(mySubseqDist.TypeName) &
                                " distribution as an subsequent distribution.")
            Else
                mySubseqDist.CheckDistribution(errLog)
            End If
        Else
            errLog.AddEntry(LogCategories.Error,
                            "A subsequent distribution has not yet been defined.")
        End If

        Return errLog
    End Function

#End Region

#Region "Subdistribution Overrides"

    Public Function CDF(x As Double) As Double Implements IDistribution.CDF
        ' With no subsequent distribution the CDF is 0, unlike the other delegating members below,
        ' which give NaN.
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.CDF(x)
        Else
            Return 0
        End If
    End Function

    Public Function CDF_C(x As Double) As Double Implements IDistribution.CDF_C
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.CDF_C(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function CHF(x As Double) As Double Implements IDistribution.CHF
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.CHF(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function CoefficientOfVariation() As Double Implements IDistribution.CoefficientOfVariation
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.CoefficientOfVariation()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Hazard(x As Double) As Double Implements IDistribution.Hazard
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Hazard(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public ReadOnly Property IsInvariant As Boolean Implements IDistribution.IsInvariant
        Get
            ' A missing sub-distribution counts as invariant here, so an empty placement reports
            ' invariant even though IsUsable is False.
            Dim iInvar As Boolean = myInitDist Is Nothing OrElse myInitDist.IsInvariant

            Dim sInvar As Boolean = mySubseqDist Is Nothing OrElse mySubseqDist.IsInvariant

            Return iInvar AndAlso sInvar
        End Get
    End Property

    Public ReadOnly Property IsUsable As Boolean Implements IDistribution.IsUsable
        Get
            ' Both sub-distributions must be present and individually usable; Mean, Support and
            ' PreferredDisplayRange test this before using either one.
            If myInitDist Is Nothing OrElse mySubseqDist Is Nothing Then
                Return False
            Else
                Return myInitDist.IsUsable AndAlso
                       mySubseqDist.IsUsable
            End If
        End Get
    End Property

    ''' <summary>
    ''' The units of time 
    ''' </summary>
    Public Property Units As String Implements IDistribution.Units
        Get
            Return _units
        End Get
        Set(value As String)
            Units(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property Units(undos As IUndoPack) As String Implements IDistribution.Units
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between those two records no change and raises no events.
            If value <> Units Then
                ' ResetUnits writes the field on apply, undo and redo; the ChangedUnits event
                ' raised through this call is what propagates the units to the sub-distributions.
                _undoManager.ExecuteUndoablePropertyChange(Of IDistribution, String)(
                    Me,
                    "Placement",
                    "Units",
                    _units,
                    value,
                    New UnarySub(Of String)(AddressOf ResetUnits),
                    ChangingUnitsEvent,
                    AfterChangingUnitsEvent,
                    ChangedUnitsEvent,
                    ChangeUnitsCanceledEvent,
                    New UnarySub(Of String)(AddressOf RaisePropertyChanged),
                    UNITS_PROP,
                    "Units",
                    Common.Undoing.UtilFuncs.BuildChangeDescription("units", "placement", Units, value),
                    undos)
            End If
        End Set
    End Property

    Public Property CurrentErrorBehavior As IDistribution.ErrorBehavior Implements IDistribution.CurrentErrorBehavior
        Get
            ' The getter always reports Ignore, whatever was assigned.
            Return IDistribution.ErrorBehavior.Ignore
        End Get
        Set(value As IDistribution.ErrorBehavior)
            'do nothing. we don't support this, so just ignore attempts to set the property.
        End Set
    End Property

    Public Function CriticalPoints() As IReadOnlyList(Of Pair(Of Double, Double)) Implements IDistribution.CriticalPoints
        ' Critical points are taken only from the subsequent distribution; when it is unset an
        ' empty list is returned rather than Nothing.
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.CriticalPoints()
        Else
            Return New List(Of Pair(Of Double, Double))
        End If
    End Function

    Public ReadOnly Property IsDiscrete As Boolean Implements IDistribution.IsDiscrete
        Get
            ' False when no subsequent distribution is set; the initial distribution's
            ' discreteness is not considered.
            Return mySubseqDist IsNot Nothing AndAlso
                mySubseqDist.IsDiscrete
        End Get
    End Property

    Public Function Kurtosis() As Double Implements IDistribution.Kurtosis
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Kurtosis()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function KurtosisExcess() As Double Implements IDistribution.KurtosisExcess
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.KurtosisExcess()
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' An unusable distribution returns Double.MinValue rather than NaN and drops the cache.
    ''' Otherwise the cached value is returned; it is cleared when the sub-distributions
    ''' change.
    ''' </summary>
    Public Function Mean() As Double Implements IDistribution.Mean
        ' Checking usability first guarantees ResetMean below only samples when a subsequent
        ' distribution is present.
        If Not IsUsable Then
            _mean = Nothing
            Return Double.MinValue
        Else
            ' The estimate is computed once and reused until ResetSubseqDist or a sub-distribution
            ' PropertyChanged clears the cache.
            If Not _mean.HasValue Then
                ResetMean()
            End If

            ' The value is a simulated average of the subsequent distribution, so it can differ
            ' slightly from that distribution's own Mean.
            Return _mean.Value
        End If
    End Function

    Public Function Median() As Double Implements IDistribution.Median
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Median()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Mode() As Double Implements IDistribution.Mode
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Mode()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function PDF(x As Double) As Double Implements IDistribution.PDF
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.PDF(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Quantile(p As Double) As Double Implements IDistribution.Quantile
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Quantile(p)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Quantile_C(p As Double) As Double Implements IDistribution.Quantile_C
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Quantile_C(p)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Skewness() As Double Implements IDistribution.Skewness
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Skewness()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function StandardDeviation() As Double Implements IDistribution.StandardDeviation
        ' Derived from Variance, so it is NaN whenever no subsequent distribution is set.
        Return Math.Sqrt(Variance())
    End Function

    Public Function PreferredDisplayRange() As Pair(Of Double, Double) Implements IDistribution.PreferredDisplayRange
        If Not IsUsable Then
            Return Common.Util.UtilFuncs.MakePair(0.0, 0.0)
        End If

        ' Both sub-distributions are non-null here because IsUsable was checked above.
        Dim initRange As Pair(Of Double, Double) = myInitDist.PreferredDisplayRange()
        Dim subseqRange As Pair(Of Double, Double) = mySubseqDist.PreferredDisplayRange()
        Dim initSupportRange As Pair(Of Double, Double) = myInitDist.Support()
        Dim subseqSupportRange As Pair(Of Double, Double) = mySubseqDist.Support()

        ' maxMin and minMax form the intersection of the two supports, used to clip the merged
        ' preferred range.
        Dim maxMin As Double = Math.Max(initSupportRange.First, subseqSupportRange.First)
        Dim minMax As Double = Math.Min(initSupportRange.Second, subseqSupportRange.Second)

        ' Example: preferred ranges (0,10) and (2,20) with supports (0,Infinity) and (1,Infinity)
        ' give maxMin 1 and minMax Infinity, so min = Max(Min(0,2),1) = 1 and max =
        ' Min(Max(10,20),Infinity) = 20, returning (1,20).
        Dim min As Double = Math.Max(Math.Min(initRange.First, subseqRange.First), maxMin)
        Dim max As Double = Math.Min(Math.Max(initRange.Second, subseqRange.Second), minMax)

        Return Common.Util.UtilFuncs.MakePair(min, max)
    End Function

    Public Function Support() As Pair(Of Double, Double) Implements IDistribution.Support
        If Not IsUsable Then
            ' NaN bounds mark an unusable placement, whereas PreferredDisplayRange returns (0,0)
            ' in the same case.
            Return Common.Util.UtilFuncs.MakePair(Double.NaN, Double.NaN)
        End If

        Dim initRange As Pair(Of Double, Double) = myInitDist.Support()
        Dim subseqRange As Pair(Of Double, Double) = mySubseqDist.Support()

        ' The support is the hull of both supports; for example (0,5) and (2,8) give (0,8), even
        ' though the delegating density and CDF members use only the subsequent distribution.
        Dim min As Double = Math.Min(initRange.First, subseqRange.First)
        Dim max As Double = Math.Max(initRange.Second, subseqRange.Second)

        Return Common.Util.UtilFuncs.MakePair(min, max)
    End Function

    Public Function Variance() As Double Implements IDistribution.Variance
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Variance()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function NextRandom(gen As IRandomNumberGenerator) As Double Implements IDistribution.NextRandom
        If mySubseqDist IsNot Nothing Then
            ' Draws come only from the subsequent distribution; ResetMean relies on this for its
            ' estimate.
            Return mySubseqDist.NextRandom(gen)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function VariateGenerator(gen As IRandomNumberGenerator) As IRandomNumberGenerator Implements IDistribution.VariateGenerator
        ' Returns Nothing when no subsequent distribution is set.
        Return mySubseqDist?.VariateGenerator(gen)
    End Function

    Public Function Range() As Pair(Of Double, Double) Implements IDistribution.Range
        If mySubseqDist IsNot Nothing Then
            Return mySubseqDist.Range()
        Else
            ' Returns Nothing instead of a pair when no subsequent distribution is set, so callers
            ' must check before reading the bounds.
            Return Nothing
        End If
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        ' Starts with no sub-distributions and no units, so IsUsable is False until both
        ' distributions are assigned.
        _undoManager = New UndoManager()
    End Sub

    ''' <summary>
    ''' Stores the arguments directly, bypassing wrapping, undo recording, change events and units
    ''' propagation, so the sub-distributions keep whatever units they already have.
    ''' </summary>
    Public Sub New(initDist As IDistribution, subseqDist As IDistribution)
        _undoManager = New UndoManager()
        myInitDist = initDist
        mySubseqDist = subseqDist
    End Sub

    Public Sub New(copy As PlacementDistribution)
        _undoManager = New UndoManager()
        ' Null-conditional clones let a partly defined placement be copied; the cached mean is not
        ' copied and is recomputed on demand.
        myInitDist = copy.myInitDist?.Clone()
        mySubseqDist = copy.mySubseqDist?.Clone()
        _units = copy._units
    End Sub

#End Region

#Region "Reset methods"

    Protected Sub ResetUnits(u As String)
        ' Writes the field only; the UndoManager calls this for apply, undo and redo, and
        ' notifications come from that caller.
        _units = u
    End Sub

    Protected Sub ResetInitDist(dist As IDistribution)
        ' The cache is left alone here, since the mean estimate depends only on the subsequent
        ' distribution.
        myInitDist = dist
    End Sub

    Protected Sub ResetSubseqDist(dist As IDistribution)
        mySubseqDist = dist
        ' Clearing the cache here makes undo and redo of a subsequent-distribution change
        ' invalidate the mean as well.
        _mean = Nothing
    End Sub

#End Region

#Region "Private helper methods"

    Private Function GetShortDistString(dist As IDistribution, delim As String) As String
        ' Shared by both detail-string methods so a missing sub-distribution prints "Undefined"
        ' rather than failing.
        If dist IsNot Nothing Then
            Return dist.ToShortDetailString(delim)
        Else
            Return "Undefined"
        End If
    End Function

    ''' <summary>
    ''' Runs on this object's own ChangedUnits event and reuses its UndoPack, so the
    ''' sub-distributions' unit changes are recorded in the same pack as the parent's change.
    ''' </summary>
    Private Sub me_ChangedUnits(sender As IDistribution, args As ModifiedValueWithUndoEventArgs(Of String)) Handles Me.ChangedUnits
        If myInitDist IsNot Nothing Then
            myInitDist.Units(args.UndoPack) = args.NewValue
        End If

        If mySubseqDist IsNot Nothing Then
            mySubseqDist.Units(args.UndoPack) = args.NewValue
        End If
    End Sub

    Private Sub subDist_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myInitDist.PropertyChanged, mySubseqDist.PropertyChanged
        ' Any property change in either sub-distribution clears the mean estimate and is re-raised
        ' under the same property name, so listeners on this object see sub-distribution edits.
        _mean = Nothing
        RaisePropertyChanged(e.PropertyName)
    End Sub

    Private Sub subDist_ChangingParameter(sender As IDistribution, args As ModifyingValueEventArgs(Of Double)) Handles myInitDist.ChangingParameter, mySubseqDist.ChangingParameter
        ' The sender is replaced with this placement while the args pass through unchanged, so
        ' listeners cannot tell which sub-distribution changed; the three handlers below follow
        ' the same pattern.
        RaiseEvent ChangingParameter(Me, args)
    End Sub

    Private Sub subDist_AfterChangingParameter(sender As IDistribution, args As ModifyingValueEventArgs(Of Double)) Handles myInitDist.AfterChangingParameter, mySubseqDist.AfterChangingParameter
        RaiseEvent AfterChangingParameter(Me, args)
    End Sub

    Private Sub subDist_ChangedParameter(sender As IDistribution, args As ModifiedValueWithUndoEventArgs(Of Double)) Handles myInitDist.ChangedParameter, mySubseqDist.ChangedParameter
        RaiseEvent ChangedParameter(Me, args)
    End Sub

    Private Sub subDist_ChangeParameterCanceled(sender As IDistribution, args As ModifyValueCanceledEventArgs(Of Double)) Handles myInitDist.ChangeParameterCanceled, mySubseqDist.ChangeParameterCanceled
        RaiseEvent ChangeParameterCanceled(Me, args)
    End Sub

    Private Sub ResetMean()
        ' A fresh generator is created for each recomputation rather than sharing one with
        ' callers.
        Dim rng As New DotNetRandom()

        Dim total As Double = 0

        For i As Integer = 1 To MEAN_SIM_ITERS
            ' NextRandom samples the subsequent distribution; for example, if the 1000 draws sum
            ' to 2500 the cached mean is 2.5.
            total += NextRandom(rng)
        Next

        _mean = total / MEAN_SIM_ITERS
    End Sub

    Private Sub me_ChangedTimeOfYearDistribution(sender As PlacementDistribution,
                                                 args As ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles Me.ChangedInitialDistribution
        ' Runs on ChangedInitialDistribution and gives the new initial distribution this object's
        ' units through its plain Units setter, not the event's UndoPack as me_ChangedUnits does.
        args.NewValue.Units = Units
    End Sub

    ''' <summary>
    ''' Handles ChangedSubsequentDistribution with the same plain-setter approach as the
    ''' initial-distribution handler above.
    ''' </summary>
    Private Sub me_ChangedBasisDistribution(sender As PlacementDistribution,
                                            args As ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles Me.ChangedSubsequentDistribution
        ' A newly assigned subsequent distribution takes this object's units.
        args.NewValue.Units = Units
    End Sub

    Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        ' Constructors are not run by this kind of deserialization and _undoManager is
        ' NonSerialized, so it is recreated here before any setter can use it.
        If _undoManager Is Nothing Then
            _undoManager = New UndoManager()
        End If
    End Sub

#End Region

End Class
