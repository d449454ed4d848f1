Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

<Serializable> Public MustInherit Class BasicCurveImpl
    Inherits PropertyChangedBase
    Implements ICurve

#Region "Class Fields & Properties"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless LowerBound, not the indexed one taking an undo
    ''' pack. The lookup is by name string, so renaming the property leaves this Nothing.
    ''' </summary>
    <NonSerialized> Private Shared LOWER_BOUND_PROP As Reflection.PropertyInfo =
        GetType(BasicCurveImpl).GetProperty("LowerBound", Type.EmptyTypes)
    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless UpperBound, not the indexed one taking an undo
    ''' pack. The lookup is by name string, so renaming the property leaves this Nothing.
    ''' </summary>
    <NonSerialized> Private Shared UPPER_BOUND_PROP As Reflection.PropertyInfo =
        GetType(BasicCurveImpl).GetProperty("UpperBound", Type.EmptyTypes)

    ''' <summary>
    ''' The least value this curve's domain can take on.
    ''' </summary>
    Private _lowerBound As Double


    ''' <summary>
    ''' The value for the greatest value the domain can take on.
    ''' </summary>
    Private _upperBound As Double
#End Region

    '---------------------------------------------- Events -----------------------------------------------------------
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangingLowerBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double)) _
        Implements ICurve.ChangingLowerBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event AfterChangingLowerBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double)) _
        Implements ICurve.AfterChangingLowerBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangedLowerBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifiedValueWithUndoEventArgs(Of Double)) _
        Implements ICurve.ChangedLowerBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangeLowerBoundCanceled As Events.UtilFuncs.EventHandler(Of ICurve, ModifyValueCanceledEventArgs(Of Double)) _
        Implements ICurve.ChangeLowerBoundCanceled
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangingUpperBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double)) _
        Implements ICurve.ChangingUpperBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event AfterChangingUpperBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double)) _
        Implements ICurve.AfterChangingUpperBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangedUpperBound As Events.UtilFuncs.EventHandler(Of ICurve, ModifiedValueWithUndoEventArgs(Of Double)) _
        Implements ICurve.ChangedUpperBound
    ''' <inheritdoc/>
    <NonSerialized> Public Event ChangeUpperBoundCanceled As Events.UtilFuncs.EventHandler(Of ICurve, ModifyValueCanceledEventArgs(Of Double)) _
        Implements ICurve.ChangeUpperBoundCanceled

    ''' <inheritdoc/>
    Public MustOverride Function Clone() As ICurve Implements ICurve.Clone

    ''' <inheritdoc/>
    Public MustOverride Function Sample(atPt As Double) As Double Implements ICurve.Sample

    ''' <summary>
    ''' One shared list is returned by every curve that has no critical points, so nothing may
    ''' add to it.
    ''' </summary>
    <NonSerialized> Private Shared ReadOnly EMPTY_CRIT_VALS As List(Of Pair(Of Double, Double)) = New List(Of Pair(Of Double, Double))()
    ''' <inheritdoc/>
    Public Function PreferredDisplayRange() As Pair(Of Double, Double) _
        Implements ICurve.PreferredDisplayRange

        ' By default the display range is exactly the domain.
        Return Util.UtilFuncs.MakePair(LowerBound, UpperBound)
    End Function

    ''' <inheritdoc/>
    ''' <value>The least value the domain of this curve can take on.</value>
    Public Property LowerBound As Double Implements ICurve.LowerBound
        Get
            Return _lowerBound
        End Get
        Set(value As Double)
            ' The old and new values are put into the description with the current culture's
            ' number format before the field changes.
            Dim undos As UndoPack = _
                New UndoPack("Change of lower bound value from """ & _lowerBound & """ to """ & value & """")
            LowerBound(undos) = value
        End Set
    End Property

    ''' <inheritdoc/>
    ''' <value>The value for the least value the domain of this curve can take on</value>
    Public WriteOnly Property LowerBound(undos As IUndoPack) As Double Implements ICurve.LowerBound
        Set(value As Double)
            ' The undo entry is built before SimpleSetWithCallbacks runs, so it captures the
            ' bound as it stood before this assignment.
            undos.Add(New UndoablePropertyChange(Me, LOWER_BOUND_PROP, _lowerBound, value))
            Dim changeResult As ReasonedCancelEventArgs =
                Events.UtilFuncs.SimpleSetWithCallbacks(Me, _lowerBound, value, ChangingLowerBoundEvent, AfterChangingLowerBoundEvent,
                                      ChangedLowerBoundEvent, ChangeLowerBoundCanceledEvent, "Lower bound change",
                                      undos)
            ' Bindings hear of the change only when no listener cancelled it. A cancelled
            ' change takes its undo entry back out of the pack.
            If Not changeResult.Cancel Then
                RaisePropertyChanged("LowerBound")
            Else
                undos.Rescind()
            End If
        End Set
    End Property

    ''' <inheritdoc/>
    ''' <value>The greatest value the domain of this curve can take on</value>
    Public Property UpperBound As Double Implements ICurve.UpperBound
        Get
            Return _upperBound
        End Get
        Set(value As Double)
            ' The old and new values are put into the description with the current culture's
            ' number format before the field changes.
            Dim undos As UndoPack =
                New UndoPack("Change of upper bound value from """ & _upperBound & """ to """ & value & """")
            UpperBound(undos) = value
        End Set
    End Property

    ''' <inheritdoc/>
    ''' <value>The value for the greatest value the domain of this curve can take on</value>
    Public WriteOnly Property UpperBound(undos As IUndoPack) As Double Implements ICurve.UpperBound
        Set(value As Double)
            ' The undo entry is built before SimpleSetWithCallbacks runs, so it captures the
            ' bound as it stood before this assignment.
            undos.Add(New UndoablePropertyChange(Me, UPPER_BOUND_PROP, _upperBound, value))
            Dim changeResult As ReasonedCancelEventArgs =
                Events.UtilFuncs.SimpleSetWithCallbacks(Me, _upperBound, value, ChangingUpperBoundEvent, AfterChangingUpperBoundEvent,
                                      ChangedUpperBoundEvent, ChangeUpperBoundCanceledEvent, "Upper bound change",
                                      undos)
            ' Bindings hear of the change only when no listener cancelled it. A cancelled
            ' change takes its undo entry back out of the pack.
            If Not changeResult.Cancel Then
                RaisePropertyChanged("UpperBound")
            Else
                undos.Rescind()
            End If
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function ToString() As String
        Return TypeName
    End Function

    ''' <inheritdoc/>
    Public MustOverride ReadOnly Property TypeName As String Implements ICurve.TypeName

    ''' <summary>
    ''' This goes through TestLowerBound, so an override of that method covers both stored and
    ''' proposed values.
    ''' </summary>
    Public Overridable Function CheckLowerBound() As LogEntry
        Return TestLowerBound(_lowerBound)
    End Function

    ''' <summary>
    ''' The base class accepts any proposed lower bound; derived curves narrow it.
    ''' </summary>
    Public Overridable Function TestLowerBound(potential As Double) As LogEntry
        Return LogEntry.NULL_ENTRY
    End Function

    ''' <summary>
    ''' This goes through TestUpperBound, so an override of that method covers both stored and
    ''' proposed values.
    ''' </summary>
    Public Overridable Function CheckUpperBound() As LogEntry
        Return TestUpperBound(_upperBound)
    End Function

    ''' <summary>
    ''' The base class accepts any proposed upper bound; derived curves narrow it.
    ''' </summary>
    Public Overridable Function TestUpperBound(potential As Double) As LogEntry
        Return LogEntry.NULL_ENTRY
    End Function

    Public Overridable Function CheckLowerUpperRelationship() As LogEntry
        ' Equal bounds are an error too, so a domain of 2 to 2 is rejected. A NaN bound
        ' passes, since any comparison with NaN is False.
        If _lowerBound >= _upperBound Then
            Return _
                New LogEntry(LogCategories.ERROR,
                             "The lower bound of the domain is greater than or equal to the upper bound.")
        End If
        Return LogEntry.NULL_ENTRY
    End Function

    ''' <inheritdoc/>
    Public Overridable Function CheckCurve(Optional errLog As Log = Nothing) As Log Implements ICurve.CheckCurve
        Logging.UtilFuncs.ValidateLog(errLog)

        ' Every check's entry is added, in this order, even when an earlier one reports an
        ' error.
        errLog.AddEntry(CheckLowerBound)
        errLog.AddEntry(CheckUpperBound)
        errLog.AddEntry(CheckLowerUpperRelationship)
        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overridable Function CriticalPoints() As IReadOnlyList(Of Pair(Of Double, Double)) _
        Implements ICurve.CriticalPoints

        Return EMPTY_CRIT_VALS
    End Function

    ''' <inheritdoc/>
    Public ReadOnly Property IsDiscrete As Boolean Implements ICurve.IsDiscrete
        Get
            ' This is not Overridable, so every derived curve reports False.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Resets the lower bound of this curve and calls <see cref="PropertyChangedBase.RaisePropertyChanged"/> 
    ''' with "LowerBound".
    ''' </summary>
    ''' <param name="toLB">The value to which the lower bound is to be set.</param>
    Protected Sub ResetLowerBound(toLB As Double)
        ' This skips the undo pack and the cancellable events; only property-changed listeners
        ' hear of it.
        _lowerBound = toLB
        RaisePropertyChanged("LowerBound")
    End Sub

    ''' <summary>
    ''' Resets the upper bound of this curve and calls <see cref="PropertyChangedBase.RaisePropertyChanged"/> 
    ''' with "UpperBound".
    ''' </summary>
    ''' <param name="toUB">The value to which the upper bound is to be set.</param>
    Protected Sub ResetUpperBound(toUB As Double)
        ' This skips the undo pack and the cancellable events; only property-changed listeners
        ' hear of it.
        _upperBound = toUB
        RaisePropertyChanged("UpperBound")
    End Sub

    ''' <summary>
    ''' Creates a new instance with the given upper and lower bounds.
    ''' </summary>
    ''' <param name="lBound">The lower bound of the domain of this curve.</param>
    ''' <param name="uBound">The upper bound of the domain of this curve.</param>
    Public Sub New(lBound As Double, uBound As Double)
        ' The bounds are not checked here; CheckCurve reports a bad pair.
        _lowerBound = lBound
        _upperBound = uBound
    End Sub

    ''' <summary>
    ''' Creates a new instance as a copy of the given bounds.
    ''' </summary>
    ''' <param name="copy">From whom the upper and lower bounds are copied.</param>
    Public Sub New(copy As BasicCurveImpl)
        ' Only the bounds are copied; event subscribers of the source are not carried over.
        _lowerBound = copy._lowerBound
        _upperBound = copy._upperBound
    End Sub
End Class
