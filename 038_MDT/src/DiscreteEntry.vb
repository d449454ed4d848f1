' Holds one discrete entry, a Double value paired with a probability that must lie in (0, 1] for
' the entry to be usable. Both setters skip assignments that leave the field unchanged. Other
' assignments go to a per-instance UndoManager, which is handed the old and new values, a reset
' delegate that writes the backing field, the four matching events and a property-changed
' callback. Equality and hashing use both fields. The nested ValueComp sorts entries by value
' alone. The undo manager and event handlers are not serialized, so the deserialization callback
' has to rebuild the manager.
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing
Imports Common.DataManagement
Imports System.ComponentModel
Imports System.Runtime.Serialization


''' <summary>
''' A discrete entry is either either a value with a probability (at least
''' before framework execution) or an array index with a weight.
''' </summary>
<Serializable> _
Public Class DiscreteEntry
  Inherits Common.Util.PropertyChangedBase : Implements IDeserializationCallback, IEquatable(Of DiscreteEntry), IEqualityComparer(Of DiscreteEntry)

#Region " Value Property "

  ''' <summary>
  ''' Event handlers are marked NonSerialized so that subscribers are not pulled into the serialized
  ''' graph along with the entry.
  ''' </summary>
  <NonSerialized>
  Public Event ChangingProbability As EventHandler(Of DiscreteEntry, ModifyingValueEventArgs(Of Double))

  <NonSerialized>
  Public Event AfterChangingProbability As EventHandler(Of DiscreteEntry, ModifyingValueEventArgs(Of Double))

  <NonSerialized>
  Public Event ChangedProbability As EventHandler(Of DiscreteEntry, ModifiedValueWithUndoEventArgs(Of Double))

  <NonSerialized>
  Public Event ChangeProbabilityCanceled As EventHandler(Of DiscreteEntry, ModifyValueCanceledEventArgs(Of Double))

  <NonSerialized>
  Public Event ChangingValue As EventHandler(Of DiscreteEntry, ModifyingValueEventArgs(Of Double))

  <NonSerialized>
  Public Event AfterChangingValue As EventHandler(Of DiscreteEntry, ModifyingValueEventArgs(Of Double))

  <NonSerialized>
  Public Event ChangedValue As EventHandler(Of DiscreteEntry, ModifiedValueWithUndoEventArgs(Of Double))

  <NonSerialized>
  Public Event ChangeValueCanceled As EventHandler(Of DiscreteEntry, ModifyValueCanceledEventArgs(Of Double))

  Private _value As Double

  ''' <summary>
  ''' The probability of the entry being applied.  Stated here on a scale
  ''' of 0 to 1, though values given to the <see cref="MDT.ProbableDiscreteArray"/>
  ''' will be adjusted so the sum of the 'probabilities' of entries applied
  ''' to an array is 1.
  ''' </summary>
  Private _prob As Double

  <EventAffiliatedValue>
  Public Property Value As Double
    Get
      Return _value
    End Get
    Set(value As Double)
      ' A plain assignment still goes through the undoable path, using a fresh UndoPack for this
      ' single change.
      Me.Value(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Value(undos As IUndoPack) As Double
    Set(value As Double)
      ' A no-op assignment records no undo step and raises no events. Because NaN compares unequal
      ' to everything, assigning NaN always goes through.
      If value <> Me.Value Then 'note this is also the value to which this will be setting
        ' Type.EmptyTypes selects the parameterless Value property, since the name alone would
        ' also match the indexed Value(undos) overload. The change description is built from
        ' Me.Value before the new value is applied.
        _undoManager.ExecuteUndoablePropertyChange(Of DiscreteEntry, Double)(Me,
                                                                    "Discrete Entry",
                                                                    "Value",
                                                                    _value,
                                                                    value,
                                                                    Sub(v) ResetValue(v),
                                                                    ChangingValueEvent,
                                                                    AfterChangingValueEvent,
                                                                    ChangedValueEvent,
                                                                    ChangeValueCanceledEvent,
                                                                    Sub(s) RaisePropertyChanged(s),
                                                                    [GetType]().GetProperty("Value", Type.EmptyTypes),
                                                                    "Value",
                                                                    Common.Undoing.UtilFuncs.BuildChangeDescription("value",
                                                                                           "Discrete Entry",
                                                                                           Me.Value,
                                                                                           value),
                                                                    undos,
                                                                    Nothing,
                                                                    True)
      End If
    End Set
  End Property

  <EventAffiliatedValue>
  Public Property Probability As Double
    Get
      Return _prob
    End Get
    Set(prob As Double)
      Probability(New UndoPack("")) = prob
    End Set
  End Property

  Public WriteOnly Property Probability(undos As IUndoPack) As Double
    Set(prob As Double)
      ' Mirrors the Value setter: an unchanged probability produces no undo step and no events.
      If prob <> Me.Probability Then 'note this is also the value to which this will be setting
        ' ResetProbability is the delegate that actually writes _prob. The PropertyInfo lookup
        ' uses Type.EmptyTypes to pick the parameterless Probability overload.
        _undoManager.ExecuteUndoablePropertyChange(Of DiscreteEntry, Double)(Me,
                                                                    "Discrete Entry",
                                                                    "Probability",
                                                                    _prob,
                                                                    prob,
                                                                    Sub(v) ResetProbability(v),
                                                                    ChangingProbabilityEvent,
                                                                    AfterChangingProbabilityEvent,
                                                                    ChangedProbabilityEvent,
                                                                    ChangeProbabilityCanceledEvent,
                                                                    Sub(s) RaisePropertyChanged(s),
                                                                    [GetType]().GetProperty("Probability", Type.EmptyTypes),
                                                                    "Probability",
                                                                    Common.Undoing.UtilFuncs.BuildChangeDescription("probability",
                                                                                           "Discrete Entry",
                                                                                           Me.Probability,
                                                                                           prob),
                                                                    undos,
                                                                    Nothing,
                                                                    True)
      End If
    End Set
  End Property


  ''' <summary>
  ''' Verifies that an entry is usable in the sense that it can be applied
  ''' to a probable discrete array without problems.
  ''' </summary>
  Public Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' The range is open at zero and closed at one. For example, 0 and 1.5 each log an error, while
    ' 1 passes.
    If _prob <= 0 OrElse _prob > 1 Then errLog.AddEntry(
      LogCategories.Error,
      "The value " & _value & " has a probability of " & _prob & " which is " &
        "not in the range (0, 1].  All probabilities must be in that range.",
      Nothing
    )

    Return errLog
  End Function

  ''' <summary>
  ''' Returns this entry's probability-value pair as a string
  ''' </summary>
  Public Overrides Function ToString() As String
    ' The probability comes first, so value 3 with probability 0.25 prints as "[0.25, 3]".
    Return "[" & _prob & ", " & _value & "]"
  End Function

  ''' <summary>
  ''' Field initializers do not run when an object is deserialized, so this field would be Nothing
  ''' afterward without the reset in OnDeserialization.
  ''' </summary>
  <NonSerialized>
  Private _undoManager As New UndoManager()
  Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
    _undoManager = New UndoManager()
  End Sub

  Public Overrides Function Equals(obj As Object) As Boolean
    ' The reference check lets an entry equal itself without comparing its fields. TryCast then
    ' turns Nothing or any other type into False.
    If obj Is Me Then
      Return True
    Else

      Dim discEntry As DiscreteEntry = TryCast(obj, DiscreteEntry)
      Return Not discEntry Is Nothing AndAlso Equals(Me, discEntry)
    End If
  End Function

  Public Overloads Function Equals(other As DiscreteEntry) As Boolean Implements IEquatable(Of DiscreteEntry).Equals
    Return Equals(Me, other)
  End Function

  ''' <summary>
  ''' Both arguments must be non-Nothing, because their fields are read directly. Exact Double
  ''' equality is used, so 0.0 equals -0.0, but an entry whose value is NaN is not equal to a
  ''' separate copy of itself.
  ''' </summary>
  Public Overloads Function Equals(x As DiscreteEntry, y As DiscreteEntry) As Boolean Implements IEqualityComparer(Of DiscreteEntry).Equals
    Return y._value = x._value AndAlso
      y._prob = x._prob
  End Function

  ''' <summary>
  ''' Xor is symmetric, so value 0.5 with probability 1 and value 1 with probability 0.5 hash alike.
  ''' Equals still tells such entries apart.
  ''' </summary>
  Public Overloads Function GetHashCode(obj As DiscreteEntry) As Integer Implements IEqualityComparer(Of DiscreteEntry).GetHashCode
    ' Adding 0.0 turns -0.0 into 0.0, since the two compare equal.
    Return (obj._value + 0.0).GetHashCode() Xor (obj._prob + 0.0).GetHashCode()
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return GetHashCode(Me)
  End Function

  ''' <summary>
  ''' Resets the value of this entry directly, without events or undo handling.
  ''' </summary>
  ''' <param name="toVal">The new value.</param>
  Protected Sub ResetValue(toVal As Double)
    ' Passed to the undo manager as the applier for Value changes. Calling it directly skips the
    ' equality check and the events.
    _value = toVal
  End Sub

  ''' <summary>
  ''' Resets the probability of this entry directly, without events or undo handling.
  ''' </summary>
  ''' <param name="toVal">The new probability.</param>
  Protected Sub ResetProbability(toVal As Double)
    ' Passed to the undo manager as the applier for Probability changes. It writes the field with
    ' no range check.
    _prob = toVal
  End Sub

#End Region

#Region " Constructors "

  ''' <summary>
  ''' The defaults give an entry with value 0 and probability 1. The constructor writes the fields
  ''' directly, so no events or undo records arise.
  ''' </summary>
  Public Sub New(Optional value As Double = 0, Optional prob As Double = 1)
    _value = value
    _prob = prob
  End Sub

  ''' <summary>
  ''' Only the two numeric fields are copied. The new entry gets its own UndoManager from the field
  ''' initializer and starts with no event subscribers.
  ''' </summary>
  Public Sub New(copy As DiscreteEntry)
    _value = copy._value
    _prob = copy._prob
  End Sub

#End Region

#Region " Classes "

  ''' <summary>
  ''' Orders entries by Value only, so two entries with equal values compare as 0 whatever their
  ''' probabilities.
  ''' </summary>
  Public Class ValueComp : Implements IComparer(Of DiscreteEntry)
    ''' <summary>
    ''' A shared ascending instance. SortDir stays settable, so changing it here affects every
    ''' caller that uses INSTANCE.
    ''' </summary>
    Public Shared ReadOnly INSTANCE As New ValueComp(ListSortDirection.Ascending)

    Private _SortDir As ListSortDirection
    Public Property SortDir() As ListSortDirection
      Get
        Return _SortDir
      End Get
      Set(value As ListSortDirection)
        _SortDir = value
      End Set
    End Property

    Public Function Compare(x As DiscreteEntry, y As DiscreteEntry) As Integer Implements IComparer(Of DiscreteEntry).Compare
      Dim result As Integer = x.Value.CompareTo(y.Value)
      ' Negation reverses the order. For values 2 and 5, Compare returns a negative result when
      ' ascending and a positive result when descending.
      If SortDir = ListSortDirection.Descending Then result = -result
      Return result
    End Function

    Public Sub New(Optional sDir As ListSortDirection = ListSortDirection.Ascending)
      SortDir = sDir
    End Sub
  End Class

#End Region

End Class
