' Edits a single water junction in a one-row property grid (gridJunctions), with an embedded
' load-data control (ucLoadData) whose configuration grid gains an unbound Base Demand column.
' Assigning the WaterJunction property unbinds the grid, moves the form's event subscriptions from
' the old junction and its load data sets to the new ones, and rebinds. When the junction reports
' an added or removed load data set, the undo pack goes onto the form's UndoStack and checks are
' flagged. Any UndoStack change repaints the grid and refreshes load statistics. Column tooltip
' texts sit in a shared dictionary whose unit labels are rewritten on load and whenever the
' network's unit system changes.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Units
Imports Common.Undoing
Imports C1.Win.C1FlexGrid

Public Class frmEditWaterJunction
  Inherits MDTWaterNetForm

#Region " Static Declarations "

  ''' <summary>
  ''' Shared message managers for the dialogs that report cancellations; MMAddFailed and
  ''' MMRemoveFailed are handed to DisplayCancellationReasons by the cancellation handlers below.
  ''' </summary>
  Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                        Nothing, "", "", -1, True, False, "Deletion Failed")
  Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                     Nothing, "", "", -1, True, False, "Addition Failed")
  Protected Shared ReadOnly MMDanglingAssets As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 350),
                                                                          Nothing, "", "", -1, True, False, "Dangling Assets")
  Protected Shared ReadOnly MMStoredConfigReadFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                    Nothing, "", "", -1, True, False, "Stored Configuration Read Failed")

  ''' <summary>
  ''' An empty list bound to gridJunctions whenever no junction should show, such as during a
  ''' junction swap, on close, or when the junction is Nothing; every RebindGrid call also passes it
  ''' as its second list.
  ''' </summary>
  Private Shared ReadOnly EMPTY_WJ_SRC As New UIDObservableKeyedBindingList(Of WaterJunction)
  ''' <summary>
  ''' Tooltip texts keyed by gridJunctions column name and read in gridJunctions_MouseMove. The
  ''' dictionary is Shared, so the unit-formatted entries written by ResetColumnDesriptions are seen
  ''' by every open instance of this form.
  ''' </summary>
  Private Shared ReadOnly WJ_PROP_DESC As Common.Collections.IDictionary(Of String, String)

  ''' <summary>
  ''' Fills the junction-specific keys first; AvgLoadCol has a literal text because it is an unbound
  ''' column, not a WaterJunction property.
  ''' </summary>
  Shared Sub New()
    Dim dict As New Common.Collections.Dictionary(Of String, String)
    dict.Add("EmitterCoefficient", MDT.WaterJunction.EmitterCoefficientDescription)
    dict.Add("Period", MDT.WaterJunction.PeriodDescription)
    dict.Add("PeriodUnits", MDT.WaterJunction.PeriodUnitsDescription)
    dict.Add("Interval", MDT.WaterJunction.IntervalDescription)
    dict.Add("IntervalUnits", MDT.WaterJunction.IntervalUnitsDescription)
    dict.Add("AvgLoadCol", "The time weighted average of all loads on this junction.")
    dict.Add("StartDay", MDT.WaterJunction.StartDayDescription)

    WJ_PROP_DESC = dict

    AddEntityColumnDescriptions(WJ_PROP_DESC, "junction")
  End Sub

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Builds its own SubformUtilities around a new UndoStack, so this form starts with an undo
  ''' history of its own.
  ''' </summary>
  Public Sub New(forWJ As WaterJunction)
    Me.New(forWJ, New SubformUtilities(New UndoStack))
  End Sub

  ''' <summary>
  ''' InitializeComponent must run before the WaterJunction assignment because the property setter
  ''' rebinds gridJunctions and sets ucLoadData.LoadContainer.
  ''' </summary>
  Public Sub New(forWJ As WaterJunction, utils As SubformUtilities)
    MyBase.New(forWJ.WaterNetwork, Nothing, utils)

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    'Add any initialization after the InitializeComponent() call.
    Me.WaterJunction = forWJ

  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Declared WithEvents, but its load-set events are wired by hand in AddJunctionHandlers rather
  ''' than through Handles clauses.
  ''' </summary>
  Private WithEvents myJunction As WaterJunction

  ''' <summary>
  ''' Points at ucLoadData's configuration grid. It stays Nothing until OnLoad assigns it, and only
  ''' then do the Handles gridConfig handlers below start receiving events.
  ''' </summary>
  Private WithEvents gridConfig As C1.Win.C1FlexGrid.C1FlexGrid = Nothing

  Public Property WaterJunction As WaterJunction
    Get
      Return myJunction
    End Get
    Set(value As WaterJunction)
      ' The old junction loses its handlers and the grid is cleared before myJunction changes, so
      ' no event or repaint reaches the form while it is half switched. A Nothing value leaves the
      ' grid bound to the empty list and adds no handlers.
      RemoveJunctionHandlers(myJunction)
      C1Common.FlexGrid.UtilFuncs.RebindGrid(Of WaterJunction)(gridJunctions, EMPTY_WJ_SRC, EMPTY_WJ_SRC, AddressOf list_SortApplied)
      myJunction = value
      ucLoadData.LoadContainer = myJunction
      AddJunctionHandlers(myJunction)
      RebindWaterJunctionGrid()
    End Set
  End Property

