' Edits one water reservoir through a one-row grid and a data-loading user control. Setting the
' WaterReservoir property unhooks the old reservoir's events and binds the grid to a shared empty
' list. It then hooks the new reservoir, rebinds the grid to a one-item list and passes the
' reservoir to ucReservoirData. Two unbound columns show the average head and a stored
' configuration. The configuration's combo list is rebuilt from "*.msrd" files each time its edit
' begins, and a choice is loaded from file and kept only if loading logs no errors. Closing the
' form rebinds to the empty list, drops handlers and closes the notes binder.
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Time
Imports Common.Undoing
Imports MDT.GUI.UtilFuncs
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports System.ComponentModel
Imports System.IO

Public Class frmEditWaterReservoir
  Inherits MDTWaterNetForm

  ''' <summary>
  ''' Shared by every instance of the form; it stands in as both data and sort source whenever no
  ''' reservoir is bound.
  ''' </summary>
  Private Shared ReadOnly EMPTY_WR_SRC As New UIDObservableKeyedBindingList(Of WaterReservoir)

  ''' <summary>
  ''' Tooltip text keyed by column name, filled once by the shared constructor; because it is
  ''' shared, the BaseHead rewrite in ResetColumnDesriptions affects every open instance.
  ''' </summary>
  Private Shared ReadOnly WR_PROP_DESC As IDictionary(Of String, String)

  Protected Shared ReadOnly MMStoredConfigReadFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Stored Configuration Read Failed")

  ''' <summary>The single water reservoir edited by this form.</summary>
  Private WithEvents myReservoir As WaterReservoir
  ''' <summary>
  ''' Holds the configurations found by the last ReloadStoredDataComboData scan, which
  ''' SetUnboundValue matches against the chosen combo text; the 10 is only an initial capacity.
  ''' </summary>
  Private ReadOnly _knownStoredConfigs As New List(Of StoredTierLoadConfiguration)(10)

  ''' <summary>Binds the <see cref="WaterReservoir.Notes"/> properties for the <see cref="WaterReservoir"/>s in the
  ''' <see cref="gridReservoirs"/> grid.</summary>
  Private _notesBinder As FlexGridNoteEditorTie
  ''' <summary>
  ''' Cached on first read of StoredProfileDataDirectory.
  ''' </summary>
  Private _storedDataPth As String = Nothing

  Public Property WaterReservoir As WaterReservoir
    Get
      Return myReservoir
    End Get
    Set(value As WaterReservoir)
      ' The old reservoir is unhooked and the grid emptied before the field changes, so no row or
      ' handler still points at the old reservoir.
      RemoveReservoirHandlers(myReservoir)
      RebindGrid(gridReservoirs, EMPTY_WR_SRC, EMPTY_WR_SRC, AddressOf list_SortApplied)

      myReservoir = value

      AddReservoirHandlers(myReservoir)
      RebindWaterReservoirGrid()
      ucReservoirData.LoadContainer = myReservoir
    End Set
  End Property
  ''' <summary>
  ''' The base form fills the log first, then the grid's row errors are merged into that same log.
  ''' </summary>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function

  Public ReadOnly Property StoredProfileDataDirectory As String
    Get
      ' The data directory is obtained only on first access; later reads reuse the cached path.
      If String.IsNullOrEmpty(_storedDataPth) Then
        _storedDataPth = Driver.MakeDataDirectory("Reservoirs")
      End If

      Return _storedDataPth
    End Get
  End Property

#Region ". Subclass .. DataTester"

  ''' <summary>
  ''' Wizard-tree tester: the error test runs VerifyUsability on the reservoirs of the network, and
  ''' the task test checks their notes for to-dos.
  ''' </summary>
  Private Class MyDataTester
    Inherits DataTester

    Private ReadOnly _wn As WaterNetwork

    Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Log
      Return ErrorTest(entry, _wn)
    End Function

    Public Shared Function ErrorTest(entry As Common.Wizard.GUI.WizardTreeEntry, wn As WaterNetwork) As Log
      Dim testLog As New Log()

      ' Every reservoir in the network is checked, not only the one this form edits, and all
      ' findings go into one log.
      For Each wr As WaterReservoir In wn.Reservoirs
        wr.VerifyUsability(testLog)
      Next

      Return testLog
    End Function

    Public Shared Function Test(wr As WaterReservoir) As Log
      Return wr.VerifyUsability(Nothing)
    End Function

    Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Log
      Return TaskTest(entry, _wn)
    End Function

    Public Shared Function TaskTest(entry As Common.Wizard.GUI.WizardTreeEntry, wn As WaterNetwork) As Log
      Return wn.Reservoirs.CheckNotesForToDos(Nothing, True)
    End Function

    Public Shared Function TaskTest(wr As WaterReservoir) As Log
      Return wr.CheckNotesForToDos(Nothing, True)
    End Function

    Public Sub New(wn As WaterNetwork)
      _wn = wn
    End Sub

  End Class

#End Region ' Subclass .. DataTester

  Public Sub New(forWR As WaterReservoir)
    Me.New(forWR, New SubformUtilities(New UndoStack()))
  End Sub

  Public Sub New(forWR As WaterReservoir, utils As SubformUtilities)
    MyBase.New(forWR.WaterNetwork(), Nothing, utils) ' assign WaterNetwork before InitComponent() is called so widget value initializers have access to it

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.WaterReservoir = forWR
  End Sub

  Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) Handles myWaterNet.ChangedUnitSystem
    ' The BaseHead tooltip contains the pressure unit, so it is rebuilt when the unit system
    ' changes.
    ResetColumnDesriptions()
  End Sub

  Private Sub gridReservoirs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridReservoirs.GetUnboundValue
    Dim wr As WaterReservoir = GetBoundRowItem(Of WaterReservoir)(gridReservoirs, e.Row)

    ' Rows with no bound reservoir get no value.
    If wr IsNot Nothing Then
      Dim colAvgHead As Integer = gridReservoirs.Cols("AvgHeadCol").Index
      If e.Col = colAvgHead Then
        ' The average-head column shows the second element of the reservoir's LoadValues.
        e.Value = wr.LoadValues.Second
        Return
      End If

      Dim colStoredConfig As Integer = gridReservoirs.Cols("StoredConfigCol").Index
      If e.Col = colStoredConfig Then
        e.Value = wr.StoredConfiguration
        Return
      End If
    End If
  End Sub

  Private Sub gridReservoirs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridReservoirs.BeforeEdit
    Dim colStoredConfig As Integer = gridReservoirs.Cols("StoredConfigCol").Index

    ' The combo list is refreshed just before the stored-configuration editor opens, so files
    ' added since the last edit appear.
    If e.Col = colStoredConfig Then
      ReloadStoredDataComboData()
    End If
  End Sub
  Private Sub gridReservoirs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridReservoirs.SetUnboundValue
    Dim wr As WaterReservoir = GetBoundRowItem(Of WaterReservoir)(gridReservoirs, e.Row)

    If wr IsNot Nothing Then
      Dim colStoredConfig As Integer = gridReservoirs.Cols("StoredConfigCol").Index

      If e.Col = colStoredConfig Then
        ' "<None>" is the first entry built by ReloadStoredDataComboData and clears the
        ' reservoir's configuration.
        If e.Value.ToString() = "<None>" Then
          wr.StoredConfiguration = Nothing
        Else
          Dim config As StoredTierLoadConfiguration = Nothing

          ' First match by StringID wins; if nothing matches, the reservoir is left unchanged.
          For Each c As StoredTierLoadConfiguration In _knownStoredConfigs
            If c.StringID = e.Value.ToString() Then
              config = c
              Exit For
            End If
          Next

          If config IsNot Nothing Then
            Dim oldCursor As Cursor = Cursor
            Cursor = Cursors.WaitCursor
            Try
              ' The configuration is assigned only when loading logs no errors, but any non-empty
              ' log, warnings included, is shown. The Finally restores the cursor even if loading
              ' throws.
              Dim loadLog = config.LoadConfigurationData(Nothing, True)

              If Not loadLog.HasErrors Then
                wr.StoredConfiguration = config
              End If

              If Not loadLog.IsEmpty Then
                MMStoredConfigReadFailed.Show(loadLog)
              End If
            Finally
              Cursor = oldCursor
            End Try
          End If
        End If
      End If

    End If
  End Sub

  Private Sub ReloadStoredDataComboData()
    Dim spaths = StoredProfileDataDirectory

    ' Cleared before scanning so the list mirrors the files now on disk.
    _knownStoredConfigs.Clear()

    Dim storedFiles As String() = Directory.GetFiles(spaths, "*.msrd")
    ' With files whose IDs are A and B this builds "<None>|A|B|", which the trim turns into
    ' "<None>|A|B"; with no files it ends as "<None>".
    Dim cmbvals As String = "<None>|"
    Dim rdParams As StoredTierLoadConfiguration

    For Each spath In storedFiles
      rdParams = New StoredTierLoadConfiguration(spath)

      _knownStoredConfigs.Add(rdParams)
      cmbvals &= rdParams.StringID & "|"
    Next

    cmbvals = cmbvals.Trim("|"c)

    With gridReservoirs.Cols("StoredConfigCol")
      ' The column's ComboList is assigned only when the text differs.
      If .ComboList <> cmbvals Then
        .ComboList = cmbvals
      End If
    End With
  End Sub

  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Each bound row is checked with MyDataTester.Test, i.e. the reservoir's own VerifyUsability,
    ' and the results join the caller's log.
    Return errLog.Merge(UpdateRowErrors(gridReservoirs, Function(e As WaterReservoir) MyDataTester.Test(e), True, False))
  End Function

#Region ". Copy and Paste Items "

  Private Sub gridReservoirs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridReservoirs.KeyDown
    ' Ctrl+C copies the selected reservoirs; when none are selected the key is left unhandled.
    If e.Control AndAlso e.KeyCode = Keys.C Then
      CopySelectedItemsToClipboard(e)
    End If
  End Sub

  Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
    Dim items = GetSelectedBoundRowItems(Of WaterReservoir)(gridReservoirs, True)

    If items.Count > 0 Then
      CopyItemsToClipboard(items, "Archive", Nothing, Nothing)
      e.Handled = True
    End If
  End Sub

#End Region ' Copy and Paste Items

#Region ". ToolTip section "

  Private Sub gridReservoirs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridReservoirs.MouseMove
    C1Common.UtilFuncs.HandleAllToolTip(gridReservoirs, WR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
  End Sub

#End Region ' ToolTip section

#Region ". Undo/Redo settings "

  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    MyBase.OnAfterRedo(e)
    ' After the base redo runs, any cell edit still open in the grid is ended.
    gridReservoirs.FinishEditing()
  End Sub

  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    MyBase.OnAfterUndo(e)
    ' Same as after redo: any open cell edit is ended once the base undo has run.
    gridReservoirs.FinishEditing()
  End Sub

#End Region ' Undo/Redo settings

  Protected Overridable Sub AddReservoirHandlers(wr As WaterReservoir)
    If wr IsNot Nothing Then
      ' Hooks the form to the reservoir's value events; RemoveReservoirHandlers must undo this
      ' before the reservoir is replaced or released.
      AddAllAffiliatedValueEvents(wr, Me)
    End If
  End Sub

  Protected Overridable Sub RemoveReservoirHandlers(wr As WaterReservoir)
    If wr IsNot Nothing Then
      RemoveAllAffiliatedValueEvents(wr, Me)
    End If
  End Sub

  Private Sub RebindWaterReservoirGrid()
    ' The grid binds to the shared empty list when no reservoir is set, otherwise to a fresh
    ' one-item BindingList.
    Dim WaterReservoirToBind As IList(Of WaterReservoir) = EMPTY_WR_SRC
    If myReservoir IsNot Nothing Then
      WaterReservoirToBind = New BindingList(Of WaterReservoir) From {
        myReservoir
      }
    End If

    RebindGrid(gridReservoirs, WaterReservoirToBind, EMPTY_WR_SRC, AddressOf list_SortApplied)
  End Sub

  Private Sub ResetColumnDesriptions()
    Dim pressureUnit = myWaterNet.UnitSystem.Pressure.ToUnitString(True)
    ' BaseHeadDescription is used as a format string, filled with the current pressure unit text.
    WR_PROP_DESC("BaseHead") = String.Format(MDT.WaterReservoir.BaseHeadDescription, pressureUnit)
  End Sub

  ''' <summary>
  ''' Runs once before first use; the fixed texts are added first, then AddEntityColumnDescriptions
  ''' adds further entries under the word "reservoir".
  ''' </summary>
  Shared Sub New()
    Dim properties As Dictionary(Of String, String) = New Dictionary(Of String, String)

    properties.Add("BaseHead", MDT.WaterReservoir.BaseHeadDescription)
    properties.Add("Period", "The amount of time between data points in the data set.")
    properties.Add("PeriodUnits", "The units of the amount of time between data points.")
    properties.Add("Interval", "The full duration of all data provided.")
    properties.Add("IntervalUnits", "The units of the provided full duration of all data.")
    properties.Add("AvgHeadCol", "The average head for this reservoir.")

    WR_PROP_DESC = properties

    AddEntityColumnDescriptions(WR_PROP_DESC, "reservoir")
  End Sub

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    ' Grid setup, binding and data maps run only at run time, not in the designer.
    If Not DesignMode Then
      DefaultInitializeGrid(gridReservoirs, True, True)

      RebindWaterReservoirGrid()

      ' Created after the grid is initialized and bound; OnFormClosed closes it.
      _notesBinder = New FlexGridNoteEditorTie(gridReservoirs, "Notes")

      ' The unit columns offer only the allowed subsets of TimeAccumulation.Units, shown by name.
      gridReservoirs.Cols("IntervalUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", SiteDataResource.ALLOWED_INTERVAL_UNITS)
      gridReservoirs.Cols("PeriodUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", SiteDataResource.ALLOWED_PERIOD_UNITS)

      ucReservoirData.DataFolder = "Reservoirs"
      ResetColumnDesriptions()
    End If

  End Sub

  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    ' Release all resource references
    RebindGrid(gridReservoirs, EMPTY_WR_SRC, EMPTY_WR_SRC, AddressOf list_SortApplied)

    ' Handlers are removed and the reference cleared so the reservoir no longer holds this form
    ' through its events.
    RemoveReservoirHandlers(myReservoir)
    myReservoir = Nothing

    _notesBinder.Close()
  End Sub

  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()
    ' Row error marks on the grid are cleared along with the base form's indicators.
    ClearRowErrors(gridReservoirs, True, False)
  End Sub

End Class
