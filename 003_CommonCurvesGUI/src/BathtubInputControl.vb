' Edits a BathtubCurve in a WinForms control whose five text boxes bind to the curve through a
' binding source that OnLoad sets up. The constructor hands the given or a new curve to the base
' control, then keeps a typed reference so this control can handle the curve's events. Canceled
' property changes show a shared message with the change's log, and completed changes call
' UpdateAllErrorIndicators, which does nothing here.
Imports Common.GUI.Util

Public Class BathtubInputControl
    Inherits CurveInputControl

    Public Shared ReadOnly CURVE_TYPE As Type = GetType(BathtubCurve)

    ''' <summary>
    ''' WithEvents wires the Handles clauses below, and assigning Nothing in Detach unhooks them.
    ''' </summary>
    Protected WithEvents myBathtubCurve As BathtubCurve
    Public Shadows ReadOnly Property Curve As BathtubCurve
        Get
            Return Me.myBathtubCurve
        End Get
    End Property

    Public Overrides Function CheckAllInput() As Logging.Log
        ' The curve does all the checking, so the log returned here is the curve's own.
        Return Me.myBathtubCurve.CheckCurve(Nothing)
    End Function

    Public Overrides Sub UpdateAllErrorIndicators()
        ' never any lenient input errors
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' This runs after the constructor has set myBathtubCurve, so the binding gets a real
        ' curve.
        Me.BathtubCurveBindingSource.DataSource = Me.myBathtubCurve

        ' setup changes of error icon alignment
        Me.epGeneral.SetIconAlignment(Me.txtC0, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        Me.epGeneral.SetIconAlignment(Me.txtC1, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        Me.epGeneral.SetIconAlignment(Me.txtC2, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        Me.epGeneral.SetIconAlignment(Me.txtT0, System.Windows.Forms.ErrorIconAlignment.MiddleRight)
        Me.epGeneral.SetIconAlignment(Me.txtLambda, System.Windows.Forms.ErrorIconAlignment.MiddleRight)

        ' finally parse current values
        Me.UpdateAllErrorIndicators()
    End Sub

    Friend Overrides Sub Detach()
        ' Cleared before the base Detach runs, so no curve events reach this control during or
        ' after detaching.
        Me.myBathtubCurve = Nothing
        MyBase.Detach()
    End Sub

    Private Sub txt_Validated(sender As Object, e As EventArgs) Handles txtLambda.Validated, txtT0.Validated, txtC0.Validated, txtC1.Validated, txtC2.Validated
        Dim txtBox = DirectCast(sender, TextBox)
        UtilFuncs.RevertBoundTextField(txtBox, "Text") ' revert binding to previous value
    End Sub

    Private Sub myBathtubCurve_ChangePropCanceled(who As BathtubCurve, args As Events.ModifyValueCanceledEventArgs(Of Double)) Handles myBathtubCurve.ChangeC0Canceled, myBathtubCurve.ChangeC1Canceled, myBathtubCurve.ChangeC2Canceled, myBathtubCurve.ChangeT0Canceled, myBathtubCurve.ChangeLambdaCanceled
        ' WillShow lets the shared message box be skipped.
        If CurveInputControl.MMPropChangeCanceled.WillShow Then
            CurveInputControl.MMPropChangeCanceled.Log = args.Log
            CurveInputControl.MMPropChangeCanceled.Show()
        End If
    End Sub

    Private Sub myBathtubCurve_ChangedProp(who As BathtubCurve, args As Events.ModifiedValueWithUndoEventArgs(Of Double)) Handles myBathtubCurve.ChangedC0, myBathtubCurve.ChangedC1, myBathtubCurve.ChangedC2, myBathtubCurve.ChangedLambda, myBathtubCurve.ChangedT0
        Me.UpdateAllErrorIndicators()
    End Sub

    Public Sub New(chooser As CurveChooserControl, Optional initDist As BathtubCurve = Nothing)
        ' The If fallback gives the base control a curve even when the caller passes Nothing.
        MyBase.New(chooser, If(initDist, New BathtubCurve()))
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.myBathtubCurve = DirectCast(Me.myCurve, BathtubCurve)
    End Sub

End Class
