' Builds the main toolkit form: a shared constructor sets up the message dialogs every instance
' reuses, registers the log entries of the fuel, shortage, reserve and cost constraints, and wraps
' the solver's evaluator in a PRM.Evaluator. The instance constructor fills its collections, menu
' items and tabs before InitializeComponent, then sets up file handling, saving and change
' detection. ManageUnresolvedSpecifications lets the user install missing or update differing
' specifications, gathering failures through handlers attached only for that step. Also here are
' handlers for added water networks and drag hovering, plus the nested types that run records use
' to show progress-chart proxies in a grid.
#Region "Option Statements"

Option Explicit On
Option Strict Off

#End Region 'Option Statements

#Region "Imports Statements"

#Region "Standard .NET Imports"

Imports System.Reflection
Imports System.Resources
Imports System.Threading

#End Region 'Standard .NET Imports

#Region "3rd Party Imports"

Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports Northwoods.Go

#End Region '3rd Party Imports

#Region "CORE Imports"

Imports Common.Application.GUI
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI
Imports Common.Events
Imports Common.Util
Imports Common.Exceptions

#End Region 'CORE Imports

#Region "MDT_PRM Imports"

Imports MDT.PRM

#End Region 'MDT_PRM Imports

#End Region 'Imports Statements

''' <summary>Contains the application-specific logic and GUI for the Microgrid Design Toolkit (MDT).</summary>
''' <remarks></remarks>
Partial Public Class frmMDT
  Inherits frmNavBaseWithTasks

  ''' <summary>
  ''' The static constructor
  ''' </summary>
  Shared Sub New()
      ' The provider is created first because most managers below take it in their constructors
      ' and the end of this constructor hands it to further managers.
      PROTO_PROVIDER = New LogEntryPrototypeProvider()
      ' Every manager is Shared, so one dialog object of each kind serves every form instance;
      ' most pass Nothing as their log and receive one when shown, as MMSpecInstallFailed does in
      ' ManageUnresolvedSpecifications.
      MMSaveFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "File Save Messages")
      MMExportFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "File Export Messages")
      MMSpaceDetails = New GraphicalTextMessageManager(GraphicalMessageManager.Style.OK, String.Empty, New Size(600, 800), False, "Design Space Details")
      MMOpenFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "File Open Messages")
      ' YES_NO style gives the user a choice of saving pending changes before a run starts.
      MMSaveBeforeRun = New GraphicalTextMessageManager(GraphicalMessageManager.Style.YES_NO, "There are unsaved changes. Would you like to save them before running?", New Size(400, 50), True, "MDT - Unsaved Changes")
      MMSolverErrors = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "Solver Errors Encountered")
      MMMSCUnsupported = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "Unsupported Feature Encountered")
      MMSolverBusy = New GraphicalTextMessageManager(GraphicalMessageManager.Style.OK, "The solver thread is busy. Please wait for the currently running solver to complete before starting another.", New Size(400, 50), True, "Solver is Busy")
      ' Unlike the plain error dialogs, this one is YES_NO and carries fixed heading text above
      ' the reported validation logs.
      MMInputCheckFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(500, 500), Nothing, "The following information was reported when validating the input:", String.Empty, 250, True, False, "Input Validation Failed")
      ' This is the only manager here built with a ready-made warning log, so its text is fixed
      ' for the life of the process.
      MMChangesIgnored = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100), New Log(LogCategories.Warning, "This capability is strictly for viewing the input of the chosen results.  Any changes made will not be stored/propagated back to the results."), "", "", 250, True, False, "Changes Do Not Propagate")
      ' Built without a log; its recommendation text is attached at the end of this constructor.
      MMSetStoredDiscards = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(500, 200), Nothing, "Storing Discards:", "Would you like the MDT to change the setting for you now?", 250, True, False, "Input Recommendation")
      MMInvalidRename = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100), Nothing, "", "", 250, True, False, "Rename Failed?")
      MMAddSRIFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(400, 100), Nothing, "", "", -1, True, False, "Add Results Failed")
      MMOpenExcelFile = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(500, 100), Nothing, "", "", 1, True, False, "Open Resulting Excel File")
      MMImporterInput = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 275), Nothing, "", "", 250, False, False, "Import Input Request")
      MMImporterInputLogless = New GraphicalTextMessageManager(GraphicalMessageManager.Style.OK, "", New Size(500, 75), False, "Import Input Request")
      MMSpecInstallFailed = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 275), Nothing, "", "", 250, False, False, "Specification Install Issues")

      ' Sets, once for the process, the contact text that application error reporting shows.
      ApplicationError.ContactInfo = "Alex Sample, Ph.D (asample@lab.example)"


      ' Diagram images are looked up through the MDT.Resources set in this assembly.
      GoImage.DefaultResourceManager = New ResourceManager("MDT.Resources", Assembly.GetExecutingAssembly())

      'most testing of errors should be done during test construction, not start up, so dont worry about needing interfaces for different assemblies
      Try
          ' Registration sits inside the Try so that any failure here, or in the evaluator swap
          ' below, ends startup through KillFromStartup rather than leaving a half-configured
          ' application.
          PRM.DieselEfficiencyConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.DieselUtilizationConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.PropaneEfficiencyConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.PropaneUtilizationConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.NaturalGasEfficiencyConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.NaturalGasUtilizationConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.DieselFuelCostConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.PropaneFuelCostConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.NaturalGasFuelCostConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.TotalFuelCostConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.DieselFuelConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.PropaneFuelConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.NaturalGasFuelConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.MagOfLNSConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.FreqOfLNSConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.AverageSpinningReserveConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.FossilOffTimePercentageConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.MicrogridOperationalCostConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          PRM.MissionAvailabilityConstraint.RegisterAllLogEntries(Driver.LogEntryRegistry)
          With Driver.INSTANCE.Solver
              ' TryCast gives Nothing when the current evaluator is not already a PRM.Evaluator,
              ' which is the only case that gets replaced.
              Dim PRMEval = TryCast(.Evaluator, PRM.Evaluator)
              ' Captured before the swap: if the solver had no unsaved changes beforehand, it is
              ' marked serialized again, so installing the evaluator alone does not look like a
              ' user edit.
              Dim wasSerialChanged = Driver.INSTANCE.HasUnserializedSolverChanges()
              If PRMEval Is Nothing Then
                  ' The existing evaluator is wrapped when it is a DRANONO.SOSEvaluator; otherwise
                  ' TryCast passes Nothing to the new PRM.Evaluator.
                  .Evaluator = New PRM.Evaluator(TryCast(.Evaluator, DRANONO.SOSEvaluator), False)
                  If Not wasSerialChanged Then Driver.INSTANCE.MarkSolverSerialized()
              End If
          End With
      Catch ex As Exception
          ' The full exception message, inner details included, is placed between the fixed
          ' startup text so the user sees why the application is exiting.
          Dim errlog = MDT.UtilFuncs.MakeErrorLog("A fatal exception was caught during application startup.  The reported error is " & vbNewLine + vbNewLine + Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) + vbNewLine + vbNewLine + "The application cannot proceed and will now exit.")
          KillFromStartup("Exception Occurred During Startup", errlog)
      End Try

      ' These managers are not built in this constructor; they are pointed at the same provider so
      ' all dialogs draw on one set of log prototypes.
      MMPropChangeCanceled.PrototypeProvider = PROTO_PROVIDER
      MMPropChangeCheck.PrototypeProvider = PROTO_PROVIDER

      MMAddSRIFailed.PrototypeProvider = PROTO_PROVIDER
      frmMainNav.MMWizLogMsg.PrototypeProvider = PROTO_PROVIDER

      ' The recommendation text is set once here, while the dialog itself stays a YES_NO prompt.
      MMSetStoredDiscards.Log = New Log(LogCategories.Recommendation, "Based on the size of your search space, it is recommended that you check the box to " _
          & """Store all Generated Designs Internally"" under the solver settings.  This will prevent re-evaluation of microgrid configurations should the" _
          & " solver re-create some of them more than once.")
  End Sub

#Region "Constructor(s)"

  ''' <summary>Standard class constructor.</summary>
  Public Sub New()
      ' All fields are set before InitializeComponent so they already exist when designer code
      ' runs; the driver and its site come from the single Driver.INSTANCE.
      myDriver = Driver.INSTANCE
      mySite = Driver.INSTANCE.Site
      _specEnts = New UIDHashSet(Of WizardTreeEntry)(14)
      _ltEnts = New UIDHashSet(Of WizardTreeEntry)(2)
      _fileLoadEnt = Nothing
      _mgEnts = New UIDDictionary(Of Microgrid, WizardTreeEntry)(3)
      itemViewLogMsgReg = New ToolStripMenuItem("Log Message Registry")
      _inProgRunRecords = New Common.Collections.List(Of InProgressRunRecord)(1)
      _completeRunRecords = New Common.Collections.List(Of CompletedRunRecord)(5)
      _checkedRunRecords = New Common.Collections.HashSet(Of RunRecord)()
      _needRecordsCheck = True
      ' Date.MinValue is earlier than any real start time.
      _lastStartTime = Date.MinValue
      _currFile = String.Empty
      _usingMRU = False
      tsItemEditSpecs = New ToolStripButton()
      itemEditSpecs = New ToolStripMenuItem("All Specifications")
      ' Starts unsignaled, so a thread that waits on it blocks until Set is called; each Set
      ' releases one waiter and resets itself.
      _resumeSolveCond = New AutoResetEvent(False)
      _needSpaceSizeLabelUpdate = True
      tsMenuResults = New ToolStripMenuItem("Results")
      itemResultsSaveSelected = New ToolStripMenuItem("Save Selected")
      itemResultsLoadPrev = New ToolStripMenuItem("Load")
      itemResultsRemoveSelected = New ToolStripMenuItem("Remove Selected")
      itemResultsSelectAll = New ToolStripMenuItem("Select All")
      itemResultsClear = New ToolStripMenuItem("Clear")
      myPRMEvaler = PRMEvaluator.INSTANCE
      _listeningForSimAdv = 0
      IsParamStudyAnalysis = False
      tcMode = New C1DockingTab()
      ' Each tab page's Tag holds its Driver.AnalysisTypeEnum value so a selected page maps back
      ' to sizing or islanded analysis.
      tpSizing = New C1DockingTabPage With {.Tag = Driver.AnalysisTypeEnum.Sizing, .Text = "Sizing Inputs"}
      tpIslanded = New C1DockingTabPage With {.Tag = Driver.AnalysisTypeEnum.Islanded, .Text = "Islanded Inputs"}
      wgSizingInput = New WizardGrid()
      itemFileImport = New ToolStripMenuItem("Import")
      itemFileExport = New ToolStripMenuItem("Export")
      _uiConfig = New CustomSavedData()
      _closeAfterSave = False
      _shutDownAfterSave = False
      _changesNotWanted = False
      _failedSpecAddLog = Nothing

      Me.InitializeComponent()

      ' These settings come after InitializeComponent so they apply to the fully built form; the
      ' recent-files list holds up to 10 entries.
      Me.FileFormatManager = Driver.FileFormatManager
      Me.MRUMaxSize = 10
      Me.IncludeVersionInMRUPath = False

      'MASTER LICENSE KEY SET INSIDE... DO NOT CHANGE THIS
      GoView.LicenseKey = "<GO-DIAGRAM-LICENSE-KEY>"

      ' Built last because both take the finished form or its driver.
      myChangeSaver = New ChangeSaver(Me)
      myChangeDetector = New MDTForm.SerializedApplicationChangeDetector(Me.myDriver)
  End Sub

