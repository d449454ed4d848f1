Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Common
Imports Common.DataManagement
Imports Common.Distributions
Imports Common.Events
Imports Common.Logging
Imports Common.Random
Imports Common.Undoing
Imports Common.Util


''' <summary>
''' Time of year biased distribution. Two independent distributions
''' are defined. One, the basis distribution, is assumed to describe
''' the number of periods, and the other, the toy distribution the 
''' time within each period. The resulting value is just the sum of 
''' the two. Most commonly, the number of periods range from 1 to
''' about 50, with the time within each as well-- this represents
''' we might assume the "standard" sort of distribution to be. But
''' occasionally, events such as earthquakes where events are known
''' to cluster around the time of year this at any point in time is 
''' higher. 
''' </summary>
''' <remarks></remarks>
<Serializable>
<TypeNameAttribute("time of year biased")>
<System.ComponentModel.DisplayName("Time of Year Biased")>
Public Class TimeOfYearBiasDistribution
    Inherits PropertyChangedBase
    Implements IDistribution
    Implements IEqualityComparer(Of TimeOfYearBiasDistribution)
    Implements IDeserializationCallback

#Region "Constants"
    ''' <summary>
    ''' The entries come from the same helper as TypeName, so CheckDistribution's Contains test
    ''' compares like with like. A sub-distribution type not listed here is reported but not
    ''' checked further.
    ''' </summary>
    Public Shared ReadOnly ALLOWED_SUB_DISTS As String() = New String() _
       {
       Common.Util.UtilFuncs.GetTypeName(Of Discrete)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of Exponential)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of Triangular)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of Normal)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of LogNormal)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of Fixed)("Name"),
       Common.Util.UtilFuncs.GetTypeName(Of Uniform)("Name")
       }

    ''' <summary>
    ''' Each Mean call after the cache is cleared costs this many samples, and fewer samples
    ''' give a noisier estimate.
    ''' </summary>
    <NonSerialized()>
    Private Const MEAN_SIM_ITERS As Integer = 1000

    ''' <summary>
    ''' The property is looked up by name, so renaming it makes this Nothing. Type.EmptyTypes
    ''' picks the parameterless overload. Without it, the indexed overload taking IUndoPack
    ''' would make the name lookup ambiguous.
    ''' </summary>
    <NonSerialized()>
    Private Shared ReadOnly BASIS_DIST_PROP As System.Reflection.PropertyInfo = GetType(TimeOfYearBiasDistribution).GetProperty("BasisDistribution", Type.EmptyTypes)
    <NonSerialized()>
    Private Shared ReadOnly TOY_DIST_PROP As System.Reflection.PropertyInfo = GetType(TimeOfYearBiasDistribution).GetProperty("TimeOfYearDistribution", Type.EmptyTypes)
    <NonSerialized()>
    Private Shared ReadOnly UNITS_PROP As System.Reflection.PropertyInfo = GetType(TimeOfYearBiasDistribution).GetProperty("Units", Type.EmptyTypes)

#End Region 'Constants

#Region "Events"

#Region "Changing Parameter(s)" '---------------------------------------------------------------------------------------

    ''' <summary>
    ''' Event raised when a parameter is about to change. This is not an undoable event, 
    ''' meaning the value is merely notifying that a change is about to be applied.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangingParameter(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) Implements Common.Distributions.IDistribution.ChangingParameter

    ''' <summary>
    ''' Event raised after a parameter has changed. This is not an undoable event, 
    ''' meaning the value is merely notifying that a change has occurred.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event AfterChangingParameter(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyingValueEventArgs(Of Double)) Implements Common.Distributions.IDistribution.AfterChangingParameter

    ''' <summary>
    ''' Event raised when a parameter has changed, or the changed is undone.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangedParameter(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Double)) Implements Common.Distributions.IDistribution.ChangedParameter

    ''' <summary>
    ''' Event raised if a request to change a parameter was canceled.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangeParameterCanceled(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Double)) Implements Common.Distributions.IDistribution.ChangeParameterCanceled

#End Region 'Changing Parameter(s)

#Region "Changing Basis"

    ''' <summary>
    ''' Event raised when the basis distribution is about to change.
    ''' </summary>
    ''' <remarks>The arguments contain the new value and cancel status.</remarks>
    <NonSerialized()>
    Public Event ChangingBasisDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyingValueEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised after the basis distribution has changed.
    ''' </summary>
    ''' <remarks>The arguments contain the old and new values of the parameters. The old value
    ''' should be considered a read-only value. Changing it will have no effect.</remarks>
    <NonSerialized()>
    Public Event AfterChangingBasisDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyingValueEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised when the basis distribution has changed or a change is undone.
    ''' </summary>
    ''' <remarks>The arguments contain the old and new values of the parameters, and the id under
    ''' which the change was made for undo-purposes.</remarks>
    <NonSerialized()>
    Public Event ChangedBasisDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised when a request to change the basis distribution has been canceled.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangeBasisDistributionCanceled As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyValueCanceledEventArgs(Of Common.Distributions.IDistribution))

#End Region 'Changing Basis

#Region "Changing Time of Year"

    ''' <summary>
    ''' Event raised when the toy distribution is about to change.
    ''' </summary>
    ''' <remarks>The arguments contain the new value and cancel status.</remarks>
    <NonSerialized()>
    Public Event ChangingTimeOfYearDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyingValueEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised after the toy distribution has changed.
    ''' </summary>
    ''' <remarks>The arguments contain the old and new values of the parameters. The old value
    ''' should be considered a read-only value. Changing it will have no effect.</remarks>
    <NonSerialized()>
    Public Event AfterChangingTimeOfYearDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyingValueEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised when the toy distribution has changed or a change is undone.
    ''' </summary>
    ''' <remarks>The arguments contain the old and new values of the parameters, and the id under
    ''' which the change was made for undo-purposes.</remarks>
    <NonSerialized()>
    Public Event ChangedTimeOfYearDistribution As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Distributions.IDistribution))

    ''' <summary>
    ''' Event raised when a request to change the toy distribution has been canceled.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangeTimeOfYearDistributionCanceled As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, Common.Events.ModifyValueCanceledEventArgs(Of Common.Distributions.IDistribution))

#End Region 'Changing Time of Year

#Region "Changing Units" '----------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Event raised when a request to change the units has been canceled.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangeUnitsCanceled(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of String)) Implements Common.Distributions.IDistribution.ChangeUnitsCanceled

    ''' <summary>
    ''' Event raised when the units have changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangedUnits(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Implements Common.Distributions.IDistribution.ChangedUnits

    ''' <summary>
    ''' Event raised after the units has changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event AfterChangingUnits(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyingValueEventArgs(Of String)) Implements Common.Distributions.IDistribution.AfterChangingUnits

    ''' <summary>
    ''' Event raised just before the units have changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangingUnits(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifyingValueEventArgs(Of String)) Implements Common.Distributions.IDistribution.ChangingUnits

#End Region 'Changing Units

#Region "Mean"

    ''' <summary>
    ''' Event raised when the mean has changed.
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Public Event ChangedMean As Common.Events.UtilFuncs.EventHandler(Of TimeOfYearBiasDistribution, EventArgs)

#End Region 'Mean

#End Region 'Events


#Region "Attributes"

    ''' <summary>
    ''' Manages undo for this distribution
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized()>
    Private _undoManager As UndoManager

    ''' <summary>
    ''' These fields are serialized with the object. Their Handles wiring is not restored on
    ''' load, so OnDeserialization attaches the handlers again.
    ''' </summary>
    Private WithEvents myBasisDist As IDistribution
    Private WithEvents myToyDist As IDistribution

    ''' <summary>
    ''' This is not serialized, so a loaded distribution starts at time 0 and measures samples
    ''' from the start of the year.
    ''' </summary>
    <NonSerialized()>
    Private _currentTime As Double

    Private _units As String

    ''' <summary>
    ''' This is not serialized, so the first Mean call after loading runs the simulation again.
    ''' </summary>
    <NonSerialized()>
    Private _mean As Double?

