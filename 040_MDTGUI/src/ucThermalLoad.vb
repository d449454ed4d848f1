' Shows one ThermalLoad's load data in a C1FlexGrid, one row per time period, and lets the user
' edit or paste values, import a CSV file, generate a synthetic year of data, and save the data as
' a stored profile file. Grid rows are LoadDataRow objects in _dataSrc; the data column is
' unbound, so GetUnboundValue and SetUnboundValue read and write the load's LoadDataList through
' each row's indexer. Rebuilds are deferred: setting ThermalLoad, a timing change or a CSV import
' only sets _needsDataReload, and the Application.Idle handler then runs ReloadDataGrid once. A
' Ctrl+V keystroke seen in ProcessKeyPreview creates an undo pack that SetUnboundValue attaches to
' every cell written during that paste.
Imports System.ComponentModel
Imports System.IO

Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing

Public Class ucThermalLoad

    ''' <summary>
    ''' Raised after a profile file is written; the argument carries the full path of that file.
    ''' </summary>
    Public Delegate Sub SavedProfileEventHandler(sender As ucThermalLoad, args As SingleValueEventArgs(Of String))
    Public Event SavedProfile As SavedProfileEventHandler

    ''' <summary>
    ''' Shared OK-style message box, 500 by 125, used to show every entry the CSV reader logged,
    ''' whether or not the import went ahead.
    ''' </summary>
    Protected Shared ReadOnly MMImportFailed As _
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing,
                              "", "", -1, True, False, "CSV Import Failed")

    ''' <summary>
    ''' WithEvents, so assigning this field moves all the Handles clauses below from the old load to
    ''' the new one, and setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents myCurrThermLoad As ThermalLoad = Nothing

    ''' <summary>
    ''' Bound item for one grid row: it keeps a load, a fixed index into that load's LoadDataList
    ''' and the time offset shown in the time column.
    ''' </summary>
    Public Class LoadDataRow
        ''' <summary>
        ''' Set only by the constructor; ReloadDataGrid reuses rows in place, so a row's index
        ''' always equals its position in _dataSrc.
        ''' </summary>
        Private ReadOnly _index As Integer

        Public Property ThermalLoad As ThermalLoad
        ''' <summary>
        ''' The col argument is not used; the value always comes from position _index. The getter
        ''' returns -1 when there is no load and 0 when the list is missing or shorter than _index.
        ''' </summary>
        Default Public Property Data(col As Integer) As Double
            Get
                If Me.ThermalLoad Is Nothing Then
                    Return -1
                End If

                Dim dat As ObservableBindingListWithUndo(Of Double) = Me.ThermalLoad.LoadDataList
                If dat Is Nothing OrElse _index >= dat.Count Then
                    Return 0
                End If

                Return dat(_index)
            End Get
            Set(value As Double)
                ' Forwards to the two-argument setter with a fresh unnamed undo pack.
                Data(col, New UndoPack("")) = value
            End Set
        End Property

        ''' <summary>
        ''' Writes through the list's undo-aware indexer and does nothing when the load or list is
        ''' missing or _index is past the end; col is not used here either.
        ''' </summary>
        Default Public WriteOnly Property Data(col As Integer, undos As IUndoPack) As Double
            Set(value As Double)
                If Me.ThermalLoad IsNot Nothing AndAlso Me.ThermalLoad.LoadDataList IsNot Nothing AndAlso _index < Me.ThermalLoad.LoadDataList.Count Then
                    Me.ThermalLoad.LoadDataList.Item(_index, undos) = value
                End If
            End Set
        End Property

        Public Property TimePeriod As TimeSpan
        ''' <summary>
        ''' Creates a default <see cref="LoadDataRow"/> at the provided time period
        ''' and row index
        ''' </summary>
        ''' <param name="tp">The time period</param>
        ''' <param name="r">The row index</param>
        Public Sub New(ls As ThermalLoad, tp As TimeSpan, r As Integer)
            Me._index = r
            Me.ThermalLoad = ls
            Me.TimePeriod = tp
        End Sub
    End Class

    ''' <summary>
    ''' Row objects bound to the grid; ReloadDataGrid resizes this list in place instead of
    ''' replacing it.
    ''' </summary>
    Private ReadOnly _dataSrc As New BindingList(Of LoadDataRow)
    ''' <summary>
    ''' Shared empty list that the grid is bound to while _dataSrc is being changed, so the grid
    ''' does not react to each separate add or remove.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DAT_SRC As BindingList(Of LoadDataRow) = New BindingList(Of LoadDataRow)
    ''' <summary>
    ''' One generator form, reused as the drop-down of cddcGenData and closed when this control is
    ''' disposed.
    ''' </summary>
    Private ReadOnly _dataGenDlg As ucGenLoadData = New ucGenLoadData()
    ''' <summary>
    ''' Not Nothing only between a plain Ctrl+V keystroke and the next key; SetUnboundValue passes
    ''' it along with each write.
    ''' </summary>
    Private _datPasteUndos As UndoPack = Nothing
    Private _storedDataDir As String = Nothing
    Private _needsDataReload As Boolean = False

    Public Property DataUnitsLabel As String = String.Empty

    ''' <summary>
    ''' Grid and panel start enabled only if a load was assigned before the control loaded. The Idle
    ''' handler added here is removed in me_Disposed.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridData, True, True)
        Me.gridData.DataSource = Me._dataSrc
        Me.gridData.Enabled = (Me.myCurrThermLoad IsNot Nothing)

        Me.panDataControls.Enabled = Me.gridData.Enabled

        Me.cddcGenData.Text = "Generate Data"
        Me.cddcGenData.DropDownForm = Me._dataGenDlg
        Me.gridData.Dock = DockStyle.Fill

        AddHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle

        ' Brings both buttons into line with the grid's starting selection.
        ManageGenerateDataControl()
        ManageSaveDataControl()
    End Sub

    ''' <summary>
    ''' Both buttons depend on having exactly one data column selected, so they are re-evaluated on
    ''' every selection change.
    ''' </summary>
    Private Sub gridData_SelChange(sender As Object, e As EventArgs) _
        Handles gridData.SelChange

        ManageGenerateDataControl()
        ManageSaveDataControl()

    End Sub

    Private Sub me_Disposed(sender As Object, e As EventArgs) _
        Handles MyBase.Disposed

        ' Releasing the load here also detaches all WithEvents handlers from it.
        Me._dataGenDlg.Close()

        Me.myCurrThermLoad = Nothing

        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle
    End Sub

    ''' <summary>
    ''' Makes _dataSrc hold exactly NumTimePeriods rows with the time of row r equal to r times the
    ''' period. Example: Period 15 in Minutes gives rowLenHrs 0.25, so row 4 shows 1 hour.
    ''' </summary>
    Private Sub ReloadDataGrid()
        Me.gridData.BeginUpdate()

        Try
            If Me.myCurrThermLoad Is Nothing Then
                Me._dataSrc.Clear()
                ' With no load the rows are cleared, but at least one column after the fixed ones
                ' is kept.
                Me.gridData.Cols.Count = System.Math.Max(Me.gridData.Cols.Fixed + 1, Me.gridData.Cols.Count)
                Return
            End If

            ' Get time length of a grid row in hours
            Dim rowLenHrs As Double = TimeAccumulation.Convert(Me.myCurrThermLoad.PeriodUnits, TimeAccumulation.Units.Hours, Me.myCurrThermLoad.Period)

            ' Get new number of needed time periods
            Dim newNumPers As Integer = Me.myCurrThermLoad.NumTimePeriods(TimeAccumulation.Units.Hours)

            ' Temporarily disconnect the data source
            Me.gridData.DataSource = EMPTY_DAT_SRC

            ' Trim extra time periods
            While Me._dataSrc.Count > newNumPers
                ' Rows are removed from the end, so the rows that stay keep indexes that match
                ' their positions.
                Me._dataSrc.RemoveAt(Me._dataSrc.Count - 1)
            End While

            ' Reset time periods of data so far existing
            For r As Integer = 0 To Me._dataSrc.Count - 1
                Dim row As LoadDataRow = Me._dataSrc(r)
                ' Existing rows are pointed at the current load, since the load may have been
                ' swapped since they were built.
                row.ThermalLoad = Me.myCurrThermLoad
                row.TimePeriod = TimeSpan.FromHours(r * rowLenHrs)
            Next r

            ' Add extra time periods at end
            While Me._dataSrc.Count < newNumPers
                ' The new row's index is the current count, i.e. its own position once added.
                Me._dataSrc.Add(New LoadDataRow(Me.myCurrThermLoad, TimeSpan.FromHours(Me._dataSrc.Count * rowLenHrs),
                                                Me._dataSrc.Count))
            End While

            ' Make a column for time period and for data
            Me.gridData.Cols.Count = Me.gridData.Cols.Fixed + 1 + 1

            ' Set the column caption
            Dim clmNameInd As Integer = Me.gridData.Cols.Fixed + 1
            ' Column Fixed holds the time period and column Fixed + 1 holds the data; the data
            ' caption is the load's ID followed by DataUnitsLabel.
            Me.gridData.Cols(clmNameInd).Caption = Me.myCurrThermLoad.StringID & DataUnitsLabel

        Finally
            ' Runs on the early return too, so the grid is always rebound to _dataSrc and redrawn.
            Me.gridData.DataSource = Me._dataSrc
            Me.gridData.AutoSizeCol(0)
            Me.gridData.Invalidate()

            Me.gridData.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing without a load. Any logged message is shown, but the load data is replaced only
    ''' when the log holds no errors; the grid is then rebuilt on the next idle pass.
    ''' </summary>
    Private Sub ImportCSV(fileName As String)
        If Me.myCurrThermLoad Is Nothing Then
            Return
        End If

        Dim data As New List(Of IList(Of Double))(1000)

        Dim csvLog As New Log
        MDT.UtilFuncs.ReadCSVDataFromFile(fileName, data, csvLog)

        If csvLog.Count > 0 Then
            MMImportFailed.Show(csvLog)
        End If

        If Not csvLog.HasErrors Then
            Me.myCurrThermLoad.PopulateDataFromList(data)
            Me._needsDataReload = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the data column caption in step with the load's ID; the caption set here holds the ID
    ''' alone.
    ''' </summary>
    Private Sub myCurrThermLoad_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myCurrThermLoad.ChangedStringID

        Dim clmInd As Integer = Me.gridData.Cols.Fixed + 1
        Me.gridData.Cols(clmInd).Caption = If(Me.myCurrThermLoad Is Nothing, String.Empty, Me.myCurrThermLoad.StringID)
    End Sub

    ''' <summary>
    ''' Any interval or period change alters the row count and row times, so a rebuild is queued for
    ''' the next idle pass.
    ''' </summary>
    Private Sub myCurrThermLoad_ChangedDataTiming(sender As ThermalLoad, args As EventArgs) _
        Handles myCurrThermLoad.ChangedInterval, myCurrThermLoad.ChangedIntervalUnits,
                myCurrThermLoad.ChangedPeriod, myCurrThermLoad.ChangedPeriodUnits
        Me._needsDataReload = True
    End Sub

    ''' <summary>
    ''' Idle work is skipped in the designer. The flag is cleared only after the rebuild, so several
    ''' changes before one idle pass cost a single rebuild.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        If Not Me.DesignMode Then
            If Me._needsDataReload Then
                ReloadDataGrid()
                Me._needsDataReload = False
            End If
        End If
    End Sub

    Private Sub myCurrThermLoad_ChangePropCanceled(sender As IStringIdentified, args As ReasonedCancelEventArgs) _
        Handles myCurrThermLoad.ChangeIntervalCanceled, myCurrThermLoad.ChangePeriodCanceled,
                myCurrThermLoad.ChangeNotesCanceled, myCurrThermLoad.ChangeStringIDCanceled,
                myCurrThermLoad.ChangeIntervalUnitsCanceled, myCurrThermLoad.ChangePeriodUnitsCanceled

        entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub myCurrThermLoad_AfterChangingProp(sender As IStringIdentified, args As ReasonedCancelEventArgs) _
        Handles myCurrThermLoad.AfterChangingInterval, myCurrThermLoad.AfterChangingPeriod,
                myCurrThermLoad.AfterChangingNotes, myCurrThermLoad.AfterChangingStringID,
                myCurrThermLoad.AfterChangingIntervalUnits, myCurrThermLoad.AfterChangingPeriodUnits,
                myCurrThermLoad.AfterChangingLoadDataListItem

        entity_AfterChangingProp(sender, args)
    End Sub

    ''' <summary>
    ''' Does nothing unless the generator form closed with OK and a load is present; otherwise it
    ''' fills the load data from a generated year.
    ''' </summary>
    Private Sub cddcGenData_DropDownClosed(sender As Object, e As EventArgs) _
        Handles cddcGenData.DropDownClosed

        If Not Me._dataGenDlg.DialogResult = DialogResult.OK OrElse Me.myCurrThermLoad Is Nothing Then
            Return
        End If

        Dim dataConf As DataGeneratorConfig = Me._dataGenDlg.DataConfig
        Dim dataGen As New DataGenerator()

        ' Set Interval Units
        Dim ownIntUnits As TimeAccumulation.Units = Me.myCurrThermLoad.IntervalUnits
        Dim ownPerUnits As TimeAccumulation.Units = Me.myCurrThermLoad.PeriodUnits
        Dim ownInt As Integer = Me.myCurrThermLoad.Interval
        Dim ownPer As Integer = Me.myCurrThermLoad.Period

        ' Set data interval count
        Dim expandData As Boolean = False

        ' With month intervals the year is repeated ownInt times, e.g. ownInt 2 gives 730 daily
        ' periods. With any other interval units one year is generated and then cut down below.
        If ownIntUnits = TimeAccumulation.Units.Months Then
            dataConf.YearlyPeriod = ownInt
            dataConf.DailyPeriods = 365 * ownInt
        Else
            dataConf.YearlyPeriod = 1
            dataConf.DailyPeriods = 365
            expandData = True
        End If

        ' Get the resolution of the current data in terms of intervals in a day
        Dim perResolution As Integer = 1

        ' perResolution is the number of periods per day. Example: Period 15 in Minutes gives 96
        ' per day and 365 * 96 = 35040 time steps; Period 1 in Hours gives 24 and 8760. Other
        ' period units leave TimeSteps unchanged and perResolution at 1.
        Select Case ownPerUnits
            Case TimeAccumulation.Units.Hours
                dataConf.TimeSteps = CInt(365 * (24 / ownPer))
                perResolution = CInt(24 / ownPer)

            Case TimeAccumulation.Units.Minutes
                dataConf.TimeSteps = CInt(365 * (1440 / ownPer))
                perResolution = CInt(1440 / ownPer)

            Case TimeAccumulation.Units.Seconds
                dataConf.TimeSteps = CInt(365 * (86400 / ownPer))
                perResolution = CInt(86400 / ownPer)
        End Select

        ' Generate
        If dataConf.YearlyPeriod <> 1 Then
            ' For month intervals with ownInt other than 1 the step count is scaled to cover
            ' ownInt years.
            dataConf.TimeSteps *= ownInt
        End If
        Dim dataGenerated() As Double = dataGen.GenerateYear(dataConf)


        ' Compress and pad data about expanded interval size
        If expandData Then
            ' Keeps only the steps in one interval: perResolution * ownInt for Days, and
            ' perResolution * 7 * ownInt otherwise. Example: hourly data with 2 day intervals
            ' gives 48.
            Dim addTo As Integer = If(ownIntUnits = TimeAccumulation.Units.Days, perResolution * ownInt,
                                           perResolution * 7 * ownInt)
            ' A VB array bound of addTo gives addTo + 1 elements, so after the copy the last
            ' element stays 0.
            Dim dat1(addTo) As Double
            Array.Copy(dataGenerated, 0, dat1, 0, addTo)
            dataGenerated = dat1
        End If

        ' Load Data
        Dim undos As New InvalidatingUndoPack("Generate all load data for " & Me.myCurrThermLoad.GetTypeAndIDString(), Me.gridData)
        Dim clm As Integer = Me.gridData.Cols.Count - 1

        For r As Integer = 0 To dataGenerated.Length - 1
            ' Grid row r + 1 holds data row r; rows past the bound data return Nothing and are
            ' skipped.
            Dim row As LoadDataRow = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(Me.gridData, r + 1)
            If row Is Nothing Then
                Continue For
            End If

            row(clm, undos) = dataGenerated(r)
        Next r

        ' Repopulate rows with new data
        Me.gridData.Invalidate()
    End Sub

    Private Sub myCurrThermLoad_ChangedLoadDataList(sender As Object, args As EventArgs) _
        Handles myCurrThermLoad.ChangedLoadDataList
        Me.gridData.Invalidate()
    End Sub

    Private Sub myCurrThermLoad_ChangedLoadDataListItem(sender As ThermalLoad, args As ModifiedListValueWithUndoEventArgs(Of Double)) _
        Handles myCurrThermLoad.ChangedLoadDataListItem
        Me.gridData.Invalidate()
    End Sub

    Private Sub cddcGenData_TextChanged(sender As Object, e As EventArgs) _
        Handles cddcGenData.TextChanged

        ' Puts the fixed caption back whenever the text changes.
        Me.cddcGenData.Text = "Generate Data"
    End Sub

    Private Sub btnSaveProfile_Click(sender As Object, e As EventArgs) _
        Handles btnSaveProfile.Click

        Dim selectedCell As Common.Collections.IReadOnlyCollection(Of Column) =
                C1Common.FlexGrid.UtilFuncs.SelectedColumns(Me.gridData, False)

        Dim clmInd As Integer = selectedCell.First.Index - Me.gridData.Cols.Fixed - 1

        If Me.myCurrThermLoad Is Nothing Then
            ' Do nothing
            Return
        End If

        ' Returns without saving if the name dialog is cancelled.
        Dim nameDlg As New ucNameAndNotes()
        Using dlg As New BasicDialog(Of ucNameAndNotes)("Enter Information for this Profile:", nameDlg, True, True)
            dlg.Width = 400
            If dlg.ShowDialog() <> DialogResult.OK Then
                Return
            End If
        End Using

        ' The profile is saved as <name>.msrd in the profile directory; FileMode.Create overwrites
        ' any file with that name.
        Dim fileName As String = IO.Path.Combine(Me.StoredProfileDataDirectory, nameDlg.InputName & ".msrd")
        Dim loadData As New StoredTierLoadConfiguration(fileName) With {.LoadTier = Me.myCurrThermLoad.LoadTier}
        loadData.Notes = nameDlg.InputNotes
        loadData.TakePeriodAndInterval(Me.myCurrThermLoad)
        loadData.LoadData = Me.myCurrThermLoad.LoadDataList

        Dim fs As New FileStream(fileName, FileMode.Create)
        Dim fmttr As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim arch As New Archive(My.Application.Info.Version)
        ' The configuration goes into an archive stamped with the application version, under a
        ' node keyed by its type and GUID, and the archive is written with a BinaryFormatter.
        Dim loadNode As IOutputArchiveNode = arch.AddEmptyNode(loadData.GetType(), loadData.GUID.ToString())
        loadData.SaveConfigurationData(loadNode, Nothing)

        arch.WriteFormatted(fmttr, fs)
        fs.Close()

        ' The load is linked to the saved configuration before listeners are told the path.
        Me.myCurrThermLoad.StoredConfiguration = loadData

        'Notify save
        RaiseEvent SavedProfile(Me, New SingleValueEventArgs(Of String)(fileName))
    End Sub

    ''' <summary>
    ''' Supplies the unbound data column's value from the row's bound LoadDataRow; rows with no
    ''' bound item are left empty.
    ''' </summary>
    Private Sub gridData_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridData.GetUnboundValue

        ' Get column
        Dim clm As Integer = e.Col - Me.gridData.Cols.Fixed - 1
        Dim row As LoadDataRow = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(Me.gridData, e.Row)
        If row Is Nothing Then
            Return
        End If

        e.Value = row.Data(clm)
    End Sub

    Private Sub gridData_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridData.SetUnboundValue

        Dim clm As Integer = e.Col - gridData.Cols.Fixed - 1
        Dim row As LoadDataRow = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadDataRow)(Me.gridData, e.Row)
        If row Is Nothing Then
            Return
        End If

        Dim value As Double = 0
        ' Text that does not parse as a number, and negative numbers, are silently ignored, so the
        ' cell keeps its old value.
        If Not Double.TryParse(e.Value.ToString(), value) OrElse value < 0 Then
            Return
        End If

        row(clm, Me._datPasteUndos) = value
    End Sub

    Private Sub btnImportCSV_Click(sender As Object, e As EventArgs) _
        Handles btnImportCSV.Click
        Dim fileName As String = UtilFuncs.GetFileName("Open File Dialog", "CSV  |*.csv")
        If fileName IsNot Nothing Then
            ImportCSV(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Enables generation only when a load is present and exactly one column at or past the data
    ''' column is selected; returns the resulting enabled state.
    ''' </summary>
    Protected Function ManageGenerateDataControl() As Boolean
        If Me.myCurrThermLoad Is Nothing Then
            Me.cddcGenData.Enabled = False
            Return False
        End If

        Dim selectedCell As Common.Collections.IReadOnlyCollection(Of Column) =
                C1Common.FlexGrid.UtilFuncs.SelectedColumns(Me.gridData, False)

        If selectedCell.Count <> 1 _
                OrElse selectedCell.First.Index - Me.gridData.Cols.Fixed - 1 < 0 Then
            Me.cddcGenData.Enabled = False
            Return False
        End If

        Me.cddcGenData.Enabled = True
        Return Me.cddcGenData.Enabled

    End Function

    Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
        ' Cleared on every keystroke, so a paste undo pack lasts for one key only.
        Me._datPasteUndos = Nothing

        If Me.myCurrThermLoad Is Nothing Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim idat As ObservableBindingListWithUndo(Of Double) = Me.myCurrThermLoad.LoadDataList
        If idat.Count = 0 Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        ' Valid load or year?
        Dim ind As Integer = Me.gridData.Col - Me.gridData.Cols.Fixed - 1
        If ind < 0 OrElse ind >= idat.Count Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        ' Get current value
        Dim curVal As Double = idat(ind)

        ' Paste Command?
        Dim control As Boolean = ModifierKeys.HasFlag(Keys.Control)
        Dim alt As Boolean = ModifierKeys.HasFlag(Keys.Alt)
        Dim shift As Boolean = ModifierKeys.HasFlag(Keys.Shift)

        ' Prepare paste undo pack
        If control AndAlso Not alt AndAlso Not shift AndAlso CInt(m.WParam) = Keys.V Then
            Me._datPasteUndos =
                New UndoPack("Paste load values for " & Me.myCurrThermLoad.GetTypeAndIDString())
        End If

        Return MyBase.ProcessKeyPreview(m)

    End Function

    ''' <summary>
    ''' The button is disabled first and re-enabled only under the same single-data-column rule as
    ''' generation.
    ''' </summary>
    Protected Function ManageSaveDataControl() As Boolean
        Me.btnSaveProfile.Enabled = False

        If Me.myCurrThermLoad Is Nothing Then
            Return False
        End If

        Dim selectedCell As Common.Collections.IReadOnlyCollection(Of Column) =
                C1Common.FlexGrid.UtilFuncs.SelectedColumns(Me.gridData, False)

        If selectedCell.Count <> 1 _
                OrElse selectedCell.First.Index - Me.gridData.Cols.Fixed - 1 < 0 Then
            Return False
        End If

        Me.btnSaveProfile.Enabled = True
        Return Me.btnSaveProfile.Enabled
    End Function


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Resolved on first use through Driver.MakeThermalLoadDataDirectory and cached; asked again
    ''' only while the cached value is empty.
    ''' </summary>
    Public ReadOnly Property StoredProfileDataDirectory As String
        Get
            If String.IsNullOrEmpty(Me._storedDataDir) Then
                Me._storedDataDir = Driver.MakeThermalLoadDataDirectory()
            End If

            Return Me._storedDataDir
        End Get
    End Property

    Public Property ThermalLoad As ThermalLoad
        Get
            Return Me.myCurrThermLoad
        End Get
        Set(value As ThermalLoad)
            ' Assigning the WithEvents field re-hooks all handlers; the grid rows are rebuilt on
            ' the next idle pass rather than here.
            Me.myCurrThermLoad = value

            Me._needsDataReload = True

            Me.gridData.Enabled = Me.myCurrThermLoad IsNot Nothing
            Me.panDataControls.Enabled = Me.gridData.Enabled

            ManageSaveDataControl()
        End Set
    End Property

End Class