#End Region 'Constructor(s)

  ''' <summary>
  ''' Shows a chooser only when the driver reports unresolved specifications and the user does not
  ''' cancel; checked Missing issues are installed and checked Different issues are updated. The
  ''' outer Finally always runs VerifyAllReferencesResolved into errLog, on early exit, normal exit
  ''' or exception.
  ''' </summary>
  Private Sub ManageUnresolvedSpecifications(errLog As Log)
    Dim resIssues As IEnumerable(Of UnresolvedSpecInfo)
    Dim resIssueCount As Integer

    Try
      resIssues = Driver.INSTANCE.GatherUnresolvedSpecifications()
      resIssueCount = resIssues.Count
      ' Exit Try skips to the Finally, so reference verification still happens when nothing is
      ' unresolved.
      If resIssueCount = 0 Then Exit Try
#Region "User Manages Unresolved Spec Issues"
      Dim chooser As New frmChooseUnresolvedSpecs(resIssues)
      Dim dlgRes = chooser.ShowDialog()

      ' The dialog is disposed on both paths; on cancel nothing is installed or updated.
      If dlgRes = DialogResult.Cancel Then
        chooser.Dispose()
        Exit Try
      End If

      Dim selections = chooser.Selections
      chooser.Dispose()
      Dim installs = 0
      Dim updates = 0

      ' The log must exist before the listeners are attached, because the handler merges into it
      ' and would throw a NullReferenceException on Nothing.
      _failedSpecAddLog = New Log
      AddAllSpecAddListeners()

      ' The inner Finally detaches the listeners even when an install or update throws, so later
      ' cancellations outside this step are not merged into this log.
      Try
      For Each selection In selections
        ' Each selection pairs an issue with whether the user ticked it; unticked issues are left
        ' as they are.
        If Not selection.Value Then Continue For
        Dim issue = selection.Key
        Select Case issue.Issue
          Case UnresolvedSpecInfo.IssueEnum.Missing
            ' Only installs or updates that report success are counted.
            If issue.Specification.InstallSelf(Nothing) Then installs += 1
          Case UnresolvedSpecInfo.IssueEnum.Different
            If issue.Specification.UpdateSelf(Nothing) Then updates += 1
        End Select
      Next
      Finally
      RemoveAllSpecAddListeners()
      End Try

      ' Any cancellation logs gathered while adding specifications are shown together in a single
      ' dialog.
      If Not _failedSpecAddLog.IsEmpty Then
        MMSpecInstallFailed.Show(_failedSpecAddLog)
      End If

      _failedSpecAddLog = Nothing

      ' References are re-resolved only when at least one specification was installed; updates
      ' alone do not trigger this.
      If installs > 0 Then
        Driver.INSTANCE.ResolveAllReferences()
      End If