#End Region

#Region " Properties "

  Private _dangleList As Common.Collections.HashSet(Of IEntity)

  ''' <summary>
  ''' Ties the Notes column of gridJunctions to a note editor; it is created in OnLoad and closed in
  ''' OnFormClosed.
  ''' </summary>
  Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

#End Region


#Region " Loading & Closing "

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    'If not in design mode, run initialization for the form and controls.
    If Not Me.DesignMode Then

      ' Default grid setup comes before the rebind, so the bound junction row is laid out with the
      ' initialized columns.
      DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridJunctions, True, True)

      RebindWaterJunctionGrid()

      ResetDataPanelText()

      _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(Me.gridJunctions, "Notes")

      ucLoadData.ResetToolTip(toolTip)
      ucLoadData.StoredProfileDataDirectory = Driver.MakeDemandDataDirectory()
      Dim grid As C1.Win.C1FlexGrid.C1FlexGrid
      grid = ucLoadData.gridConfig

      ' BaseDemand goes right after TierTypeCol. For example, if TierTypeCol has index 3,
      ' BaseDemand becomes column 4 and every later column shifts up by one. It has no data field,
      ' so its cells come from the gridConfig unbound-value handlers.
      Dim index As Integer = grid.Cols("TierTypeCol").Index
      Dim baseDemand As C1.Win.C1FlexGrid.Column = ucLoadData.gridConfig.Cols.Insert(index + 1)
      With baseDemand
        .Name = "BaseDemand"
        .Caption = "Base Demand"
        .Width = 100
      End With
      ' Assigned only after the BaseDemand column exists, so the unbound handlers never see the
      ' grid without it.
      gridConfig = grid

      ' These DataMaps limit the unit dropdowns to the subsets WaterJunction allows for interval
      ' and for period.
      gridJunctions.Cols("IntervalUnits").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name", WaterJunction.ALLOWED_INTERVAL_UNITS)
      gridJunctions.Cols("PeriodUnits").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name", WaterJunction.ALLOWED_PERIOD_UNITS)

      ' Runs last because it writes the BaseDemand description into ucLoadData, which needs the
      ' column inserted above.
      ResetColumnDesriptions()
    End If
  End Sub

  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    ' The grid is unbound before the handlers are removed and myJunction is cleared, so the grid
    ' no longer reads from a junction the form has let go of.
    C1Common.FlexGrid.UtilFuncs.RebindGrid(Of WaterJunction)(gridJunctions, EMPTY_WJ_SRC, EMPTY_WJ_SRC, AddressOf list_SortApplied)

    RemoveJunctionHandlers(myJunction)
    myJunction = Nothing
    _notesBinder.Close()
  End Sub

#End Region

