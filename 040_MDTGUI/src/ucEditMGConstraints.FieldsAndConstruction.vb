' Sets up the constraint-editing control's shared tables, its per-instance state and the deletion
' of selected metrics. A shared constructor registers each concrete metric type into its category
' list, with a unit label and an improvement direction, and extends a shared property-description
' table. The instance constructor creates one undo-aware list per metric category before the
' designer components are initialized. Deletion removes each selected constraint by GUID from the
' microgrid's constraints or, failing that, from the site's. When several are selected, the
' removals are grouped into one undo pack, and the key event is marked handled only when something
' was removed.
Imports MDT.GUI.Constants, MDT.GUI.Settings
Imports MDT.GUI.UtilFuncs

Imports Common.Collections.CollectionExtensions
Imports Common.Collections.ObservableExtensions
Imports Common.Collections.TupleExtensions
Imports Common.Databinding
Imports Common.Entities.EntityExtensions
Imports Common.Entities.GUI
Imports Common.Entities.GUI.FlexGridExtensions
Imports Common.Identified.GUI.IdentifiedExtensions
Imports Common.Undoing
Imports Common.Util.ControlExtensions
Imports Common.Windows.WinFormsExtensions

Imports C1.Win.C1Command, C1.Win.C1FlexGrid, C1.Win.C1SplitContainer

Partial Public Class ucEditMGConstraints
  Inherits MDTUserControl

#Region "Private Properties"

  ''' <summary>
  ''' Ten shared empty lists, one per constraint kind, are created once per type and shared by every
  ''' instance of the control. ReadOnly fixes only the references, not the lists' contents.
  ''' </summary>
  Private Shared ReadOnly EMPTY_COST_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridCostConstraint)
  Private Shared ReadOnly EMPTY_LOAD_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridLoadConstraint)
  Private Shared ReadOnly EMPTY_FUEL_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridFuelConstraint)
  Private Shared ReadOnly EMPTY_EFF_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridEfficiencyConstraint)
  Private Shared ReadOnly EMPTY_RENEW_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridRenewableConstraint)
  Private Shared ReadOnly EMPTY_FOOT_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridFootprintConstraint)
  Private Shared ReadOnly EMPTY_OP_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridOperationsConstraint)
  Private Shared ReadOnly EMPTY_PFLOW_CON_SRC As New UIDObservableKeyedBindingList(Of MicrogridPowerflowConstraint)
  Private Shared ReadOnly EMPTY_MISSION_CON_SRC As New UIDObservableKeyedBindingList(Of SiteMissionConstraint)
  Private Shared ReadOnly EMPTY_MISSION_FUNC_CON_SRC As New UIDObservableKeyedBindingList(Of SiteMissionFunctionConstraint)

#End Region

#Region "Constraint Enumerations"
#Region "Constraint Property Descriptions"
  ''' <summary>
  ''' Keys are either property names taken through NameOf, which stay in step if a property is
  ''' renamed, or plain column keys such as "PhaseCol", "LoadTierCol" and "MissionCol", whose text
  ''' comes from the constraint classes. Shared field initializers run before the Shared Sub New
  ''' body, so this table is already filled when more entries are added there.
  ''' </summary>
  Private Shared ReadOnly CON_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String) From {
                                                                                  {NameOf(MicrogridConstraint.IsSelected), "Whether or not this metric is selected for inclusion in the model."},
                                                                                  {NameOf(MicrogridConstraint.Units), "The units that describe the value of this metric."},
                                                                                  {"PhaseCol", MicrogridLoadConstraint.PhaseDescription},
                                                                                  {NameOf(MicrogridConstraint.ImprovementType), "The direction of improvement for the metric."},
                                                                                  {NameOf(MicrogridConstraint.SingleValueLimit), "The worst acceptable value for this metric."},
                                                                                  {NameOf(MicrogridConstraint.SingleValueObjective), "The goal value of this metric."},
                                                                                  {NameOf(MicrogridConstraint.SingleValueRelativeImportance), "The importance of this metrics satisfaction relative to all other metrics."},
                                                                                  {NameOf(MicrogridConstraint.SingleValueLimitStiffness), "The rigidity that should be applied to the limit."},
                                                                                  {"LoadTierCol", MicrogridLoadConstraint.LoadTierDescription},
                                                                                  {"MissionCol", SiteMissionConstraint.MissionDescription}
                                                                                  }
