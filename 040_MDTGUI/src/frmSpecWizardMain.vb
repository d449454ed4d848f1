' Sets up a specifications wizard that lists equipment and load-tier input forms in a tree grid
' and opens the form tied to whichever entry is selected. LoadInputGridItems builds the grid. A
' running order value is threaded through successive AddRemoveEntryIf calls, so entries appear in
' the sequence they are added. OnChangedInputWizardEntry then reacts to a selection by building a
' SubformUtilities from this form's undo stack and the shared change saver and detector. It hands
' that object and this form to ShowForm. On load, the title gains the database version reported by
' Driver.INSTANCE.
Imports Common.Events
Imports Common.Wizard.GUI
Public Class frmSpecWizardMain
    Inherits frmWizardBase

    ''' <summary>
    ''' These fields hold the grid entries that LoadInputGridItems passes to
    ''' wgInput.AddRemoveEntryIf, one field per input form or header row.
    ''' </summary>
    Private _equipSpecEnt As WizardTreeEntry
    Private _lineSpecEnt As WizardTreeEntry
    Private _swSpecEnt As WizardTreeEntry
    Private _dgSpecEnt As WizardTreeEntry
    Private _dtSpecEnt As WizardTreeEntry
    Private _pgSpecEnt As WizardTreeEntry
    Private _ptSpecEnt As WizardTreeEntry
    Private _ngSpecEnt As WizardTreeEntry
    Private _wgSpecEnt As WizardTreeEntry
    Private _hgSpecEnt As WizardTreeEntry
    Private _sgSpecEnt As WizardTreeEntry
    Private _batSpecEnt As WizardTreeEntry
    Private _invSpecEnt As WizardTreeEntry
    Private _upsSpecEnt As WizardTreeEntry
    Private _transSpecEnt As WizardTreeEntry
    Private _ltHeaderEnt As WizardTreeEntry
    Private _loadTierEnt As WizardTreeEntry
    Private _wpSpecEnt As WizardTreeEntry
    Private _wvSpecEnt As WizardTreeEntry
    Private _wtSpecEnt As WizardTreeEntry
    Private _wPipeSpecEnt As WizardTreeEntry

    ''' <summary>
    ''' Runs every time the form loads
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The base load runs first, so the tooltip and title changes below overwrite whatever the
        ' base form set up.
        MyBase.OnLoad(e)
        ' The save button on this wizard is labelled as saving specifications only, so users know
        ' load data elsewhere is not included.
        Me.tsbFileSave.ToolTipText = "Save Specifications Only"

        'Add DBVersion to the form title
        Me.Text = Me.Text & " (DB Version " & Driver.INSTANCE.DBVersion.ToString & ")"


    End Sub


    '******************************************************************************************************************
    ' INPUT MANAGEMENT ************************************************************************************************
    '******************************************************************************************************************

    ''' <summary>
    ''' One of the requirements of the base form WizardBase, this is the method that is called
    ''' when a new wizard grid entry is selected.  This method takes the new selected entry
    ''' and shows the form associated with the entry.
    ''' </summary>
    Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As ModifiedValueEventArgs(Of WizardTreeEntry))
        ' The base handler runs before the subform is shown, so any base bookkeeping for the
        ' selection change is done first.
        MyBase.OnChangedInputWizardEntry(wizGrid, e)

        'Check that there is a new value
        If e.NewValue IsNot Nothing Then
            ' A fresh SubformUtilities is built for each selection. It is given this form's
            ' myUndoStack plus the shared Utilities.ChangeSaver and ChangeDetector, so edits made
            ' in the opened subform land in the same undo history and change tracking as the
            ' wizard.
            Dim subUtils As New SubformUtilities(myUndoStack, Utilities.ChangeSaver, Utilities.ChangeDetector)
            ' The object array passes this wizard and the new utilities to ShowForm along with the
            ' selected entry. The form to open is identified by the type string stored on that
            ' entry in LoadInputGridItems.
            ShowForm(wizGrid, e.NewValue, New Object() {Me, subUtils})
        End If
    End Sub


    ''' <summary>
    ''' Populates the input grid with the list of input forms which are maintained by this form.
    ''' </summary>
    Protected Overrides Sub LoadInputGridItems()
        ' Base grid items are loaded before the specification entries, and order restarts at 0 for
        ' them.
        MyBase.LoadInputGridItems()

        ' Each AddRemoveEntryIf call takes the current order and returns the next one. Reassigning
        ' it after every call keeps the entries in call sequence: Equipment Specifications first,
        ' then the fourteen spec forms, then the load-tier header and Load Tiers.
        Dim order As Integer = 0

        'Add Equipment Specifications
        order = wgInput.AddRemoveEntryIf(True, _equipSpecEnt, "Equipment Specifications", 0, order)

        'Add Line Specifications
        order = wgInput.AddRemoveEntryIf(True, _lineSpecEnt, "Line Specifications", 1, order, _
                                         GetType(frmLineSpecs).ToString + ";" + GetType(frmLineSpecs).Assembly.GetName.Name, _
                                         frmLineSpecs.CreateDataTester)

        'Add Switch Specifications
        order = wgInput.AddRemoveEntryIf(True, _swSpecEnt, "Switch Specifications", 1, order, _
                                         GetType(frmSwitchSpecs).ToString + ";" + GetType(frmSwitchSpecs).Assembly.GetName.Name, _
                                         frmSwitchSpecs.CreateDataTester)
        'Add Diesel Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _dgSpecEnt, "Diesel Generator Specifications", 1, order, _
                                         GetType(frmDieselGenSpecs).ToString + ";" + GetType(frmDieselGenSpecs).Assembly.GetName.Name, _
                                         frmDieselGenSpecs.CreateDataTester)
        'Add Diesel Tank Specifications
        order = wgInput.AddRemoveEntryIf(True, _dtSpecEnt, "Diesel Tank Specifications", 1, order, _
                                        GetType(frmDieselTankSpecs).ToString + ";" + GetType(frmDieselTankSpecs).Assembly.GetName.Name, _
                                        frmDieselTankSpecs.CreateDataTester)
        'Add Natural Gas Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _ngSpecEnt, "Natural Gas Generator Specifications", 1, order, _
                                        GetType(frmNatGasGenSpecs).ToString + ";" + GetType(frmNatGasGenSpecs).Assembly.GetName.Name, _
                                        frmNatGasGenSpecs.CreateDataTester)
        'Add Propane Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _pgSpecEnt, "Propane Generator Specifications", 1, order, _
                                        GetType(frmPropaneGenSpecs).ToString + ";" + GetType(frmPropaneGenSpecs).Assembly.GetName.Name, _
                                        frmPropaneGenSpecs.CreateDataTester)
        'Add Propane Tank Specifications
        order = wgInput.AddRemoveEntryIf(True, _ptSpecEnt, "Propane Tank Specifications", 1, order, _
                                        GetType(frmPropaneTankSpecs).ToString + ";" + GetType(frmPropaneTankSpecs).Assembly.GetName.Name, _
                                        frmPropaneTankSpecs.CreateDataTester)
        'Add Solar Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _sgSpecEnt, "Solar Generator Specifications", 1, order, _
                                        GetType(frmSolarGenSpecs).ToString + ";" + GetType(frmSolarGenSpecs).Assembly.GetName.Name, _
                                        frmSolarGenSpecs.CreateDataTester)
        'Add Wind Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _wgSpecEnt, "Wind Generator Specifications", 1, order, _
                                        GetType(frmWindGenSpecs).ToString + ";" + GetType(frmWindGenSpecs).Assembly.GetName.Name, _
                                        frmWindGenSpecs.CreateDataTester)
        'Add Hydro Generator Specifications
        order = wgInput.AddRemoveEntryIf(True, _hgSpecEnt, "Hydro Generator Specifications", 1, order, _
                                        GetType(frmHydroGenSpecs).ToString + ";" + GetType(frmHydroGenSpecs).Assembly.GetName.Name, _
                                        frmHydroGenSpecs.CreateDataTester)
        'Add Battery Specifications
        order = wgInput.AddRemoveEntryIf(True, _batSpecEnt, "Battery Specifications", 1, order, _
                                        GetType(frmBatterySpecs).ToString + ";" + GetType(frmBatterySpecs).Assembly.GetName.Name, _
                                        frmBatterySpecs.CreateDataTester)
        'Add UPS Specifications
        order = wgInput.AddRemoveEntryIf(True, _upsSpecEnt, "Uninterruptible Power Supply Specifications", 1, order, _
                                        GetType(frmUPSSpecs).ToString + ";" + GetType(frmUPSSpecs).Assembly.GetName.Name, _
                                        frmUPSSpecs.CreateDataTester)
        'Add Inverter Specifications
        order = wgInput.AddRemoveEntryIf(True, _invSpecEnt, "Inverter Specifications", 1, order, _
                                        GetType(frmInverterSpecs).ToString + ";" + GetType(frmInverterSpecs).Assembly.GetName.Name, _
                                        frmInverterSpecs.CreateDataTester)
        'Add Transformer Specifications
        order = wgInput.AddRemoveEntryIf(True, _transSpecEnt, "Transformer Specifications", 1, order, _
                                        GetType(frmTransformerSpecs).ToString + ";" + GetType(frmTransformerSpecs).Assembly.GetName.Name, _
                                        frmTransformerSpecs.CreateDataTester)

        'Add System Load Tiers
        order = wgInput.AddRemoveEntryIf(True, _ltHeaderEnt, "System Load Tiers", 0, order)

        'Add Load Tiers
        order = wgInput.AddRemoveEntryIf(True, _loadTierEnt, "Load Tiers", 1, order, _
                                         GetType(frmLoadTiers).ToString + ";" + GetType(frmLoadTiers).Assembly.GetName.Name, _
                                         frmLoadTiers.CreateDataTester)

    End Sub

#Region "Constructor"

    ''' <summary>
    ''' The SubformUtilities passed in goes to the base wizard before the designer controls are
    ''' created by InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal utils As SubformUtilities)
        MyBase.New(utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

End Class
