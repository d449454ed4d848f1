Imports DistributionsGUI
Imports CustomControls
Imports Common.Collections
Imports Common.Time
Imports Common.Databinding
Imports Common.Events
Imports Common.Entities
Imports Common.Time.TimeAccumulation
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Serialization
Imports Common.GUI.Controls
Imports Common.Undoing
Imports Common.Logging
Imports Common.Logging.GUI

''' <summary>
''' Editing panel for one wind resource. The grid holds one WindDataRow per time period, a time
''' column and a single data column.
''' </summary>
Public Class ucWindResource
    'Import basic import failure error message
    Protected Shared ReadOnly MMImportFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "CSV Import Failed")

    ''' <summary>
    ''' It is required to use a BindingList or IBindingList as the data source for a DataGridView, in order to maintain a
    ''' link between row objects and their corresponding grid rows. This is the way we can associate changes in entities
    ''' with the corresponding grid rows so that the proper focused row or cell is maintained.
    ''' </summary>
    Private ReadOnly _dataSrc As New System.ComponentModel.BindingList(Of WindDataRow)

    Private _needsDataReload As Boolean = False
    Private _needsChartReload As Boolean = False
    Private _dataGenDlg As ucGenerateWindData = New ucGenerateWindData()

    ''' <summary>
    ''' Set only while a Ctrl+V paste is in progress and Nothing otherwise. SetUnboundValue passes
    ''' it through as the undo pack for each cell written.
    ''' </summary>
    Private _datPasteUndos As UndoPack = Nothing

    Public Event SavedProfile(sender As ucWindResource, args As SingleValueEventArgs(Of String))

    Private _storedDataDir As String = Nothing
    ''' <summary>
    ''' The directory is created lazily on first access and again whenever the cached path is empty.
    ''' </summary>
    Public ReadOnly Property StoredProfileDataDirectory() As String
        Get
            If String.IsNullOrEmpty(_storedDataDir) Then
                _storedDataDir = Driver.MakeWindDataDirectory()
            End If
            Return _storedDataDir
        End Get
    End Property

    Public Class WindDataRow
        Private ReadOnly _index As Integer

        Public Property WindResource As WindResource

        Public Property TimePeriod As TimeSpan

        ''' <summary>
        ''' Returns -1 when no resource is attached. The value read is the one at position _index.
        ''' </summary>
        Default Public Property Data(col As Integer) As Double
            Get
                If WindResource Is Nothing Then Return -1
                Dim ResourceDataList As ObservableBindingListWithUndo(Of Double) = WindResource.LoadDataList
                If _index >= ResourceDataList.Count Then Return 0.0R
                Return ResourceDataList(_index)
            End Get
            Set(value As Double)
                ' Without an explicit pack, each write is recorded in a fresh unnamed undo pack.
                Data(col, New UndoPack("")) = value
            End Set
        End Property
        Default Public WriteOnly Property Data(col As Integer, undos As IUndoPack) As Double
            Set(value As Double)
                If WindResource Is Nothing OrElse _index >= WindResource.LoadDataList.Count Then Return
                WindResource.LoadDataList.Item(_index, undos) = value
            End Set
        End Property

        ''' <summary>
        ''' r must equal the row's position in _dataSrc. ReloadDataGrid reuses rows by position and
        ''' never changes _index.
        ''' </summary>
        Public Sub New(ByVal ls As WindResource, ByVal tp As TimeSpan, ByVal r As Integer)
            _index = r
            WindResource = ls
            Me.TimePeriod = tp
        End Sub
    End Class

    Private WithEvents myWindResource As WindResource
    Public Property WindResource As WindResource
        Get
            Return myWindResource
        End Get
        Set(value As WindResource)
            If value Is myWindResource Then Return

            If myWindResource IsNot Nothing Then RemoveHandler myWindResource.ChangedStringID, AddressOf myWindResource_ChangedStringID
            myWindResource = value

            ' The binding source always gets a WindResource, so the bound text boxes and combos
            ' never see a null data source.
            WindResourceBindingSource.DataSource = If(
                myWindResource,
                NULL_SECTION
            )

            ' Only flags the grid for rebuilding. The work happens on the next Application.Idle.
            Reload()
            Enabled = (myWindResource IsNot Nothing)
        End Set
    End Property

    ''' <summary>
    ''' One placeholder is shared by every instance of this control.
    ''' </summary>
    Private Shared ReadOnly NULL_SECTION As New WindResource()

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridData, True, True)

        AddHandler txtInterval.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtInterval.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtPeriod.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPeriod.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        AddHandler comboIntervalUnits.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
        AddHandler comboIntervalUnits.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
        AddHandler comboPeriodUnits.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
        AddHandler comboPeriodUnits.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert

        comboIntervalUnits.DataSource = SiteDataResource.ALLOWED_INTERVAL_UNITS
        comboPeriodUnits.DataSource = SiteDataResource.ALLOWED_PERIOD_UNITS
        gridData.DataSource = _dataSrc

        AddHandler Application.Idle, AddressOf application_Idle

        Enabled = (myWindResource IsNot Nothing)

        cddcGenData.Text = "Generate Data"
        cddcGenData.DropDownForm = _dataGenDlg

        'Set default layout for the chart/grid
        chrtRecData.Visible = False
        gridData.Dock = DockStyle.Fill
    End Sub

    Protected Sub Reload()
        _needsDataReload = True
        _needsChartReload = True
    End Sub

    ''' <summary>
    ''' Any previewed key drops the current paste undo pack. Only Ctrl+V with no Alt or Shift starts
    ''' a new one, and only when the current column maps to a valid data index and the list is not
    ''' empty. All cells written by that paste then share one undo entry.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        'reset paste undo typically
        _datPasteUndos = Nothing

        If myWindResource Is Nothing Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim resourceDataList As ObservableBindingListWithUndo(Of Double) = myWindResource.LoadDataList

        If resourceDataList.Count = 0 Then
            'no index will apply anyway
            Return MyBase.ProcessKeyPreview(m)
        End If

        ' With one fixed column, the time column sits at Fixed and the data column at Fixed + 1.
        ' So Col = 2 gives idx 0, and any other column falls outside the list.
        Dim idx As Integer = gridData.Col - gridData.Cols.Fixed - 1

        If idx < 0 OrElse idx >= resourceDataList.Count Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim x As Double = resourceDataList(idx)

        Dim ctrl As Boolean = Control.ModifierKeys.HasFlag(Keys.Control)
        Dim alt As Boolean = Control.ModifierKeys.HasFlag(Keys.Alt)
        Dim shift As Boolean = Control.ModifierKeys.HasFlag(Keys.Shift)

        If ctrl Then
            If Not alt AndAlso Not shift AndAlso CInt(m.WParam) = Keys.V Then
                _datPasteUndos = New UndoPack("Paste resource values for " + myWindResource.GetTypeAndIDString())
            End If
        End If

        Return MyBase.ProcessKeyPreview(m)
    End Function

    Private Sub application_Idle(sender As Object, args As EventArgs)
        ' The flag is cleared only after a successful reload, so a reload that throws is retried
        ' on the next idle.
        If Not DesignMode AndAlso _needsDataReload Then
            ReloadDataGrid()
            _needsDataReload = False
        End If
    End Sub

    Private Sub ReloadDataGrid()
        gridData.BeginUpdate()
        Try
            If myWindResource Is Nothing Then
                _dataSrc.Clear()

                gridData.Cols.Count = gridData.Cols.Fixed + 1
                Return
            End If

            'Convert time period to hours
            Dim PeriodHours As Double = TimeAccumulation.Convert(
                myWindResource.PeriodUnits, Units.Hours, myWindResource.Period
            )

            'Get total number of resource data points
            Dim numPoints = myWindResource.NumTimePeriods(Units.Hours)

            'Disconnect the DataGridView so that none of the subsequent add/remove operations
            'will affect the selections in the grid (including when multiple rows are currently
            'selected and are either added or deleted).
            gridData.DataSource = EMPTY_DAT_SRC

            'Remove any extra items
            While _dataSrc.Count > numPoints
                ' Rows are removed from the end so that each remaining row keeps its position
                ' equal to its _index.
                _dataSrc.RemoveAt(_dataSrc.Count - 1)
            End While

            'At this point, there should only be existing items in the collection
            'that need to be assigned the current resource.
            For i As Integer = 0 To _dataSrc.Count - 1
                Dim wrow As WindDataRow = _dataSrc(i)
                wrow.WindResource = myWindResource
                ' For a Period of 10 minutes, PeriodHours is 1/6, so row 3 shows 0.5 hours.
                wrow.TimePeriod = TimeSpan.FromHours(i * PeriodHours)
            Next

            'Add new items as required
            While _dataSrc.Count < numPoints
                ' The new row's index is the current Count, which is its position once added.
                _dataSrc.Add(New WindDataRow(
                         myWindResource, TimeSpan.FromHours(_dataSrc.Count * PeriodHours), _dataSrc.Count
                ))
            End While

            ' The fixed columns, the time column and exactly one data column.
            gridData.Cols.Count = gridData.Cols.Fixed + 1 + 1
            Dim idx As Integer = gridData.Cols.Fixed + 1
            gridData.Cols(idx).Caption = myWindResource.StringID + DataUnitsLabel

            RemoveHandler myWindResource.ChangedStringID, AddressOf myWindResource_ChangedStringID
            AddHandler myWindResource.ChangedStringID, AddressOf myWindResource_ChangedStringID
        Finally
            ' Also runs on the early return and on exceptions, so the grid is never left bound to
            ' the empty list.
            gridData.DataSource = _dataSrc

            gridData.AutoSizeCol(0)
            gridData.Invalidate()
            gridData.EndUpdate()
        End Try
    End Sub

    Private Sub ReloadDataChart()
        chrtRecData.Data.Points = myWindResource.LoadDataList.Count
        chrtRecData.Data.Series = 1
        chrtRecData.AxisY.Max = 1.1
        Dim pointsXView As ChartFX.WinForms.IDataArray = chrtRecData.Data.X
        Dim pointsYView As ChartFX.WinForms.IDataArray = chrtRecData.Data.Y
        Dim i As Integer = 0
        Dim curDateTime As Date = #1/1/2015#
        For Each row As WindDataRow In _dataSrc
            pointsXView(0, i) = (curDateTime - #1/1/2015#).TotalHours
            pointsYView(0, i) = row.Data(i)
            curDateTime = #1/1/2015# + row.TimePeriod
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Timing changes rebuild the rows at once rather than waiting for idle, since the row count
    ''' may change.
    ''' </summary>
    Private Sub myWindResource_ChangedDataTiming(sender As SiteDataResource, args As EventArgs) Handles myWindResource.ChangedInterval, myWindResource.ChangedIntervalUnits, myWindResource.ChangedPeriod, myWindResource.ChangedPeriodUnits
        ReloadDataGrid()
    End Sub

    ''' <summary>
    ''' Application.Idle is static, and it keeps this control alive and calling into the grid until
    ''' the handler is removed.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler Application.Idle, AddressOf application_Idle
        _dataGenDlg.Close()
        If myWindResource IsNot Nothing Then RemoveHandler myWindResource.ChangedStringID, AddressOf myWindResource_ChangedStringID
        myWindResource = Nothing
    End Sub


    Private Sub gridData_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridData.GetUnboundValue
        ' This is 0 for the data column.
        Dim WindIndex = e.Col - gridData.Cols.Fixed - 1
        Dim wr = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindDataRow)(gridData, e.Row)
        If wr Is Nothing Then Return
        e.Value = wr.Data(WindIndex)
    End Sub

    Private Sub gridData_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridData.SetUnboundValue
        Dim WindIndex = e.Col - gridData.Cols.Fixed - 1

        Dim wr = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindDataRow)(gridData, e.Row)
        If wr Is Nothing Then Return
        ' Only text that parses as a non-negative number is stored. Anything else is dropped and
        ' the cell keeps its old value.
        Dim val As Double = 0

        'check that the input data are valid (double)
        If e.Value IsNot Nothing AndAlso Double.TryParse(e.Value.ToString(), val) AndAlso val >= 0 Then
            wr.Data(WindIndex, _datPasteUndos) = val
        End If
    End Sub

    Private Sub myWindResource_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
        Dim idx = gridData.Cols.Fixed + 1
        gridData.Cols(idx).Caption = myWindResource.StringID + DataUnitsLabel
    End Sub

#Region " Load Data to and from stored profiles "

    ''' <summary>
    ''' Cancelling the name prompt returns before anything is written.
    ''' </summary>
    Private Sub btnSaveData_Click(sender As Object, e As EventArgs) Handles btnSaveData.Click
        'Prompt user for profile name, default to current resource name.
        'This is the lazy way out (since we're lacking a control that looks like
        'a TextBox but performs in-place label editing).
        Dim tb As New TextBox()
        Dim cd As New BasicDialog(Of TextBox)("Enter a Name for this Profile:", tb, True, True) With {.Width = 400}
        Using cd : tb.SelectAll()
            If cd.ShowDialog() <> DialogResult.OK Then Return
        End Using

        'Compute file name to save data to
        Dim FullPath As String = IO.Path.Combine(StoredProfileDataDirectory, tb.Text + ".msrd")

        ' The file name is the entered text plus ".msrd". FileMode.Create below overwrites an
        ' existing profile of the same name.
        Dim srp As New StoredResourceProfile(FullPath, myWindResource.Site) With {
            .DataResource = WindResource
        }

        'Serialize and save to file
        Dim fs As New System.IO.FileStream(FullPath, System.IO.FileMode.Create)
        Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' The archive is stamped with the running application's version.
        Dim arch As New Archive(My.Application.Info.Version)
        Dim myArchNode = arch.AddEmptyNode(srp.GetType, srp.GUID.ToString)
        srp.SaveResourceData(myArchNode, Nothing)
        arch.WriteFormatted(f, fs)
        fs.Close()

        'Replace current data source properties by what is stored.
        WindResource.ApplyStoredProfile(srp, Nothing)
        ' Raised after the stored profile has been applied, carrying the full file path.
        RaiseEvent SavedProfile(Me, New SingleValueEventArgs(Of String)(FullPath))
    End Sub

    Private Sub btnImportCSV_Click(sender As Object, e As EventArgs) Handles btnImportCsv.Click
        Dim fileName = UtilFuncs.GetFileName("Open File Dialog", "CSV  |*.csv")
        If fileName IsNot Nothing Then ImportCSV(fileName)
    End Sub

    Private Sub ImportCSV(ByVal fileName As String)
        If myWindResource Is Nothing Then Return
        Dim output As New Common.Collections.List(Of Common.Collections.IList(Of Double))() ' List which we will pass by reference to be populated with the data from the csv file
        Dim importLog As New Log()
        ' ReadCSVDataFromFile fills output and importLog.
        MDT.UtilFuncs.ReadCSVDataFromFile(fileName, output, importLog)

        ' The log is shown for any entry, but the import is abandoned only on errors, so data with
        ' warnings is still imported.
        If importLog.Count > 0 Then
            MMImportFailed.Show(importLog)
        End If

        If importLog.HasErrors Then Return


        myWindResource.PopulateDataFromList(output)

        ' Rebuilt immediately because the imported data may change the row count.
        ReloadDataGrid()

    End Sub

#End Region

#Region " PEM Validation "

    Private Sub myWindResource_ChangePropCanceled(sender As IStringIdentified, args As ReasonedCancelEventArgs) Handles myWindResource.ChangeStringIDCanceled, myWindResource.ChangeNotesCanceled, myWindResource.ChangeIntervalUnitsCanceled, myWindResource.ChangeIntervalCanceled, myWindResource.ChangePeriodUnitsCanceled, myWindResource.ChangePeriodCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub myWindResource_AfterChangingProp(sender As IStringIdentified, args As ReasonedCancelEventArgs) Handles myWindResource.AfterChangingStringID, myWindResource.AfterChangingNotes, myWindResource.AfterChangingIntervalUnits, myWindResource.AfterChangingPeriodUnits, myWindResource.AfterChangingInterval, myWindResource.AfterChangingPeriod, myWindResource.AfterChangingLoadDataList, myWindResource.AfterChangingLoadDataListItem
        entity_AfterChangingProp(sender, args)
    End Sub
#End Region 'PEM Validation

    Private Sub cddcGenData_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcGenData.DropDownClosed

        ' For a yearly Interval, the generator covers Interval years. For any other unit it covers
        ' one year and the result is cut down below.
        If _dataGenDlg.DialogResult = DialogResult.OK Then
            Dim genConfig As DataGeneratorConfig = _dataGenDlg.DataConfig
            Dim dataGen As New DataGenerator

            'DataGeneratorConfig available data 
            Dim timeStepUnits = myWindResource.IntervalUnits
            Dim dataSampleUnits = myWindResource.PeriodUnits
            Dim timeStepLength As Integer = myWindResource.Interval
            Dim samplePeriod As Integer = myWindResource.Period
            Dim regenRate As Integer

            'For setting days periods and time steps in the datagenerator.
            Dim SubDayPeriod As Boolean = False 'For cases in which intervals are subdaily.

            'Set days periods and time steps such that generated data reflect regen rate.
            If timeStepUnits = Units.Years Then
                genConfig.YearlyPeriod = timeStepLength
                genConfig.DailyPeriods = 365 * timeStepLength
            Else
                genConfig.YearlyPeriod = 1
                genConfig.DailyPeriods = 365
                SubDayPeriod = True
            End If

            'switch statement to set timeStep and dataSampleUnits correctly and regen rates for data.
            Select Case dataSampleUnits
                ' Period 1 hour gives 24 samples a day and 8760 time steps. Integer assignment
                ' rounds, so a Period of 7 hours gives a regenRate of 3. Units other than hours,
                ' minutes or seconds leave TimeSteps unchanged and regenRate 0.
                Case Units.Hours
                    genConfig.TimeSteps = 365 * (24 / samplePeriod)
                    regenRate = 24 / samplePeriod
                Case Units.Minutes
                    genConfig.TimeSteps = 365 * (1440 / samplePeriod)
                    regenRate = 1440 / samplePeriod
                Case Units.Seconds
                    genConfig.TimeSteps = 365 * (86400 / samplePeriod)
                    regenRate = 86400 / samplePeriod
            End Select

            'Times daily periods per year with number of years per limbgrid period
            If genConfig.YearlyPeriod <> 1 Then
                ' Scales the per-year step count by the number of years.
                genConfig.TimeSteps *= timeStepLength
            End If

            Dim generatedData As Double() = dataGen.GenerateYear(genConfig)

            'Need to truncate dataset if only set up with subdaily time steps.

            If SubDayPeriod Then
                Dim length As Integer
                ' For Days, Interval 2 at Period 1 hour gives length 48. Every other non-yearly
                ' unit is counted as 7 days per Interval.
                If timeStepUnits = Units.Days Then
                    length = regenRate * timeStepLength
                Else
                    length = regenRate * 7 * timeStepLength
                End If
                Dim subDataSet(0 To length - 1) As Double

                ' Array.Copy throws if length exceeds the generated data, for example an Interval
                ' past 365 days.
                Array.Copy(generatedData, 0, subDataSet, 0, length)
                generatedData = subDataSet
            End If

            'Populate the approprite resource column with generated data
            Dim undo As New InvalidatingUndoPack("Generate all data for " + myWindResource.GetTypeAndIDString(), gridData)

            Dim idx = gridData.Cols.Count - 1


            For j As Integer = 0 To generatedData.Length - 1
                'We are basically using Grid source here to get the source since we populated the grid with WindRows for each row, we can cast this back and use our Data Index
                'To get the data for that WindRow
                Dim currentRow As WindDataRow = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindDataRow)(gridData, j + 1)
                ' Grid row j + 1 skips the header row. Generated values beyond the bound rows have
                ' no row and are skipped.
                If currentRow IsNot Nothing Then
                    currentRow.Data(idx, undo) = generatedData(j)
                End If
            Next
            gridData.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' List changes only repaint. The row count is not rebuilt here.
    ''' </summary>
    Private Sub myWindResource_ChangedResourceDataList(sender As Object, args As EventArgs) Handles myWindResource.ChangedLoadDataList
        gridData.Invalidate()
        _needsChartReload = True
    End Sub
    Private Sub myWindResource_ChangedResourceDataListItem(sender As Object, args As EventArgs) Handles myWindResource.ChangedLoadDataListItem
        gridData.Invalidate()
        _needsChartReload = True
    End Sub

    ''' <summary>
    ''' Keeps the caption fixed at "Generate Data" whatever the drop-down writes into it.
    ''' </summary>
    Private Sub cddcGenData_TextChanged(sender As Object, e As EventArgs) Handles cddcGenData.TextChanged
        cddcGenData.Text = "Generate Data"
    End Sub

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Bound to the grid while _dataSrc is rebuilt, so row adds and removes do not disturb the
    ''' grid's selection.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DAT_SRC As New System.ComponentModel.BindingList(Of WindDataRow)

    ''' <summary>
    ''' Appended to the data column caption on each grid reload.
    ''' </summary>
    Public Property DataUnitsLabel As String = String.Empty
End Class
