' Edits a single ThermalLoad, shown as the only row of gridThermLoad, inside an MDTForm dialog.
' Assigning the ThermalLoad property unhooks the old load's value events, empties the grid, then
' hooks the new load and binds a one-item list to the grid. Two unbound columns are filled by
' hand: the average load, and a stored configuration picked from a combo list. That list is
' rebuilt from "*.msrd" files each time the column starts editing. Grid selection drives the
' ucThermData control, and closing the form unbinds the grid and releases the load.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Undoing

''' <summary>
''' Adds thermal loads to MDT ThermalLoad instance
''' </summary>
''' <remarks></remarks>
Public Class frmEditThermalLoad
    Inherits MDTForm

    ''' <summary>
    ''' Property descriptions passed to the grid tooltip handler on mouse move.
    ''' </summary>
    Private Shared ReadOnly TL_PROP_DESC As IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Shared empty list used as both the data source and the second RebindGrid argument whenever
    ''' no load is bound.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TL_SRC As New UIDObservableKeyedBindingList(Of ThermalLoad)
    ''' <summary>
    ''' For logging failure to read a stored configuration
    ''' </summary>
    ''' <remarks></remarks>
    Protected Shared ReadOnly MMStoredConfigReadFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                              New Size(500, 125), Nothing, "", "", -1, True, False,
                              "Stored Configuration Read Failed")
    ''' <summary>
    ''' The thermal load being edited by this Edit form
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents myThermalLoad As ThermalLoad

    ''' <summary>
    ''' Holds known stored configurations accessible to the GUI (from directory read at start-up)
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _knownStoredConfigs As New List(Of StoredTierLoadConfiguration)(10)
    ''' <summary>
    ''' Holds value of directory with known stored configurations
    ''' </summary>
    ''' <remarks></remarks>
    Private _storedDataDir As String = Nothing

    ''' <summary>
    ''' Links the "Notes" grid column to a note editor; created in OnLoad and closed in
    ''' OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie
    ''' <summary>
    ''' Gets the single ThermalLoad being edited
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ThermalLoad As ThermalLoad
        Get
            Return myThermalLoad
        End Get
        Set(value As ThermalLoad)
            ' Handlers come off the outgoing load and the grid is bound to the empty list before
            ' the field changes. This way the grid never shows a load whose events are no longer
            ' tracked.
            RemoveThermalLoadHandlers(myThermalLoad)
            RebindGrid(Of ThermalLoad)(gridThermLoad, EMPTY_TL_SRC, EMPTY_TL_SRC, AddressOf list_SortApplied)
            myThermalLoad = value
            AddThermalLoadHandlers(myThermalLoad)
            RebindThermalLoadGrid()
        End Set
    End Property
    ''' <summary>
    ''' Updates both flexgrid errors for the <see cref="ThermalLoad"/>
    ''' </summary>
    ''' <param name="errLog">a log to prepend to warning output messages</param>
    ''' <returns>list of current warnings/errors (including prepended log validity, if passed)</returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base-form errors are collected first, and the row errors from gridThermLoad are then
        ' merged into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Returns the data directory in which to look for or store configurations for stored data sets
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Use of this directory is agreed with the GUI Driver</remarks>
    Public ReadOnly Property StoredProfileDataDirectory As String
        Get
            ' The directory is asked of Driver once and then cached. An empty result is not
            ' cached, so Driver is asked again on the next read.
            If String.IsNullOrEmpty(_storedDataDir) Then
                _storedDataDir = Driver.MakeThermalLoadDataDirectory()
            End If
            Return _storedDataDir
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridThermLoad, True, True)
        ShowToolBar = True
        CenterOkAndCancelButtons()

        ' Built after DefaultInitializeGrid so it attaches to the fully initialised grid.
        _notesBinder = New FlexGridNoteEditorTie(gridThermLoad, "Notes")

        ucThermData.DataFolder = "Thermal"
    End Sub
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Unbinds the grid, then clears the property. The setter also removes the affiliated-value
        ' handlers from the load.
        RebindGrid(Of ThermalLoad)(gridThermLoad, EMPTY_TL_SRC, EMPTY_TL_SRC, AddressOf list_SortApplied)
        ThermalLoad = Nothing ' drop all the references to enclosed unmanaged objects

        _notesBinder.Close()
    End Sub
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridThermLoad, True, False)
    End Sub
    Protected Overridable Sub AddThermalLoadHandlers(l As ThermalLoad)
        If l IsNot Nothing Then
            AddAllAffiliatedValueEvents(l, Me)
        End If

    End Sub

    Protected Overridable Sub RemoveThermalLoadHandlers(l As ThermalLoad)
        If l IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(l, Me)
        End If
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridThermLoad.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridThermLoad.FinishEditing()
    End Sub
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        CenterOkAndCancelButtons()
    End Sub
    ''' <summary>
    ''' Moves the two dismiss buttons so that their combined span is centred in panDismissBtns while
    ''' their gap and order stay the same. Example: a panel 300 wide, btnOk at left 100 and
    ''' btnCancel at left 185, each 75 wide, give a span of 260 - 100 = 160. btnOk moves to 150 - 80
    ''' = 70, and btnCancel's right edge to 230, so its left is 155 and the 10-pixel gap is kept.
    ''' </summary>
    Protected Sub CenterOkAndCancelButtons()
        If btnOk IsNot Nothing AndAlso btnCancel IsNot Nothing Then
            Dim ltButton As Button = If(btnOk.Left < btnCancel.Left, btnOk, btnCancel)
            Dim rtButton As Button = If(btnOk.Right > btnCancel.Right, btnOk, btnCancel)
            Dim span As Integer = rtButton.Right - ltButton.Left
            ' This section seems clunky but it keeps the original gap and symmetry (draw from left)
            Dim panelWidth As Integer = panDismissBtns.Width
            ' CInt rounds halves to even, so an odd panel width or span can shift the pair by one
            ' pixel.
            Dim firstLeftPt As Integer = CInt(panelWidth / 2 - span / 2)
            Dim secondRightPt As Integer = CInt(panelWidth / 2 + span / 2)
            ltButton.Left = firstLeftPt
            rtButton.Left = secondRightPt - rtButton.Width
        End If
    End Sub
    ''' <summary>
    ''' Any undo-stack change repaints the grid, so the unbound columns are fetched again.
    ''' </summary>
    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        gridThermLoad.Invalidate()
    End Sub

    ''' <summary>
    ''' A fresh BindingList holding only myThermalLoad is bound when a load exists. With no load,
    ''' the shared empty list is bound instead.
    ''' </summary>
    Private Sub RebindThermalLoadGrid()
        Dim src As IList(Of ThermalLoad) = EMPTY_TL_SRC
        If myThermalLoad IsNot Nothing Then
            src = New System.ComponentModel.BindingList(Of ThermalLoad)
            src.Add(myThermalLoad)
        End If

        RebindGrid(Of ThermalLoad)(gridThermLoad, src, EMPTY_TL_SRC, AddressOf list_SortApplied)
    End Sub

    Private Sub gridThermLoad_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridThermLoad.BeforeEdit
        ' The combo list is refreshed just before the stored-configuration cell opens its editor,
        ' so files added since the last edit appear.
        Dim storedProfileColIndex As Integer = gridThermLoad.Cols("StoredConfigCol").Index
        If e.Col = storedProfileColIndex Then
            ReloadStoredDataComboData()
        End If
    End Sub

    ''' <summary>
    ''' Handles a value chosen in the stored-configuration column. "&lt;None&gt;" clears the load's
    ''' configuration. Any other value is matched by StringID against the list from the last
    ''' ReloadStoredDataComboData; a value with no match changes nothing.
    ''' </summary>
    Private Sub gridThermLoad_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridThermLoad.SetUnboundValue
        Dim tLoad As ThermalLoad = GetBoundRowItem(Of ThermalLoad)(gridThermLoad, e.Row)
        If tLoad IsNot Nothing Then
            If e.Value.ToString() = "<None>" Then
                tLoad.StoredConfiguration = Nothing
                Exit Sub
            End If
            Dim selValue As StoredTierLoadConfiguration = Nothing
            For Each configuration As StoredTierLoadConfiguration In _knownStoredConfigs
                If configuration.StringID = e.Value.ToString() Then
                    selValue = configuration
                    Exit For
                End If
            Next
            If selValue IsNot Nothing Then
                Dim storedCurs As Cursor = Cursor
                Cursor = Cursors.WaitCursor
                Try
                    ' The configuration is assigned only when loading reports no errors. Any
                    ' non-empty log, warnings included, is shown to the user. The cursor is
                    ' restored in Finally even if loading throws.
                    Dim loadLog As Log = selValue.LoadConfigurationData(Nothing, True)
                    If Not loadLog.HasErrors Then
                        tLoad.StoredConfiguration = selValue
                    End If
                    If Not loadLog.IsEmpty Then
                        MMStoredConfigReadFailed.Show(loadLog)
                    End If
                Finally
                    Cursor = storedCurs
                End Try

            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads the <see cref="StoredProfileDataDirectory"/> and updates the ComboList for "StoredConfigCol" on 
    ''' <see cref="gridThermLoad"/>
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReloadStoredDataComboData()
        ' Rebuilds _knownStoredConfigs and a pipe-separated combo string that starts with
        ' "<None>". Example: files with IDs A and B yield "<None>|A|B|", trimmed to "<None>|A|B".
        ' The column's ComboList is written only when the string actually differs.
        Dim configDir As String = StoredProfileDataDirectory
        _knownStoredConfigs.Clear()
        Dim configFiles() As String = IO.Directory.GetFiles(configDir, "*.msrd")
        Dim comboList As String = "<None>|"
        For Each configFile As String In configFiles
            Dim stdConfig As New StoredTierLoadConfiguration(configFile)
            _knownStoredConfigs.Add(stdConfig)
            comboList &= stdConfig.StringID & "|"
        Next
        comboList = comboList.Trim("|"c)
        Dim colObj As Column = gridThermLoad.Cols("StoredConfigCol")
        If colObj.ComboList <> comboList Then
            colObj.ComboList = comboList
        End If
    End Sub
    ''' <summary>
    ''' Supplies values for the unbound columns. AvgLoadCol shows the Second item of LoadValues, and
    ''' StoredConfigCol shows the StoredConfiguration object itself.
    ''' </summary>
    Private Sub gridThermLoad_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridThermLoad.GetUnboundValue
        Dim tlRowItem As ThermalLoad = GetBoundRowItem(Of ThermalLoad)(gridThermLoad, e.Row)
        If tlRowItem IsNot Nothing Then
            Dim avgColIndex As Integer = gridThermLoad.Cols("AvgLoadCol").Index
            If e.Col = avgColIndex Then
                e.Value = tlRowItem.LoadValues.Second
            Else
                Dim savedConfigColIndex As Integer = gridThermLoad.Cols("StoredConfigCol").Index
                If e.Col = savedConfigColIndex Then
                    e.Value = tlRowItem.StoredConfiguration
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates both error indicators on <see cref="gridThermLoad"/> for <see cref="ThermalLoad"/>
    ''' and makes any needed changes to its contents
    ''' </summary>
    ''' <remarks></remarks>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' ValidateLog runs on the incoming log before each bound row's TestThermalLoad result is
        ' merged into it.
        ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of ThermalLoad)(gridThermLoad,
                                                            Function(l) TestThermalLoad(l),
                                                            True, False))
    End Function

    ''' <summary>
    ''' Performs a validity check on <see cref="ThermalLoad"/> tLoad
    ''' </summary>
    ''' <param name="tLoad">the thermal load to check</param>
    Private Function TestThermalLoad(tLoad As ThermalLoad) As Log

        ' A row with no bound load yields an empty log, so no error is flagged for it.
        If tLoad IsNot Nothing Then
            Return tLoad.VerifyUsability(Nothing)
        End If
        Return New Log()
    End Function
    Private Sub gridThermLoad_KeyDown(sender As Object, e As KeyEventArgs) Handles gridThermLoad.KeyDown
        ' Ctrl+C copies the selected loads. e.Handled is set only when something was copied, so an
        ' empty selection leaves the key to the grid.
        If e.Control AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        End If
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim itemList As IReadOnlyCollection(Of ThermalLoad) = GetSelectedBoundRowItems(Of ThermalLoad)(gridThermLoad, True)
        If itemList.Count > 0 Then
            CopyItemsToClipboard(itemList, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridThermLoad_MouseMove(sender As Object, e As MouseEventArgs) _
        Handles gridThermLoad.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridThermLoad, TL_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' DialogResult is set before Close so the caller can read which button dismissed the form.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Changes to the load data, interval, period or their units alter the computed average. Only
    ''' AvgLoadCol is invalidated to re-read it.
    ''' </summary>
    Private Sub myThermalLoad_ChangedLoadDataList(sender As Object, args As EventArgs) _
        Handles myThermalLoad.ChangedLoadDataList, myThermalLoad.ChangedLoadDataListItem,
        myThermalLoad.ChangedInterval, myThermalLoad.ChangedIntervalUnits, myThermalLoad.ChangedPeriod,
        myThermalLoad.ChangedPeriodUnits
        gridThermLoad.Cols("AvgLoadCol").Invalidate()

    End Sub

    Private Sub gridThermLoad_SelChange(sender As Object, e As EventArgs) Handles gridThermLoad.SelChange
        Dim itemList As IReadOnlyCollection(Of ThermalLoad) = GetSelectedBoundRowItems(Of ThermalLoad)(gridThermLoad, False)
        ' Exactly one selected row feeds ucThermData; zero or several selected rows clear it.
        ucThermData.LoadContainer = If(itemList.Count = 1, itemList.First(), Nothing)

    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Without arguments, the form gets its own new UndoStack inside fresh SubformUtilities.
    ''' </summary>
    Public Sub New()
        Me.New(New SubformUtilities(New UndoStack))
    End Sub

    Public Sub New(utils As SubformUtilities)
        MyBase.New(utils)
        InitializeComponent()
    End Sub

    Public Sub New(forLS As ThermalLoad)
        Me.New(forLS, New SubformUtilities(New UndoStack))
    End Sub

    ''' <summary>
    ''' The load is assigned after InitializeComponent because the setter rebinds gridThermLoad,
    ''' which must already exist.
    ''' </summary>
    Public Sub New(forLS As ThermalLoad, utils As SubformUtilities)
        MyBase.New(utils)
        InitializeComponent()
        ThermalLoad = forLS
    End Sub

#End Region
End Class
