' Declares the shared message managers and the per-instance state of the form frmMDT, which
' derives from frmNavBaseWithTasks, and releases its component container on disposal. The state
' covers wizard tree entries, grouped collections of those entries, in-progress and completed run
' records, the current file and its format, solver run information, a wait handle, and flags for
' pending saves, closes and shutdowns. The Shared ReadOnly managers are common to every instance
' of the form.
Imports System.ComponentModel
Imports System.Threading
Imports Common
Imports Common.Databinding
Imports Common.Collections
Imports Common.Wizard.GUI
Imports Common.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Serialization
Imports Common.GUI.Util
Imports DRANONO
Imports DRANONO.Tuples
Imports DRANONO.GUI.TMOForm
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports MDT

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMDT
	Inherits frmNavBaseWithTasks

	''' <summary>
	''' Container for designer-created components; Dispose releases it only when it is not Nothing.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Shared and ReadOnly, so it can be assigned only in a shared initializer or shared
	''' constructor and is the same object for every form instance.
	''' </summary>
	Protected Shared ReadOnly PROTO_PROVIDER As LogEntryPrototypeProvider

	''' <summary>
	''' The form uses two kinds of managers: the LogMessageManager fields and the
	''' GraphicalTextMessageManager fields such as MMSpaceDetails.
	''' </summary>
	Protected Shared ReadOnly MMSaveFailed As LogMessageManager
	Protected Shared ReadOnly MMExportFailed As LogMessageManager

	Protected Shared ReadOnly MMSpaceDetails As GraphicalTextMessageManager

	Protected Shared ReadOnly MMOpenFailed As LogMessageManager

	Protected Shared ReadOnly MMSaveBeforeRun As GraphicalTextMessageManager

	Protected Shared ReadOnly MMSolverErrors As LogMessageManager

	Protected Shared ReadOnly MMMSCUnsupported As LogMessageManager

	Protected Shared ReadOnly MMSolverBusy As GraphicalTextMessageManager

	Protected Shared ReadOnly MMInputCheckFailed As LogMessageManager

	Protected Shared ReadOnly MMChangesIgnored As LogMessageManager

	Protected Shared ReadOnly MMSetStoredDiscards As LogMessageManager

	Protected Shared ReadOnly MMInvalidRename As LogMessageManager

	Protected Shared ReadOnly MMAddSRIFailed As LogMessageManager

	Protected Shared ReadOnly MMOpenExcelFile As LogMessageManager
	Protected Shared ReadOnly MMImporterInput As LogMessageManager
    Protected Shared ReadOnly MMImporterInputLogless As GraphicalTextMessageManager

	Protected Shared ReadOnly MMSpecInstallFailed As LogMessageManager

	''' <summary>
	''' Composite format string whose {0} and {1} take a type and a tag; the escaped quotes become
	''' literal quote matches in the regex. For example, formatting with "Double" and "X" yields a
	''' pattern that matches: A value of type "Double" with tag "X" was not found in the input node
	''' for "Foo". Used the default value of "0". It captures Foo and 0 in groups 1 and 2, and \s+
	''' accepts any run of whitespace between the two sentences.
	''' </summary>
	Private Const MISSING_VALUE_PAT As String = "A value of type \""{0}\"" with tag \""{1}\"" was not found in the input node for \""(.*)\"".\s+Used the default value of \""(.*)\""."

	Private _equipSpecEnt As WizardTreeEntry
	Private _lineSpecEnt As WizardTreeEntry
	Private _swSpecEnt As WizardTreeEntry
	Private _dgSpecEnt As WizardTreeEntry
	Private _dtSpecEnt As WizardTreeEntry
	Private _ngSpecEnt As WizardTreeEntry
	Private _pgSpecEnt As WizardTreeEntry
	Private _ptSpecEnt As WizardTreeEntry
	Private _wgSpecEnt As WizardTreeEntry
	Private _hgSpecEnt As WizardTreeEntry
	Private _sgSpecEnt As WizardTreeEntry
	Private _batSpecEnt As WizardTreeEntry
	Private _invSpecEnt As WizardTreeEntry
	Private _upsSpecEnt As WizardTreeEntry
	Private _transSpecEnt As WizardTreeEntry
	Private _ltHeaderEnt As WizardTreeEntry
	Private _loadTierEnt As WizardTreeEntry
	Private _missionEnt As WizardTreeEntry

	''' <summary>
	''' ReadOnly fixes only the collection reference; entries can still be added and removed.
	''' </summary>
	Private ReadOnly _specEnts As UIDHashSet(Of WizardTreeEntry)
	Private ReadOnly _ltEnts As UIDHashSet(Of WizardTreeEntry)

	Private _mscBatteriesEnt As WizardTreeEntry
	Private _mscDefEnt As WizardTreeEntry
	Private _mscMarketEnt As WizardTreeEntry
	Private _mscGeneralEnt As WizardTreeEntry
	Private _mscLoadsEnt As WizardTreeEntry
	Private _mscSolarGeneratorsEnt As WizardTreeEntry
	Private _mscWindGeneratorsEnt As WizardTreeEntry
	Private _mscSolarResEnt As WizardTreeEntry
	Private _mscWindResEnt As WizardTreeEntry
	Private _mscSolarResourcesEnt As WizardTreeEntry
	Private _mscWindResourcesEnt As WizardTreeEntry
	Private _mscDERsEnt As WizardTreeEntry

	Private _siteDefEnt As WizardTreeEntry
	Private _resourceDefEnt As WizardTreeEntry
	Private _siteSettingsEnt As WizardTreeEntry
	Private _siteWindResourcesEnt As WizardTreeEntry
	Private _siteSolarResourcesEnt As WizardTreeEntry
	Private _siteHydroResourcesEnt As WizardTreeEntry

	Private _mgsEnt As WizardTreeEntry
	Private _mgListEnt As WizardTreeEntry
	Private _mgMetricEnt As WizardTreeEntry
	Private _mgDesOptEnt As WizardTreeEntry
	Private _solverEnt As WizardTreeEntry
	Private _solverSettingsEnt As WizardTreeEntry
	Private _islandSetEnt As WizardTreeEntry
	Private _waterNetSetEnt As WizardTreeEntry
	Private _waterMetricsEnt As WizardTreeEntry
	Private _waterDesOptsEnt As WizardTreeEntry
	Private _prmSettingsEnt As WizardTreeEntry
	Private _wtrNetSettingsEnt As WizardTreeEntry

	Private _fileLoadEnt As WizardTreeEntry

	''' <summary>
	''' Maps each Microgrid to its tree entry, so the entry for a given microgrid can be found from
	''' the microgrid itself.
	''' </summary>
	Private ReadOnly _mgEnts As UIDDictionary(Of Microgrid, WizardTreeEntry)

	Private ReadOnly _inProgRunRecords As List(Of InProgressRunRecord)
	Private ReadOnly _completeRunRecords As List(Of CompletedRunRecord)
	Private ReadOnly _checkedRunRecords As HashSet(Of RunRecord)
	''' <summary>
	''' Flag set when the run record collections above need to be checked again.
	''' </summary>
	Private _needRecordsCheck As Boolean

	Private _lastStartTime As DateTime

	Private _currFile As String
	Private _currFmt As FileFormat
	Private _usingMRU As Boolean

	Private _currentRunInfo As SolverRunInfo

	''' <summary>
	''' AutoResetEvent lets exactly one waiting thread through per Set and then returns to the
	''' unsignalled state by itself.
	''' </summary>
	Private ReadOnly _resumeSolveCond As AutoResetEvent

	Private _needSpaceSizeLabelUpdate As Boolean

	Private _listeningForSimAdv As Integer

	Private _deferredFileLoads As List(Of String)

	Private _uiConfig As CustomSavedData

	''' <summary>
	''' These three flags hold what should happen once a save finishes or is declined.
	''' </summary>
	Private _closeAfterSave As Boolean
	Private _shutDownAfterSave As Boolean
	Private _changesNotWanted As Boolean

	Private _failedSpecAddLog As Log

	''' <summary> Clean up any resources being used. </summary>
	''' <param name="disposing"> true if managed resources should be disposed; otherwise, false. </param>
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Managed components are released only on an explicit Dispose call; when disposing is
		' False, other managed objects must not be touched.
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		' The base class releases its own resources after this class's.
		MyBase.Dispose(disposing)
	End Sub
End Class