#End Region 'Attributes

#Region "Properties"

    Public ReadOnly Property TypeName As String Implements Common.Distributions.IDistribution.TypeName
        Get
            ' This is the same helper that builds ALLOWED_SUB_DISTS, so a sub-distribution's
            ' TypeName can be matched against that list.
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Function Clone() As Common.Distributions.IDistribution Implements Common.Distributions.IDistribution.Clone
        Return New TimeOfYearBiasDistribution(Me)
    End Function

    <EventAffiliatedValue()>
    Public Property BasisDistribution As Common.Distributions.IDistribution
        Get
            Return myBasisDist
        End Get
        Set(value As Common.Distributions.IDistribution)
            ' This goes through the default indexed property, with a fresh unnamed undo pack
            ' for each assignment.
            BasisDistribution(New UndoPack("")) = value
        End Set
    End Property

    <EventAffiliatedIndexerAttribute()>
    Public WriteOnly Property BasisDistribution(undos As IUndoPack) As Common.Distributions.IDistribution
        Set(value As Common.Distributions.IDistribution)
            'This makes sure that if the basis distribution is toy, we only make a copy
            value = UtilFuncs.WrapCustomDistributionIfNeeded(value)

            ' ResetBasisDist performs the assignment. Assigning the WithEvents field moves the
            ' Handles wiring from the old sub-distribution to the new one.
            ' ChangedBasisDistribution then runs me_ChangedBasisDistribution, which sets the
            ' new basis to years and clears the mean.
            _undoManager.ExecuteUndoablePropertyChange(Of TimeOfYearBiasDistribution, IDistribution)(Me,
                                                                                                     "Time of Year Biased Distribution",
                                                                                                     "BasisDistribution",
                                                                                                     myBasisDist,
                                                                                                     value,
                                                                                                     Sub(v) ResetBasisDist(v),
                                                                                                     Me.ChangingBasisDistributionEvent,
                                                                                                     Me.AfterChangingBasisDistributionEvent,
                                                                                                     Me.ChangedBasisDistributionEvent,
                                                                                                     Me.ChangeBasisDistributionCanceledEvent,
                                                                                                     Sub(s) RaisePropertyChanged(s),
                                                                                                     BASIS_DIST_PROP,
                                                                                                     "Basis Distribution change",
                                                                                                     Common.Undoing.UtilFuncs.BuildChangeDescription("basis distribution", "Time of Year Biased Distribution", myBasisDist, value),
                                                                                                     undos,
                                                                                                     Nothing,
                                                                                                     True)
        End Set
    End Property

    <EventAffiliatedValue()>
    Public Property TimeOfYearDistribution As Common.Distributions.IDistribution
        Get
            Return myToyDist
        End Get
        Set(value As Common.Distributions.IDistribution)
            Me.TimeOfYearDistribution(New UndoPack("")) = value
        End Set
    End Property

    <EventAffiliatedIndexerAttribute()>
    Public WriteOnly Property TimeOfYearDistribution(undos As IUndoPack) As Common.Distributions.IDistribution
        Set(dist As Common.Distributions.IDistribution)
            dist = UtilFuncs.WrapCustomDistributionIfNeeded(dist)

            ' ChangedTimeOfYearDistribution runs me_ChangedTimeOfYearDistribution, which gives
            ' the new sub-distribution this distribution's units and clears the mean.
            _undoManager.ExecuteUndoablePropertyChange(Of TimeOfYearBiasDistribution, IDistribution)(Me,
                                                                                       "Time of Year Biased Distribution",
                                                                                       "TimeOfYearDistribution",
                                                                                       myToyDist,
                                                                                       dist,
                                                                                       Sub(v) ResetTOYDist(v),
                                                                                       Me.ChangingTimeOfYearDistributionEvent,
                                                                                       Me.AfterChangingTimeOfYearDistributionEvent,
                                                                                       Me.ChangedTimeOfYearDistributionEvent,
                                                                                       Me.ChangeTimeOfYearDistributionCanceledEvent,
                                                                                       Sub(s) RaisePropertyChanged(s),
                                                                                       TOY_DIST_PROP,
                                                                                       "Time of Year Distribution change",
                                                                                       Common.Undoing.UtilFuncs.BuildChangeDescription("time of year distribution", "Time of Year Biased Distribution", myToyDist, dist),
                                                                                       undos,
                                                                                       Nothing,
                                                                                       True)
        End Set
    End Property

    ''' <summary>
    ''' Current time used for sampling. 
    ''' </summary>
    ''' <value>A non-negative value</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentTime As Double
        Get
            Return _currentTime
        End Get
        Set(value As Double)
            If value <> _currentTime Then
                _currentTime = value
                NullTheMean()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Units of this distribution.
    ''' </summary>
    ''' <value>A valid string describing the units of this distribution as a whole (so days for example)</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Units As String Implements Common.Distributions.IDistribution.Units
        Get
            Return _units
        End Get
        Set(ByVal value As String)
            Units(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Indexer to set the units of this distribution.
    ''' </summary>
    ''' <param name="undos">The undo pack the change is recorded in</param>
    ''' <remarks></remarks>
    Public WriteOnly Property Units(undos As IUndoPack) As String Implements Common.Distributions.IDistribution.Units
        Set(value As String)
            ' An unchanged value records no undo entry and raises no events. VB string
            ' comparison treats Nothing and "" as equal, so switching between them is also
            ' skipped.
            If value <> Me.Units Then
                _undoManager.ExecuteUndoablePropertyChange(Of Common.Distributions.IDistribution, String)(Me,
                                                                           "Time of Year Biased",
                                                                           "Units",
                                                                           _units,
                                                                           value,
                                                                           Sub(v) ResetUnits(v),
                                                                           ChangingUnitsEvent,
                                                                           AfterChangingUnitsEvent,
                                                                           ChangedUnitsEvent,
                                                                           ChangeUnitsCanceledEvent,
                                                                           Sub(s) RaisePropertyChanged(s),
                                                                           UNITS_PROP,
                                                                           "Units",
                                                                           Common.Undoing.UtilFuncs.BuildChangeDescription("units", "time of year biased", Me.Units, value),
                                                                           undos,
                                                                           Nothing,
                                                                           True)
            End If
        End Set
    End Property

#Region "Checking Behavior"

    Public Property CurrentErrorBehavior As Common.Distributions.IDistribution.ErrorBehavior Implements Common.Distributions.IDistribution.CurrentErrorBehavior
        Get
            ' Errors always throw for this distribution, and the setter ignores whatever is
            ' assigned.
            Return Common.Distributions.IDistribution.ErrorBehavior.Throw
        End Get
        Set(value As Common.Distributions.IDistribution.ErrorBehavior)
            'Do nothing
        End Set
    End Property

#End Region 'Checking Behavior

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' This is called after the system has loaded this object from 
    ''' disk.  It is used to add handlers 
    ''' </summary>
    ''' <param name="sender">The object that called this. Can presumably be explicitly cast as
    ''' SerializationInfo, but this is not guaranteed.</param>
    ''' <remarks></remarks>
    Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        ' The undo manager is not serialized and must exist before any setter runs on a loaded
        ' instance.
        If _undoManager Is Nothing Then
            _undoManager = New UndoManager
        End If

        ' This restores the unit rule kept elsewhere: the basis counts years and the
        ' time-of-year part uses this distribution's units.
        If myBasisDist IsNot Nothing Then
            myBasisDist.Units = "years"
        End If
        If myToyDist IsNot Nothing Then
            myToyDist.Units = Me.Units
        End If

        AddHandler Me.ChangedUnits, AddressOf me_ChangedUnits
        AddHandler Me.ChangedTimeOfYearDistribution, AddressOf me_ChangedTimeOfYearDistribution
        AddHandler Me.ChangedBasisDistribution, AddressOf me_ChangedBasisDistribution

        AddSubDistHandlers()
    End Sub

#Region "ToString"

    Public Overrides Function ToString() As String
        Return Me.ToDetailString()
    End Function

    Public Function ToShortDetailString() As String Implements Common.Distributions.IDistribution.ToShortDetailString
        Return Me.ToShortDetailString(",")
    End Function

    Public Function ToShortDetailString(ByVal delim As String) As String Implements Common.Distributions.IDistribution.ToShortDetailString

        Dim sbString As String = GetShortDistString(myBasisDist, delim)
        Dim tbString As String = GetShortDistString(myToyDist, delim)

        ' The delimiter is passed only to the sub-distributions. The ", " between the two
        ' parts is fixed, and a missing part prints as "Undefined".
        Return "TOYB[B: " & sbString & ", T: " & tbString & "]"

    End Function

    Public Function ToDetailString() As String Implements Common.Distributions.IDistribution.ToDetailString
        Return Me.ToDetailString(",")
    End Function

    Public Function ToDetailString(ByVal delim As String) As String Implements Common.Distributions.IDistribution.ToDetailString

        Dim sbString As String = GetShortDistString(myBasisDist, delim)
        Dim tbString As String = GetShortDistString(myToyDist, delim)

        ' The name shown comes from the DisplayName attribute on this class.
        Dim dispName As String = Common.Util.UtilFuncs.GetDisplayName(Me, "DisplayName")

        Return dispName & "[# of Years: " & sbString & ", Time of Year: " & tbString & "]"

    End Function

#End Region 'ToString

#Region "Distribution function wrappers" '--------------------------------------------------------------------------------

    ''' <summary>
    ''' Check that this distribution is usable in a simulation.
    ''' Behavior of this method should match the specification 
    ''' outlined at the top of IDistribution.
    ''' </summary>
    Public Function CheckDistribution() As Logging.Log Implements Common.Distributions.IDistribution.CheckDistribution
        Return CheckDistribution(New Log())
    End Function

    ''' <summary>
    ''' Check that this distribution is usable in a simulation.
    ''' Behavior of this method should match the specification 
    ''' outlined at the top of IDistribution.
    ''' </summary>
    Public Function CheckDistribution(ByVal errLog As Log) As Logging.Log Implements Common.Distributions.IDistribution.CheckDistribution

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If myBasisDist IsNot Nothing Then
            ' A disallowed type is logged and its own CheckDistribution is skipped. A missing
            ' sub-distribution is logged as well, so the returned log can hold entries for
            ' both parts.
            If Not ALLOWED_SUB_DISTS.Contains(myBasisDist.TypeName) Then
                errLog.AddEntry(LogCategories.Error, "A time of year biased distribution cannot have " & Common.Util.UtilFuncs.MakeAorAnPhrase(myBasisDist.TypeName, False) & " distribution as a number of years sub-distribution.", Nothing)
            Else
                myBasisDist.CheckDistribution(errLog)
            End If
        Else
            errLog.AddEntry(LogCategories.Error, "A basis distribution has not yet been defined.", Nothing)
        End If

        If myToyDist IsNot Nothing Then
            If Not ALLOWED_SUB_DISTS.Contains(myToyDist.TypeName) Then
                errLog.AddEntry(LogCategories.Error, "A time of year biased distribution cannot have " & Common.Util.UtilFuncs.MakeAorAnPhrase(myToyDist.TypeName, False) & " distribution as a time of year sub-distribution.", Nothing)
            Else
                myToyDist.CheckDistribution(errLog)
            End If
        Else
            errLog.AddEntry(LogCategories.Error, "A time of year distribution has not yet been defined.", Nothing)
        End If


        Return errLog

    End Function

    Public Function CDF(x As Double) As Double Implements IDistribution.CDF
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.CDF(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function CDF_C(x As Double) As Double Implements IDistribution.CDF_C
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.CDF_C(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function CHF(x As Double) As Double Implements IDistribution.CHF
        If myBasisDist IsNot Nothing Then
            'No double counting should be happening for time of year biased distributions
            Return myBasisDist.CHF(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function CoefficientOfVariation() As Double Implements IDistribution.CoefficientOfVariation
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.CoefficientOfVariation()
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Hazard(x As Double) As Double Implements IDistribution.Hazard
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Hazard(x)
        Else
            Return Double.NaN
        End If
    End Function

    Public ReadOnly Property IsInvariant As Boolean Implements IDistribution.IsInvariant
        Get
            ' Only the basis is considered here. A missing basis counts as invariant.
            Return myBasisDist Is Nothing OrElse myBasisDist.IsInvariant
        End Get
    End Property

    Public ReadOnly Property IsUsable() As Boolean Implements IDistribution.IsUsable
        Get
            If myBasisDist Is Nothing OrElse myToyDist Is Nothing Then
                Return False
            Else
                Return myBasisDist.IsUsable AndAlso myToyDist.IsUsable
            End If
        End Get
    End Property

    Public Function CriticalPoints() As System.Collections.Generic.IReadOnlyList(Of Common.Util.Pair(Of Double, Double)) Implements Common.Distributions.IDistribution.CriticalPoints
        Dim cpList As New List(Of Common.Util.Pair(Of Double, Double))(24)

        If Not IsUsable Then
            Return cpList
        End If

        Dim oldCP As System.Collections.Generic.IReadOnlyList(Of Common.Util.Pair(Of Double, Double)) = myBasisDist.CriticalPoints()
        For Each iPair As Common.Util.Pair(Of Double, Double) In oldCP
            ' Basis x values are scaled from years to hours and the paired value is kept.
            ' Time-of-year points are appended without shifting, sorting or removing
            ' duplicates. The capacity of 24 is only a starting size.
            cpList.Add(Common.Util.UtilFuncs.MakePair(iPair.First * 8760.0, iPair.Second))
        Next

        cpList.AddRange(myToyDist.CriticalPoints)

        Return cpList

    End Function

    Public ReadOnly Property IsDiscrete As Boolean Implements IDistribution.IsDiscrete
        Get
            If Not IsUsable Then
                Return False
            Else
                'The only time we could have a constant return type would be
                'if both the basis and toy distributions were fixed. In this
                'case, this distribution would be perfectly discrete
                Return myBasisDist.IsDiscrete AndAlso myToyDist.IsDiscrete
            End If
        End Get
    End Property

    Public Function Kurtosis() As Double Implements IDistribution.Kurtosis
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Kurtosis
        Else
            Return Double.NaN
        End If
    End Function

    Public Function KurtosisExcess() As Double Implements IDistribution.KurtosisExcess
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.KurtosisExcess
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Mean() As Double Implements IDistribution.Mean
        ' An unusable distribution reports Double.MinValue here rather than NaN, and drops any
        ' stale cached estimate.
        If Not IsUsable Then
            NullTheMean()
            Return Double.MinValue
        End If

        ' The cached mean is cleared only through NullTheMean. That happens on
        ' sub-distribution parameter changes, on replacing either sub-distribution, on
        ' changing CurrentTime, and when Mean finds this distribution unusable. Changing Units
        ' does not clear it.
        If Not _mean.HasValue Then
            ResetMean()
        End If

        Return _mean.Value
    End Function

    Public Function Median() As Double Implements IDistribution.Median
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Median
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Mode() As Double Implements IDistribution.Mode
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Mode
        Else
            Return Double.NaN
        End If
    End Function

    Public Function PDF(x As Double) As Double Implements IDistribution.PDF
        If Not IsUsable Then
            Return Double.NaN
        End If

        ' Int rounds down, so x = 20000 gives year 2 and 2480 hrs into that year. For negative
        ' x, Int gives -1 while Mod keeps the sign of x, so -100 gives year -1 and -100 hrs.
        Dim actualX As Double = Int(x / 8760.0)
        Dim cdfPDF As Double = myBasisDist.PDF(actualX)

        Dim tby As Double = x Mod 8760.0
        Return myToyDist.PDF(tby) * cdfPDF
    End Function

    Public Function Quantile(p As Double) As Double Implements IDistribution.Quantile
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Quantile(p)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Quantile_C(p As Double) As Double Implements IDistribution.Quantile_C
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Quantile_C(p)
        Else
            Return Double.NaN
        End If
    End Function

    Public Function Skewness() As Double Implements IDistribution.Skewness
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Skewness
        Else
            Return Double.NaN
        End If
    End Function

    Public Function StandardDeviation() As Double Implements IDistribution.StandardDeviation
        Return Math.Sqrt(Me.Variance)
    End Function

    Public Function PreferredDisplayRange() As Common.Util.Pair(Of Double, Double) Implements Common.Distributions.IDistribution.PreferredDisplayRange
        If Not IsUsable Then
            Return Common.Util.UtilFuncs.MakePair(0.0, 0.0)
        End If

        Dim dispRange As Common.Util.Pair(Of Double, Double) = myToyDist.PreferredDisplayRange()
        Dim bDispRange As Common.Util.Pair(Of Double, Double) = myBasisDist.PreferredDisplayRange()

        bDispRange = Common.Util.UtilFuncs.MakePair(bDispRange.First * 8760.0, bDispRange.Second * 8760.0)

        ' For an invariant basis, a display range that reaches past the support is pulled back
        ' to the support plus 1% of the overhang. Support starting at 8760 with display
        ' starting at 0 gives 8760 - 87.6 = 8672.4.
        If myBasisDist.IsInvariant Then
            Dim supp As Pair(Of Double, Double) = myBasisDist.Support
            supp = Common.Util.UtilFuncs.MakePair(supp.First * 8760.0, supp.Second * 8760.0)

            Dim lowerDiff As Double = supp.First - bDispRange.First
            Dim upperDiff As Double = bDispRange.Second - supp.Second

            Dim lowerLoss As Double = If(lowerDiff > 0, lowerDiff * 0.01, 0)
            Dim upperLoss As Double = If(upperDiff > 0, upperDiff * 0.01, 0)

            If lowerLoss <> 0.0 Then
                bDispRange.First = supp.First - lowerLoss
            End If
            If upperLoss <> 0.0 Then
                bDispRange.Second = supp.Second + upperLoss
            End If

        End If

        ' The two ranges are added end to end, in the same way as the support.
        Return Common.Util.UtilFuncs.MakePair(dispRange.First + bDispRange.First, dispRange.Second + bDispRange.Second)
    End Function

    Public Function Support() As Common.Util.Pair(Of Double, Double) Implements Common.Distributions.IDistribution.Support

        If Not IsUsable Then
            Return Common.Util.UtilFuncs.MakePair(Double.NaN, Double.NaN)
        End If

        Dim basisSupp As Pair(Of Double, Double) = myBasisDist.Support
        Dim toySupp As Pair(Of Double, Double) = myToyDist.Support

        ' Basis bounds are in years and are scaled by 8760 hours per 365-day year before the
        ' time-of-year bounds are added. Basis [1, 3] with time-of-year [0, 8760] gives [8760,
        ' 35040].
        Dim lower As Double = basisSupp.First * 8760.0 + toySupp.First
        Dim upper As Double = basisSupp.Second * 8760.0 + toySupp.Second

        Return Common.Util.UtilFuncs.MakePair(lower, upper)

    End Function

    Public Function Variance() As Double Implements IDistribution.Variance
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Variance
        Else
            Return Double.NaN
        End If
    End Function

    Public Function NextRandom(gen As IRandomNumberGenerator) As Double Implements Common.Distributions.IDistribution.NextRandom
        If myBasisDist Is Nothing OrElse myToyDist Is Nothing Then
            Return 0.0
        End If

        ' CInt rounds the sampled year count to the nearest whole number, with halves going to
        ' the even neighbour (2.5 gives 2, 3.5 gives 4). A sample outside the Integer range
        ' throws OverflowException instead of returning.
        Dim nextYear As Integer = CInt(myBasisDist.NextRandom(gen))
        Dim nextTY As Double = myToyDist.NextRandom(gen)

        ' Whole years in the time-of-year sample are moved into the year count, so the total
        ' does not change. For example, 3 years and 20000 hrs become 5 years and 2480 hrs. A
        ' value of exactly 8760 is left as it is, and gives the same total.
        If nextTY > 8760.0 Then
            nextYear += CInt(Math.Floor(nextTY / 8760.0))
            nextTY = nextTY Mod 8760.0
        ElseIf nextTY < 0.0 Then
            nextYear += CInt(Math.Floor(nextTY / 8760.0))
            nextTY = 8760.0 - (-nextTY) Mod 8760.0
        End If

        ' Multiplying by 8760.0 makes this Double arithmetic, so a large year count cannot
        ' overflow Integer here.
        Dim nextValue As Double = nextYear * 8760.0 + nextTY

        'Technically, what we need to return here is how much longer the current
        'time is to the full of potiental next value. Hence the below
        Dim currentDelta As Double = Me._currentTime Mod 8760.0

        Return nextValue - currentDelta

    End Function

    Public Function VariateGenerator(ByVal gen As IRandomNumberGenerator) As IRandomNumberGenerator Implements Common.Distributions.IDistribution.VariateGenerator
        'We can't really get each individual random number from these
        'But we can use the underlying distribution generators
        Return If(myBasisDist?.VariateGenerator(gen),
   Nothing)
    End Function

    Public Function Range() As Common.Util.Pair(Of Double, Double) Implements Common.Distributions.IDistribution.Range
        If myBasisDist IsNot Nothing Then
            Return myBasisDist.Range
        Else
            Return Common.Util.UtilFuncs.MakePair(Double.NaN, Double.NaN)
        End If
    End Function

#End Region 'Distribution function wrappers

#Region "Reset Methods" '-------------------------------------------------------------------------------------------------

    Protected Sub ResetUnits(ByVal u As String)
        ' This only assigns the field. Events are raised by the undoable change that calls it.
        _units = u
    End Sub

    Protected Sub ResetTOYDist(ByVal dist As Common.Distributions.IDistribution)
        ' This only assigns the field, which moves the Handles wiring. Events and unit fixes
        ' come from the undoable change that calls it.
        myToyDist = dist
    End Sub

    Protected Sub ResetBasisDist(ByVal dist As Common.Distributions.IDistribution)
        myBasisDist = dist
    End Sub

#End Region 'Reset Methods

#Region "Private helpers" '-----------------------------------------------------------------------------------------------

    Private Function GetShortDistString(ByVal dist As Common.Distributions.IDistribution, ByVal delim As String) As String
        If dist IsNot Nothing Then
            Return dist.ToShortDetailString(delim)
        Else
            Return "Undefined"
        End If
    End Function

#End Region

#Region "Event handlers" '------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' The basis stays in years whatever the units are. Only the time-of-year part follows the
    ''' new units. Both sub-changes are recorded in the same undo pack as the outer change.
    ''' </summary>
    Private Sub me_ChangedUnits(ByVal sender As Common.Distributions.IDistribution, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles Me.ChangedUnits
        If myBasisDist IsNot Nothing Then
            myBasisDist.Units(args.UndoPack) = "years"
        End If
        If myToyDist IsNot Nothing Then
            myToyDist.Units(args.UndoPack) = args.NewValue
        End If
    End Sub

#Region "Sub dist" '-----------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Handles the event where the subdistribution is about to change. 
    ''' raises the ChangingParameter event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub subDist_ChangingParameter(ByVal sender As IDistribution, ByVal args As ModifyingValueEventArgs(Of Double)) Handles myBasisDist.ChangingParameter, myToyDist.ChangingParameter
        ' The sub-distribution's own arguments are forwarded with this distribution as the
        ' sender.
        RaiseEvent ChangingParameter(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the event where the subdistribution has changed. 
    ''' raises the AfterChangingParameter event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub subDist_AfterChangingParameter(ByVal sender As IDistribution, ByVal args As ModifyingValueEventArgs(Of Double)) Handles myBasisDist.AfterChangingParameter, myToyDist.AfterChangingParameter
        RaiseEvent AfterChangingParameter(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the event where the subdistribution has changed. 
    ''' raises the ChangedParameter event and clears the cached mean
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub subDist_ChangedParameter(ByVal sender As IDistribution, ByVal args As ModifiedValueWithUndoEventArgs(Of Double)) Handles myBasisDist.ChangedParameter, myToyDist.ChangedParameter
        ' The cache is cleared before the event is raised, so listeners that ask for Mean
        ' during ChangedParameter get a fresh estimate rather than the old one.
        NullTheMean()
        RaiseEvent ChangedParameter(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the event where a request to change the 
    ''' subdistribution has been canceled., raises the
    ''' ChangeParameterCanceled event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub subDist_ChangeParameterCanceled(ByVal sender As IDistribution, ByVal args As ModifyValueCanceledEventArgs(Of Double)) Handles myBasisDist.ChangeParameterCanceled, myToyDist.ChangeParameterCanceled
        RaiseEvent ChangeParameterCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles when a property on an internal distribution has 
    ''' been changed. Raises the property changed notification
    ''' of this distribution with the same property name.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub subDist_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myBasisDist.PropertyChanged, myToyDist.PropertyChanged
        ' Property names from either sub-distribution are forwarded unchanged, so listeners
        ' cannot tell which part changed.
        RaisePropertyChanged(e.PropertyName)
    End Sub

#End Region 'Sub dist 

#Region "Housekeeping" '--------------------------------------------------------------------------------------------------

    Private Sub NullTheMean()
        ' ChangedMean is raised only when a cached value is actually dropped, so repeated
        ' calls with nothing cached stay silent.
        If _mean IsNot Nothing Then
            _mean = Nothing
            RaiseEvent ChangedMean(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' This estimates the mean from MEAN_SIM_ITERS draws of NextRandom, so the estimate carries
    ''' the CurrentTime offset that NextRandom subtracts. Each call uses a new generator, so two
    ''' calls can give different estimates.
    ''' </summary>
    Private Sub ResetMean()

        Dim gen As New DotNetRandom
        Dim summ As Double = 0.0
        For i As Integer = 1 To MEAN_SIM_ITERS
            summ += Me.NextRandom(gen)
        Next

        ' The mean is cached before ChangedMean is raised, so a handler that calls Mean gets
        ' this value back without another simulation.
        _mean = summ / MEAN_SIM_ITERS

        RaiseEvent ChangedMean(Me, EventArgs.Empty)

    End Sub

#End Region 'Housekeeping

    Private Sub me_ChangedTimeOfYearDistribution(ByVal sender As TimeOfYearBiasDistribution, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Distributions.IDistribution)) Handles Me.ChangedTimeOfYearDistribution
        If args.NewValue IsNot Nothing Then
            ' The new time-of-year distribution takes this distribution's units.
            args.NewValue.Units = Me.Units
        End If
        NullTheMean()
    End Sub

    Private Sub me_ChangedBasisDistribution(ByVal sender As TimeOfYearBiasDistribution, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Distributions.IDistribution)) Handles Me.ChangedBasisDistribution
        If args.NewValue IsNot Nothing Then
            ' The basis is kept in years no matter which units the caller set on it.
            args.NewValue.Units = "years"
        End If
        NullTheMean()
    End Sub

#End Region 'Event handlers

#Region "Add/Remove handlers" '-------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Adds handlers for the subdistributions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSubDistHandlers(Optional addBasis As Boolean = True, Optional addToy As Boolean = True)
        'Basis
        If addBasis AndAlso (myBasisDist IsNot Nothing) Then
            ' The handlers attached here are the same ones named in the Handles clauses. This
            ' is used after deserialization.
            AddHandler myBasisDist.ChangedParameter, AddressOf subDist_ChangedParameter
            AddHandler myBasisDist.ChangingParameter, AddressOf subDist_ChangingParameter
            AddHandler myBasisDist.AfterChangingParameter, AddressOf subDist_AfterChangingParameter
            AddHandler myBasisDist.ChangeParameterCanceled, AddressOf subDist_ChangeParameterCanceled
            AddHandler DirectCast(myBasisDist, INotifyPropertyChanged).PropertyChanged, AddressOf subDist_PropertyChanged
        End If

        'Toy
        If addToy AndAlso myToyDist IsNot Nothing Then
            AddHandler myToyDist.ChangedParameter, AddressOf subDist_ChangedParameter
            AddHandler myToyDist.ChangingParameter, AddressOf subDist_ChangingParameter
            AddHandler myToyDist.AfterChangingParameter, AddressOf subDist_AfterChangingParameter
            AddHandler myToyDist.ChangeParameterCanceled, AddressOf subDist_ChangeParameterCanceled
            AddHandler DirectCast(myToyDist, INotifyPropertyChanged).PropertyChanged, AddressOf subDist_PropertyChanged
        End If

    End Sub

    ''' <summary>
    ''' Remove the handlers from the old subdistributions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveSubDistHandlers(ByVal fromDist As IDistribution)
        ' A missing sub-distribution is ignored.
        If fromDist Is Nothing Then
            Exit Sub
        End If

        RemoveHandler fromDist.ChangedParameter, AddressOf subDist_ChangedParameter
    End Sub

#End Region 'Add/Remove handlers

#End Region 'Methods

#Region "Constructor" '---------------------------------------------------------------------------------------------------

    Public Sub New()
        _undoManager = New UndoManager
        _units = "hrs"
    End Sub

    Public Sub New(ByVal basisDist As Common.Distributions.IDistribution,
                   ByVal toyDist As Common.Distributions.IDistribution)
        _undoManager = New UndoManager
        _units = "hrs"

        Me.Units = "hrs"

        ' Assigning the WithEvents fields attaches the Handles handlers. No change events are
        ' raised and nothing is recorded for undo.
        myBasisDist = basisDist
        myToyDist = toyDist

        If myBasisDist IsNot Nothing Then
            myBasisDist.Units = "years"
        End If

        If myToyDist IsNot Nothing Then
            myToyDist.Units = Me.Units
        End If

    End Sub

    Public Sub New(ByVal copy As TimeOfYearBiasDistribution)
        _undoManager = New UndoManager
        _units = "hrs"

        ' The sub-distributions are cloned, so the copy and the original do not share them.
        ' CurrentTime and the cached mean are not copied, so the copy starts at time 0 with no
        ' cached mean.
        myBasisDist = If(copy.myBasisDist IsNot Nothing, copy.myBasisDist.Clone(), Nothing)
        myToyDist = If(copy.myToyDist IsNot Nothing, copy.myToyDist.Clone(), Nothing)
        _units = copy._units

    End Sub

#End Region 'Constructor

#Region "Equality members"

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        End If

        Dim other As TimeOfYearBiasDistribution

        other = TryCast(obj, TimeOfYearBiasDistribution)

        If other IsNot Nothing Then
            ' This calls the comparer overload that takes two arguments.
            Return Equals(Me, other)
        End If

        Return False

    End Function

    Public Overloads Function Equals(other As IDistribution) As Boolean Implements IEquatable(Of IDistribution).Equals
        If other Is Me Then
            Return True
        End If

        Dim toyDist As TimeOfYearBiasDistribution

        toyDist = TryCast(other, TimeOfYearBiasDistribution)

        If toyDist IsNot Nothing Then
            Return Equals(Me, toyDist)
        End If

        Return False
    End Function

    Public Overloads Function Equals(x As TimeOfYearBiasDistribution,
                                     y As TimeOfYearBiasDistribution) As Boolean Implements IEqualityComparer(Of TimeOfYearBiasDistribution).Equals

        ' Equality covers units and both sub-distributions. CurrentTime and the cached mean
        ' are not compared. A missing sub-distribution on both sides counts as equal.
        Return Common.Util.UtilFuncs.EqualsMaybeNull(x?._units, y?._units, Nothing) AndAlso
            Common.Util.UtilFuncs.EqualsMaybeNull(x?.BasisDistribution, y?.BasisDistribution, Nothing) AndAlso
            Common.Util.UtilFuncs.EqualsMaybeNull(x?.TimeOfYearDistribution, y?.TimeOfYearDistribution, Nothing)
    End Function

    Public Overloads Function GetHashCode(obj As TimeOfYearBiasDistribution) As Integer Implements IEqualityComparer(Of TimeOfYearBiasDistribution).GetHashCode
        ' This hashes only the units, which Equals also compares, so equal instances share a
        ' hash code.
        Return If(obj Is Nothing OrElse obj._units Is Nothing, 0, obj._units.GetHashCode())
    End Function

#End Region 'Equality members

End Class