#Region " Event Handler Management for Junction "

  ''' <summary>
  ''' Subscribes to the junction's affiliated value events, its load-set add and remove events with
  ''' their cancellations, and then to each existing load data set. RemoveJunctionHandlers mirrors
  ''' this step for step, and both must stay symmetric.
  ''' </summary>
  Protected Overridable Sub AddJunctionHandlers(wj As WaterJunction)
    If wj IsNot Nothing Then
      AddAllAffiliatedValueEvents(wj, Me)
      AddHandler wj.AddedLoadDataSet, AddressOf Me.loadContainer_AddedLoadDataSet
      AddHandler wj.AddLoadDataSetCanceled, AddressOf Me.loadContainer_AddLoadDataSetCanceled

      AddHandler wj.RemovedLoadDataSet, AddressOf Me.loadContainer_RemovedLoadDataSet
      AddHandler wj.RemoveLoadDataSetCanceled, AddressOf Me.loadContainer_RemoveLoadDataSetCanceled

      AddAllTierConfigHandlers(wj)
    End If
  End Sub

  Protected Overridable Sub RemoveJunctionHandlers(wj As WaterJunction)
    If wj IsNot Nothing Then
      RemoveAllAffiliatedValueEvents(wj, Me)
      RemoveHandler wj.AddedLoadDataSet, AddressOf Me.loadContainer_AddedLoadDataSet
      RemoveHandler wj.AddLoadDataSetCanceled, AddressOf Me.loadContainer_AddLoadDataSetCanceled

      RemoveHandler wj.RemovedLoadDataSet, AddressOf Me.loadContainer_RemovedLoadDataSet
      RemoveHandler wj.RemoveLoadDataSetCanceled, AddressOf Me.loadContainer_RemoveLoadDataSetCanceled

      RemoveAllTierConfigHandlers(wj)
    End If
  End Sub

  ''' <summary>
  ''' Covers only the sets present now; sets added later get their handlers in
  ''' loadContainer_AddedLoadDataSet.
  ''' </summary>
  Protected Overridable Sub AddAllTierConfigHandlers(l As ILoadContainer)
    If l IsNot Nothing Then
      For Each tlc In l.LoadDataSets
        AddTierConfigHandlers(tlc)
      Next
    End If
  End Sub

  Protected Overridable Sub AddTierConfigHandlers(tlc As LoadDataWithTier)
    If tlc IsNot Nothing Then
      AddAllAffiliatedValueEvents(tlc, Me)
    End If
  End Sub

  Protected Overridable Sub RemoveAllTierConfigHandlers(l As ILoadContainer)
    If l IsNot Nothing Then
      For Each tlc In l.LoadDataSets
        RemoveTierConfigHandlers(tlc)
      Next
    End If
  End Sub

  Protected Overridable Sub RemoveTierConfigHandlers(tlc As LoadDataWithTier)
    If tlc IsNot Nothing Then
      RemoveAllAffiliatedValueEvents(tlc, Me)
    End If
  End Sub

#End Region

#Region " Connectivity with UndoStack for Subform "

  ''' <summary>
  ''' Ends any open cell edit after a redo so the grid shows the restored value instead of an editor
  ''' holding the old one.
  ''' </summary>
  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    MyBase.OnAfterRedo(e)
    Me.gridJunctions.FinishEditing()
  End Sub

  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    MyBase.OnAfterUndo(e)
    Me.gridJunctions.FinishEditing()
  End Sub

#End Region

#Region  " Grid Rebinding "

  ''' <summary>
  ''' Binds a one-item BindingList holding the current junction, or the shared empty list when there
  ''' is none.
  ''' </summary>
  Private Sub RebindWaterJunctionGrid()
    Dim src As System.Collections.Generic.IList(Of WaterJunction) = EMPTY_WJ_SRC
    If myJunction IsNot Nothing Then
      src = New System.ComponentModel.BindingList(Of WaterJunction) From {myJunction}
    End If

    C1Common.FlexGrid.UtilFuncs.RebindGrid(Of WaterJunction)(gridJunctions, src, EMPTY_WJ_SRC, AddressOf list_SortApplied)
  End Sub

#End Region

#Region " Column Descriptions "

#Region "  Set Unit-Dependent Labels on Control-Assigned ToolTips "

  Private Sub ResetColumnDesriptions()
    Dim unitLbl As String
    ' Each label comes from the network's current unit system and is formatted into the base
    ' description template, replacing the entry the static constructor stored.
    unitLbl = myWaterNet.UnitSystem.UnitOf(Driver.Units.EmitterCoefficient).ToUnitString(True)
    WJ_PROP_DESC(NameOf(WaterJunction.EmitterCoefficient)) = String.Format(WaterJunction.EmitterCoefficientDescription, unitLbl)

    unitLbl = myWaterNet.UnitSystem.UnitOf(Driver.Units.Elevation).ToUnitString(True)

    'the strings are attached to the units in ucPipeProperties
    'make sure when updating there is similar behavior
    WJ_PROP_DESC("Elevation") = String.Format(WaterJunction.ElevationDescription, unitLbl)

    unitLbl = myWaterNet.UnitSystem.UnitOf(Driver.Units.Demand).ToUnitString(True)
    ' The BaseDemand column lives in ucLoadData's grid, so its description is set there instead of
    ' in WJ_PROP_DESC.
    ucLoadData.SetColumnDescription("BaseDemand", String.Format(WaterDemand.BaseDemandDescription, unitLbl))

  End Sub
#End Region

#Region "Grid Value Setting and Getting "

  ''' <summary>
  ''' The junction bound to e.Row is looked up on every call, and the AvgLoadCol index is found by
  ''' name each time.
  ''' </summary>
  Private Sub gridJunctions_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridJunctions.GetUnboundValue

    Dim wj As WaterJunction = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterJunction)(gridJunctions, e.Row)

    With gridJunctions
      Dim nameColIdx As Integer = .Cols("AvgLoadCol").Index
      ' Only AvgLoadCol is unbound here. It shows the second item of LoadValues, described to
      ' users as the time-weighted average load.
      If (e.Col = nameColIdx) Then e.Value = wj.LoadValues.Second
    End With

  End Sub

  ''' <summary> Reassign ToolTips and column descriptions WRT the unit system changed </summary>
  ''' <param name="sender">the WaterNetwork</param>
  ''' <param name="args">the new unit system and if an undo-able state</param>
  Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) Handles myWaterNet.ChangedUnitSystem
    ResetColumnDesriptions()

  End Sub

