Imports System.Windows.Forms
Imports C1.Win.C1SplitContainer
Imports System.ComponentModel
Imports Common
Imports Common.Util
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI
Imports Common.Undoing
Imports Common.Undoing.GUI
Imports Common.Windows

''' <summary>
''' Battery settings page of the sizing wizard. It edits the MSCBattery of one
''' MicrogridSizingCapability through BatteryBindingSource, marks bad fields and reports errors and
''' tasks to the wizard tree.
''' </summary>
Public Class frmMSCBatteries
    Inherits MDTMSCForm

#Region " Constants "

    Private Shared ReadOnly NULL_SECTION As New MSCBattery(CType(Nothing, MicrogridSizingCapability))

    ''' <summary> The Message Manager used to message warnings when removal failed. </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(MDTForm.PROTO_PROVIDER,
                                                                      Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary> The Message Manager used to message warnings when addition failed. </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                   New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region

#Region " Fields "

    ''' <summary>
    ''' The battery being edited. The text box parse handlers and the field error checks read it
    ''' directly, so it must be set before the form loads or any value is entered.
    ''' </summary>
    Private WithEvents myBattery As MSCBattery

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the Microgrid Sizing Capability associated with this form.  When the Microgrid Sizing Capability is set,
    ''' the Battery infrastructure of the Microgrid is accessible from within this form.
    ''' </summary>
    ''' <seealso cref="MicrogridSizingCapability           ">Microgrid Sizing Capability     </seealso>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property MicrogridSizingCapability() As MicrogridSizingCapability
        Get
            Return MyBase.MicrogridSizingCapability
        End Get
        Set(value As MicrogridSizingCapability)
            ' Both the field and the binding source are switched before the base setter runs, so
            ' they already point at the new battery when it takes effect. A Nothing value throws
            ' here on value.Battery.
            myBattery = value.Battery
            BatteryBindingSource.DataSource = value.Battery
            MyBase.MicrogridSizingCapability = value
        End Set
    End Property

#End Region

#Region " Methods "

#Region "Tester"

    ''' <summary>
    ''' The tester keeps the capability, not its battery, so each test reads whatever battery the
    ''' capability holds at that moment.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal mg As MicrogridSizingCapability) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

#End Region

#End Region

#Region " Private Classes "

    ''' <summary> Defines a data tester for this form. </summary>
    Private Class MyDataTester
        Inherits DataTester

#Region " Fields "

        ''' <summary> The microgrid on which to perform the analysis. </summary>
        Private ReadOnly _msc As MicrogridSizingCapability

#End Region

