' Shows a load container's first data set as a one-column editable grid, with one row per time
' period, and keeps it in step with the container. Changing the container or its timing only sets
' _needsDataReload; the Application.Idle handler rebuilds the grid later, so many changes in a row
' cost one reload. Grid edits, pastes, CSV import and the notional-data generator all write
' through LoadDataRow into the container's undoable list. The container's change events repaint
' the data column. Handlers on each data set are attached and detached by hand as sets come and
' go. The current data can also be saved as a named profile file, and SavedProfile reports its
' path.
Imports System.ComponentModel
Imports Common
Imports Common.Serialization
Imports C1Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Units
Imports Common.Time
Imports Common.Undoing
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports DRANONO.GUI.Controls
Imports Common.Entities
Imports MDT.Controls

Partial Public Class ucSingleLoadContainer
    Inherits MDTUserControl
    ''' <summary>
    ''' Signature of SavedProfile; the argument carries the full path of the profile file just
    ''' written.
    ''' </summary>
    Public Delegate Sub SavedProfileEventHandler(ByVal sender As ucSingleLoadContainer, ByVal args As SingleValueEventArgs(Of String))
    Public Event SavedProfile As SavedProfileEventHandler

    ''' <summary>
    ''' Message box shared by all instances, shown when reading a CSV file logs any message.
    ''' </summary>
    Protected Shared ReadOnly MMImportFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "CSV Import Failed")

    ''' <summary>
    ''' Shared empty placeholder; ReloadDataGrid binds the grid to it while it reshapes _dataSrc.
    ''' </summary>
    Private ReadOnly Shared EMPTY_DAT_SRC As BindingList(Of LoadDataRow) = New BindingList(Of LoadDataRow)()
    ''' <summary>
    ''' One grid row: a view of element _index of the container's first load data list, plus the
    ''' time offset of that period.
    ''' </summary>
    Public Class LoadDataRow
        Public Property LoadContainer As ILoadContainer
        Public Property TimePeriod As TimeSpan
        Private ReadOnly _index As Integer

        ''' <summary>
        ''' The value is always lds(_index); col only takes part in the range check, so any col
        ''' below lds.Count reads the same element.
        ''' </summary>
        Default Public Property Item(ByVal col As Integer) As Double
            Get
                ' With no container the grid shows -1. With no data set or col or this row out of
                ' range it shows 0.
                If LoadContainer Is Nothing Then
                    Return -1
                End If
                Dim lds As IListWithUndo(Of Double) = LoadContainer.LoadDataSets.FirstOrDefault()?.LoadDataList
                If lds Is Nothing OrElse col >= lds.Count OrElse _index >= lds.Count Then
                    Return 0.0
                End If
                Return lds(_index)
            End Get
            Set(ByVal value As Double)
                ' A plain assignment gets its own unnamed undo pack, so each such write is a
                ' separate undo step.
                Item(col, New UndoPack("")) = value
            End Set
        End Property
        ''' <summary>
        ''' Writes into the container's list under the given undo pack, so several writes can be
        ''' grouped into one undo step.
        ''' </summary>
        Default Public WriteOnly Property Item(ByVal col As Integer, ByVal undos As IUndoPack) As Double
            Set
                If LoadContainer Is Nothing Then
                    Exit Property
                End If
                Dim lds As IListWithUndo(Of Double) = LoadContainer.LoadDataSets.FirstOrDefault()?.LoadDataList
                ' An equal value is skipped, so rewriting an unchanged cell adds no undo entry.
                If lds Is Nothing OrElse _index >= lds.Count OrElse lds(_index) = value Then
                    Exit Property
                End If
                lds.Item(_index, undos) = value
            End Set
        End Property
        ''' <summary>
        ''' r is fixed for the row's lifetime; ReloadDataGrid relies on row r of _dataSrc having
        ''' index r.
        ''' </summary>
        Public Sub New(ByVal ls As ILoadContainer, ByVal tp As TimeSpan, ByVal r As Integer)
            _index = r
            LoadContainer = ls
            TimePeriod = tp
        End Sub
    End Class
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Binds the grid and generator drop-down, enables controls only when a container is set, and
    ''' starts the idle-time reload hook.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridData, True, True)
        gridData.DataSource = _dataSrc
        gridData.Enabled = (myLoadCont IsNot Nothing)
        panDataControls.Enabled = gridData.Enabled
        cddcGenData.Text = "Generate Notional Data"
        cddcGenData.DropDownForm = _dataGenDlg
        gridData.Dock = DockStyle.Fill

        ' System.Windows.Forms.Application.Idle is a static event. It must be removed in me_Disposed, or it keeps this
        ' control alive and keeps calling it.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
        ManageGenerateDataControl()
        ManageSaveDataControl()
    End Sub
    ''' <summary>
    ''' Enables the generator drop-down only with a container, exactly one selected column, and that
    ''' column past the first non-fixed one. With Cols.Fixed = 1, columns 0 and 1 give -1 and -2 and
    ''' are rejected, and column 2 gives 0 and is accepted. Returns the resulting enabled state.
    ''' </summary>
    Protected Function ManageGenerateDataControl() As Boolean
        If myLoadCont Is Nothing Then
            cddcGenData.Enabled = False
            Return False
        End If

        Dim selCols As Common.Collections.IReadOnlyCollection(Of C1.Win.C1FlexGrid.Column) = FlexGrid.UtilFuncs.SelectedColumns(gridData, False)
        If selCols.Count <> 1 Then
            cddcGenData.Enabled = False
            Return False
        End If

        If (selCols.First().Index - gridData.Cols.Fixed - 1) < 0 Then
            cddcGenData.Enabled = False
            Return False
        End If

        Me.cddcGenData.Enabled = True
        Return cddcGenData.Enabled
    End Function
    ''' <summary>
    ''' Runs before every key reaches the grid. It clears _datPasteUndos each time and recreates it
    ''' only on a bare Ctrl+V. The SetUnboundValue calls that the paste causes then share one undo
    ''' step, and ordinary edits pass Nothing.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        _datPasteUndos = Nothing
        If myLoadCont Is Nothing Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim lds As IListWithUndo(Of Double) = myLoadCont.LoadDataSets.FirstOrDefault()?.LoadDataList
        If lds Is Nothing OrElse lds.Count = 0 Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim c As Integer = gridData.Col

        ' Calculate data sub-column
        c -= gridData.Cols.Fixed
        ' The extra 1 skips the first non-fixed column, so data column 0 is grid column Fixed + 1.
        c -= 1

        ' Ensure column is data value
        If c < 0 OrElse c >= lds.Count Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim currVal = lds(c)

        ' Check modifier keys
        Dim bCtrl As Boolean = Control.ModifierKeys.HasFlag(Keys.Control)
        Dim bAlt As Boolean = Control.ModifierKeys.HasFlag(Keys.Alt)
        Dim bShift As Boolean = Control.ModifierKeys.HasFlag(Keys.Shift)

        If bCtrl AndAlso Not bAlt AndAlso Not bShift AndAlso CInt(m.WParam) = Keys.V Then
            ' Ctrl+V detected (paste)
            _datPasteUndos = New UndoPack("Paste load values for " & Common.Entities.UtilFuncs.GetTypeAndIDString(myLoadCont))
        End If

        Return MyBase.ProcessKeyPreview(m)
    End Function
    ''' <summary>
    ''' Same selection rules as ManageGenerateDataControl, but for the save button. The button is
    ''' disabled first, so every early return leaves it off.
    ''' </summary>
    Protected Function ManageSaveDataControl() As Boolean
        btnSaveProfile.Enabled = False

        If myLoadCont Is Nothing Then
            Return False
        End If

        Dim selCols As Common.Collections.IReadOnlyCollection(Of C1.Win.C1FlexGrid.Column) = FlexGrid.UtilFuncs.SelectedColumns(gridData, False)
        If selCols.Count <> 1 Then
            Return False
        End If

        If (selCols.First().Index - gridData.Cols.Fixed - 1) < 0 Then
            Return False
        End If

        btnSaveProfile.Enabled = True
        Return btnSaveProfile.Enabled
    End Function
    Private Sub gridData_SelChange(sender As Object, e As EventArgs) Handles gridData.SelChange
        ManageGenerateDataControl()
        ManageSaveDataControl()
    End Sub
    ''' <summary>
    ''' Clearing the WithEvents field also drops its Handles-bound events. The per-data-set handlers
    ''' are removed first, while myLoadCont still points at the old container.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _dataGenDlg.Close()
        RemoveAllDataSetHandlers()
        myLoadCont = Nothing
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub
    ''' <summary>
    ''' The old container's data-set handlers must be removed before the field changes, because
    ''' RemoveAllDataSetHandlers walks myLoadCont's own sets. The grid rebuild is deferred to the
    ''' next idle pass.
    ''' </summary>
    Public Property LoadContainer As ILoadContainer
        Get
            Return myLoadCont
        End Get
        Set(ByVal value As ILoadContainer)
            RemoveAllDataSetHandlers()
            myLoadCont = value
            _needsDataReload = True
            gridData.Enabled = (myLoadCont IsNot Nothing)
            panDataControls.Enabled = gridData.Enabled
            AddAllDataSetHandlers()
            ManageSaveDataControl()
        End Set
    End Property
    Private WithEvents myLoadCont As ILoadContainer = Nothing
    Private ReadOnly _dataSrc As BindingList(Of LoadDataRow) = New BindingList(Of LoadDataRow)()
    Private ReadOnly _dataGenDlg As ucGeneratorData = New ucGeneratorData()
    ''' <summary>
    ''' Resizes _dataSrc to the container's period count and reuses existing rows where it can. It
    ''' leaves a single data column captioned with the container ID and DataUnitsLabel. The Finally
    ''' block rebinds and ends the update even on Exit Try or an exception.
    ''' </summary>
    Private Sub ReloadDataGrid()
        gridData.BeginUpdate()

        Try
            If myLoadCont Is Nothing Then
                _dataSrc.Clear()
                gridData.Cols.Count = gridData.Cols.Fixed + 1
                Exit Try
            End If

            ' Hours per period. For example, Period 15 in Minutes gives 0.25, so row 4 starts at 1
            ' hour.
            Dim deltaH As Double = TimeAccumulation.Convert(myLoadCont.PeriodUnits, TimeAccumulation.Units.Hours, myLoadCont.Period)
            Dim numDataRows As Integer = myLoadCont.NumTimePeriods(TimeAccumulation.Units.Hours)


            ' Detached while rows are added and removed, so the grid does not react to each list
            ' change. It is rebound in Finally.
            gridData.DataSource = EMPTY_DAT_SRC


            ' Rows are trimmed from the end, which keeps each remaining row's fixed index equal to
            ' its position.
            While _dataSrc.Count > numDataRows
                _dataSrc.RemoveAt(_dataSrc.Count - 1)
            End While

            For r As Integer = 0 To _dataSrc.Count - 1 Step 1
                Dim row As LoadDataRow = _dataSrc(r)
                row.LoadContainer = myLoadCont
                row.TimePeriod = TimeSpan.FromHours(r * deltaH)
            Next r

            While _dataSrc.Count < numDataRows
                _dataSrc.Add(New LoadDataRow(myLoadCont, TimeSpan.FromHours(_dataSrc.Count * deltaH), _dataSrc.Count))
            End While

            ' Fixed columns, then one more column, then the single data column, whose index is
            ' Fixed + 1.
            gridData.Cols.Count = gridData.Cols.Fixed + 1 + 1
            Dim c As Integer = gridData.Cols.Fixed + 1

            gridData.Cols(c).Caption = Common.Entities.UtilFuncs.GetIDString(myLoadCont) & DataUnitsLabel
        Finally
            gridData.DataSource = _dataSrc

            gridData.AutoSizeCol(0)
            gridData.Invalidate()
            gridData.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Undo pack for the paste in progress; ProcessKeyPreview sets it and gridData_SetUnboundValue
    ''' uses it.
    ''' </summary>
    Private _datPasteUndos As UndoPack = Nothing
    ''' <summary>
    ''' Any logged message is shown, but only errors stop the import. After that the container is
    ''' filled from the rows read and the grid is flagged for reload.
    ''' </summary>
    Private Sub ImportCSV(ByVal fileName As String)
        If myLoadCont Is Nothing Then
            Exit Sub
        End If

        Dim lvvf As New Common.Collections.List(Of Common.Collections.IList(Of Double))(1000)
        Dim log As New Logging.Log()
        MDT.UtilFuncs.ReadCSVDataFromFile(fileName, lvvf, log)
        If log.Count > 0 Then
            MMImportFailed.Show(log)
        End If
        If log.HasErrors Then
            Exit Sub
        End If

        myLoadCont.PopulateDataFromList(lvvf)
        _needsDataReload = True
    End Sub
    Private _storedDataPth As String = Nothing
    ''' <summary>
    ''' Set by anything that changes the row count, timing or stored data. It is cleared only after
    ''' application_Idle has rebuilt the grid.
    ''' </summary>
    Private _needsDataReload As Boolean = False
    ''' <summary>
    ''' Any change to interval, period or their units changes the row count and times, so the grid
    ''' is flagged and the generator gets the new timing.
    ''' </summary>
    Private Sub myLoadCont_ChangedDataTiming(ByVal sender As ILoadContainer, ByVal args As EventArgs) Handles myLoadCont.ChangedInterval, myLoadCont.ChangedIntervalUnits, myLoadCont.ChangedPeriod, myLoadCont.ChangedPeriodUnits
        _needsDataReload = True
        _dataGenDlg.ApplyTimeProperties(myLoadCont)
    End Sub
    ''' <summary>
    ''' Does the deferred rebuild at most once per idle pass, and never in the designer.
    ''' </summary>
    Private Sub application_Idle(ByVal sender As Object, ByVal args As EventArgs)
        If Me.DesignMode Then
            Exit Sub
        End If

        If _needsDataReload Then
            ReloadDataGrid()
            _needsDataReload = False
        End If
    End Sub

    Private Sub myLoadCont_ChangePropCanceled(ByVal sender As Object, ByVal args As ReasonedCancelEventArgs) Handles myLoadCont.ChangeIntervalCanceled, myLoadCont.ChangePeriodCanceled, myLoadCont.ChangeIntervalUnitsCanceled, myLoadCont.ChangePeriodUnitsCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub
    Private Sub myLoadCont_AfterChangingProp(ByVal sender As Object, ByVal args As ReasonedCancelEventArgs) Handles myLoadCont.AfterChangingInterval, myLoadCont.AfterChangingPeriod, myLoadCont.AfterChangingIntervalUnits, myLoadCont.AfterChangingPeriodUnits
        entity_AfterChangingProp(sender, args)
    End Sub
    ''' <summary>
    ''' Fills the single data column with a generated series after the generator closes with OK. The
    ''' generator config is sized to a year: if interval units are Years, it covers Interval years.
    ''' Otherwise it covers one year, and the result is cut down to the interval.
    ''' </summary>
    Private Sub cddcGenData_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcGenData.DropDownClosed
        If Me._dataGenDlg.DialogResult <> DialogResult.OK Then
            Exit Sub
        End If
        If myLoadCont Is Nothing Then
            Exit Sub
        End If

        Dim genCfg As DataGeneratorConfig = Me._dataGenDlg.DataConfig
        Dim dataGen As New DataGenerator()

        Dim iSU As TimeAccumulation.Units = myLoadCont.IntervalUnits
        Dim iPU As TimeAccumulation.Units = myLoadCont.PeriodUnits

        Dim iI As Integer = myLoadCont.Interval
        Dim iP As Integer = myLoadCont.Period

        Dim dailyInt As Boolean = False
        If iSU = TimeAccumulation.Units.Years Then
            genCfg.YearlyPeriod = iI
            genCfg.DailyPeriods = 365 * iI
        Else
            genCfg.YearlyPeriod = 1
            genCfg.DailyPeriods = 365
            dailyInt = True
        End If

        Dim dailyPer As Integer = 1

        ' Steps per year from the period. For example, Period 1 in Hours gives 8760 steps and 24
        ' per day. Other period units keep the config's TimeSteps and a dailyPer of 1.
        Select Case iPU
            Case TimeAccumulation.Units.Hours
                genCfg.TimeSteps = CInt(365 * (24 / iP))
                dailyPer = CInt(24 / iP)
            Case TimeAccumulation.Units.Minutes
                genCfg.TimeSteps = CInt(365 * (1440 / iP))
                dailyPer = CInt(1440 / iP)
            Case TimeAccumulation.Units.Seconds
                genCfg.TimeSteps = CInt(365 * (86400 / iP))
                dailyPer = CInt(86400 / iP)
        End Select

        If genCfg.YearlyPeriod <> 1 Then
            genCfg.TimeSteps *= iI
        End If

        Dim data() As Double = dataGen.GenerateYear(genCfg)

        ' Keeps only the first interval's worth of values. For example, 7 Days at 1 hour periods
        ' gives 24 * 7 = 168 values. Any unit other than Years or Days is treated as weeks.
        If dailyInt Then
            Dim sz As Integer
            If iSU = TimeAccumulation.Units.Days Then
                sz = dailyPer * iI
            Else
                sz = dailyPer * 7 * iI
            End If
            Dim cData(sz) As Double
            Array.Copy(data, 0, cData, 0, sz)
            data = cData
        End If
        ' Every write below goes into this one pack, so the whole generation undoes as one step.
        Dim um As New InvalidatingUndoPack("Generate all load data for " & Common.Entities.UtilFuncs.GetTypeAndIDString(myLoadCont), gridData)
        Dim c As Integer = gridData.Cols.Count - 1
        For r As Integer = 0 To data.Length - 1
            ' Data index r is read from grid row r + 1. Rows with no bound item are skipped, as is
            ' an index at or beyond the list's length, by the row setter.
            Dim row As LoadDataRow = FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(gridData, r + 1)
            If row IsNot Nothing Then row.Item(c, um) = data(r)
        Next r
        gridData.Invalidate()
    End Sub
    ''' <summary>
    ''' Any text assigned, including the one set in OnLoad, ends up as this caption.
    ''' </summary>
    Private Sub cddcGenData_TextChanged(sender As Object, e As EventArgs) Handles cddcGenData.TextChanged
        cddcGenData.Text = "Generate Data"
    End Sub
    Public Property DataUnitsLabel As String = String.Empty
    ''' <summary>
    ''' Setting a new folder clears the cached profile directory, so the next read of
    ''' StoredProfileDataDirectory recomputes it.
    ''' </summary>
    Public Property DataFolder As String
        Get
            Return _storedDataFolder
        End Get
        Set(ByVal value As String)
            _storedDataFolder = value
            _storedDataPth = String.Empty
        End Set
    End Property
    Private _storedDataFolder As String = String.Empty
    ''' <summary>
    ''' Computed lazily from the folder and cached. With no folder set it returns whatever is
    ''' cached, which may be empty or Nothing.
    ''' </summary>
    Public ReadOnly Property StoredProfileDataDirectory As String
        Get
            If String.IsNullOrEmpty(_storedDataPth) AndAlso Not String.IsNullOrEmpty(_storedDataFolder) Then
                _storedDataPth = Driver.MakeDataDirectory(_storedDataFolder)
            End If

            Return _storedDataPth
        End Get
    End Property
    ''' <summary>
    ''' Asks for a name and notes, and leaves on cancel before anything is written. Then it writes
    ''' the first data set's list, with the container's period and interval, to "&lt;name&gt;.msrd"
    ''' in the profile directory. FileMode.Create replaces an existing file of that name.
    ''' </summary>
    Private Sub btnSaveProfile_Click(sender As Object, e As EventArgs) Handles btnSaveProfile.Click
        Dim selCol As C1.Win.C1FlexGrid.Column = FlexGrid.UtilFuncs.SelectedColumns(gridData, False).First()
        Dim c As Integer = selCol.Index
        If myLoadCont Is Nothing Then
            Exit Sub
        End If

        c -= gridData.Cols.Fixed
        c -= 1

        Dim pnl As New ucNameAndNotes()
        Using bd As New BasicDialog(Of ucNameAndNotes)("Enter Information for this Profile:", pnl, True, True)
            bd.Width = 400
            If bd.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If
        End Using
        Dim pth As String = IO.Path.Combine(StoredProfileDataDirectory, pnl.InputName & ".msrd")
        Dim ld As LoadDataWithTier = myLoadCont.LoadDataSets?.FirstOrDefault()
        Dim slc As New StoredTierLoadConfiguration(pth) With {.Notes = pnl.InputNotes, .LoadData = ld?.LoadDataList}
        slc.TakePeriodAndInterval(myLoadCont)
        Dim fs As New IO.FileStream(pth, IO.FileMode.Create)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        bf.Binder = New Driver.CustomSerializationBinder()
        ' The configuration is saved into an archive node keyed by its type and GUID, and the
        ' archive is written with the binary formatter and custom binder.
        Dim arch As New Archive(My.Application.Info.Version)
        Dim slcAN As ArchiveNodeImpl = arch.AddEmptyNode(slc.GetType(), slc.GUID.ToString())
        slc.SaveConfigurationData(slcAN, Nothing)
        arch.WriteFormatted(bf, fs)
        fs.Close()
        ' Links the saved configuration to the data set before listeners hear the path.
        If ld IsNot Nothing Then
            ld.StoredConfiguration = slc
        End If
        RaiseEvent SavedProfile(Me, New SingleValueEventArgs(Of String)(pth))

    End Sub
    ''' <summary>
    ''' The grid asks for each data cell here; the value comes from the row through
    ''' LoadDataRow.Item.
    ''' </summary>
    Private Sub gridData_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridData.GetUnboundValue
        Dim c As Integer = e.Col
        c -= gridData.Cols.Fixed
        c -= 1

        Dim r As LoadDataRow = FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(gridData, e.Row)
        If r IsNot Nothing Then
            e.Value = r.Item(c)
        End If
    End Sub
    ''' <summary>
    ''' Only text that parses to a non-negative number is written; anything else leaves the value
    ''' unchanged. During a paste, the writes share _datPasteUndos.
    ''' </summary>
    Private Sub gridData_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridData.SetUnboundValue
        Dim c As Integer = e.Col
        c -= gridData.Cols.Fixed
        c -= 1

        Dim r As LoadDataRow = FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(gridData, e.Row)
        If r Is Nothing Then
            Exit Sub
        End If

        Dim dbl As Double = 0.0
        If Double.TryParse(Convert.ToString(e.Value), dbl) AndAlso dbl >= 0.0 Then
            r.Item(c, _datPasteUndos) = dbl
        End If
    End Sub
    Private Sub btnImportCSV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImportCSV.Click
        ' A Nothing result (no file chosen) imports nothing.
        Dim fileName As String = UtilFuncs.GetFileName("Open File Dialog", "CSV  |*.csv")

        If fileName IsNot Nothing Then
            ImportCSV(fileName)
        End If
    End Sub
    ''' <summary>
    ''' Keeps the per-data-set handlers matched to the container's current list, so sets added later
    ''' also refresh the grid.
    ''' </summary>
    Private Sub myLoadCont_AddedLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Handles myLoadCont.AddedLoadDataSet
        AddDataSetHandlers(args.Item)
    End Sub
    Private Sub myLoadCont_RemovedLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Handles myLoadCont.RemovedLoadDataSet
        RemoveDataSetHandlers(args.Item)
    End Sub
    Private Sub AddAllDataSetHandlers()
        If myLoadCont Is Nothing Then
            Exit Sub
        End If

        For Each ds As LoadDataWithTier In myLoadCont.LoadDataSets
            AddDataSetHandlers(ds)
        Next ds
    End Sub
    Private Sub RemoveAllDataSetHandlers()
        If myLoadCont Is Nothing Then
            Exit Sub
        End If

        For Each ds As LoadDataWithTier In myLoadCont.LoadDataSets
            RemoveDataSetHandlers(ds)
        Next ds
    End Sub
    ''' <summary>
    ''' Must stay paired with RemoveDataSetHandlers; a missed removal would keep this control
    ''' subscribed to a set it no longer shows.
    ''' </summary>
    Private Sub AddDataSetHandlers(ByVal ds As LoadDataWithTier)
        AddHandler ds.ChangedStoredConfiguration, AddressOf ds_ChangedStoredConfiguration
        AddHandler ds.ChangedLoadDataListItem, AddressOf dataSet_ValueChanged
    End Sub
    Private Sub RemoveDataSetHandlers(ByVal ds As LoadDataWithTier)
        RemoveHandler ds.ChangedStoredConfiguration, AddressOf ds_ChangedStoredConfiguration
        RemoveHandler ds.ChangedLoadDataListItem, AddressOf dataSet_ValueChanged
    End Sub
    ''' <summary>
    ''' Forwards the change and repaints only the last grid column, which is the data column.
    ''' </summary>
    Private Sub dataSet_ValueChanged(ByVal sender As IRegularPeriodData, ByVal args As ModifiedValueWithUndoEventArgs(Of Double))
        entity_ChangedProp_ForAll(sender, args)
        gridData.Cols(gridData.Cols.Count - 1).Invalidate()
    End Sub
    ''' <summary>
    ''' A new stored configuration may replace the data, so a full reload is queued.
    ''' </summary>
    Private Sub ds_ChangedStoredConfiguration(sender As LoadDataWithTier, args As ModifiedValueWithUndoEventArgs(Of StoredTierLoadConfiguration))
        _needsDataReload = True
    End Sub
    ''' <summary>
    ''' Refreshes the generator's timing from the container and asks for its plot to be rebuilt
    ''' before the drop-down is shown.
    ''' </summary>
    Private Sub cddcGenData_BeforeDropDownOpen(sender As Object, e As EventArgs) Handles cddcGenData.BeforeDropDownOpen
        LoadConfigProperties()
        _dataGenDlg.NeedsPlotRebuild = True
    End Sub
    Private Sub cddcGenData_DropDownOpened(sender As Object, e As EventArgs) Handles cddcGenData.DropDownOpened
    End Sub
    Private Function LoadConfigProperties() As DataGeneratorConfig
        _dataGenDlg.ApplyTimeProperties(myLoadCont)

        Return _dataGenDlg.DataConfig
    End Function
    ''' <summary>
    ''' Replaces the generator's configuration; it is used the next time the drop-down opens.
    ''' </summary>
    Public WriteOnly Property DefaultGenerator As DataGeneratorConfig
        Set(ByVal value As DataGeneratorConfig)
            _dataGenDlg.DataConfig = value
        End Set
    End Property
End Class
