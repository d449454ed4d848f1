Imports Common.Logging
Imports Common.Events
Imports Common.GUI.Util
Imports System.Windows.Forms

''' <summary>
''' A control for editing the properties of a <see cref="LowderCurve"/>.
''' </summary>
Partial Public Class LowderInputControl
    Inherits CurveInputControl

    '''<inheritdoc/>
    Public Shared ReadOnly CURVE_TYPE As Type = GetType(LowderCurve)

    '''<inheritdoc/>
    Public Shadows ReadOnly Property Curve As LowderCurve
        Get
            Return myLowderCurve
        End Get
    End Property

    '''<inheritdoc/>
    Public Overrides Function CheckAllInput() As Log
        Return myLowderCurve.CheckCurve(Nothing)
    End Function

    '''<inheritdoc/>
    Public Overrides Sub UpdateAllErrorIndicators()
        'NOP
    End Sub

    '''<inheritdoc/>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        'By now (including the call to InitializeComponent()) all contained input controls have been finalized.
        UpdateAllErrorIndicators()
    End Sub

    Friend Overrides Sub Detach()
        ' Because the field is declared WithEvents, setting it to Nothing unhooks the Handles
        ' handlers below, so a detached control no longer reacts to the curve's bound events.
        myLowderCurve = Nothing
        MyBase.Detach()
    End Sub

    Private Sub txt_Validated(sender As Object, e As EventArgs)
        Common.GUI.Util.UtilFuncs.RevertBoundTextField(CType(sender, TextBox), "Text")
    End Sub

    '''<inheritdoc cref="CurveInputControl.myCurve"/>
    Protected WithEvents myLowderCurve As LowderCurve

    ''' <summary>
    ''' One handler serves both bounds. The message is only filled and shown when it reports that it
    ''' will show.
    ''' </summary>
    Private Sub myLowderCurve_ChangePropCanceled(who As ICurve, args As ModifyValueCanceledEventArgs(Of Double)) Handles myLowderCurve.ChangeLowerBoundCanceled, myLowderCurve.ChangeUpperBoundCanceled
        If MMPropChangeCanceled.WillShow Then
            MMPropChangeCanceled.Log = args.Log
            MMPropChangeCanceled.Show()
        End If
    End Sub

    Private Sub myLowderCurve_ChangedProp(who As ICurve, args As ModifiedValueWithUndoEventArgs(Of Double)) Handles myLowderCurve.ChangedLowerBound, myLowderCurve.ChangedUpperBound
        UpdateAllErrorIndicators()
    End Sub

    ''' <summary>
    ''' Creates an input control for the given <paramref name="initDist"/>.
    ''' </summary>
    ''' <param name="chooser">The <see cref="CurveChooserControl"/> of which this control is one tab.</param>
    ''' <param name="initDist">The initial value to be displayed by this control, or <c>Nothing</c> to start with a new 
    ''' <see cref="LowderCurve"/>.</param>
    Public Sub New(chooser As CurveChooserControl, Optional initDist As LowderCurve = Nothing)
        MyBase.New(chooser, If(initDist, New LowderCurve))
        InitializeComponent()
        ' The base constructor was given either initDist or a new LowderCurve, so this cast cannot
        ' fail; assigning the WithEvents field is what hooks the bound-change handlers.
        myLowderCurve = CType(myCurve, LowderCurve)
        'UpdateAllErrorIndicators() to be called in OnLoad
    End Sub

End Class