#Region " Methods "

        ''' <summary> Tests this form to see if it has errors. </summary>
        ''' <param name="entry"> The wizard tree entry. </param>
        ''' <returns> Information about the error state of this object. </returns>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' The battery is fetched from _msc on every call rather than cached, so a replaced
            ' battery is still the one tested.
            Return ErrorTest(entry, _msc.Battery)
        End Function

        ''' <summary> Tests this form to see if it has errors. </summary>
        ''' <param name="entry"> The wizard tree entry. </param>
        ''' <returns> Information about the error state of this object. </returns>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal battery As MSCBattery) As Log
            ' All checks run before any result is attached to the tree entry. The merge at the end
            ' returns every failing field at once, not only the first.
            Dim myLog As New Log
            ' One navigation object is shared by every field pair below; only the control name
            ' differs between them.
            Dim TXTNav As New UtilFuncs.TextBoxNavigation(0)

            Dim efc As Log = battery.CheckEnergyFixedCost(Nothing)
            Dim evc As Log = battery.CheckEnergyVariableCost(Nothing)
            Dim emc As Log = battery.CheckEnergyMaintCost(Nothing)
            Dim el As Log = battery.CheckEnergyLifetime(Nothing)
            Dim emp As Log = battery.CheckEnergyMaxPurchase(Nothing)

            Dim pfc As Log = battery.CheckPowerFixedCost(Nothing)
            Dim pvc As Log = battery.CheckPowerVariableCost(Nothing)
            Dim pmc As Log = battery.CheckPowerMaintCost(Nothing)
            Dim pl As Log = battery.CheckPowerLifetime(Nothing)
            Dim pmp As Log = battery.CheckPowerMaxPurchase(Nothing)
            Dim pnp As Log = battery.CheckPowerMinPurchase(Nothing)
            Dim mmp As Log = battery.CheckPowerMinMaxPurchase(Nothing)

            Dim ce As Log = battery.CheckChargingEfficiency(Nothing)
            Dim de As Log = battery.CheckDischargingEfficiency(Nothing)
            Dim fc As Log = battery.CheckChargeLost(Nothing)
            Dim msoc As Log = battery.CheckMinStateOfCharge(Nothing)

            Dim per As Log = battery.CheckPowerEnergyRatio(Nothing)

            Dim mp As Log = battery.CheckMustPurchase(Nothing)

            ' The strings must match the control names in the designer, or the wizard cannot lead
            ' the user to the failing field.
            UpdateUserData(efc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtEnergyFixedCost", TXTNav))
            UpdateUserData(evc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtEnergyVariableCost", TXTNav))
            UpdateUserData(emc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtEnergyMaintCost", TXTNav))
            UpdateUserData(el, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtEnergyLifetime", TXTNav))
            UpdateUserData(emp, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtEnergyMax", TXTNav))

            UpdateUserData(pfc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerFixedCost", TXTNav))
            UpdateUserData(pvc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerVariableCost", TXTNav))
            UpdateUserData(pmc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerMaintCost", TXTNav))
            UpdateUserData(pl, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerLifetime", TXTNav))
            UpdateUserData(pmp, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerMax", TXTNav))
            UpdateUserData(pnp, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerMin", TXTNav))
            ' The min/max consistency result is attached to the minimum field. pnp is attached to
            ' the same field just before it.
            UpdateUserData(mmp, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerMin", TXTNav))

            UpdateUserData(ce, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtChargeEff", TXTNav))
            UpdateUserData(de, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtDischargeEff", TXTNav))
            UpdateUserData(fc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtFracChargeLost", TXTNav))
            UpdateUserData(msoc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtMinSOC", TXTNav))

            UpdateUserData(per, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPowerEnergyRatio", TXTNav))

            UpdateUserData(mp, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("ckbRequireBat", TXTNav))

            Return myLog.Merge(efc, evc, emc, el, emp, pfc, pvc, pmc, pl, pmp, pnp, mmp, ce, de, fc, msoc, per, mp)
        End Function

        ''' <summary> Tests this form to see if it has warnings. </summary>
        ''' <param name="p"> The form's data object. </param>
        ''' <returns> Information about the warning status of this object. </returns>
        Public Shared Function Test(ByVal p As MSCBattery) As Log
            ' Warnings come from the battery's usability check, kept separate from the hard errors
            ' in ErrorTest.
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary> Tests this form to see if it has tasks. </summary>
        ''' <param name="entry"> The wizard tree entry. </param>
        ''' <returns> Information about the task status of this object. </returns>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            ' Overload without the tree manager, used for tasks; it defers to the capability-level
            ' TaskTest.
            Return TaskTest(entry, _msc)
        End Function

        ''' <summary> Tests this form to see if it has tasks. </summary>
        ''' <param name="entry"> The wizard tree entry. </param>
        ''' <param name="msc">   The microgrid on which to perform the analysis. </param>
        ''' <returns> Information about the task status of this object. </returns>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal msc As MicrogridSizingCapability) As Log
            ' Always returns an empty Log, so this overload never reports tasks for this page.
            Return New Log
        End Function

        ''' <summary> Tests this form to see if it has tasks. </summary>
        ''' <param name="p"> The form's data object. </param>
        ''' <returns> Information about the task status of this object. </returns>
        Public Shared Function TaskTest(ByVal p As MSCBattery) As Log
            ' Tasks for the battery itself are the to-do items found in its notes.
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

#End Region

#Region " Constructors "

        ''' <summary> Creates a new MyDataTester. </summary>
        ''' <param name="mg"> The microgrid on which to perform the analysis. </param>
        Public Sub New(ByVal mg As MicrogridSizingCapability)
            _msc = mg
        End Sub

#End Region

    End Class

#End Region

    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The base indicators are updated first and their log is passed on, so the result holds
        ' the errors from both levels.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Binds again at load time because the parameterless and parent-only constructors leave
        ' myBattery unset until the property is assigned. If it is still Nothing here, the fields
        ' show no data.
        UtilFuncs.ConvertCheckStateBindings(ckbRequireBat, ckbAllowInvest)
        BatteryBindingSource.DataSource = myBattery

        ' Every bound text box gets the same three hooks: Escape reverts, Validated reverts, and a
        ' Parse handler that converts the text. A new field needs all three lines.
        AddHandler txtPowerFixedCost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerVariableCost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerMaintCost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerLifetime.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerMin.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerMax.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtChargeEff.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtDischargeEff.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtFracChargeLost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMinSOC.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPowerEnergyRatio.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert

        AddHandler txtPowerFixedCost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerVariableCost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerMaintCost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerLifetime.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerMin.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerMax.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtChargeEff.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtDischargeEff.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtFracChargeLost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtMinSOC.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtPowerEnergyRatio.Validated, AddressOf boundTextBox_Validated_Revert

        ' The designer must create a "Text" binding on each of these boxes first. Otherwise
        ' DataBindings("Text") is Nothing and AddHandler throws.
        AddHandler txtPowerFixedCost.DataBindings("Text").Parse, AddressOf powerFixedCostBinding_Parse
        AddHandler txtPowerVariableCost.DataBindings("Text").Parse, AddressOf powerVariableCostBinding_Parse
        AddHandler txtPowerMaintCost.DataBindings("Text").Parse, AddressOf powerMaintCostBinding_Parse
        AddHandler txtPowerLifetime.DataBindings("Text").Parse, AddressOf powerLifetimeBinding_Parse
        AddHandler txtPowerMax.DataBindings("Text").Parse, AddressOf powerMaximumPurchaseBinding_Parse
        AddHandler txtPowerMin.DataBindings("Text").Parse, AddressOf powerMinimumPurchaseBinding_Parse
        AddHandler txtChargeEff.DataBindings("Text").Parse, AddressOf chargingEfficiencyBinding_Parse
        AddHandler txtDischargeEff.DataBindings("Text").Parse, AddressOf dischargingEfficiencyBinding_Parse
        AddHandler txtFracChargeLost.DataBindings("Text").Parse, AddressOf energyLostBinding_Parse
        AddHandler txtMinSOC.DataBindings("Text").Parse, AddressOf minStateOfChargeBinding_Parse
        AddHandler txtPowerEnergyRatio.DataBindings("Text").Parse, AddressOf powerEnergyRatioBinding_Parse
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overridable Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The optional log is used with Merge below, so ValidateLog is called before the first
        ' field is checked.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(SetError(txtPowerFixedCost, myBattery.CheckPowerFixedCost))
        errLog.Merge(SetError(txtPowerVariableCost, myBattery.CheckPowerVariableCost))
        errLog.Merge(SetError(txtPowerMaintCost, myBattery.CheckPowerMaintCost))
        errLog.Merge(SetError(txtPowerLifetime, myBattery.CheckPowerLifetime))
        ' The min/max check concerns both capacity boxes. Its log is paired with each box's own
        ' check, so a crossed min and max marks both fields.
        Dim ckmmp As Log = myBattery.CheckPowerMinMaxPurchase
        Dim ckmnp As Log = myBattery.CheckPowerMinPurchase
        Dim ckmxp As Log = myBattery.CheckPowerMaxPurchase
        SetError(txtPowerMax, ckmxp.Merge(ckmmp))
        SetError(txtPowerMin, ckmnp.Merge(ckmmp))
        ' The three capacity logs are merged here directly instead of through the SetError results
        ' above.
        errLog.Merge(ckmmp, ckmnp, ckmxp)
        errLog.Merge(SetError(txtChargeEff, myBattery.CheckChargingEfficiency))
        errLog.Merge(SetError(txtDischargeEff, myBattery.CheckDischargingEfficiency))
        errLog.Merge(SetError(txtFracChargeLost, myBattery.CheckChargeLost))
        errLog.Merge(SetError(txtMinSOC, myBattery.CheckMinStateOfCharge))
        errLog.Merge(SetError(txtPowerEnergyRatio, myBattery.CheckPowerEnergyRatio))

        ' MustPurchase errors are shown on the require checkbox, which the designer enables only
        ' while AllowPurchase is set.
        errLog.Merge(SetError(ckbRequireBat, myBattery.CheckMustPurchase))

        Return errLog
    End Function

#Region " MSC Event-Handling "

    Protected Overrides Sub AddMSCHandlers()
        MyBase.AddMSCHandlers()
        ' myMSC can be Nothing when the form was built without a capability, so there is no
        ' battery to hook.
        If myMSC IsNot Nothing Then
            AddBatteryHandlers(myMSC.Battery)
        End If
    End Sub

    Protected Overrides Sub RemoveMSCHandlers()
        MyBase.RemoveMSCHandlers()
        If myMSC IsNot Nothing Then
            RemoveBatteryHandlers(myMSC.Battery)
        End If
    End Sub

    Protected Overridable Sub AddBatteryHandlers(ByVal p As MSCBattery)
        ' The type arguments bind the battery's affiliated value events to this form type.
        ' RemoveBatteryHandlers must use the same pair to undo them.
        AddAllAffiliatedValueEvents(Of frmMSCBatteries, MSCBattery)(p, Me)
    End Sub

    Protected Overridable Sub RemoveBatteryHandlers(ByVal p As MSCBattery)
        RemoveAllAffiliatedValueEvents(Of frmMSCBatteries, MSCBattery)(p, Me)
    End Sub

#End Region

#Region "UndoRedo"

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
    End Sub

#End Region

#Region " Parse Commands "

    Private Sub energyFixedCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("energy fixed capital cost", e, myBattery.EnergyFixedCost)
    End Sub

    Private Sub energyVariableCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("energy variable capital cost", e, myBattery.EnergyVariableCost)
    End Sub

    Private Sub energyMaintCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("energy annual maintenance cost", e, myBattery.EnergyFixedMaintenance)
    End Sub

    Private Sub energyLifetimeBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("energy lifetime", e, myBattery.EnergyLifetime)
    End Sub

    Private Sub energyMaximumPurchaseBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("maximum energy allowed", e, myBattery.EnergyMaxCapacity)
    End Sub

    Private Sub powerFixedCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        ' The text is the user-facing name of the field, worded like its label, and is passed
        ' along with the value being replaced.
        uRealBinding_Parse("upfront fixed capital cost", e, myBattery.PowerFixedCost)
    End Sub

    Private Sub powerVariableCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("upfront variable capital cost", e, myBattery.PowerVariableCost)
    End Sub

    Private Sub powerMaintCostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("annual maintenance cost", e, myBattery.PowerFixedMaintenance)
    End Sub

    Private Sub powerLifetimeBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("equipment lifetime", e, myBattery.PowerLifetime)
    End Sub

    Private Sub powerMaximumPurchaseBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("maximum capacity allowed", e, myBattery.PowerMaxCapacity)
    End Sub

    Private Sub powerMinimumPurchaseBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("minimum capacity allowed", e, myBattery.PowerMinCapacity)
    End Sub

    Private Sub chargingEfficiencyBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("charging efficiency", e, myBattery.FlowBatteryEffCharge)
    End Sub

    Private Sub dischargingEfficiencyBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("discharging efficiency", e, myBattery.FlowBatteryEffDischarge)
    End Sub

    Private Sub energyLostBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("fraction of energy lost per hour", e, myBattery.FlowBatteryEffDecay)
    End Sub

    Private Sub minStateOfChargeBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("minimum state of charge", e, myBattery.FlowBatteryMinStateOfCharge)
    End Sub

    Private Sub powerEnergyRatioBinding_Parse(sender As Object, e As System.Windows.Forms.ConvertEventArgs)
        uRealBinding_Parse("power/energy ratio", e, myBattery.PowerEnergyRatio)
    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves myBattery Nothing. The MicrogridSizingCapability property must be set before the form
    ''' loads.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' mg must not be Nothing, because its Battery is read once the designer controls exist.
    ''' </summary>
    Public Sub New(ByVal mg As MicrogridSizingCapability)
        MyBase.New(mg)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myBattery = mg.Battery
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal parent As Form)
        MyBase.New(mg, parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myBattery = mg.Battery
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(mg, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myBattery = mg.Battery
    End Sub

#End Region

End Class
