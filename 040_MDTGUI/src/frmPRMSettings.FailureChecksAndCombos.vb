' Keeps a settings form's failure-tracking check boxes in step with the grid-tied controller
' settings in myGTContSettings, shows the form's enum combo boxes by display name, and builds the
' shared column-description tables. When a box is clicked, its handler writes the flag into the
' settings. The settings' change events then run UpdateAllGridTiedFailureChecks, which rereads
' every flag and resets each box with its handler detached, so the refresh does not write back
' into the settings. MyDataTester collects validation logs and tags each one with the control to
' navigate to. SettingRowWrapper exposes one settings property through reflection as an editable
' row.
Imports System.ComponentModel
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Wizard.GUI
Imports DRANONO
Imports Common.Util

Partial Public Class frmPRMSettings
    Inherits MDTSiteForm

#Region "Properties"

    'Data sources:
    Private Shared ReadOnly EMPTY_DTANK_SRC As New BindingList(Of DieselTank)
    ''' <summary>
    ''' These are Shared, so a single empty instance of each list is used by every instance of this
    ''' form.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PTANK_SRC As New BindingList(Of PropaneTank)
    Private Shared ReadOnly EMPTY_MG_SRC As New UIDObservableKeyedBindingList(Of Model)
    ''' <summary>
    ''' The shared constructor fills this table through AddEntityColumnDescriptions with the
    ''' "microgrid" entity name.
    ''' </summary>
    Private Shared ReadOnly MG_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Each SettingRowWrapper reads and writes one named property of a settings object through
    ''' reflection.
    ''' </summary>
    Private ReadOnly _startupSettings As New BindingList(Of SettingRowWrapper)
    Private ReadOnly _mgSettings As New BindingList(Of SettingRowWrapper)
    ''' <summary>
    ''' Holds description tables keyed by grid. The 4 is only the initial capacity, so more grids
    ''' can be added.
    ''' </summary>
    Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(4)

    'Underlying entity objects: myPowerUtility (WithEvents) is declared in frmPRMSettings.ErrorsAndHandlers.vb.

    Private Sub ResetAllCheckBox()
        ' Combines eight flags into one tri-state value. Hydro is not among them. Mixed flags give
        ' Indeterminate; for example, Line true with the other seven false sets both hasTrue and
        ' hasFalse. Because every flag sets one of the two variables, the ElseIf always runs when
        ' the states are not mixed. It chooses Checked if all flags are true and Unchecked if all
        ' are false. When myGTContSettings is Nothing, the box keeps its current state.
        If myGTContSettings IsNot Nothing Then
            Dim hasTrue As Boolean = False
            Dim hasFalse As Boolean = False
            If myGTContSettings.TrackLineFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackSwitchFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackTransformerFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackSolarGeneratorFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackWindGeneratorFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackBatteryFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackUPSFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            If myGTContSettings.TrackInverterFailures Then
                hasTrue = True
            Else
                hasFalse = True
            End If
            ' The handler is detached so that this change made by code does not run
            ' ckbTrackAllFailures_CheckedChanged. It is reattached straight after.
            RemoveHandler ckbTrackAllFailures.CheckedChanged, AddressOf ckbTrackAllFailures_CheckedChanged
            If hasTrue AndAlso hasFalse Then
                ckbTrackAllFailures.CheckState = CheckState.Indeterminate
            ElseIf hasTrue OrElse hasFalse Then
                ckbTrackAllFailures.CheckState = If(hasTrue, CheckState.Checked, CheckState.Unchecked)
            End If
            AddHandler ckbTrackAllFailures.CheckedChanged, AddressOf ckbTrackAllFailures_CheckedChanged
        End If
    End Sub

    ''' <summary>
    ''' One handler serves eight per-flag change events. It passes each one to the shared entity
    ''' handler first and then refreshes all the boxes. The refresh covers the master box as well,
    ''' because one changed flag can move it between Checked, Unchecked and Indeterminate.
    ''' </summary>
    Private Sub myGTContSettings_ChangedTrackFailures(sender As GridTiedControllerSettings, args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
        Handles myGTContSettings.ChangedTrackBatteryFailures, myGTContSettings.ChangedTrackLineFailures, myGTContSettings.ChangedTrackSwitchFailures,
        myGTContSettings.ChangedTrackTransformerFailures, myGTContSettings.ChangedTrackSolarGeneratorFailures, myGTContSettings.ChangedTrackWindGeneratorFailures,
        myGTContSettings.ChangedTrackUPSFailures, myGTContSettings.ChangedTrackInverterFailures
        entity_ChangedProp_ForAll(sender, args)
        UpdateAllGridTiedFailureChecks()
    End Sub

    ''' <summary>
    ''' A cancelled change only goes to the shared cancel handler. The check boxes are not refreshed
    ''' here.
    ''' </summary>
    Private Sub myGTSettings_ChangePropertyCanceled(sender As GridTiedControllerSettings, args As ReasonedCancelEventArgs) _
        Handles myGTContSettings.ChangeTrackLineFailuresCanceled, myGTContSettings.ChangeTrackSwitchFailuresCanceled, myGTContSettings.ChangeTrackTransformerFailuresCanceled,
        myGTContSettings.ChangeTrackSolarGeneratorFailuresCanceled, myGTContSettings.ChangeTrackWindGeneratorFailuresCanceled, myGTContSettings.ChangeTrackBatteryFailuresCanceled,
        myGTContSettings.ChangeTrackUPSFailuresCanceled, myGTContSettings.ChangeTrackInverterFailuresCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' The master box is recomputed first, then each individual box. Each Update method resets one
    ''' box from the current settings.
    ''' </summary>
    Private Sub UpdateAllGridTiedFailureChecks()
        ResetAllCheckBox()
        UpdateTrackLineFailuresCheck()
        UpdateTrackSwitchFailuresCheck()
        UpdateTrackTransFailuresCheck()
        UpdateTrackSolarFailuresCheck()
        UpdateTrackWindFailuresCheck()
        UpdateTrackHydroFailuresCheck()
        UpdateTrackBatteryFailuresCheck()
        UpdateTrackUPSFailuresCheck()
        UpdateTrackInverterFailuresCheck()
    End Sub

    ''' <summary>
    ''' Detach, assign, reattach: the same pattern as every Update method below it. It keeps the
    ''' assignment from calling the setter handler, which would write the flag straight back into
    ''' the settings. Nothing settings give an unchecked box.
    ''' </summary>
    Private Sub UpdateTrackSwitchFailuresCheck()
        RemoveHandler ckbTrackSwFails.CheckedChanged, AddressOf ckbTrackSwFails_CheckedChanged
        ckbTrackSwFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackSwitchFailures)
        AddHandler ckbTrackSwFails.CheckedChanged, AddressOf ckbTrackSwFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackInverterFailuresCheck()
        RemoveHandler ckbTrackInvFails.CheckedChanged, AddressOf ckbTrackInvFails_CheckedChanged
        ckbTrackInvFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackInverterFailures)
        AddHandler ckbTrackInvFails.CheckedChanged, AddressOf ckbTrackInvFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackTransFailuresCheck()
        RemoveHandler ckbTrackTransFails.CheckedChanged, AddressOf ckbTrackTransFails_CheckedChanged
        ckbTrackTransFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackTransformerFailures)
        AddHandler ckbTrackTransFails.CheckedChanged, AddressOf ckbTrackTransFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackSolarFailuresCheck()
        RemoveHandler ckbTrackSolarFails.CheckedChanged, AddressOf ckbTrackSolarFails_CheckedChanged
        ckbTrackSolarFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackSolarGeneratorFailures)
        AddHandler ckbTrackSolarFails.CheckedChanged, AddressOf ckbTrackSolarFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackWindFailuresCheck()
        RemoveHandler ckbTrackWindFails.CheckedChanged, AddressOf ckbTrackWindFails_CheckedChanged
        ckbTrackWindFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackWindGeneratorFailures)
        AddHandler ckbTrackWindFails.CheckedChanged, AddressOf ckbTrackWindFails_CheckedChanged
    End Sub

    ''' <summary>
    ''' Hydro has its own box and refresh like the others, but ResetAllCheckBox does not count it
    ''' toward the master box.
    ''' </summary>
    Private Sub UpdateTrackHydroFailuresCheck()
        RemoveHandler ckbTrackHydroFails.CheckedChanged, AddressOf ckbTrackHydroFails_CheckedChanged
        ckbTrackHydroFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackHydroGeneratorFailures)
        AddHandler ckbTrackHydroFails.CheckedChanged, AddressOf ckbTrackHydroFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackBatteryFailuresCheck()
        RemoveHandler ckbTrackBatFails.CheckedChanged, AddressOf ckbTrackBatFails_CheckedChanged
        ckbTrackBatFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackBatteryFailures)
        AddHandler ckbTrackBatFails.CheckedChanged, AddressOf ckbTrackBatFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackUPSFailuresCheck()
        RemoveHandler ckbTrackUPSFails.CheckedChanged, AddressOf ckbTrackUPSFails_CheckedChanged
        ckbTrackUPSFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackUPSFailures)
        AddHandler ckbTrackUPSFails.CheckedChanged, AddressOf ckbTrackUPSFails_CheckedChanged
    End Sub

    Private Sub UpdateTrackLineFailuresCheck()
        RemoveHandler ckbTrackLineFails.CheckedChanged, AddressOf ckbTrackLineFails_CheckedChanged
        ckbTrackLineFails.Checked = (myGTContSettings IsNot Nothing AndAlso myGTContSettings.TrackLineFailures)
        AddHandler ckbTrackLineFails.CheckedChanged, AddressOf ckbTrackLineFails_CheckedChanged
    End Sub

    ''' <summary>
    ''' Writes the box state into the settings. If the assignment raises ChangedTrackLineFailures,
    ''' myGTContSettings_ChangedTrackFailures refreshes every box, and the detach pattern stops that
    ''' refresh from running this handler again. The other box handlers below work the same way.
    ''' </summary>
    Private Sub ckbTrackLineFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackLineFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackLineFailures = ckbTrackLineFails.Checked
        End If
    End Sub

    Private Sub ckbTrackInvFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackInvFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackInverterFailures = ckbTrackInvFails.Checked
        End If
    End Sub

    Private Sub ckbTrackTransFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackTransFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackTransformerFailures = ckbTrackTransFails.Checked
        End If
    End Sub

    Private Sub ckbTrackSwFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackSwFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackSwitchFailures = ckbTrackSwFails.Checked
        End If
    End Sub

    Private Sub ckbTrackSolarFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackSolarFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackSolarGeneratorFailures = ckbTrackSolarFails.Checked
        End If
    End Sub

    Private Sub ckbTrackWindFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackWindFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackWindGeneratorFailures = ckbTrackWindFails.Checked
        End If
    End Sub

    ''' <summary>
    ''' ChangedTrackHydroGeneratorFailures is not in the Handles list of
    ''' myGTContSettings_ChangedTrackFailures, so this change starts no refresh from there.
    ''' </summary>
    Private Sub ckbTrackHydroFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackHydroFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackHydroGeneratorFailures = ckbTrackHydroFails.Checked
        End If
    End Sub

    Private Sub ckbTrackBatFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackBatFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackBatteryFailures = ckbTrackBatFails.Checked
        End If
    End Sub

    Private Sub ckbTrackUPSFails_CheckedChanged(sender As Object, e As EventArgs) Handles ckbTrackUPSFails.CheckedChanged
        If myGTContSettings IsNot Nothing Then
            myGTContSettings.TrackUPSFailures = ckbTrackUPSFails.Checked
        End If
    End Sub

    ''' <summary>
    ''' Only the displayed text changes: the item stays the enum value, and its "Name" display value
    ''' is what the user sees.
    ''' </summary>
    Private Sub comboMGController_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboMGController.Format
        e.Value = Common.Util.UtilFuncs.GetEnumDisplayValue(DirectCast(e.Value, MicrogridControllerSettings.ControllerTypeEnum), "Name")
    End Sub

    ''' <summary>
    ''' WriteValue pushes the selection into the bound property right away instead of waiting for
    ''' the binding's normal update.
    ''' </summary>
    Private Sub comboMGController_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboMGController.SelectedValueChanged
        comboMGController.DataBindings(NameOf(comboMGController.SelectedItem)).WriteValue()
    End Sub

    Private Sub comboPFType_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboPFType.Format
        e.Value = Common.Util.UtilFuncs.GetEnumDisplayValue(DirectCast(e.Value, PRMSettings.PowerflowTypeEnum), "Name")
    End Sub

    Private Sub comboPFType_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboPFType.SelectedValueChanged
        comboPFType.DataBindings(NameOf(comboPFType.SelectedItem)).WriteValue()

        ' The value is written first so that the settings hold the new type. After that, the
        ' precision combo and its label are shown only when the type is AC; for example, choosing
        ' any non-AC type hides both.
        Dim useAccurate As Boolean = comboPFType.SelectedItem.Equals(PRMSettings.PowerflowTypeEnum.AC)
        comboPFPrec.Visible = useAccurate
        labPFPrec.Visible = useAccurate
    End Sub

    Private Sub comboPFPrec_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboPFPrec.Format
        e.Value = Common.Util.UtilFuncs.GetEnumDisplayValue(DirectCast(e.Value, PRMSettings.PowerflowPrecisionEnum), "Name")
    End Sub

    Private Sub comboPFPrec_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboPFPrec.SelectedValueChanged
        comboPFPrec.DataBindings(NameOf(comboPFPrec.SelectedItem)).WriteValue()
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once, before the class is first used. Tank tables begin with an InfiniteFuel entry, and
    ''' AddEntityColumnDescriptions then adds entries for the named entity. The two controller
    ''' tables describe the three SettingRowWrapper columns.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddEntityColumnDescriptions(MG_PROP_DESC, "microgrid")
        DT_PROP_DESC = New Dictionary(Of String, String) From {
            {"InfiniteFuel", "Whether or not to simulate this tank as though it is infinite in capacity."}
        }
        UtilFuncs.AddEntityColumnDescriptions(DT_PROP_DESC, "diesel tank")
        PT_PROP_DESC = New Dictionary(Of String, String) From {
            {"InfiniteFuel", "Whether or not to simulate this tank as though it is infinite in capacity."}
        }
        UtilFuncs.AddEntityColumnDescriptions(PT_PROP_DESC, "propane tank")
        SCS_PROP_DESC = New Dictionary(Of String, String) From {
            {NameOf(SettingRowWrapper.DisplayName), "The name of the startup controller property."},
            {NameOf(SettingRowWrapper.PropertyValue), "The current value of the startup controller property."},
            {NameOf(SettingRowWrapper.Units), "The unit of measure of the startup controller property."}
        }
        MCS_PROP_DESC = New Dictionary(Of String, String) From {
            {NameOf(SettingRowWrapper.DisplayName), "The name of the microgrid controller property."},
            {NameOf(SettingRowWrapper.PropertyValue), "The current value of the microgrid controller property."},
            {NameOf(SettingRowWrapper.Units), "The unit of measure of the microgrid controller property."}
        }
    End Sub

    ''' <summary>
    ''' Overloads without a PRMSettings argument take Driver.INSTANCE.PRMSettings. Each path either
    ''' chains to a fuller overload or calls InitializeComponent, clears the per-entity fields and
    ''' sets myPowerUtility.
    ''' </summary>
    Public Sub New()
        Me.New(Driver.INSTANCE.PRMSettings)
    End Sub

    Public Sub New(ByVal settings As PRMSettings)
        MyBase.New()

        Me.InitializeComponent()
        mySettings = settings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        ' The power utility comes from the settings' own Site and not from any Site parameter. The
        ' settings must be a SiteEntity, or DirectCast throws InvalidCastException.
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

    Public Sub New(ByVal s As Site)
        Me.New(s, Driver.INSTANCE.PRMSettings)
    End Sub

    Public Sub New(ByVal s As Site, ByVal settings As PRMSettings)
        MyBase.New(s)

        Me.InitializeComponent()
        mySettings = settings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

    ''' <summary>
    ''' Unlike its siblings, this overload does not chain. It reads Driver.INSTANCE.PRMSettings
    ''' directly and repeats the field setup.
    ''' </summary>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        Me.InitializeComponent()
        mySettings = Driver.INSTANCE.PRMSettings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form)
        Me.New(s, Driver.INSTANCE.PRMSettings, parent)
    End Sub

    Public Sub New(ByVal s As Site, ByVal settings As PRMSettings, ByVal parent As Form)
        MyBase.New(s, parent)

        Me.InitializeComponent()
        mySettings = settings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        Me.New(Driver.INSTANCE.PRMSettings, parent, utils)
    End Sub

    Public Sub New(ByVal settings As PRMSettings, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        Me.InitializeComponent()
        mySettings = settings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)
        Me.New(s, Driver.INSTANCE.PRMSettings, parent, utils)
    End Sub

    Public Sub New(ByVal s As Site, ByVal settings As PRMSettings, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)

        Me.InitializeComponent()
        mySettings = settings
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing
        myGTContSettings = Nothing
        myPowerUtility = DirectCast(mySettings, SiteEntity).Site.PowerUtility
    End Sub

#End Region

#Region "Nested Classes"

    ''' <summary>
    ''' Validates a PRMSettings instance for the wizard. The tree tests go through ErrorTest, and
    ''' the Test overloads check single grid rows.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _settings As PRMSettings

        ''' <summary>
        ''' Checks the settings that were captured at construction and ignores mgr.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _settings)
        End Function

        ''' <summary>
        ''' Runs each check in a fixed order, passing Nothing as the incoming log. UpdateUserData
        ''' pairs each resulting log with a control name and a navigation index of 0, so the wizard
        ''' can take the user to that control. The log is then merged into errLog.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, settings As PRMSettings) As Log
            Dim errLog As New Log()

            Dim simYrsLog As Log = settings.CheckSimulationYears(Nothing)
            Dim simYrsNav As New UtilFuncs.TextBoxNavigation(0)
            UpdateUserData(simYrsLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtSimYrs", simYrsNav))
            errLog.Merge(New Log() {simYrsLog})

            Dim tmpLog As Log = settings.CheckPowerflowType(Nothing)
            Dim ctrlNav As New UtilFuncs.ControlNavigation(0)
            UpdateUserData(tmpLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("comboPFType", ctrlNav))
            errLog.Merge(New Log() {tmpLog})

            tmpLog = settings.CheckUseReliability(Nothing)
            ctrlNav = New UtilFuncs.ControlNavigation(0)
            UpdateUserData(tmpLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("ckbUseReliability", ctrlNav))
            errLog.Merge(New Log() {tmpLog})

            tmpLog = settings.CheckUseFragility(Nothing)
            ctrlNav = New UtilFuncs.ControlNavigation(0)
            UpdateUserData(tmpLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("ckbUseFragility", ctrlNav))
            errLog.Merge(New Log() {tmpLog})

            ' Diesel checks for every microgrid come first, then the propane loop below. All
            ' diesel results point to the same gridDieselTanks control, whichever microgrid
            ' produced them.
            For Each mgSets As PRMMicrogridSettings In settings.MicrogridSettings
                Dim dieselLog As Log = mgSets.CheckUseInfiniteDieselFuelSettings(CType(Nothing, Log))
                Dim dieselNav As New UtilFuncs.ControlNavigation(0)
                UpdateUserData(dieselLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridDieselTanks", dieselNav))
                errLog.Merge(New Log() {dieselLog})
            Next

            ' The propane results likewise all point to gridPropaneTanks.
            For Each mgSets As PRMMicrogridSettings In settings.MicrogridSettings
                Dim propaneLog As Log = mgSets.CheckUseInfinitePropaneSettings(CType(Nothing, Log))
                Dim propaneNav As New UtilFuncs.ControlNavigation(0)
                UpdateUserData(propaneLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridPropaneTanks", propaneNav))
                errLog.Merge(New Log() {propaneLog})
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' Delegates to the wrapper's own tester. This overload is Shared and needs no captured
        ''' settings.
        ''' </summary>
        Public Shared Function Test(wrapper As SettingRowWrapper) As Log
            Return wrapper.Test()
        End Function

        ''' <summary>
        ''' Finds the tank's microgrid settings through the tank's Microgrid. The tank must be a
        ''' MicrogridNodeEntity, or DirectCast throws. PropaneTank works the same way below.
        ''' </summary>
        Public Function Test(dt As DieselTank) As Log
            Return _settings.MicrogridSettings(DirectCast(dt, MicrogridNodeEntity).Microgrid).CheckUseInfiniteDieselFuelSettings(dt, Nothing)
        End Function

        Public Function Test(pt As PropaneTank) As Log
            Return _settings.MicrogridSettings(DirectCast(pt, MicrogridNodeEntity).Microgrid).CheckUseInfinitePropaneSettings(pt, Nothing)
        End Function

        ''' <summary>
        ''' Checks whether the microgrid's settings can be used, looking them up by the microgrid
        ''' itself.
        ''' </summary>
        Public Function Test(mg As Microgrid) As Log
            Return _settings.MicrogridSettings(mg).VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' This overload goes through TaskTest, which returns a new, empty Log for any entry and
        ''' driver.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return New Log()
        End Function

        Public Sub New(settings As PRMSettings)
            _settings = settings
        End Sub
    End Class

    ''' <summary>
    ''' Lets a grid show and edit one named property of a settings object. It adds display text and
    ''' units, and a tester delegate for validation.
    ''' </summary>
    Public Class SettingRowWrapper
        Private ReadOnly _propInfo As PropertyInfo
        Private ReadOnly _tester As Func(Of Log, Log)
        Private ReadOnly _settings As Object

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Units As String
        Public ReadOnly Property DisplayFormat As String

        ''' <summary>
        ''' The getter returns the live value through reflection, so the row always shows the
        ''' property's current value.
        ''' </summary>
        Public Property PropertyValue As Object
            Get
                Return _propInfo.GetValue(_settings)
            End Get
            Set(value As Object)
                ' The setter writes only a Double. Nothing stores 0. Text such as "2.5" is parsed
                ' with Double.TryParse under the current culture and stores 2.5. Unparsable text
                ' such as "abc" leaves the property unchanged. The target property must accept a
                ' Double, or SetValue throws.
                Dim dblValue As Double = 0
                If value Is Nothing OrElse Double.TryParse(value.ToString(), dblValue) Then
                    _propInfo.SetValue(_settings, dblValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The tester gets Nothing as its log argument, the same convention the Check calls in
        ''' ErrorTest use.
        ''' </summary>
        Public Function Test() As Log
            Return _tester.Invoke(Nothing)
        End Function

        Public Sub New(dispName As String, units As String, [property] As String, tester As Func(Of Log, Log), settings As Object, Optional format As String = "")
            _DisplayName = dispName
            _Units = units
            _tester = tester
            _settings = settings
            ' The lookup asks for a property with no index parameters, by exact name. If none
            ' matches, _propInfo is Nothing, and any later PropertyValue access throws.
            _propInfo = settings.GetType().GetProperty([property], Type.EmptyTypes)
            _DisplayFormat = format
        End Sub
    End Class

#End Region

End Class