#End Region
#Region "Metric Creation"

  ''' <summary>
  ''' Runs once, before first use of the type. Each registration names a metric type, the category
  ''' list it joins, the unit label shown for it and its improvement direction. Within one list, the
  ''' entries follow the order of these calls.
  ''' </summary>
  Shared Sub New()
    ' Computed once and reused for the overload-duration and mission-outage-duration metrics, so
    ' all four share the same plural hour label.
    Dim hoursLbl = Common.Util.UtilFuncs.Pluralize(Driver.Units.Hour.ToUnitString(), False, True)
    ' Adds the generic entity column descriptions to the table above, with "metric" as the noun.
    UtilFuncs.AddEntityColumnDescriptions(CON_PROP_DESC, "metric")

    RegisterMGCon(Of MDT.PRM.MagOfLNSConstraint)(LOAD_CON_TYPES, "kWh/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.FreqOfLNSConstraint)(LOAD_CON_TYPES, "% utility outages with LNS", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.EnergyAvailabilityConstraint)(LOAD_CON_TYPES, "%", DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.MaximumLoadDropDurationConstraint)(LOAD_CON_TYPES, "Hours", DRANONO.ImprovementType.Minimize)

    RegisterMGCon(Of MDT.PRM.DieselFuelConstraint)(FUEL_CON_TYPES, "Gal/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.PropaneFuelConstraint)(FUEL_CON_TYPES, "Gal/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.NaturalGasFuelConstraint)(FUEL_CON_TYPES, "MMBTU/Hour of Outage", DRANONO.ImprovementType.Minimize)

    ' Model cost and operational cost use the plain dollar unit, while the fuel costs below are
    ' rates per hour of outage.
    RegisterMGCon(Of MDTModelCostConstraint)(COST_CON_TYPES, Driver.Units.Dollar.ToUnitString(), DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.MicrogridOperationalCostConstraint)(COST_CON_TYPES, Driver.Units.Dollar.ToUnitString(), DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.DieselFuelCostConstraint)(COST_CON_TYPES, "$/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.PropaneFuelCostConstraint)(COST_CON_TYPES, "$/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.NaturalGasFuelCostConstraint)(COST_CON_TYPES, "$/Hour of Outage", DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.TotalFuelCostConstraint)(COST_CON_TYPES, "$/Hour of Outage", DRANONO.ImprovementType.Minimize)

    RegisterMGCon(Of MDT.PRM.DieselEfficiencyConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.DieselUtilizationConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.PropaneEfficiencyConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.PropaneUtilizationConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.NaturalGasEfficiencyConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.NaturalGasUtilizationConstraint)(EFF_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)

    ' This is the only registration here that uses SEEK_VALUE rather than Minimize or Maximize.
    RegisterMGCon(Of MDT.PRM.AverageRenewablePenetrationConstraint)(RENEW_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.SEEK_VALUE)
    RegisterMGCon(Of MDT.PRM.AverageEnergySuppliedByRenewables)(RENEW_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.AverageRenewableEnergySpilledConstraint)(RENEW_CON_TYPES, Driver.Units.KilowattHour.ToUnitString(), DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.AverageRenewableEnergySpilledPercentageConstraint)(RENEW_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Minimize)

    ' Footprint metrics are measured in cubic feet and pound-force.
    RegisterMGCon(Of VolumeConstraint)(FOOT_CON_TYPES, Driver.Units.CubicFoot.ToUnitString(), DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of WeightConstraint)(FOOT_CON_TYPES, Driver.Units.PoundForce.ToUnitString(), DRANONO.ImprovementType.Minimize)

    RegisterMGCon(Of MDT.PRM.AverageSpinningReserveConstraint)(OP_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterMGCon(Of MDT.PRM.FossilOffTimePercentageConstraint)(OP_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)

    RegisterMGCon(Of MDT.PRM.AverageOverloadDurationConstraint)(PFLOW_CON_TYPES, hoursLbl, DRANONO.ImprovementType.Minimize)
    RegisterMGCon(Of MDT.PRM.MaximumOverloadDurationConstraint)(PFLOW_CON_TYPES, hoursLbl, DRANONO.ImprovementType.Minimize)

    ' Mission metrics go through RegisterSiteCon rather than RegisterMGCon, so they belong to the
    ' site. To match, deletion also searches the site's constraints.
    RegisterSiteCon(Of MDT.PRM.MissionAvailabilityConstraint)(MISSION_CON_TYPES, Driver.Units.Percent.ToUnitString(), DRANONO.ImprovementType.Maximize)
    RegisterSiteCon(Of MDT.PRM.MaximumMissionOutageDurationConstraint)(MISSION_CON_TYPES, hoursLbl, DRANONO.ImprovementType.Minimize)
  End Sub
#End Region
#End Region

#Region "Other Private Properties"

  Private ReadOnly _summaryList As New System.ComponentModel.BindingList(Of DRANONO.Constraint)
  Private ReadOnly _tierSelector As New ucLoadTierSelector
  Private ReadOnly _missionSelector As New ucMissionSelector
  Private ReadOnly _missionFuncSelector As New ucMissionFuncSelector
  Private ReadOnly _availPans As New Common.Collections.List(Of C1SplitterPanel)(10)
  Private ReadOnly _notesEditors As New Common.Collections.List(Of FlexGridNoteEditorTie)(10)

  Private _suspendCSPVis As Boolean = False
#End Region

#Region "Old Private Properties"
#End Region

  ''' <summary>
  ''' Each undo-aware list is created before InitializeComponent, so none of them is Nothing when
  ''' the designer-generated setup runs.
  ''' </summary>
  Public Sub New()
    myLoadMetrics = New ObservableBindingListWithUndo(Of MicrogridLoadConstraint)
    myCostMetrics = New ObservableBindingListWithUndo(Of MicrogridCostConstraint)
    myFuelMetrics = New ObservableBindingListWithUndo(Of MicrogridFuelConstraint)
    myEffMetrics = New ObservableBindingListWithUndo(Of MicrogridEfficiencyConstraint)
    myRenewMetrics = New ObservableBindingListWithUndo(Of MicrogridRenewableConstraint)
    myFootMetrics = New ObservableBindingListWithUndo(Of MicrogridFootprintConstraint)
    myOpMetrics = New ObservableBindingListWithUndo(Of MicrogridOperationsConstraint)
    myPFMetrics = New ObservableBindingListWithUndo(Of MicrogridPowerflowConstraint)
    myMissionMetrics = New ObservableBindingListWithUndo(Of SiteMissionConstraint)
    myMissionFuncMetrics = New ObservableBindingListWithUndo(Of SiteMissionFunctionConstraint)
    InitializeComponent()
  End Sub

#Region "Deleting"

  ''' <summary>
  ''' Sets e.Handled only if at least one constraint was removed, so a key that deleted nothing is
  ''' left unhandled. With more than one item, all removals share one UndoPack so they are grouped
  ''' in a single undoable step. With one item, ExecuteMetricDelete makes its own pack. With zero
  ''' items, nothing is removed and Handled becomes False.
  ''' </summary>
  Private Sub ExecuteItemDeletes(ByVal selItems As Common.Collections.IReadOnlyCollection(Of DRANONO.Constraint), ByVal e As KeyEventArgs)
    ' The count includes any Nothing entries, although those entries are skipped below. For
    ' example, three selected items with one Nothing give a three-metric undo description but only
    ' two removal attempts.
    Dim items = selItems.Count
    Dim metricsDeleted = 0
    If items > 1 Then
      Dim op = New UndoPack($"Remove {Common.Util.UtilFuncs.MakePluralPhrase("metric", items, False, True)} from the model.", ICompoundUndoable.BehaviorType.Sequential)
      For Each it In selItems
        If it Is Nothing Then Continue For
        If ExecuteMetricDelete(it, op) Then metricsDeleted += 1
      Next
    ElseIf items = 1 Then
      ' AndAlso stops before the delete when the single entry is Nothing.
      If selItems.First() IsNot Nothing AndAlso ExecuteMetricDelete(selItems.First()) Then metricsDeleted = 1
    End If
    e.Handled = (metricsDeleted > 0)
  End Sub

  ''' <summary>
  ''' Returns True if the constraint was removed from either owner, matching by GUID rather than by
  ''' reference. The microgrid's collection is tried first. OrElse skips the site's collection once
  ''' the microgrid removal succeeds, so each call removes the constraint from at most one owner.
  ''' </summary>
  Private Function ExecuteMetricDelete(ByVal con As DRANONO.Constraint, Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' When the caller passes no pack, a fresh one is made so Remove always receives one.
    If undos Is Nothing Then undos = New UndoPack("")
    Return myMicrogrid.Constraints.Remove(con.GUID, undos) OrElse mySite.Constraints.Remove(con.GUID, undos)
  End Function

#End Region

End Class
