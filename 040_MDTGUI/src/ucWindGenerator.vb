' Edits one MSCWindGenerator through a data-bound form. Setting WindGenerator rebinds the binding
' source, refreshes the wind-resource drop-down and enables the control only while a generator is
' assigned. The drop-down hosts a ucWindResourceSelector, and its choice is written back to the
' generator when the drop-down closes. Error indicators come from the generator's own Check
' methods, and the min/max purchase results appear on both purchase boxes. OnLoad wires
' escape-revert and validated-revert handlers to the six text boxes, but only at run time.
Imports MDT

Partial Public Class ucWindGenerator
    Inherits MDTUserControl

    Private WithEvents myWg As MSCWindGenerator
    Private ReadOnly _winResourceSelector As New ucWindResourceSelector

    ''' <summary>
    ''' A shared placeholder is bound when no generator is assigned, so the binding source always
    ''' has an object rather than Nothing.
    ''' </summary>
    Private Shared ReadOnly NULL_WIND_GENERATOR As New MSCWindGenerator()

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property WindGenerator As MSCWindGenerator
        Get
            Return myWg
        End Get
        Set(value As MSCWindGenerator)
            ' Assigning the same instance again does nothing, which avoids a rebind and a
            ' drop-down refresh.
            If Not ReferenceEquals(value, myWg) Then
                myWg = value
                Me.WindGeneratorBindingSource.DataSource = If(myWg, NULL_WIND_GENERATOR)

                SetWindResourceText()

                Me.Enabled = myWg IsNot Nothing
            End If
        End Set
    End Property

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Base indicators are gathered first, and the field indicators are then merged into that
        ' same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return Me.UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The drop-down form and the handlers are set only outside the designer. Enabled is set
        ' again here because WindGenerator may have been assigned before load.
        If Not Me.DesignMode Then

            Me.cddcWindResource.DropDownForm = Me._winResourceSelector

            AddHandler Me.txtFixedCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtFixedMaintenance.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtSprintCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMinPurchase.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtMaxPurchase.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtLifetime.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

            AddHandler Me.txtFixedCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtFixedMaintenance.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtSprintCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMinPurchase.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtMaxPurchase.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler Me.txtLifetime.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

            SetWindResourceText()

            Me.Enabled = myWg IsNot Nothing

        End If

    End Sub

    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Validate the log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Without a generator there is nothing to check, so the log is returned after validation
        ' alone.
        If myWg Is Nothing Then
            Return errLog
        End If

        Dim errLogFixedCost = SetError(Me.txtFixedCost, myWg.CheckFixedCost())
        Call errLog.Merge(errLogFixedCost)
        Dim errLogFixedMaintenance = SetError(Me.txtFixedMaintenance, myWg.CheckFixedMaintenance())
        Call errLog.Merge(errLogFixedMaintenance)
        Dim errLogSprintCap = SetError(Me.txtSprintCap, myWg.CheckSprintCap())
        Call errLog.Merge(errLogSprintCap)
        Dim errLogLifetime = SetError(Me.txtLifetime, myWg.CheckLifetime())
        Call errLog.Merge(errLogLifetime)
        Dim errLogWindResource = SetError(Me.cddcWindResource, myWg.CheckHasWindResource())
        Call errLog.Merge(errLogWindResource)

        ' Check for min/max purchase consistency
        Dim errLogMinMaxPurch = myWg.CheckMinMaxPurchase()
        ' The combined min/max result is merged into each single-bound log before SetError, so a
        ' consistency problem marks both txtMinPurchase and txtMaxPurchase.
        Dim errLogMinPurch = myWg.CheckMinPurchase()
        Dim errLogMaxPurch = myWg.CheckMaxPurchase()
        SetError(Me.txtMinPurchase, errLogMinPurch.Merge(errLogMinMaxPurch))
        SetError(Me.txtMaxPurchase, errLogMaxPurch.Merge(errLogMinMaxPurch))
        errLog.Merge(errLogMinMaxPurch)
        Call errLog.Merge(errLogMinPurch)
        Call errLog.Merge(errLogMaxPurch)

        Return errLog
    End Function

    ''' <summary>
    ''' Closes the selector this control owns. Clearing the WithEvents field detaches its event
    ''' handlers from the generator.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Close selectors
        Me._winResourceSelector.Close()

        ' Make sure we aren't linked to a WindGenerator
        myWg = Nothing
    End Sub

    ''' <summary>
    ''' The selection is stored only when a generator is bound. The text is refreshed afterwards
    ''' because the drop-down's displayed text is set by hand.
    ''' </summary>
    Private Sub cddcWindResource_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcWindResource.DropDownClosed
        If myWg IsNot Nothing Then
            myWg.WindResource = _winResourceSelector.SelectedWindResource
            SetWindResourceText()
        End If
    End Sub

    ''' <summary>
    ''' Shows the resource's StringID. The null-conditional yields Nothing when no generator is
    ''' bound, and then both the value and the text are cleared.
    ''' </summary>
    Private Sub SetWindResourceText()
        Dim myWr = myWg?.WindResource
        Me.cddcWindResource.Value = myWr
        Me.cddcWindResource.Text = If(myWr Is Nothing, Nothing, myWr.StringID)
    End Sub

End Class
