' Models a finite discrete distribution as an undoable, observable list of value/probability
' entries and implements the distribution contract over it. Statistics such as CDF, Quantile and
' Mode walk the entries in ascending value order through SortedValues, while Mean, PDF, Support
' and sampling use stored order. Add, remove and move notifications from myValues are relayed as
' entry-specific events and, for additions and removals, as generic parameter-change events, with
' undo records appended to the list's last undo pack. Every such change and every entry edit
' clears the cached running probability sums used by NextRandom, which rebuilds them lazily.
' Because events are not serialized, OnDeserialization must rewire the list and per-entry
' handlers.
Imports MDT
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Numeric
Imports Common.Random
Imports Common.Undoing
Imports Common.Util

#End Region

Namespace Global.MDT

  ''' <summary>
  ''' Represents a discrete distribution
  ''' </summary>
  <Serializable, TypeName("discrete"), DisplayName("Discrete")>
  Public Class Discrete : Inherits PropertyChangedBase : Implements IDistribution, IDeserializationCallback, IEqualityComparer(Of Discrete)

    ''' <summary>
    ''' Treats two entries as equal only when both Value and Probability match exactly;
    ''' Equals(Discrete, Discrete) passes its single shared instance to ItemListEquality when
    ''' comparing two distributions' entry lists.
    ''' </summary>
    Private Class DEComp : Implements IEqualityComparer(Of DiscreteEntry)

      Public Shared ReadOnly INSTANCE As New DEComp()

      Public Overloads Function Equals(x As DiscreteEntry, y As DiscreteEntry) As Boolean _
        Implements IEqualityComparer(Of DiscreteEntry).Equals
        Return x.Value = y.Value AndAlso x.Probability = y.Probability
      End Function

      Public Overloads Function GetHashCode(obj As DiscreteEntry) As Integer _
        Implements IEqualityComparer(Of DiscreteEntry).GetHashCode
        Return obj.GetHashCode()
      End Function
    End Class

