' Edits the load data of one HydroResource as a single-column grid with one row per time period.
' Assigning a resource only sets reload flags, and the Application.Idle handler later rebuilds a
' list of HydroDataRow objects, each tied to one index of LoadDataList. The grid reads and writes
' values through its unbound-value events. Changes to interval or period rebuild the rows at once,
' while changes to the data only repaint. Values come from typing or pasting, CSV import or the
' generator drop-down, and the data can be saved as a named profile file that is then applied back
' to the resource and announced through SavedProfile.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1SplitContainer
Imports ChartFX.WinForms
Imports C1.Win.C1SuperTooltip
Imports System.ComponentModel

Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging.GUI
Imports Common.Time
Imports Common.GUI.Util
Imports Common.Serialization
Imports Common.Undoing
Imports C1Common.FlexGrid

Public Class ucHydroResource

#Region " Controls Data and Methods "

    ''' <summary>
    ''' Shared placeholder that the grid is bound to while _dataSrc is rebuilt, so the grid does not
    ''' react to each single add or remove.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DAT_SRC As New BindingList(Of HydroDataRow)

#Region " Events "
    Public Event SavedProfile(ByVal sender As ucHydroResource, ByVal args As SingleValueEventArgs(Of String))

#End Region

#Region " Properties "

    Private WithEvents myHydroResource As HydroResource
    Private ReadOnly _dataSrc As New BindingList(Of HydroDataRow)
    ''' <summary>
    ''' Set by Reload and cleared by application_Idle after the grid is rebuilt, so several changes
    ''' in a row cost only one rebuild.
    ''' </summary>
    Private _needsDataReload As Boolean = False
    Private _needsChartReload As Boolean = False
    Private ReadOnly _dataGenDlg As New ucGenerateHydroData()
    ''' <summary>
    ''' Set when a paste key combination is seen and cleared on the next key preview; while set,
    ''' every cell written by SetUnboundValue joins this one pack, so one undo reverts the whole
    ''' paste.
    ''' </summary>
    Private _datPasteUndos As UndoPack = Nothing
    Private _storedDataDir As String = Nothing

    ''' <summary>
    ''' Appended straight after StringID in the data column caption, e.g. "Dam1" and " (MW)" give
    ''' "Dam1 (MW)", so any separator must be part of the label.
    ''' </summary>
    Public Property DataUnitsLabel As String = String.Empty
    Public ReadOnly Property StoredProfileDataDirectory() As String
        Get
            ' Computed on first use and cached; an empty result leaves the field empty, so the
            ' next read calls MakeHydroDataDirectory again.
            If String.IsNullOrEmpty(_storedDataDir) Then _storedDataDir = Driver.MakeHydroDataDirectory()
            Return _storedDataDir
        End Get
    End Property

    '''<summary>Sets/gets the hydro resource.</summary>
    Public Property HydroResource() As HydroResource
        Get
            Return myHydroResource
        End Get
        Set(ByVal value As HydroResource)

            If value Is myHydroResource Then Return
            ' The handler is wired by hand in ReloadDataGrid, so it is detached from the old
            ' resource here; the WithEvents handlers move to the new resource by assignment alone.
            If myHydroResource IsNot Nothing Then RemoveHandler myHydroResource.ChangedStringID, AddressOf myHydroResource_ChangedStringID
            myHydroResource = value
            ' With no resource the bound controls get the shared empty NULL_SECTION rather than
            ' Nothing, and the control is then disabled.
            HydroResourceBindingSource.DataSource = If(myHydroResource, NULL_SECTION)
            ' Only sets flags; the grid is rebuilt later on the Idle event.
            Reload()
            Me.Enabled = (myHydroResource IsNot Nothing)

        End Set
    End Property
    ''' <summary>
    ''' Placeholder binding target used only while no real resource is assigned.
    ''' </summary>
    Private Shared ReadOnly NULL_SECTION As New HydroResource()

    ''' <summary>
    ''' Shared by all instances; shows the log gathered while reading a CSV file.
    ''' </summary>
    Protected Shared ReadOnly MMImportFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "CSV Import Failed")

#End Region

#Region " Handle Events "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Call MyBase.OnLoad(e)

        ' Initial setup for controls on this window
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridData, True, True)

        ' Escape reverts and validation re-reads the bound value for the interval and period boxes
        ' and their unit combos.
        AddHandler Me.txtInterval.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtInterval.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.txtPeriod.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.txtPeriod.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.comboIntervalUnits.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
        AddHandler Me.comboIntervalUnits.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
        AddHandler Me.comboPeriodUnits.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
        AddHandler Me.comboPeriodUnits.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert

        Me.comboIntervalUnits.DataSource = SiteDataResource.ALLOWED_INTERVAL_UNITS
        Me.comboPeriodUnits.DataSource = SiteDataResource.ALLOWED_PERIOD_UNITS

        Me.gridData.DataSource = _dataSrc

        ' Detached again in me_Disposed.
        AddHandler Application.Idle, AddressOf application_Idle

        Me.Enabled = (myHydroResource IsNot Nothing)

        Me.cddcGenData.Text = "Generate Data"
        Me.cddcGenData.DropDownForm = _dataGenDlg

        Me.chrtRecData.Visible = False
        ' The chart stays hidden and the grid fills the control.
        Me.gridData.Dock = DockStyle.Fill
    End Sub
    Protected Sub Reload()

        _needsDataReload = True
        _needsChartReload = True
    End Sub
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean

        ' Every key press drops the previous paste pack, so only the key combination below leaves
        ' one in place for the cell writes that follow.
        _datPasteUndos = Nothing

        If myHydroResource Is Nothing Then Return MyBase.ProcessKeyPreview(m)

        Dim dat As ObservableBindingListWithUndo(Of Double) = myHydroResource.LoadDataList
        If dat.Count = 0 Then Return MyBase.ProcessKeyPreview(m)

        ' The grid has one data column, at Cols.Fixed + 1, so this is 0 there; in any other column
        ' the value is out of range and no pack is made.
        Dim selectedDataCol As Integer = Me.gridData.Col - Me.gridData.Cols.Fixed - 1
        If selectedDataCol < 0 OrElse selectedDataCol >= dat.Count Then Return MyBase.ProcessKeyPreview(m)

        Dim selectedVal As Double = dat.Item(selectedDataCol)

        Dim modCtrl As Boolean = ModifierKeys.HasFlag(Keys.Control)
        Dim modAlt As Boolean = ModifierKeys.HasFlag(Keys.Alt)
        Dim modShift As Boolean = ModifierKeys.HasFlag(Keys.Shift)

        ' Key code 86 with Ctrl alone starts a paste pack; Ctrl with Alt or Shift, or the key
        ' without Ctrl, does not.
        If modCtrl AndAlso ((Not modAlt) AndAlso (Not modShift)) AndAlso m.WParam = 86 Then _
            _datPasteUndos = New UndoPack("Paste resource values for " & myHydroResource.GetTypeAndIDString)

        Return MyBase.ProcessKeyPreview(m)

    End Function
#End Region

    Private Sub application_Idle(ByVal sender As Object, ByVal args As EventArgs)

        ' Skipped in the designer, where no resource exists.
        If DesignMode Then Return

        If _needsDataReload Then

            Me.ReloadDataGrid()
            _needsDataReload = False

        End If
    End Sub
    Private Sub ReloadDataGrid()

        Me.gridData.BeginUpdate()

        Try
            ' With no resource only the fixed columns and one empty column remain; the Finally
            ' block still rebinds and ends the update.
            If myHydroResource Is Nothing Then
                _dataSrc.Clear()
                Me.gridData.Cols.Count = Me.gridData.Cols.Fixed + 1
                Return
            End If

            ' Period length in hours, e.g. a period of 30 minutes gives 0.5; row i then gets
            ' TimePeriod i * 0.5 h.
            Dim dataPeriod As Double = TimeAccumulation.Convert(myHydroResource.PeriodUnits, TimeAccumulation.Units.Hours, myHydroResource.Period)
            Dim dataNum As Integer = myHydroResource.NumTimePeriods(TimeAccumulation.Units.Hours)

            Me.gridData.DataSource = EMPTY_DAT_SRC

            ' Rows are only removed from the end and added with their position as index, so the
            ' row at position i always points at data index i; rows that remain are reused and
            ' only re-pointed.
            While _dataSrc.Count > dataNum
                _dataSrc.RemoveAt(_dataSrc.Count - 1)
            End While
            For ind As Integer = 0 To _dataSrc.Count - 1
                Dim drow As HydroDataRow = _dataSrc(ind)
                drow.HydroResource = myHydroResource
                drow.TimePeriod = TimeSpan.FromHours(ind * dataPeriod)
            Next
            While _dataSrc.Count < dataNum
                _dataSrc.Add(New HydroDataRow(myHydroResource, TimeSpan.FromHours(_dataSrc.Count * dataPeriod), _dataSrc.Count))
            End While
            ' The fixed columns, one more column, and the data column at Fixed + 1.
            Me.gridData.Cols.Count = Me.gridData.Cols.Fixed + 1 + 1

            Dim sampRec As Integer = Me.gridData.Cols.Fixed + 1
            Me.gridData.Cols(sampRec).Caption = myHydroResource.StringID & DataUnitsLabel

            ' Removing first keeps a single subscription when the grid is rebuilt more than once
            ' for the same resource.
            RemoveHandler myHydroResource.ChangedStringID, AddressOf myHydroResource_ChangedStringID
            AddHandler myHydroResource.ChangedStringID, AddressOf myHydroResource_ChangedStringID

        Finally
            ' Runs on every path, including the early return, so the grid never stays bound to the
            ' empty placeholder.
            Me.gridData.DataSource = _dataSrc

            Me.gridData.AutoSizeCol(0)
            Me.gridData.Invalidate()
            Me.gridData.EndUpdate()
        End Try

    End Sub
    Private Sub ReloadDataChart()

        Me.chrtRecData.Data.Points = myHydroResource.LoadDataList.Count
        Me.chrtRecData.Data.Series = 1

        Me.chrtRecData.AxisY.Max = 1.1

        Dim x As IDataArray = Me.chrtRecData.Data.X
        Dim y As IDataArray = Me.chrtRecData.Data.Y

        ' Fixed base time; x values are hours since the start of each row's previous period.
        Const dt0 As Long = 635556672000000000
        Dim ind As Integer = 0
        Dim prev As New System.DateTime(dt0)
        For Each drow As HydroDataRow In _dataSrc
            x(0, ind) = (prev - New System.DateTime(dt0)).TotalHours
            y(0, ind) = drow.Item(ind)
            prev = (New System.DateTime(dt0)) + drow.TimePeriod
            ind += 1
        Next
    End Sub

    Private Sub myHydroResource_ChangedDataTiming(ByVal sender As SiteDataResource, ByVal args As EventArgs) Handles _
        myHydroResource.ChangedInterval, myHydroResource.ChangedIntervalUnits, myHydroResource.ChangedPeriod, _
         myHydroResource.ChangedPeriodUnits

        ' The row count depends on interval and period, so the grid is rebuilt at once instead of
        ' waiting for Idle.
        ReloadDataGrid()

    End Sub
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed

        ' Application.Idle is a shared event, and the handler would otherwise keep this control
        ' reachable after disposal.
        RemoveHandler Application.Idle, AddressOf application_Idle

        _dataGenDlg.Close()

        If myHydroResource IsNot Nothing Then RemoveHandler myHydroResource.ChangedStringID, AddressOf myHydroResource_ChangedStringID
        myHydroResource = Nothing

    End Sub
    Private Sub gridData_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridData.GetUnboundValue

        Dim dataInd As Integer = e.Col - Me.gridData.Cols.Fixed - 1
        Dim drow As HydroDataRow = GetBoundRowItem(Of HydroDataRow)(Me.gridData, e.Row)
        ' Rows with no bound HydroDataRow, such as fixed rows, keep their default value.
        If drow Is Nothing Then Return

        ' The value comes from the row's own index; the column is not used to pick it.
        e.Value = drow.Item(dataInd)

    End Sub

    Private Sub gridData_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridData.SetUnboundValue

        Dim dataInd As Integer = e.Col - Me.gridData.Cols.Fixed - 1
        Dim drow As HydroDataRow = GetBoundRowItem(Of HydroDataRow)(Me.gridData, e.Row)
        If drow Is Nothing Then Return

        Dim val As Double = 0.0
        ' Text that does not parse, or parses to a negative number such as "-2", is dropped
        ' without message; "3.5" is written.
        If e.Value IsNot Nothing AndAlso Double.TryParse(e.Value.ToString, val) Then
            ' Outside a paste _datPasteUndos is Nothing, and that is what the row receives.
            If val >= 0.0 Then _
                drow.Item(dataInd, _datPasteUndos) = val
        End If

    End Sub

    Private Sub myHydroResource_ChangedStringID( _
        ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String))

        Dim sampRec As Integer = Me.gridData.Cols.Fixed + 1
        Me.gridData.Cols(sampRec).Caption = myHydroResource.StringID & DataUnitsLabel

    End Sub

    Private Sub btnSaveData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveData.Click
        Dim txt As New TextBox

        Dim dlg As New BasicDialog(Of TextBox)("Enter a Name for this Profile:", txt, True, True) With {.Width = 400}

        Using dlg

            txt.SelectAll()
            ' Cancel saves nothing; the text is read after the dialog is disposed.
            If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return

        End Using

        ' A name such as "Summer" gives Summer.msrd in the profile directory; FileMode.Create
        ' below overwrites an existing profile of that name.
        Dim profilePath As String = IO.Path.Combine(StoredProfileDataDirectory, txt.Text & ".msrd")
        Dim rrp As New StoredResourceProfile(profilePath, Me.myHydroResource.Site) With _
            {.DataResource = Me.HydroResource}
        Using outStream As New IO.FileStream(profilePath, IO.FileMode.Create)
        Dim bFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ' The archive carries the application version and one node keyed by the profile type and
        ' its GUID.
        Dim arch As New Archive(My.Application.Info.Version)
        Dim node = arch.AddEmptyNode(rrp.GetType, rrp.GUID.ToString)

        rrp.SaveResourceData(node, Nothing)
        arch.WriteFormatted(bFormatter, outStream)

        outStream.Close()
        End Using
        ' The saved profile is applied back to the resource before listeners are told its path.
        Me.HydroResource.ApplyStoredProfile(rrp, Nothing)
        RaiseEvent SavedProfile(Me, New Common.Events.SingleValueEventArgs(Of String)(profilePath))

    End Sub

    Private Sub btnImportCSV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportCsv.Click
        Dim fileName As String = UtilFuncs.GetFileName("Open File Dialog", "CSV  |*.csv")

        If fileName IsNot Nothing Then
            ImportCSV(fileName)
        End If
    End Sub
    Private Sub ImportCSV(ByVal fileName As String)

        If myHydroResource Is Nothing Then Exit Sub

        Dim msg As New Common.Collections.List(Of Common.Collections.IList(Of Double))
        Dim log As New Common.Logging.Log
        MDT.UtilFuncs.ReadCSVDataFromFile(fileName, msg, log)

        ' The log is shown for any message, warnings included, but only errors stop the import.
        If log.Count > 0 Then _
            MMImportFailed.Show(log)

        If log.HasErrors Then Return

        ' The grid is rebuilt at once because the number of values may have changed.
        myHydroResource.PopulateDataFromList(msg)
        ReloadDataGrid()

    End Sub

#End Region

    ''' <summary>
    ''' Cancelled changes of several properties all go to one shared helper.
    ''' </summary>
    Private Sub myHydroResource_ChangePropCanceled(sender As IStringIdentified, args As ReasonedCancelEventArgs) Handles _
                    myHydroResource.ChangeIntervalCanceled _
                    , myHydroResource.ChangePeriodCanceled _
                    , myHydroResource.ChangeNotesCanceled _
                    , myHydroResource.ChangeStringIDCanceled _
                    , myHydroResource.ChangeIntervalUnitsCanceled _
                    , myHydroResource.ChangePeriodUnitsCanceled

        entity_ChangePropCanceled(sender, args)

    End Sub

    ''' <summary>
    ''' Every after-change event, including those for the data list, goes to one shared helper.
    ''' </summary>
    Private Sub myHydroResource_AfterChangingProp(sender As IStringIdentified, args As ReasonedCancelEventArgs) Handles _
                    myHydroResource.AfterChangingInterval _
                    , myHydroResource.AfterChangingPeriod _
                    , myHydroResource.AfterChangingNotes _
                    , myHydroResource.AfterChangingStringID _
                    , myHydroResource.AfterChangingIntervalUnits _
                    , myHydroResource.AfterChangingPeriodUnits _
                    , myHydroResource.AfterChangingLoadDataList _
                    , myHydroResource.AfterChangingLoadDataListItem

        entity_AfterChangingProp(sender, args)

    End Sub

    Private Sub cddcGenData_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcGenData.DropDownClosed

        If _dataGenDlg.DialogResult <> System.Windows.Forms.DialogResult.OK Then Return
        ' do data generation here

        Dim dataConfig = _dataGenDlg.DataConfig
        Dim dg As New DataGenerator()

        Dim dataIntUnit As TimeAccumulation.Units = myHydroResource.IntervalUnits
        Dim dataPerUnit As TimeAccumulation.Units = myHydroResource.PeriodUnits
        Dim dataInt As Integer = myHydroResource.Interval
        Dim dataPer As Integer = myHydroResource.Period
        Dim asDayPer As Boolean = False
        Dim perPerDay As Integer

        ' Example: interval 2 years and period 1 hour gives YearlyPeriod 2, DailyPeriods 730,
        ' TimeSteps 365 * 24 = 8760, doubled to 17520 below, with no trimming.
        If dataIntUnit = TimeAccumulation.Units.Years Then
            dataConfig.YearlyPeriod = dataInt
            dataConfig.DailyPeriods = 365 * dataInt
        Else
            dataConfig.YearlyPeriod = 1
            dataConfig.DailyPeriods = 365
            asDayPer = True
        End If

        ' For other period units TimeSteps keeps its value from DataConfig and perPerDay stays 0,
        ' so nothing is kept after trimming.
        Select Case dataPerUnit
            Case TimeAccumulation.Units.Hours
                dataConfig.TimeSteps = CInt(365 * (24 / dataPer))
                perPerDay = CInt(24 / dataPer)
            Case TimeAccumulation.Units.Minutes
                dataConfig.TimeSteps = CInt(365 * (1440 / dataPer))
                perPerDay = CInt(1440 / dataPer)
            Case TimeAccumulation.Units.Seconds
                dataConfig.TimeSteps = CInt(365 * (86400 / dataPer))
                perPerDay = CInt(86400 / dataPer)
        End Select

        If dataConfig.YearlyPeriod <> 1 Then
            dataConfig.TimeSteps *= dataInt
        End If

        Dim newdata As Double() = dg.GenerateYear(dataConfig)

        If asDayPer Then

            Dim newlen As Integer
            If dataIntUnit = TimeAccumulation.Units.Days Then
                newlen = perPerDay * dataInt
            Else
                ' Any interval unit other than days or years is sized as 7 days per unit.
                newlen = perPerDay * 7 * dataInt
            End If
            Dim resized(newlen - 1) As Double
            Array.Copy(newdata, 0, resized, 0, newlen)
            newdata = resized

        End If

        ' One pack for the whole run, so a single undo removes all generated values.
        Dim datArrUndos As New InvalidatingUndoPack("Generate all data for " & myHydroResource.GetTypeAndIDString, Me.gridData)

        Dim colNum As Integer = gridData.Cols.Count - 1
        For ind As Integer = 0 To newdata.Length - 1
            ' Value ind goes to grid row ind + 1; rows with no bound item are skipped.
            Dim dr = GetBoundRowItem(Of HydroDataRow)(Me.gridData, ind + 1)
            If dr Is Nothing Then Continue For

            ' The column number is passed, but the row writes to its own index whatever the
            ' column.
            dr.Item(colNum, datArrUndos) = newdata(ind)

        Next
        Me.gridData.Invalidate()

    End Sub

    Private Sub myHydroResource_ChangedResourceDataList(sender As Object, args As EventArgs) Handles myHydroResource.ChangedLoadDataList
        ' Values are read on demand by GetUnboundValue, so a repaint is enough here.
        Me.gridData.Invalidate()
        _needsChartReload = True
    End Sub

    Private Sub myHydroResource_ChangedResourceDataListItem(sender As Object, args As EventArgs) Handles myHydroResource.ChangedLoadDataListItem
        Me.gridData.Invalidate()
        _needsChartReload = True
    End Sub

    Private Sub cddcGenData_TextChanged(sender As Object, e As System.EventArgs) Handles cddcGenData.TextChanged
        ' Keeps the drop-down caption fixed whatever text the control sets.
        Me.cddcGenData.Text = "Generate Data"
    End Sub

#Region "Nested classes"
    ''' <summary>
    ''' A grid row that holds no value itself. It reads and writes one element of
    ''' HydroResource.LoadDataList at _index.
    ''' </summary>
    Public Class HydroDataRow

        Private ReadOnly _index As Integer

        '''<summary>Hydro resource.</summary>
        Public Property HydroResource() As HydroResource
        Public Property TimePeriod() As TimeSpan
        ''' <summary>
        ''' The col argument is ignored; the row always maps to its own index.
        ''' </summary>
        Default Public Property Item(ByVal col As Integer) As Double
            Get
                ' With no resource this returns -1. When the row lies past the end of the data it
                ' returns 0. Otherwise it returns the element at _index, whichever col was given.
                If HydroResource Is Nothing Then Return -1.0
                Dim res As ObservableBindingListWithUndo(Of Double) = HydroResource.LoadDataList
                If _index >= res.Count Then Return 0.0
                Return res(_index)
            End Get
            Set(value As Double)
                ' A single write outside any batch gets its own unnamed undo pack.
                Me.Item(col, New UndoPack("")) = value
            End Set
        End Property
        Default Public WriteOnly Property Item(ByVal col As Integer, ByVal undos As IUndoPack) As Double
            Set(value As Double)
                ' Writes past the end of the data or with no resource are ignored, so the list
                ' never grows from here.
                If HydroResource IsNot Nothing AndAlso _index < HydroResource.LoadDataList.Count Then _
                    HydroResource.LoadDataList.Item(_index, undos) = value
            End Set
        End Property

        ''' <summary>
        ''' r becomes the fixed data index for the life of the row; only the resource and time can
        ''' change later.
        ''' </summary>
        Public Sub New(ByVal hr As HydroResource, ByVal tp As TimeSpan, ByVal r As Integer)
            _index = r
            Me.HydroResource = hr
            Me.TimePeriod = tp
        End Sub
    End Class
#End Region

End Class
