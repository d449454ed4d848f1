' A piecewise-linear failure-rate curve with three segments: a falling early-failure line, a flat
' stable level and a rising wearout line after T0. Each of the five coefficients has two setters.
' The plain setter builds a new UndoPack labelled with the old and new values and passes it to the
' indexed setter. The indexed setter records an undoable property change, runs that coefficient's
' Changing, AfterChanging, Changed and Canceled events through SimpleSetWithCallbacks, and then
' either rescinds the undo entry or raises a property-changed notice. Sample picks a segment by
' comparing the point with C0/C1 and then with T0.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Common.Events
Imports Common.Undoing
Imports Common.Util

<TypeName("bathtub curve")>
Public Class BathtubCurve : Inherits BasicCurveImpl
    ''' <summary>
    ''' Each coefficient has four events, and its setter hands them to SimpleSetWithCallbacks in
    ''' this order: Changing, AfterChanging, Changed, Canceled. Only the Changed event carries
    ''' undo-aware arguments.
    ''' </summary>
    Public Event ChangingC0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingC0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event ChangedC0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeC0Canceled As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingC1 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingC1 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event ChangedC1 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeC1Canceled As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingC2 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingC2 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event ChangedC2 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeC2Canceled As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingT0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingT0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event ChangedT0 As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeT0Canceled As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingLambda As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingLambda As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyingValueEventArgs(Of Double))
    Public Event ChangedLambda As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeLambdaCanceled As Common.Events.UtilFuncs.EventHandler(Of BathtubCurve, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' The change type of C0. This can be used to create an UndoFuncs or RedoFuncs
    ''' </summary>
    Private Shared C0_PROP As PropertyInfo = GetType(BathtubCurve).GetProperty("C0", Type.EmptyTypes)

    ''' <summary>
    ''' The change type of C1. This can be used to create an UndoFuncs or RedoFuncs
    ''' </summary>
    Private Shared C1_PROP As PropertyInfo = GetType(BathtubCurve).GetProperty("C1", Type.EmptyTypes)

    ''' <summary>
    ''' The change type of C2. This can be used to create an UndoFuncs or RedoFuncs
    ''' </summary>
    Private Shared C2_PROP As PropertyInfo = GetType(BathtubCurve).GetProperty("C2", Type.EmptyTypes)

    ''' <summary>
    ''' The change type of T0. This can be used to create an UndoFuncs or RedoFuncs
    ''' </summary>
    Private Shared T0_PROP As PropertyInfo = GetType(BathtubCurve).GetProperty("T0", Type.EmptyTypes)

    ''' <summary>
    ''' The change type of Lambda. This can be used to create an UndoFuncs or RedoFuncs
    ''' </summary>
    Private Shared LAMBDA_PROP As PropertyInfo = GetType(BathtubCurve).GetProperty("Lambda", Type.EmptyTypes)

    ''' <summary>
    ''' The name comes from the shared GetTypeName helper for this type, keyed by "Name"; the class
    ''' carries a TypeName attribute of "bathtub curve".
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of BathtubCurve)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone() As ICurve
        ' The copy constructor carries over all five coefficients as well as whatever the base
        ' copy constructor copies.
        Return New BathtubCurve(Me)
    End Function

    ''' <summary>
    ''' The early-failure intercept coefficient.
    ''' </summary>
    Private _c0 As Double
    ''' <summary>
    ''' The undo label holds both values as text, so changing C0 from 1 to 2 gives: Change of C0
    ''' value from "1" to "2".
    ''' </summary>
    Public Property C0 As Double
        Get
            Return _c0
        End Get
        Set(value As Double)
            Dim undos As New UndoPack("Change of C0 value from """ & _c0 & """ to """ & value & """")
            C0(undos) = value
        End Set
    End Property
    ''' <summary>
    ''' The undo entry is added before SimpleSetWithCallbacks runs, so it records _c0 while the
    ''' field still holds the old value. Callers that pass their own pack can put this change into a
    ''' larger undo group.
    ''' </summary>
    Public WriteOnly Property C0(undos As IUndoPack) As Double
        Set(value As Double)
            undos.Add(New UndoablePropertyChange(Me, C0_PROP, _c0, value))
            Dim args = Common.Events.UtilFuncs.SimpleSetWithCallbacks(Me, _c0, value, ChangingC0Event, AfterChangingC0Event, ChangedC0Event,
                                                           ChangeC0CanceledEvent, "C0 change", undos, Nothing)
            ' Listeners are told of the change only when no handler cancelled it. A cancelled
            ' change takes its undo entry back out of the pack.
            If args.Cancel Then undos.Rescind() Else RaisePropertyChanged("C0")
        End Set
    End Property

    ''' <summary>
    ''' The early-failure slope coefficient.
    ''' </summary>
    Private _c1 As Double
    ''' <summary>
    ''' C1 is the divisor for the early-failure boundary in Sample, so it decides where the early
    ''' segment ends.
    ''' </summary>
    Public Property C1 As Double
        Get
            Return _c1
        End Get
        Set(value As Double)
            Dim undos As New UndoPack("Change of C1 value from """ & _c1 & """ to """ & value & """")
            C1(undos) = value
        End Set
    End Property
    ''' <summary>
    ''' This setter follows the same steps as the C0 setter: record, run callbacks, then rescind or
    ''' notify.
    ''' </summary>
    Public WriteOnly Property C1(undos As IUndoPack) As Double
        Set(value As Double)
            undos.Add(New UndoablePropertyChange(Me, C1_PROP, _c1, value))
            Dim args = Common.Events.UtilFuncs.SimpleSetWithCallbacks(Me, _c1, value, ChangingC1Event, AfterChangingC1Event, ChangedC1Event,
                                                           ChangeC1CanceledEvent, "C1 change", undos, Nothing)
            If args.Cancel Then undos.Rescind() Else RaisePropertyChanged("C1")
        End Set
    End Property

    ''' <summary>
    ''' The wearout-failure slope coefficient.
    ''' </summary>
    Private _c2 As Double
    Public Property C2 As Double
        Get
            Return _c2
        End Get
        Set(value As Double)
            Dim undos As New UndoPack("Change of C2 value from """ & _c2 & """ to """ & value & """")
            C2(undos) = value
        End Set
    End Property
    ''' <summary>
    ''' This setter follows the same steps as the C0 setter, applied to the wearout slope.
    ''' </summary>
    Public WriteOnly Property C2(undos As IUndoPack) As Double
        Set(value As Double)
            undos.Add(New UndoablePropertyChange(Me, C2_PROP, _c2, value))
            Dim args = Common.Events.UtilFuncs.SimpleSetWithCallbacks(Me, _c2, value, ChangingC2Event, AfterChangingC2Event, ChangedC2Event,
                                                           ChangeC2CanceledEvent, "C2 change", undos, Nothing)
            If args.Cancel Then undos.Rescind() Else RaisePropertyChanged("C2")
        End Set
    End Property

    ''' <summary>
    ''' The transition point.
    ''' </summary>
    Private _t0 As Double
    ''' <summary>
    ''' T0 is where Sample switches from the flat stable level to the wearout line.
    ''' </summary>
    Public Property T0 As Double
        Get
            Return _t0
        End Get
        Set(value As Double)
            Dim undos As New UndoPack("Change of T0 value from """ & _t0 & """ to """ & value & """")
            T0(undos) = value
        End Set
    End Property
    ''' <summary>
    ''' This setter follows the same steps as the C0 setter, applied to T0.
    ''' </summary>
    Public WriteOnly Property T0(undos As IUndoPack) As Double
        Set(value As Double)
            undos.Add(New UndoablePropertyChange(Me, T0_PROP, _t0, value))
            Dim args = Common.Events.UtilFuncs.SimpleSetWithCallbacks(Me, _t0, value, ChangingT0Event, AfterChangingT0Event, ChangedT0Event,
                                                           ChangeT0CanceledEvent, "T0 change", undos, Nothing)
            If args.Cancel Then undos.Rescind() Else RaisePropertyChanged("T0")
        End Set
    End Property

    ''' <summary>
    ''' The stable failure intercept.
    ''' </summary>
    Private _lambda As Double
    ''' <summary>
    ''' Lambda is added to every segment, so changing it shifts the whole curve up or down.
    ''' </summary>
    Public Property Lambda As Double
        Get
            Return _lambda
        End Get
        Set(value As Double)
            Dim undos As New UndoPack("Change of Lambda value from """ & _lambda & """ to """ & value & """")
            Lambda(undos) = value
        End Set
    End Property
    ''' <summary>
    ''' This setter follows the same steps as the C0 setter, applied to Lambda.
    ''' </summary>
    Public WriteOnly Property Lambda(undos As IUndoPack) As Double
        Set(value As Double)
            undos.Add(New UndoablePropertyChange(Me, LAMBDA_PROP, _lambda, value))
            Dim args = Common.Events.UtilFuncs.SimpleSetWithCallbacks(Me, _lambda, value, ChangingLambdaEvent, AfterChangingLambdaEvent, ChangedLambdaEvent,
                                                           ChangeLambdaCanceledEvent, "Lambda change", undos, Nothing)
            If args.Cancel Then undos.Rescind() Else RaisePropertyChanged("Lambda")
        End Set
    End Property

    ''' <summary>
    ''' The cases are checked in order. Example: C0=6, C1=2, Lambda=1, T0=8, C2=0.5 gives a boundary
    ''' of 6/2=3. Sample(1) is early, 6-2+1=5. Sample(5) is stable, 1. Sample(10) is wearout,
    ''' 0.5*(10-8)+1=2. If C0/C1 exceeds T0, the stable case is never reached. With C1=0, C0/C1
    ''' becomes infinite or NaN under floating-point rules, and a NaN boundary makes the first case
    ''' false for every point.
    ''' </summary>
    Public Overrides Function Sample(atPt As Double) As Double
        ' Negative points are rejected before any segment is chosen, so the early segment only
        ' ever sees values of 0 or more.
        If atPt < 0 Then Throw New ArgumentException("A bathtub curve cannot be sampled below 0.")
        Select Case atPt
            Case Is <= _c0 / _c1
                Return SampleEarlyFailure(atPt)
            Case Is <= _t0
                Return SampleStableFailure(atPt)
            Case Else
                Return SampleWearoutFailure(atPt)
        End Select
    End Function
    ''' <summary>
    ''' This is a line that starts at C0+Lambda when the point is 0 and falls with slope C1. It
    ''' reaches Lambda exactly at C0/C1, which meets the stable segment without a jump.
    ''' </summary>
    Protected Function SampleEarlyFailure(atPt As Double) As Double
        Return _c0 - (_c1 * atPt) + _lambda
    End Function

    ''' <summary>
    ''' The stable segment ignores the point and returns Lambda.
    ''' </summary>
    Protected Function SampleStableFailure(atPt As Double) As Double
        Return _lambda
    End Function

    ''' <summary>
    ''' The wearout line starts at Lambda when the point equals T0 and rises by C2 per unit after
    ''' it, so it joins the stable level with no jump.
    ''' </summary>
    Protected Function SampleWearoutFailure(atPt As Double) As Double
        Return (_c2 * (atPt - _t0)) + _lambda
    End Function

    ''' <summary>
    ''' The Reset helpers write the field directly and raise only the property-changed notice. They
    ''' add no undo entry and fire no cancellable change events.
    ''' </summary>
    Protected Sub ResetC0(toVal As Double)
        _c0 = toVal
        RaisePropertyChanged("C0")
    End Sub

    Protected Sub ResetC1(toVal As Double)
        _c1 = toVal
        RaisePropertyChanged("C1")
    End Sub

    Protected Sub ResetC2(toVal As Double)
        _c2 = toVal
        RaisePropertyChanged("C2")
    End Sub

    Protected Sub ResetT0(toVal As Double)
        _t0 = toVal
        RaisePropertyChanged("T0")
    End Sub

    Protected Sub ResetLambda(toVal As Double)
        _lambda = toVal
        RaisePropertyChanged("Lambda")
    End Sub

    Public Sub New()
        ' The parameterless constructor uses an upper bound of 10.
        Me.New(10)
    End Sub

    Public Sub New(uBound As Double)
        ' The base constructor gets 0 and the given bound. All five coefficients keep their
        ' default of zero until they are set.
        MyBase.New(0, uBound)
    End Sub

    Public Sub New(copy As BathtubCurve)
        ' Fields are copied straight across, so copying raises no change events and records no
        ' undo entries.
        MyBase.New(copy)
        _c0 = copy._c0
        _c1 = copy._c1
        _c2 = copy._c2
        _t0 = copy._t0
        _lambda = copy._lambda
    End Sub
End Class