#End Region 'User Manages Unresolved Spec Issues
    Finally
      ' Cleared again here because an exception could skip the earlier reset.
      _failedSpecAddLog = Nothing
      Driver.INSTANCE.VerifyAllReferencesResolved(errLog)
    End Try
  End Sub

  ''' <summary>
  ''' Attaches the one generic handler, closed over each of the 14 specification types, to the
  ''' matching cancellation event on the driver.
  ''' </summary>
  Private Sub AddAllSpecAddListeners()
    With Driver.INSTANCE
      AddHandler .AddDieselTankSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of DieselTankSpec)
      AddHandler .AddPropaneTankSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of PropaneTankSpec)
      AddHandler .AddLineSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of LineSpec)
      AddHandler .AddSwitchSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of SwitchSpec)
      AddHandler .AddTransformerSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of TransformerSpec)
      AddHandler .AddInverterSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of InverterSpec)
      AddHandler .AddDieselGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of DieselGeneratorSpec)
      AddHandler .AddPropaneGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of PropaneGeneratorSpec)
      AddHandler .AddNaturalGasGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of NaturalGasGeneratorSpec)
      AddHandler .AddSolarGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of SolarGeneratorSpec)
      AddHandler .AddWindGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of WindGeneratorSpec)
      AddHandler .AddHydroGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of HydroGeneratorSpec)
      AddHandler .AddBatterySpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of BatterySpec)
      AddHandler .AddUninterruptiblePowerSupplySpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of UPSSpec)
    End With
  End Sub

  ''' <summary>
  ''' Must mirror AddAllSpecAddListeners exactly: RemoveHandler detaches only a delegate to the same
  ''' method with the same type argument.
  ''' </summary>
  Private Sub RemoveAllSpecAddListeners()
    With Driver.INSTANCE
      RemoveHandler .AddDieselTankSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of DieselTankSpec)
      RemoveHandler .AddPropaneTankSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of PropaneTankSpec)
      RemoveHandler .AddLineSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of LineSpec)
      RemoveHandler .AddSwitchSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of SwitchSpec)
      RemoveHandler .AddTransformerSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of TransformerSpec)
      RemoveHandler .AddInverterSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of InverterSpec)
      RemoveHandler .AddDieselGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of DieselGeneratorSpec)
      RemoveHandler .AddPropaneGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of PropaneGeneratorSpec)
      RemoveHandler .AddNaturalGasGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of NaturalGasGeneratorSpec)
      RemoveHandler .AddSolarGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of SolarGeneratorSpec)
      RemoveHandler .AddWindGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of WindGeneratorSpec)
      RemoveHandler .AddHydroGeneratorSpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of HydroGeneratorSpec)
      RemoveHandler .AddBatterySpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of BatterySpec)
      RemoveHandler .AddUninterruptiblePowerSupplySpecificationCanceled, AddressOf driver_AddSpecCanceledDuringLoad(Of UPSSpec)
    End With
  End Sub

  ''' <summary>
  ''' Adds the cancelled operation's log to the log that ManageUnresolvedSpecifications reports once
  ''' all selections are processed.
  ''' </summary>
  Private Sub driver_AddSpecCanceledDuringLoad(Of SpecT As Specification)(sender As Driver, args As ModifyListCanceledEventArgs(Of SpecT))
    _failedSpecAddLog.Merge(args.Log)
  End Sub

  Private Sub mySite_AddedModel(sender As DRANONO.SystemOfSystems,
                                args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
          ' Only added water networks are handled here; other model types are ignored.
          If TypeOf args.Item IsNot WaterNetwork Then
              Exit Sub
          End If

          ' The addition's undo pack is pushed before the property-change handling so the addition
          ' can be undone.
          MyBase.UndoStack.Push(args.UndoPack)
          entity_ChangedProp_ForAll(Of frmMDT)(Me, args)
      End Sub

      Private Sub wgInput_MouseDragHoverEntry(sender As WizardGrid, args As SingleValueEventArgs(Of WizardTreeEntry)) Handles wgInput.MouseDragHoverEntry
          ' While an item is dragged over an entry, the first available entry searching backwards
          ' from the hovered one is treated as the newly chosen input entry.
          Dim firstAvailable = wgInput.Manager.GetFirstAvailable(args.Value, WizardTreeManager.MoveDirection.Backwards)
          OnChangedInputWizardEntry(wgInput, firstAvailable)
      End Sub

#Region "Event Definitions"

      ''' <summary>
      ''' Carries the dragged pairs of completed run record and solver run info from the start of a
      ''' drag to the drop target.
      ''' </summary>
      Private Class SRIDragDropData

          Public Property DragItems As Common.Collections.IReadOnlyList(Of Pair(Of CompletedRunRecord, SolverRunInfo))

          Public Sub New(items As Common.Collections.IReadOnlyList(Of Pair(Of CompletedRunRecord, SolverRunInfo)))
              DragItems = items
          End Sub

      End Class

#End Region 'Event Definitions

#Region "Run Record Members"

      ''' <summary>
      ''' Identifies a progress-chart proxy and the grid and row where its record is shown.
      ''' </summary>
      Protected Class ProxyFormDisplayEventArgs
          Inherits EventArgs

          Public ReadOnly Property Proxy As DRANONO.GUI.IProgressChartProxy

          Public ReadOnly Property Grid As C1FlexGrid

          Public ReadOnly Property GridRow As Integer

          Public Sub New(chartProxy As DRANONO.GUI.IProgressChartProxy, flexGrid As C1FlexGrid, row As Integer)
              Proxy = chartProxy
              Grid = flexGrid
              GridRow = row
          End Sub

      End Class


      Partial Protected MustInherit Class RunRecord

          ''' <summary>
          ''' Raised with the same arguments type as ProxyFormShown, identifying the proxy, grid and
          ''' row.
          ''' </summary>
          Public Event ProxyFormClosed As Common.Events.UtilFuncs.EventHandler(Of RunRecord, ProxyFormDisplayEventArgs)

          Public Event ProxyFormShown As Common.Events.UtilFuncs.EventHandler(Of RunRecord, ProxyFormDisplayEventArgs)

          Protected WithEvents myViewMgr As ResultViewManager

          ''' <summary>
          ''' Grid column index used by run records for their data.
          ''' </summary>
          Public Const DATA_COL As Integer = 1


          ''' <summary>
          ''' Subclasses put their progress-chart proxies into the grid and return an Integer; when
          ''' no first row is given, firstRow is -1.
          ''' </summary>
          Public MustOverride Function InsertFormProxies(grid As C1FlexGrid,
              Optional firstRow As Integer = -1) As Integer

      End Class

#End Region 'Run Record Members

  End Class