#End Region

#Region " Error Check Overriders "

  ''' <summary>
  ''' Base form checks run first, then ucLoadData adds to the same log, and finally the per-row
  ''' results are merged in. The returned log holds all three.
  ''' </summary>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    ucLoadData.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function

  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()
    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridJunctions, True, False)
    ucLoadData.ClearErrorIndicators()
  End Sub

  ''' <summary>
  ''' Rescans the grid and updates "Row Error Indicator" Icons and tool tips found in the Grid's "Row Error Column"
  ''' </summary>
  ''' <param name="errLog"></param>
  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' UpdateRowErrors runs TestWaterJunction on each bound junction row to set the row error
    ' icons, and its log is merged into errLog.
    errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of WaterJunction)(Me.gridJunctions, AddressOf TestWaterJunction, True, False))

    Return errLog
  End Function

  ''' <summary>
  ''' Check WaterJunction for usability
  ''' </summary>
  ''' <param name="wj"></param>
  ''' <returns></returns>
  Private Function TestWaterJunction(wj As WaterJunction) As Log
    ' A row with no junction yields an empty Log, meaning no errors for that row.
    If wj IsNot Nothing Then Return wj.VerifyUsability(Nothing)

    Return New Log
  End Function


#End Region

#Region " LoadData Event Handlers "

  ''' <summary>
  ''' The repaint makes the grid re-read unbound AvgLoadCol values after any undo, redo or push.
  ''' </summary>
  Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed

    gridJunctions.Invalidate()
    ucLoadData.RefreshLoadStats()

  End Sub

  ''' <summary>
  ''' The new set gets value handlers before its undo pack is pushed. This lets the form follow
  ''' later edits to that set, and undoing the push removes the addition.
  ''' </summary>
  Private Sub loadContainer_AddedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
    AddTierConfigHandlers(args.Item)

    NeedsChecks(False) = True
    UndoStack.Push(args.UndoPack)

  End Sub

  Private Sub loadContainer_AddLoadDataSetCanceled(sender As ILoadContainer, args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
    DisplayCancellationReasons(args, MMAddFailed, True)

    ' A canceled addition leaves nothing changed, so no check is requested.
  End Sub

  ''' <summary>
  ''' Detaches handlers from the removed set, then records the removal for undo just as an addition
  ''' is recorded.
  ''' </summary>
  Private Sub loadContainer_RemovedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
    RemoveTierConfigHandlers(args.Item)

    NeedsChecks(False) = True
    UndoStack.Push(args.UndoPack)

  End Sub

  Private Sub loadContainer_RemoveLoadDataSetCanceled(sender As ILoadContainer, args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
    DisplayCancellationReasons(args, MMRemoveFailed, True)

    ' A canceled removal leaves nothing changed, so no check is requested.
  End Sub

#End Region

#Region " FlexGrid KeyDown Event Handlers "

  ''' <summary>
  ''' Ctrl+C copies the selected junction rows. Other keys pass through untouched.
  ''' </summary>
  Private Sub gridJunctions_KeyDown(sender As Object, e As KeyEventArgs) Handles gridJunctions.KeyDown
    If e.Control Then
      If e.KeyCode = Keys.C Then
        'Copy Key
        CopySelectedItemsToClipboard(e)

      End If
    End If
  End Sub

  ''' <summary>
  ''' e.Handled is set only when at least one junction was copied, so with nothing selected the
  ''' grid's own handling still runs.
  ''' </summary>
  Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
    Dim items = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WaterJunction)(gridJunctions, True)
    If items.Count > 0 Then
      CopyItemsToClipboard(Of WaterJunction)(items, "Archive", Nothing, Nothing)
      e.Handled = True
    End If
  End Sub

#End Region

#End Region

  Private Sub gridJunctions_MouseMove(sender As Object, e As MouseEventArgs) Handles gridJunctions.MouseMove
    ' Shows the WJ_PROP_DESC text for the column under the mouse.
    C1Common.UtilFuncs.HandleAllToolTip(gridJunctions, WJ_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
  End Sub


  ''' <summary>
  ''' Cells in BaseDemand show the WaterDemand bound to that row. Rows with no WaterDemand item get
  ''' no value.
  ''' </summary>
  Private Sub gridConfig_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridConfig.GetUnboundValue
    With gridConfig
      Dim demandColIdx As Integer = .Cols("BaseDemand").Index

      Dim wd As WaterDemand = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterDemand)(gridConfig, e.Row)
      If wd IsNot Nothing Then
        Dim nameColIdx As Integer = gridConfig.Cols("BaseDemand").Index
        If (e.Col = demandColIdx) Then e.Value = wd.BaseDemand
      End If
    End With
  End Sub

  ''' <summary>
  ''' Writes back only through the BaseDemand column. For example, typing 12.5 sets wd.BaseDemand to
  ''' 12.5.
  ''' </summary>
  Private Sub gridConfig_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridConfig.SetUnboundValue
    Dim wd As WaterDemand = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterDemand)(gridConfig, e.Row)

    If wd IsNot Nothing Then
      With gridConfig
        Dim demandColIdx As Integer = .Cols("BaseDemand").Index

        ' A cleared cell (Nothing) converts to 0. Text that is not numeric leaves the demand unchanged.
        If e.Col = demandColIdx AndAlso (e.Value Is Nothing OrElse IsNumeric(e.Value)) Then wd.BaseDemand = CDbl(e.Value)
      End With
    End If

  End Sub

#Region "Data Panel Naming "

  ''' <summary>
  ''' The panel title names the selected junction by its StringID. A junction with StringID J1 gives
  ''' Load Data for "J1", and with no selection the title is plain Load Data. In this form it is set
  ''' only during OnLoad.
  ''' </summary>
  Private Sub ResetDataPanelText()
    Dim wj As WaterJunction
    wj = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterJunction)(gridJunctions)
    If wj Is Nothing Then
      cspData.Text = "Load Data"
    Else
      cspData.Text = "Load Data for """ & wj.StringID & """"

    End If

  End Sub

#End Region

End Class