#Region "Events"

    ''' <summary>
    ''' Parameter events run in four stages: changing, after-changing, changed (carrying an undo
    ''' pack) and canceled. Entry additions and removals report Double.NaN as the old value and the
    ''' entry's Value as the new one, while value or probability edits of an entry forward that
    ''' entry's own event arguments unchanged.
    ''' </summary>
    <NonSerialized> Public Event ChangingParameter(sender As IDistribution, args As ModifyingValueEventArgs(Of Double)) _
      Implements IDistribution.ChangingParameter
    <NonSerialized> Public Event AfterChangingParameter(sender As IDistribution, args As ModifyingValueEventArgs(Of Double)) _
      Implements IDistribution.AfterChangingParameter
    <NonSerialized> Public Event ChangedParameter(sender As IDistribution, args As ModifiedValueWithUndoEventArgs(Of Double)) _
      Implements IDistribution.ChangedParameter
    <NonSerialized> Public Event ChangeParameterCanceled(sender As IDistribution, args As ModifyValueCanceledEventArgs(Of Double)) _
      Implements IDistribution.ChangeParameterCanceled

    ''' <summary>
    ''' Entry-specific list events mirror the same four stages for additions, removals and moves;
    ''' moves are raised only here and never through the parameter events.
    ''' </summary>
    <NonSerialized> Public Event AddingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyingListEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event AfterAddingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyingListEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event AddedDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifiedListWithUndoEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event AddDiscreteEntryCanceled As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyListCanceledEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event RemovingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyingListEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event AfterRemovingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyingListEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event RemovedDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifiedListWithUndoEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event RemoveDiscreteEntryCanceled As Common.Events.UtilFuncs.EventHandler(Of Discrete, ModifyListCanceledEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event MovingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, MovingListItemEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event AfterMovingDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, MovingListItemEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event MovedDiscreteEntry As Common.Events.UtilFuncs.EventHandler(Of Discrete, MovedListItemWithUndoEventArgs(Of DiscreteEntry))
    <NonSerialized> Public Event MoveDiscreteEntryCanceled As Common.Events.UtilFuncs.EventHandler(Of Discrete, MoveListItemCanceledEventArgs(Of DiscreteEntry))
    ''' <summary>
    ''' These units events are handed to the undo manager by the Units setter, which raises them in
    ''' its own sequence.
    ''' </summary>
    <NonSerialized> Public Event ChangeUnitsCanceled(sender As IDistribution, args As ModifyValueCanceledEventArgs(Of String)) _
      Implements IDistribution.ChangeUnitsCanceled
    <NonSerialized> Public Event ChangedUnits(sender As IDistribution, args As ModifiedValueWithUndoEventArgs(Of String)) _
      Implements IDistribution.ChangedUnits
    <NonSerialized> Public Event AfterChangingUnits(sender As IDistribution, args As ModifyingValueEventArgs(Of String)) _
      Implements IDistribution.AfterChangingUnits
    <NonSerialized> Public Event ChangingUnits(sender As IDistribution, args As ModifyingValueEventArgs(Of String)) _
      Implements IDistribution.ChangingUnits

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Serialized together with _units; all the other fields are NonSerialized. OnDeserialization
    ''' attaches the list handlers explicitly with AddHandler.
    ''' </summary>
    Private WithEvents myValues As New ObservableBindingListWithUndo(Of DiscreteEntry)
    Private _units As String
    ''' <summary>
    ''' Running probability totals in stored entry order, each paired with that entry's index;
    ''' Nothing marks the cache as stale. _probSum is meaningful only while _pSums is set, and -1 is
    ''' just its reset marker.
    ''' </summary>
    <NonSerialized> Private _pSums As List(Of Pair(Of Double, Integer)) = Nothing
    <NonSerialized> Private _probSum As Double = -1.0
    ''' <summary>
    ''' Field initializers do not run when an object is deserialized, so OnDeserialization recreates
    ''' this manager if it is Nothing.
    ''' </summary>
    <NonSerialized> Private _undoManager As New UndoManager()

    'Some property info objects
    <NonSerialized> Private Shared ReadOnly UNITS_PROP As PropertyInfo = GetType(Discrete).GetProperty("Units", Type.EmptyTypes)

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Returns the live list, so edits made through it raise this class's events and produce undo
    ''' records through the myValues handlers.
    ''' </summary>
    Public ReadOnly Property Entries As Common.Databinding.IListWithUndo(Of DiscreteEntry)
      Get
        Return myValues
      End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Function ToString() As String
      ' Produces the display name followed by a bracketed phrase giving only the count of values,
      ' not the values themselves.
      Return ToValueString(Common.Util.UtilFuncs.GetDisplayName(Me, "DisplayName"))
    End Function

    Public Function ToShortDetailString() As String _
      Implements IDistribution.ToShortDetailString
      ' Defaults the delimiter to ";"; the short form built below is "D" plus the bracketed value
      ' count.
      Return ToShortDetailString(";")
    End Function

    Public Function ToShortDetailString(delim As String) As String _
      Implements IDistribution.ToShortDetailString
      Return ToValueString("D")
    End Function

    Public Function ToDetailString() As String _
      Implements IDistribution.ToDetailString
      ' Defaults the delimiter to ";" before building the full listing.
      Return ToDetailString(";")
    End Function

    Public Function ToDetailString(delim As String) As String _
      Implements IDistribution.ToDetailString
      ' Each entry is written as its value, the delimiter, and its probability in percent format,
      ' in stored order. The first pair has no leading delimiter, so with ";" and entries (1,
      ' 0.25) and (2, 0.75) the body reads 1, 25 %, 2, 75 % joined by semicolons, in
      ' culture-dependent percent formatting.
      Dim sStr As String = Common.Util.UtilFuncs.GetDisplayName(Me, "DisplayName") & "["
      If myValues.Count > 0 Then
        sStr &= myValues(0).Value & delim & myValues(0).Probability.ToString("p")
        For i As Integer = 1 To myValues.Count - 1
          sStr &= delim & myValues(i).Value & delim & myValues(i).Probability.ToString("p")
        Next
      End If
      Return sStr & "]"
    End Function

    Public Function CDF(x As Double) As Double _
      Implements IDistribution.CDF
      ' Adds probabilities in ascending value order while Value <= x and stops at the first larger
      ' value. With entries 1:0.25, 2:0.5, 3:0.25, CDF(2) and CDF(2.5) both give 0.75, and any x
      ' below the smallest value gives 0.
      Dim entries = SortedValues()
      Dim dSum As Double = 0.0
      For Each entry In entries
        If entry.Value <= x Then
          dSum += entry.Probability
        Else
          Return dSum
        End If
      Next
      Return dSum
    End Function

    Public Function CDF_C(x As Double) As Double _
      Implements IDistribution.CDF_C
      ' Mirrors CDF in descending order and also includes entries equal to x: with 1:0.25, 2:0.5,
      ' 3:0.25, CDF_C(2) is 0.75, so CDF(x) + CDF_C(x) exceeds the total by PDF(x).
      Dim entries = SortedValues(ListSortDirection.Descending)
      Dim dSum As Double = 0.0
      For Each entry In entries
        If entry.Value >= x Then
          dSum += entry.Probability
        Else
          Return dSum
        End If
      Next
      Return dSum
    End Function

    Public Function CheckDistribution() As Log _
      Implements IDistribution.CheckDistribution
      ' Starts a fresh log, so each call reports only the current state.
      Return CheckDistribution(New Log())
    End Function

    Public Function CheckValue(entry As DiscreteEntry, Optional errLog As Log = Nothing) As Log
      ' Delegates to the entry's own VerifyUsability, passing the caller's log as given.
      Return entry.VerifyUsability(errLog)
    End Function

    ''' <summary>
    ''' Checks every entry in stored order and appends all findings to the same log.
    ''' </summary>
    Public Function CheckAllValues(Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      For Each entry In myValues
        CheckValue(entry, errLog)
      Next
      Return errLog
    End Function

    ''' <summary>
    ''' Compares every pair of entries by exact Double equality, adding one error per equal pair, so
    ''' a value that occurs three times yields three errors from pairs (0,1), (0,2) and (1,2).
    ''' </summary>
    Public Function CheckUniqueValues(Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      Dim vCount = myValues.Count
      If vCount < 2 Then Return errLog
      For i As Integer = 0 To vCount - 1
        Dim v = myValues.Item(i)
        For j As Integer = i + 1 To vCount - 1
          Dim v2 = myValues.Item(j)
          If v2.Value = v.Value Then _
            errLog.AddEntry(LogCategories.Error,
                            "A discrete distribution must have unique values. " & v2.Value.ToString() &
                            " occurs more than once.", Nothing)
        Next
      Next
      Return errLog
    End Function

    Public Function CheckDistribution(ByVal errLog As Log) As Log Implements IDistribution.CheckDistribution
      ValidateLog(errLog)
      ' An empty list produces a single error and skips the uniqueness, entry and
      ' total-probability checks.
      If myValues.Count = 0 Then
        errLog.AddEntry(LogCategories.Error,
                        "A discrete distribution must have at least 1 value defined.", Nothing)
      Else
        CheckUniqueValues(errLog)
        CheckAllValues(errLog)
        ' The total is scaled to percent and rounded to 10 decimal places to absorb floating-point
        ' error, so a total such as 99.99999999999999 passes while 99.9 fails; the message reports
        ' the unrounded total.
        Dim dTotalProbability = myValues.Sum(Function(v) v.Probability) * 100
        If Math.Round(dTotalProbability, 10) <> 100.0 Then
          errLog.AddEntry(LogCategories.Error,
                          "The sum of probabilities of a discrete distribution must be 100%.  The current sum is " _
                          & dTotalProbability & "%.", Nothing)
        End If
      End If
      Return errLog
    End Function

    ''' <summary>
    ''' This and the other statistics the discrete model does not support throw a plain Exception
    ''' instead of returning a value.
    ''' </summary>
    Public Function CHF(x As Double) As Double _
      Implements IDistribution.CHF
      Throw New Exception("CHF cannot be computed for a discrete distribution")
    End Function

    Public ReadOnly Property TypeName As String _
      Implements IDistribution.TypeName
      Get
        Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
      End Get
    End Property

    Public Function Clone() As IDistribution _
      Implements IDistribution.Clone
      ' Delegates to the copy constructor, which copies the entries and units but not subscribers
      ' or undo history.
      Return New Discrete(Me)
    End Function

    Public Function CoefficientOfVariation() As Double _
      Implements IDistribution.CoefficientOfVariation
      Throw New Exception("CoefficientOfVariation cannot be computed for a discrete distribution")
    End Function

    Public Function Hazard(x As Double) As Double _
      Implements IDistribution.Hazard
      Throw New Exception("Hazard cannot be computed for a discrete distribution")
    End Function

    ''' <summary>
    ''' True when there are at most one entry or when every entry with positive probability has the
    ''' same Value; entries with zero or negative probability are ignored. For example, (5, 0), (3,
    ''' 1), (3, 0) is invariant. When no entry has positive probability, dVal stays 0, no entry
    ''' fails the second loop, and the result is True.
    ''' </summary>
    Public ReadOnly Property IsInvariant As Boolean _
      Implements IDistribution.IsInvariant
      Get
        If myValues.Count <= 1 Then Return True
        Dim bInv As Boolean = True
        Dim dVal As Double = 0.0
        For Each v In myValues
          If v.Probability > 0.0 Then
            dVal = v.Value
            Exit For
          End If
        Next
        For Each v In myValues
          If v.Probability > 0.0 AndAlso dVal <> v.Value Then
            bInv = False
            Exit For
          End If
        Next
        Return bInv
      End Get
    End Property

    Public ReadOnly Property IsDiscrete As Boolean _
      Implements IDistribution.IsDiscrete
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property IsUsable As Boolean _
      Implements IDistribution.IsUsable
      Get
        ' Runs the full CheckDistribution on every read, including its pairwise uniqueness scan,
        ' so each NextRandom call pays this cost.
        Return CheckDistribution().HasErrors = False
      End Get
    End Property


    Public Property Units As String _
      Implements IDistribution.Units
      Get
        Return _units
      End Get
      Set(value As String)
        ' Wraps the change in a new empty UndoPack so the plain setter still goes through the
        ' undoable path.
        Units(New UndoPack("")) = value
      End Set
    End Property

    Public WriteOnly Property Units(ByVal undos As IUndoPack) As String _
      Implements IDistribution.Units
      Set(value As String)
        ' Nothing happens when the value is unchanged. Otherwise the old and new values,
        ' ResetUnits as the raw setter, the four units events, the property-changed callback,
        ' UNITS_PROP and a description built from both values are handed to the undo manager,
        ' which carries out the change.
        If value <> Units Then _
          _undoManager.ExecuteUndoablePropertyChange(Of IDistribution, String)(Me, "Discrete", "Units", _units, value,
                                                                               Sub(v) ResetUnits(v),
                                                                               ChangingUnitsEvent,
                                                                               AfterChangingUnitsEvent,
                                                                               ChangedUnitsEvent,
                                                                               ChangeUnitsCanceledEvent,
                                                                               Sub(s) RaisePropertyChanged(s),
                                                                               UNITS_PROP,
                                                                               "Units",
                                                                               Common.Undoing.UtilFuncs.BuildChangeDescription("units", "discrete", Units,
                                                                                                                               value),
                                                                               undos,
                                                                               Nothing,
                                                                               True)
      End Set
    End Property

    ''' <summary>
    ''' Fixed at Ignore; assignments are discarded.
    ''' </summary>
    Public Property CurrentErrorBehavior As IDistribution.ErrorBehavior _
      Implements IDistribution.CurrentErrorBehavior
      Get
        Return IDistribution.ErrorBehavior.Ignore
      End Get
      Set(value As IDistribution.ErrorBehavior)
        'Do nothing
      End Set
    End Property

    Public Function CriticalPoints() As System.Collections.Generic.IReadOnlyList(Of Pair(Of Double, Double)) _
      Implements IDistribution.CriticalPoints

      ' Yields one (Value, Probability) pair per entry in stored order, including zero-probability
      ' entries and duplicate values.
      Dim toReturn As New List(Of Pair(Of Double, Double))(myValues.Count)

      For Each v As DiscreteEntry In myValues
        toReturn.Add(MakePair(v.Value, v.Probability))
      Next

      Return toReturn

    End Function

    Public Function Kurtosis() As Double _
      Implements IDistribution.Kurtosis
      Throw New Exception("Kurtosis cannot be computed for a discrete distribution")
    End Function

    Public Function KurtosisExcess() As Double _
      Implements IDistribution.KurtosisExcess
      Throw New Exception("KurtosisExcess cannot be computed for a discrete distribution")
    End Function

    Public Function Mean() As Double _
      Implements IDistribution.Mean
      ' Probability-weighted sum over the stored entries with no normalization: 1:0.5 and 3:0.5
      ' give 2, while probabilities that total 0.9 scale the result down accordingly.
      Return myValues.Sum(Function(v) v.Probability * v.Value)
    End Function

    Public Function Median() As Double _
      Implements IDistribution.Median
      ' Because Quantile needs the running total to strictly exceed p, entries 1:0.5 and 2:0.5
      ' give a median of 2, not 1.
      Return Quantile(0.5)
    End Function

    Public Function Mode() As Double _
      Implements IDistribution.Mode
      If myValues.IsNullOrEmpty() Then Throw New InvalidOperationException(
            "The mode of this discrete distribution cannot be determined because there are no values yet stored within it.")
      ' A single entry is returned directly even when its probability is zero.
      If myValues.Count = 1 Then Return myValues.First().Value
      ' Scans in ascending value order and replaces the candidate only on a strictly greater
      ' probability, so ties go to the smallest value: 1:0.4, 2:0.4, 3:0.2 gives 1.
      Dim rAllValues = SortedValues()
      Dim maxEntry = rAllValues.First()
      For i As Integer = 1 To rAllValues.Count - 1
        Dim entry = rAllValues(i)
        If entry.Probability > maxEntry.Probability _
        Then maxEntry = entry
      Next
      Return maxEntry.Value
    End Function

    Public Function PDF(x As Double) As Double _
      Implements IDistribution.PDF
      ' Returns the probability of the first entry in stored order whose Value equals x exactly;
      ' later duplicates are ignored and an unmatched x gives 0.
      For Each entry In myValues
        If entry.Value = x Then Return entry.Probability
      Next
      Return 0.0
    End Function

    Public Function Quantile(p As Double) As Double _
      Implements IDistribution.Quantile
      ' Walks ascending values and returns the first one whose running total strictly exceeds p.
      ' With 1:0.25, 2:0.5, 3:0.25, p = 0.25 and p = 0.5 give 2, p = 0.75 gives 3, p = 1.0 reaches
      ' the fallback below and gives 3, and any negative p gives 1.
      If myValues.IsNullOrEmpty() Then Throw New InvalidOperationException(
            "The quantile of this discrete distribution cannot be determined because there are no values yet stored within it.")
      Dim entries = SortedValues()
      Dim dSum As Double = 0.0
      For Each entry In entries
        dSum += entry.Probability
        If dSum > p Then Return entry.Value
      Next
      ' A p equal to the total probability of all entries gives the largest value.
      If p <= dSum Then Return entries(entries.Count - 1).Value
      ' Reached whenever p exceeds the total probability of all entries.
      Throw New InvalidOperationException(
        "The desired quantile of this discrete distribution cannot be determined because there is less than " & p.ToString("0.##%") &
        " probability represented by the entries.")
    End Function

    Public Function Quantile_C(p As Double) As Double _
      Implements IDistribution.Quantile_C
      Throw New Exception("Quantile_C cannot be computed for a discrete distribution")
    End Function

    Public Function Skewness() As Double _
      Implements IDistribution.Skewness
      Throw New Exception("Skewness cannot be computed for a discrete distribution")
    End Function

    Public Function StandardDeviation() As Double _
      Implements IDistribution.StandardDeviation
      ' Square root of Variance, so it inherits Variance's use of unnormalized probabilities.
      Return Math.Sqrt(Variance())
    End Function

    Public Function Support() As Pair(Of Double, Double) _
      Implements IDistribution.Support
      ' Starting at Double.MaxValue and Double.MinValue, the most negative Double, lets the first
      ' positive-probability entry set both bounds; entries with zero probability do not widen the
      ' support.
      Dim dMinSupp As Double = Double.MaxValue
      Dim dMaxSupp As Double = Double.MinValue
      Dim nonZero As Boolean = False
      For Each entry In myValues
        If entry.Probability > 0 Then
          dMinSupp = Math.Min(dMinSupp, entry.Value)
          dMaxSupp = Math.Max(dMaxSupp, entry.Value)
          nonZero = True
        End If
      Next
      ' When no entry has positive probability, including an empty list, the support collapses to
      ' (0, 0).
      If Not nonZero Then
        dMinSupp = 0.0
        dMaxSupp = 0.0
      End If
      Return MakePair(dMinSupp, dMaxSupp)
    End Function

    Public Function Variance() As Double _
      Implements IDistribution.Variance
      ' Sums Probability times squared distance from Mean, which is evaluated inside the lambda
      ' once per entry; 1:0.5 and 3:0.5 have mean 2 and variance 1.
      Return myValues.Sum(Function(v) (v.Value - Mean()) ^ 2 * v.Probability)
    End Function

    Public Function PreferredDisplayRange() As Pair(Of Double, Double) _
      Implements IDistribution.PreferredDisplayRange
      ' Follows Support, so zero-probability entries do not widen the display range, unlike Range.
      Return Support()
    End Function

    Public Function NextRandom(gen As IRandomNumberGenerator) As Double _
      Implements IDistribution.NextRandom
      ' An unusable distribution returns Double.MinValue as a marker instead of throwing.
      If Not IsUsable Then Return Double.MinValue
      Dim pSums = ProbabilitySums()
      ' The draw is scaled by the total probability and matched against running totals in stored
      ' order, taking the first total >= q. With 0.25, 0.5, 0.25 the totals are 0.25, 0.75, 1.0,
      ' so a draw of 0.5 picks the second entry. Entry order changes which draw maps to which
      ' value, but not how often each value is chosen.
      Dim q = gen.Next() * pSums.probSum
      For Each pair In pSums.pSums
        If pair.First >= q Then Return myValues(pair.Second).Value
      Next

      'Should never get here
      Throw New ApplicationError("Failed to extract random value from discrete distribution.")
    End Function

    Public Function VariateGenerator(gen As IRandomNumberGenerator) As IRandomNumberGenerator _
      Implements IDistribution.VariateGenerator
      Throw New Exception("VariateGenerator is currently not implemented for the discrete distribution")
    End Function

    ''' <summary>
    ''' Uses every entry, including those with zero probability, and throws on an empty list instead
    ''' of returning (0, 0) as Support does.
    ''' </summary>
    Public Function Range() As Pair(Of Double, Double) Implements IDistribution.Range
      If myValues.IsNullOrEmpty() Then Throw New InvalidOperationException(
            "The range of this discrete distribution cannot be determined because there are no entries.")
      Return MakePair(myValues.Min(Function(v As DiscreteEntry) v.Value), myValues.Max(Function(v As DiscreteEntry) v.Value))
    End Function

    ''' <summary>
    ''' Any Discrete, whatever the reference, is compared by its entries through the
    ''' IEqualityComparer overload below.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim disc = TryCast(obj, Discrete)
      ' ReSharper disable once PossibleUnintendedReferenceComparison
      Return disc IsNot Nothing AndAlso Equals(Me, disc)
    End Function

    Public Overloads Function Equals(other As IDistribution) As Boolean _
      Implements IEquatable(Of IDistribution).Equals
      If other Is Me Then Return True
      Dim disc = TryCast(other, Discrete)
      ' ReSharper disable once PossibleUnintendedReferenceComparison
      Return disc IsNot Nothing AndAlso Equals(Me, disc)
    End Function

    ''' <summary>
    ''' Distributions are equal when their entry lists match under DEComp, meaning the same values
    ''' with the same probabilities; units are not compared.
    ''' </summary>
    Public Overloads Function Equals(x As Discrete, y As Discrete) As Boolean _
      Implements IEqualityComparer(Of Discrete).Equals
      If x Is y Then Return True
      Return x.myValues.ItemListEquality(y.myValues, DEComp.INSTANCE)
    End Function

    Public Overloads Function GetHashCode(obj As Discrete) As Integer _
      Implements IEqualityComparer(Of Discrete).GetHashCode
      ' XORs the hashes of every entry's value and probability, so the result does not depend on
      ' entry order, and two identical entries cancel each other out.
      Dim h As Integer = 0
      For Each de In obj.myValues
        h = h Xor de.Value.GetHashCode() Xor de.Probability.GetHashCode()
      Next
      Return h
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(copy As Discrete)
      ' The list created by the field initializer is replaced with an unsorted list sized for the
      ' source. Each entry is copied with DiscreteEntry's copy constructor, so the clone does not
      ' share entry objects with the source.
      myValues = New ObservableBindingListWithUndo(Of DiscreteEntry)(copy.myValues.Count, SortType.Unsorted)
      For Each de In copy.myValues
        myValues.Add(New DiscreteEntry(de))
      Next
      _units = copy._units
    End Sub

#End Region

#Region "OnDeserialization"

    ''' <summary>
    ''' Rebuilds what serialization left out: the undo manager, every list event handler, and the
    ''' per-entry handlers for the entries that were restored.
    ''' </summary>
    Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
      If _undoManager Is Nothing Then _undoManager = New UndoManager()
      AddHandler myValues.AddingItem, AddressOf myValues_AddingItem
      AddHandler myValues.AfterAddingItem, AddressOf myValues_AfterAddingItem
      AddHandler myValues.AddedItem, AddressOf myValues_AddedItem
      AddHandler myValues.AddItemCanceled, AddressOf myValues_AddItemCanceled
      AddHandler myValues.RemovingItem, AddressOf myValues_RemovingItem
      AddHandler myValues.AfterRemovingItem, AddressOf myValues_AfterRemovingItem
      AddHandler myValues.RemovedItem, AddressOf myValues_RemovedItem
      AddHandler myValues.RemoveItemCanceled, AddressOf myValues_RemoveItemCanceled
      AddHandler myValues.MovingItem, AddressOf myValues_MovingItem
      AddHandler myValues.AfterMovingItem, AddressOf myValues_AfterMovingItem
      AddHandler myValues.MovedItem, AddressOf myValues_MovedItem
      AddHandler myValues.MoveItemCanceled, AddressOf myValues_MoveItemCanceled
      AddHandler myValues.CreateNewItem, AddressOf myValues_CreateNewItem
      For Each entry In myValues
        AddEntryHandlers(entry)
      Next
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Assigns the field directly with no events or undo; the Units setter passes it to the undo
    ''' manager as the setter to call.
    ''' </summary>
    Protected Sub ResetUnits(u As String)
      _units = u
    End Sub

    ''' <summary>
    ''' Attaches forwarding handlers to every current entry; RemoveAllEntryHandlers is its inverse.
    ''' </summary>
    Protected Sub AddAllEntryHandlers()
      For Each entry In myValues
        AddEntryHandlers(entry)
      Next
    End Sub

    Protected Sub RemoveAllEntryHandlers()
      For Each entry In myValues
        RemoveEntryHandlers(entry)
      Next
    End Sub


    ''' <summary>
    ''' Routes an entry's probability events and value events into the same four forwarding methods,
    ''' so subscribers of this class cannot tell which of the two changed. Any handler added here
    ''' must also be removed in RemoveEntryHandlers, or removed entries would keep forwarding. A
    ''' Nothing entry is ignored.
    ''' </summary>
    Protected Sub AddEntryHandlers(entry As DiscreteEntry)
      If entry IsNot Nothing Then
        AddHandler entry.ChangingProbability, AddressOf entry_ChangingParameter
        AddHandler entry.AfterChangingProbability, AddressOf entry_AfterChangingParameter
        AddHandler entry.ChangedProbability, AddressOf entry_ChangedParameter
        AddHandler entry.ChangeProbabilityCanceled, AddressOf entry_ChangeParameterCanceled
        AddHandler entry.ChangingValue, AddressOf entry_ChangingParameter
        AddHandler entry.AfterChangingValue, AddressOf entry_AfterChangingParameter
        AddHandler entry.ChangedValue, AddressOf entry_ChangedParameter
        AddHandler entry.ChangeValueCanceled, AddressOf entry_ChangeParameterCanceled
      End If
    End Sub

    Protected Sub RemoveEntryHandlers(entry As DiscreteEntry)
      If entry IsNot Nothing Then
        RemoveHandler entry.ChangingProbability, AddressOf entry_ChangingParameter
        RemoveHandler entry.AfterChangingProbability, AddressOf entry_AfterChangingParameter
        RemoveHandler entry.ChangedProbability, AddressOf entry_ChangedParameter
        RemoveHandler entry.ChangeProbabilityCanceled, AddressOf entry_ChangeParameterCanceled
        RemoveHandler entry.ChangingValue, AddressOf entry_ChangingParameter
        RemoveHandler entry.AfterChangingValue, AddressOf entry_AfterChangingParameter
        RemoveHandler entry.ChangedValue, AddressOf entry_ChangedParameter
        RemoveHandler entry.ChangeValueCanceled, AddressOf entry_ChangeParameterCanceled
      End If
    End Sub

    ''' <summary>
    ''' The context string and both events are produced only when someone subscribes to either
    ''' event, which avoids building the context string otherwise.
    ''' </summary>
    Private Sub myValues_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DiscreteEntry)) _
      Handles myValues.AddingItem
      If AddingDiscreteEntryEvent IsNot Nothing OrElse
         ChangingParameterEvent IsNot Nothing Then
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("discrete distribution", "entry " & args.Item.ToString())
        RaiseEvent AddingDiscreteEntry(Me, args)
        RaiseEvent ChangingParameter(Me,
                                     New ModifyingValueEventArgs(Of Double)(Double.NaN, args.Item.Value, "", False))
      End If
    End Sub

    ''' <summary>
    ''' Raised without a subscriber check; a Nothing event is a no-op for RaiseEvent.
    ''' </summary>
    Private Sub myValues_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DiscreteEntry)) _
      Handles myValues.AfterAddingItem
      RaiseEvent AfterAddingDiscreteEntry(Me, args)
      RaiseEvent AfterChangingParameter(Me,
                                        New ModifyingValueEventArgs(Of Double)(Double.NaN, args.Item.Value, "",
                                                                               False))
    End Sub

    ''' <summary>
    ''' The sums cache is cleared first because it indexes stored positions. The new entry's edits
    ''' are then forwarded, and an insert record is appended to the list's last undo pack, or to a
    ''' fresh pack when there is none but someone subscribes.
    ''' </summary>
    Private Sub myValues_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of DiscreteEntry)) _
      Handles myValues.AddedItem
      _pSums = Nothing
      _probSum = -1.0
      RaisePropertyChanged("Entries")
      AddEntryHandlers(args.Item)
      Dim uPack = myValues.LastUndoPack
      If uPack IsNot Nothing OrElse AddedDiscreteEntryEvent IsNot Nothing OrElse ChangedParameterEvent IsNot Nothing Then
        If uPack Is Nothing Then uPack = New UndoPack("")
        uPack.Add(
          New UndoableListInsert(Of DiscreteEntry)(myValues, args.Item, args.Index,
                                                  "Add entry " & args.Item.ToString() & " to discrete distribution."))
        RaiseEvent AddedDiscreteEntry(Me, New ModifiedListWithUndoEventArgs(Of DiscreteEntry)(args, uPack))
        RaiseEvent ChangedParameter(Me, New ModifiedValueWithUndoEventArgs(Of Double)(Double.NaN, args.Item.Value, uPack))
      End If
    End Sub

    ''' <summary>
    ''' Passes the list's log along so subscribers to the parameter event see why the addition was
    ''' canceled.
    ''' </summary>
    Private Sub myValues_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of DiscreteEntry)) _
      Handles myValues.AddItemCanceled
      RaiseEvent AddDiscreteEntryCanceled(Me, args)
      RaiseEvent ChangeParameterCanceled(Me,
                                         New ModifyValueCanceledEventArgs(Of Double)(args.Log, Double.NaN, args.Item.Value,
                                                                                     ""))
    End Sub

    ''' <summary>
    ''' Mirrors myValues_AddingItem for removals, using a removal context instead of an addition
    ''' context.
    ''' </summary>
    Private Sub myValues_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DiscreteEntry)) _
      Handles myValues.RemovingItem
      If RemovingDiscreteEntryEvent IsNot Nothing OrElse
         ChangingParameterEvent IsNot Nothing Then
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext("discrete distribution", "entry " & args.Item.ToString())
        RaiseEvent RemovingDiscreteEntry(Me, args)
        RaiseEvent ChangingParameter(Me,
                                     New ModifyingValueEventArgs(Of Double)(Double.NaN, args.Item.Value, "", False))
      End If
    End Sub

    Private Sub myValues_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DiscreteEntry)) _
      Handles myValues.AfterRemovingItem
      RaiseEvent AfterRemovingDiscreteEntry(Me, args)
      RaiseEvent AfterChangingParameter(Me,
                                        New ModifyingValueEventArgs(Of Double)(Double.NaN, args.Item.Value, "", False))
    End Sub

    ''' <summary>
    ''' Detaching the handlers means later edits to the removed entry no longer reach this
    ''' distribution. The remove record goes into the same pack that AddedItem would use.
    ''' </summary>
    Private Sub myValues_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of DiscreteEntry)) _
      Handles myValues.RemovedItem
      _pSums = Nothing
      _probSum = -1.0
      RaisePropertyChanged("Entries")
      RemoveEntryHandlers(args.Item)
      Dim uPack = myValues.LastUndoPack
      If uPack IsNot Nothing OrElse RemovedDiscreteEntryEvent IsNot Nothing OrElse ChangedParameterEvent IsNot Nothing Then
        If uPack Is Nothing Then uPack = New UndoPack("")
        uPack.Add(
          New CheckedUndoableListRemove(Of DiscreteEntry)(myValues, args.Item, args.Index,
                                                         "Remove entry " & args.Item.ToString() &
                                                         " from discrete distribution."))
        RaiseEvent RemovedDiscreteEntry(Me, New ModifiedListWithUndoEventArgs(Of DiscreteEntry)(args, uPack))
        RaiseEvent ChangedParameter(Me,
                                    New ModifiedValueWithUndoEventArgs(Of Double)(Double.NaN, args.Item.Value, uPack))
      End If
    End Sub

    Private Sub myValues_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of DiscreteEntry)) _
      Handles myValues.RemoveItemCanceled
      RaiseEvent RemoveDiscreteEntryCanceled(Me, args)
      RaiseEvent ChangeParameterCanceled(Me,
                                         New ModifyValueCanceledEventArgs(Of Double)(args.Log, Double.NaN, args.Item.Value,
                                                                                     ""))
    End Sub

    ''' <summary>
    ''' Moves leave values and probabilities unchanged, so only the entry-level moving event is
    ''' raised here, and only when it has subscribers.
    ''' </summary>
    Private Sub myValues_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of DiscreteEntry)) _
      Handles myValues.MovingItem
      If MovingDiscreteEntryEvent IsNot Nothing Then
        args.Context = "Move of entry " & args.Item.ToString() & " in discrete distribution from index " & args.Index & " to " &
                       args.NewIndex & "."
        RaiseEvent MovingDiscreteEntry(Me, args)
      End If
    End Sub

    Private Sub myValues_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of DiscreteEntry)) _
      Handles myValues.AfterMovingItem
      RaiseEvent AfterMovingDiscreteEntry(Me, args)
    End Sub

    ''' <summary>
    ''' Clears the cache because a move changes the stored positions that the cached running totals
    ''' and indices describe. Move(Integer, Integer) is looked up by reflection on the list's
    ''' runtime type, and the record holds two argument arrays that are the reverse of each other,
    ''' one moving the entry from Index back to OldIndex and the other moving it forward again.
    ''' </summary>
    Private Sub myValues_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of DiscreteEntry)) _
      Handles myValues.MovedItem
      _pSums = Nothing
      _probSum = -1.0
      RaisePropertyChanged("Entries")
      Dim uPack = ResolveUndoPack(myValues, MovedDiscreteEntryEvent)
      If uPack IsNot Nothing Then
        Dim moveMeth = myValues.GetType().GetMethod("Move", {GetType(Integer), GetType(Integer)})
        uPack.Add(New UndoableComplimentaryMethodCall(myValues, moveMeth, moveMeth, {args.Index, args.OldIndex},
                                                      {args.OldIndex, args.Index},
                                                      "Move entry " & args.Item.ToString() &
                                                      " in discrete distribution from index " & args.OldIndex & " to " &
                                                      args.Index & "."))
        RaiseEvent MovedDiscreteEntry(Me, New MovedListItemWithUndoEventArgs(Of DiscreteEntry)(args, uPack))
      End If
    End Sub

    Private Sub myValues_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of DiscreteEntry)) _
      Handles myValues.MoveItemCanceled
      RaiseEvent MoveDiscreteEntryCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Supplies the entry that the list uses when a new item is requested, built as
    ''' DiscreteEntry(0, 1).
    ''' </summary>
    Private Sub myValues_CreateNewItem(ByVal forList As Object, ByRef item As DiscreteEntry) _
      Handles myValues.CreateNewItem
      item = New DiscreteEntry(0, 1)
    End Sub

    ''' <summary>
    ''' Returns the live list itself when it has at most one entry or already reports the requested
    ''' order, and otherwise a sorted copy; callers must treat the result as read-only. Ascending
    ''' order reuses the shared comparer, while descending order builds a new one.
    ''' </summary>
    Private Function SortedValues(Optional sortDir As ListSortDirection = ListSortDirection.Ascending) _
      As IReadOnlyList(Of DiscreteEntry)
      If myValues.Count <= 1 OrElse (myValues.IsSorted AndAlso myValues.SortDirection = sortDir) _
      Then Return myValues
      Dim rAllValues = New List(Of DiscreteEntry)(myValues)
      Dim dvc = If(sortDir = ListSortDirection.Ascending, DiscreteEntry.ValueComp.INSTANCE, New DiscreteEntry.ValueComp(sortDir))
      rAllValues.Sort(dvc)
      Return rAllValues
    End Function

    ''' <summary>
    ''' Relays an entry's pre-change event to this distribution's subscribers with the same
    ''' arguments.
    ''' </summary>
    Private Sub entry_ChangingParameter(sender As DiscreteEntry, args As ModifyingValueEventArgs(Of Double))
      RaiseEvent ChangingParameter(Me, args)
    End Sub

    Private Sub entry_AfterChangingParameter(sender As DiscreteEntry, args As ModifyingValueEventArgs(Of Double))
      RaiseEvent AfterChangingParameter(Me, args)
    End Sub

    ''' <summary>
    ''' Any value or probability edit invalidates the running totals before subscribers are told, so
    ''' a sample drawn from a handler sees fresh sums.
    ''' </summary>
    Private Sub entry_ChangedParameter(sender As DiscreteEntry, args As ModifiedValueWithUndoEventArgs(Of Double))
      _pSums = Nothing
      _probSum = -1.0
      RaiseEvent ChangedParameter(Me, args)
      RaisePropertyChanged("DiscreteEntry")
    End Sub

    Private Sub entry_ChangeParameterCanceled(sender As DiscreteEntry, args As ModifyValueCanceledEventArgs(Of Double))
      RaiseEvent ChangeParameterCanceled(Me, args)
    End Sub


    ''' <summary>
    ''' Wraps a plural phrase for the entry count in brackets after the given prefix.
    ''' </summary>
    Private Function ToValueString(lead As String) As String
      Return lead & "[" & MakePluralPhrase("value", myValues.Count, False, True) & "]"
    End Function

    ''' <summary>
    ''' Builds the running totals once and reuses them until a change clears _pSums. Probabilities
    ''' 0.25, 0.5, 0.25 give pairs (0.25, 0), (0.75, 1), (1.0, 2) with probSum 1.0.
    ''' </summary>
    Private Function ProbabilitySums() _
      As (pSums As Common.Collections.List(Of Pair(Of Double, Integer)), probSum As Double)
      If _pSums IsNot Nothing Then Return (_pSums, _probSum)
      _pSums = New List(Of Pair(Of Double, Integer))(myValues.Count)
      _probSum = 0.0
      For i As Integer = 0 To myValues.Count - 1
        _probSum += myValues(i).Probability
        _pSums.Add(MakePair(_probSum, i))
      Next
      Return (_pSums, _probSum)
    End Function

#End Region

  End Class

End Namespace
