' Edits the solar generator settings of a microgrid sizing capability: fixed, variable and
' maintenance costs, lifetime, minimum and maximum capacity, the required-purchase flag and the
' solar resource. Assigning MicrogridSizingCapability stores its SolarGenerator in
' mySolarGenerator and points the binding source at it; the constructors that take a capability
' store the generator only. OnLoad then rebinds the source and wires revert and parse handlers for
' each bound text box. Parse handlers convert typed text into the generator's quantities, and
' UpdateFieldErrorIndicators runs the generator's checks and marks each control. The nested
' MyDataTester runs the same checks for wizard tree entries without the form, pairing each result
' with a control name.
Imports MDT.MicrogridSizingCapability
Imports Common.Entities
Imports Common.Graphs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Units
Imports Common.Wizard.GUI
Imports Common.GUI
Imports Common.Undoing
Imports Common.Util

Public Class frmMSCSolarGenerators
    Inherits MDTMSCForm

#Region "Fields"

    ''' <summary>
    ''' Shared message managers using an OK-button style and a 500 by 125 size, one carrying the
    ''' text "Deletion Failed" and the other "Addition Failed".
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Contains and manages all <see cref="MSCSolarGenerator"/> displayed in this form. 
    ''' </summary>
    Private WithEvents mySolarGenerator As MSCSolarGenerator

    ''' <summary>
    ''' Form to select a solar resource for this solar technology
    ''' </summary>
    Private ReadOnly _solarResourceSelector As ucSolarResourceSelector = New ucSolarResourceSelector()

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' Provides access to the underlying <see cref="MicrogridSizingCapability"/> object. 
    ''' Overrides the method in <see cref="MDTMSCForm"/>, maintaining a private variable 
    ''' to provide direct easy access in this class. 
    ''' </summary>
    Public Overrides Property MicrogridSizingCapability As MicrogridSizingCapability
        Get
            ' Only the setter adds behaviour; the getter returns the base value unchanged.
            Return MyBase.MicrogridSizingCapability
        End Get
        Set(ByVal value As MicrogridSizingCapability)
            ' The value must not be Nothing, since its SolarGenerator is read at once. The field
            ' and binding source are updated before the base setter runs, so code reached from the
            ' base setter sees the new generator here.
            mySolarGenerator = value.SolarGenerator
            MSCSolarGeneratorBindingSource.DataSource = value.SolarGenerator
            MyBase.MicrogridSizingCapability = value
        End Set
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Exposes the private tester to wizard code through the IWizardGridEntryTester interface,
    ''' bound to the given capability.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal mg As MicrogridSizingCapability) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' The base indicators are updated first, and the same log is then passed on for the
    ''' field-level checks.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'Properly initialize the data sources for all the controls in this form. 
        UtilFuncs.ConvertCheckStateBindings(ckbRequireInvest, cbUseInvestments)
        ' Rebinding here covers the constructors that set mySolarGenerator without touching the
        ' binding source.
        MSCSolarGeneratorBindingSource.DataSource = mySolarGenerator

        'Set our solar resource selector form to be a drop down form. 
        cddcSolarInsolation.DropDownForm = _solarResourceSelector

        ' Register the textbox data validators.
        AddHandler Me.txtFixedCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtVariableCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtMaintCost.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtLifetime.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtCapMax.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtCapMin.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        ' Each of the six bound boxes gets a KeyUp handler above and a Validated handler here; a
        ' new bound box needs both, plus a Parse handler below.
        AddHandler Me.txtFixedCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtVariableCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtMaintCost.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtLifetime.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtCapMax.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtCapMin.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        ' Register the textbox value parsers.
        AddHandler Me.txtFixedCost.DataBindings("Text").Parse, AddressOf Me.fixedCostBinding_Parse
        ' Each box must already have a Text binding; if the lookup finds none it yields Nothing
        ' and adding the Parse handler throws.
        AddHandler Me.txtVariableCost.DataBindings("Text").Parse, AddressOf Me.variableCostBinding_Parse
        AddHandler Me.txtMaintCost.DataBindings("Text").Parse, AddressOf Me.maintCostBinding_Parse
        AddHandler Me.txtLifetime.DataBindings("Text").Parse, AddressOf Me.lifetimeBinding_Parse
        AddHandler Me.txtCapMax.DataBindings("Text").Parse, AddressOf Me.maximumPurchaseBinding_Parse
        AddHandler Me.txtCapMin.DataBindings("Text").Parse, AddressOf Me.minimumPurchaseBinding_Parse

        ' Shows the generator's current solar resource in the drop-down as soon as the form loads.
        SetSolarResourceText()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The selector is created by this form's field and used as its drop-down, so it is closed
        ' together with the form.
        _solarResourceSelector.Close()
    End Sub

    ''' <summary>
    ''' Runs each generator check, shows its messages on the matching control and gathers the
    ''' results into errLog, which is returned.
    ''' </summary>
    Protected Overridable Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(SetError(txtFixedCost, mySolarGenerator.CheckFixedCost))
        errLog.Merge(SetError(txtVariableCost, mySolarGenerator.CheckVariableCost))
        errLog.Merge(SetError(txtMaintCost, mySolarGenerator.CheckMaintCost))
        errLog.Merge(SetError(txtLifetime, mySolarGenerator.CheckLifetime))

        ' Get independent logs for the max and min purchase checks.
        Dim maxMinCheck = mySolarGenerator.CheckMinMaxPurchase()
        ' Consistency between the minimum and maximum capacity is checked separately from each
        ' bound on its own.
        Dim minCheck = mySolarGenerator.CheckMinPurchase()
        Dim maxCheck = mySolarGenerator.CheckMaxPurchase()
        ' Mutate the max and min purchase logs with warnings from the max/min consistency check.
        SetError(txtCapMax, maxCheck.Merge({maxMinCheck}))
        SetError(txtCapMin, minCheck.Merge({maxMinCheck}))

        ' The three capacity logs are merged here rather than through SetError's return value, so
        ' the caller's log still receives them.
        errLog.Merge({maxMinCheck, minCheck, maxCheck})

        ' The required-purchase check is shown on the checkbox rather than on a text box.
        errLog.Merge(SetError(ckbRequireInvest, mySolarGenerator.CheckMustPurchase))

        Return errLog
    End Function

    ''' <summary>
    ''' Base handlers are removed first, then the generator's; AddMSCHandlers mirrors this order so
    ''' the two stay symmetric.
    ''' </summary>
    Protected Overrides Sub RemoveMSCHandlers()
        MyBase.RemoveMSCHandlers()
        RemoveSolarGeneratorHandlers()
    End Sub

    Protected Overrides Sub AddMSCHandlers()
        MyBase.AddMSCHandlers()
        AddSolarGeneratorHandlers()
    End Sub

    Protected Overridable Sub AddSolarGeneratorHandlers()
        ' With no generator assigned there is nothing to subscribe to, so the call is skipped
        ' rather than passed Nothing.
        If mySolarGenerator IsNot Nothing Then
            UtilFuncs.AddAllAffiliatedValueEvents(Of frmMSCSolarGenerators, MSCSolarGenerator)(mySolarGenerator, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveSolarGeneratorHandlers()
        If mySolarGenerator IsNot Nothing Then
            UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmMSCSolarGenerators, MSCSolarGenerator)(mySolarGenerator, Me)
        End If
    End Sub

    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
    End Sub

    ''' <summary>
    ''' Each parse handler passes a readable field name, the binding's ConvertEventArgs and the
    ''' generator's current quantity for that field to the shared parser.
    ''' </summary>
    Private Sub fixedCostBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("upfront fixed capital cost", e, mySolarGenerator.FixedCost)
    End Sub

    Private Sub variableCostBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("upfront variable capital cost", e, mySolarGenerator.VariableCost)
    End Sub

    Private Sub maintCostBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("annual maintenance cost", e, mySolarGenerator.FixedMaintenance)
    End Sub

    Private Sub lifetimeBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("equipment lifetime", e, mySolarGenerator.Lifetime)
    End Sub

    Private Sub maximumPurchaseBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("maximum capacity allowed", e, mySolarGenerator.MaxCapacity)
    End Sub

    Private Sub minimumPurchaseBinding_Parse(ByVal sender As Object, ByVal e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("minimum capacity allowed", e, mySolarGenerator.MinCapacity)
    End Sub


    ''' <summary>
    ''' The selection is written to the generator only when one is assigned; otherwise it is dropped
    ''' and the displayed text is left as it was.
    ''' </summary>
    Private Sub cddcsolarInsolation_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSolarInsolation.DropDownClosed
        If mySolarGenerator IsNot Nothing Then
            mySolarGenerator.SolarResource = _solarResourceSelector.SelectedSolarResource

            SetSolarResourceText()
        End If
    End Sub

    ''' <summary>
    ''' The null-conditional reads mean that with no generator, or a generator without a resource,
    ''' both Value and Text are set to Nothing.
    ''' </summary>
    Private Sub SetSolarResourceText()
        Dim res = mySolarGenerator?.SolarResource
        cddcSolarInsolation.Value = res
        cddcSolarInsolation.Text = res?.StringID
    End Sub

#End Region 'Methods

#Region "Constructors"

    ''' <summary>
    ''' mySolarGenerator stays Nothing until the MicrogridSizingCapability property is assigned.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' mg must not be Nothing; only the field is set here, and the binding source is attached in
    ''' OnLoad.
    ''' </summary>
    Public Sub New(ByVal mg As MicrogridSizingCapability)
        MyBase.New(mg)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mySolarGenerator = mg.SolarGenerator
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability,
                   ByVal parent As Form)
        MyBase.New(mg, parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mySolarGenerator = mg.SolarGenerator
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability,
                   ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(mg, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mySolarGenerator = mg.SolarGenerator
    End Sub

#End Region 'Constructors

#Region "Nested type: MyDataTester"

    ''' <summary>
    ''' Checks a capability's solar generator for wizard tree entries, using the same checks as the
    ''' form but with no controls.
    ''' </summary>
    Private Class MyDataTester

        Inherits DataTester

        Private ReadOnly _mg As MicrogridSizingCapability

        ''' <summary>
        ''' The overload taking a tree manager runs the full field error checks against the
        ''' capability held since construction.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg.SolarGenerator)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry,
                                         solarGenerator As MSCSolarGenerator) As Log
            Dim logg As New Log
            ' A single navigation object with argument 0 is shared by every entry below.
            Dim txtboxnav = New UtilFuncs.TextBoxNavigation(0)
            Dim fixed = solarGenerator.CheckFixedCost()
            Dim var = solarGenerator.CheckVariableCost()
            Dim maint = solarGenerator.CheckMaintCost()
            Dim life = solarGenerator.CheckLifetime()
            Dim maxCap = solarGenerator.CheckMaxPurchase()
            Dim minCap = solarGenerator.CheckMinPurchase()
            Dim minMax = solarGenerator.CheckMinMaxPurchase()
            Dim hasSolarResource = solarGenerator.CheckHasSolarResource()
            ' Each check result is passed to UpdateUserData with the entry and the name of the
            ' form control it concerns, paired with the shared navigation.
            UpdateUserData(fixed, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtFixedCost", txtboxnav))
            UpdateUserData(var, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtVariableCost", txtboxnav))
            UpdateUserData(maint, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtMaintCost", txtboxnav))
            UpdateUserData(life, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtLifetime", txtboxnav))
            UpdateUserData(maxCap, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCapitalMax", txtboxnav))
            UpdateUserData(maxCap, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCapMax", txtboxnav))
            UpdateUserData(minCap, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCapMin", txtboxnav))
            UpdateUserData(minMax, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCapMin", txtboxnav))
            UpdateUserData(hasSolarResource, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtSolarResource", txtboxnav))

            ' The returned log holds the results of all eight checks, including whether a solar
            ' resource is set.
            Return logg.Merge({fixed, var, maint, life, maxCap, minCap, minMax, hasSolarResource})
        End Function

        ''' <summary>
        ''' Delegates entirely to the generator's own VerifyUsability check.
        ''' </summary>
        Public Shared Function Test(p As MSCSolarGenerator) As Log
            Return p.VerifyUsability()
        End Function

        ''' <summary>
        ''' The overload without a tree manager goes to TaskTest, which returns a new, empty Log for
        ''' the capability.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry,
                                        msc As MicrogridSizingCapability) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Reports to-do items found in the generator's notes, passing Nothing and True to
        ''' CheckNotesForToDos.
        ''' </summary>
        Public Shared Function TaskTest(p As MSCSolarGenerator) As Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' Keeps the capability so that both TestEntry overloads can reach its SolarGenerator
        ''' later.
        ''' </summary>
        Public Sub New(ByVal mg As MicrogridSizingCapability)
            _mg = mg
        End Sub

    End Class

#End Region 'Nested type: MyDataTester

End Class
