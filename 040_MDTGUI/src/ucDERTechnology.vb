Imports MDT.GUI.UI
Imports Common.Logging

''' <summary>
''' Panel that edits one DER technology through DERBindingSource; it is disabled whenever no DER is
''' assigned.
''' </summary>
Public Class ucDERTechnology : Inherits MDTUserControl
    ''' <summary>
    ''' The currently displayed <see cref="DER"/>, or Nothing if none is displayed.
    ''' </summary>
    Private WithEvents myDER As DER
    ''' <summary>
    ''' The <see cref="DER"/> displayed in this <see cref="ucDERTechnology"/>.
    ''' </summary>
    ''' <value>If the incoming value is null, the binding source shows <see cref="NULL_DER"/> and the control is disabled. Incoming values will not be assigned if they are equal to the currently assigned value, by <see cref="Object.ReferenceEquals"/>.</value>
    ''' <returns>The currently assigned <see cref="DER"/>.</returns>
    Public Property DER() As DER
        Get
            Return myDER
        End Get
        Set(value As DER)
            ' Assignment should not be redundant
            If Not value Is myDER Then
                ' Set Value
                myDER = value
                ' Update UI Components
                DERBindingSource.DataSource = If(myDER, NULL_DER) '  Set the DataSource to NULL_DER if myDER = Nothing
                ' The fuel drop-down has TextDetached set, so its text does not follow the bound
                ' value and must be refreshed by hand.
                SetFuelTypeText()
                Me.Enabled = Not myDER Is Nothing
            End If
        End Set
    End Property

    Private _fuelTypeSelector As New ucFuelTypeSelector

    ''' <summary>
    ''' Shared placeholder so the bindings always have a DER instance to read while none is
    ''' assigned; every panel uses this same object.
    ''' </summary>
    Private Shared ReadOnly NULL_DER As DER = New DER(CType(Nothing, MicrogridSizingCapability))

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Base indicators run first; the field indicators are merged into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Skipped in the designer, where no selector form or revert handlers should be attached.
        If Not Me.DesignMode Then
            cddcFuelType.DropDownForm = _fuelTypeSelector
            ' Add KeyUp and Validated handlers to TextBoxes bound to numeric property
            AddHandler txtFixedCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtVariableCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtAnnualMaintenance.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtSprintCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMinLoad.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtEfficiency.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMaxAnnualHours.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMinPurchase.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMaxPurchase.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtLifetime.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

            AddHandler txtFixedCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtVariableCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtAnnualMaintenance.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtSprintCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtMinLoad.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtEfficiency.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtMaxAnnualHours.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtMinPurchase.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtMaxPurchase.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtLifetime.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

            ' Repeats the setter's work so a DER assigned before load, or none at all, still gets
            ' the right text and enabled state.
            SetFuelTypeText()
            Me.Enabled = Not myDER Is Nothing
        End If
    End Sub


    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' If no log is passed in, create a new one.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' With no DER there is nothing to check, so the log returns without field errors.
        If myDER Is Nothing Then
            Return errLog
        End If
        With errLog
            .Merge(SetError(txtFixedCost, myDER.CheckFixedCost))
            .Merge(SetError(txtVariableCost, myDER.CheckVariableCost))
            .Merge(SetError(txtAnnualMaintenance, myDER.CheckFixedMaintenance))
            .Merge(SetError(txtSprintCap, myDER.CheckSprintCap))
            .Merge(SetError(txtMinLoad, myDER.CheckMinLoad))
            .Merge(SetError(txtEfficiency, myDER.CheckEfficiency))
            .Merge(SetError(txtLifetime, myDER.CheckLifetime))
            .Merge(SetError(cddcFuelType, myDER.CheckFuelType))
            .Merge(SetError(txtMaxAnnualHours, myDER.CheckMaxAnnualHours))
            Dim minmaxErrLog As Log = myDER.CheckMinMaxPurchase
            Dim minErrLog As Log = myDER.CheckMinPurchase
            Dim maxErrLog As Log = myDER.CheckMaxPurchase
            ' The min/max pair result goes to both boxes, so a conflict between the two limits
            ' marks each of them.
            SetError(txtMinPurchase, minErrLog.Merge(minmaxErrLog))
            SetError(txtMaxPurchase, maxErrLog.Merge(minmaxErrLog))
            .Merge(minmaxErrLog, minErrLog, maxErrLog)
        End With
        Return errLog
    End Function

#Region "Work with myDER"
    ''' <summary>
    ''' The selector form is not in the components container, so it must be disposed here; clearing
    ''' myDER detaches its WithEvents handlers.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _fuelTypeSelector.Dispose()
        myDER = Nothing
    End Sub

    ''' <summary>
    ''' Fuel is chosen in the drop-down form, not through the binding, so it is written to the DER
    ''' directly.
    ''' </summary>
    Private Sub cddcFuelType_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFuelType.DropDownClosed
        If Not myDER Is Nothing Then
            myDER.FuelType = _fuelTypeSelector.SelectedFuelType
            SetFuelTypeText()
        End If
    End Sub

    Private Sub SetFuelTypeText()
        ' With no DER, both the value and the text are cleared.
        Dim fuel As FuelType = myDER?.FuelType
        cddcFuelType.Value = fuel
        cddcFuelType.Text = fuel?.StringID
    End Sub

#End Region

End Class
