#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region 'Option Statements

#Region "Imports Statements"

Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports C1Common.FlexGrid
Imports Common.GUI.Util
Imports DRANONO.GUI.Controls
Imports ChartFX.WinForms
Imports ChartFX
Imports Common

Imports LogMessageManager = Common.Logging.GUI.LogMessageManager

#End Region 'Imports Statements

Partial Public Class ucSolarResource
    Inherits MDT.GUI.MDTUserControl

#Region "Constants"

    ''' <summary>
    ''' Shared placeholder the grid is bound to while _dataSrc is being resized.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DAT_SRC As New System.ComponentModel.BindingList(Of SolarDataRow)

    Private Shared ReadOnly NULL_REC As New SolarResource()

    ''' <summary>
    ''' Shared across instances; shows the CSV reader's log as a warning.
    ''' </summary>
    Protected Shared ReadOnly MMImportFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "CSV Import Failed")

#End Region 'Constants

#Region "Attributes"

    Private ReadOnly _dataSrc As New System.ComponentModel.BindingList(Of SolarDataRow)

    ''' <summary>
    ''' Set by Reload and cleared by the idle handler once the grid is rebuilt.
    ''' </summary>
    Private _needsDataReload As Boolean = False

    Private _needsChartReload As Boolean = False

    Private _dataGenDlg As New ucGenerateSolarData

    '' Holds any active undo pack that we're using to track any paste operations performed by the user
    Private _datPasteUndos As UndoPack = Nothing

    Private _dayAxisSect As AxisSection = Nothing

    Private _weekAxisSect As AxisSection = Nothing

    '' Holds the location where stored profile data is kept.
    '' Will be lazily initialized for practical purposes.
    '' 
    Private _storedDataDir As String = Nothing

#End Region 'Attributes

#Region "Properties"

    Private WithEvents mySolarResource As SolarResource

    ''' <summary>
    ''' Fixed origin for chart X values; each row's TimePeriod is added to it.
    ''' </summary>
    Private Const REF_DT As Date = #1/1/2015#

    Public Property DataUnitsLabel As String = String.Empty

    ''' <summary>
    ''' Created on first read through Driver and cached after that.
    ''' </summary>
    Public ReadOnly Property StoredProfileDataDirectory As String
        Get
            If String.IsNullOrEmpty(_storedDataDir) Then
                _storedDataDir = Driver.MakeSolarDataDirectory()
            End If
            Return _storedDataDir
        End Get
    End Property

    Public Property SolarResource As SolarResource
        Get
            Return mySolarResource
        End Get
        Set(value As SolarResource)
            ' Assigning the same instance again does nothing, so no reload is scheduled.
            If value IsNot mySolarResource Then
                If mySolarResource IsNot Nothing Then RemoveHandler mySolarResource.ChangedStringID, AddressOf mySolarResource_ChangedStringID
                mySolarResource = value
                ' NULL_REC keeps the text and combo bindings attached to a SolarResource-typed
                ' object when there is none.
                Me.SolarResourceBindingSource.DataSource = If(mySolarResource, NULL_REC)

                Reload()

                ' A control with no resource stays disabled.
                Me.Enabled = mySolarResource IsNot Nothing
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Events"

    ''' <summary>
    ''' Raised after the profile file is written and applied; the value is the file path.
    ''' </summary>
    Public Event SavedProfile(sender As ucSolarResource, args As SingleValueEventArgs(Of String))

#End Region 'Events

#Region "Methods"

#Region "Standard Control Overrides"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Initialize the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridData, True, True)

        ' Add key/validate handling to the solar resource interval
        AddHandler txtInterval.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtInterval.Validated, AddressOf boundTextBox_Validated_Revert

        ' Add key/validate handling to the solar resource period
        AddHandler txtPeriod.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPeriod.Validated, AddressOf boundTextBox_Validated_Revert

        ' Add key/validate handling to the resource interval units
        AddHandler comboIntervalUnits.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
        AddHandler comboIntervalUnits.Validated, AddressOf boundComboBox_Validated_Revert

        ' Add key/validate handling to the resource period units
        AddHandler comboPeriodUnits.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
        AddHandler comboPeriodUnits.Validated, AddressOf boundComboBox_Validated_Revert

        ' Set up data sources for the combo boxes and the grid
        Me.comboIntervalUnits.DataSource = SiteDataResource.ALLOWED_INTERVAL_UNITS
        Me.comboPeriodUnits.DataSource = SiteDataResource.ALLOWED_PERIOD_UNITS
        ' Replaces the designer binding so the grid reads from the list this control resizes.
        Me.gridData.DataSource = _dataSrc
        ' Add idle event handling
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle

        Me.Enabled = mySolarResource IsNot Nothing

        cddcGenData.Text = "Generate Data"
        cddcGenData.DropDownForm = _dataGenDlg

        CreateDayAxisSection()
        CreateWeekAxisSection()

        ' Charts start hidden and the grid takes the whole panel.
        Me.cscCharts.Visible = False
        Me.gridData.Dock = DockStyle.Fill
    End Sub

    '' Triggers items to be reloaded in the UI
    '' 
    Protected Sub Reload()
        _needsDataReload = True
        _needsChartReload = True
    End Sub

    Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
        '' Check to see if we're editing grid data.
        '' If we are, check to see if the keypress is for pasting.
        '' If it is, this will track the undo associated with this
        '' paste.  Otherwise, we'll wait to see it that's the case
        '' until we start processing the message.
        _datPasteUndos = Nothing

        If mySolarResource Is Nothing Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim datRes As IListWithUndo(Of Double) = mySolarResource.LoadDataList
        If datRes.Count = 0 Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        ' The data index skips the fixed columns and the Time Period column; with one fixed
        ' column, grid column 2 maps to index 0.
        Dim col As Integer = gridData.Col - gridData.Cols.Fixed - 1
        If col < 0 OrElse col >= datRes.Count Then
            Return MyBase.ProcessKeyPreview(m)
        End If

        Dim datItem As Double = datRes(col)

        Dim ctrlIsDown As Boolean = ModifierKeys.HasFlag(Keys.Control)
        Dim altIsDown As Boolean = ModifierKeys.HasFlag(Keys.Alt)
        Dim shftIsDown As Boolean = ModifierKeys.HasFlag(Keys.Shift)
        If ctrlIsDown AndAlso Not altIsDown AndAlso Not shftIsDown Then
            '' Track the undos only when the keypress is a paste
            If CInt(m.WParam) = Keys.V Then
                _datPasteUndos = New UndoPack("Paste resource values for " + mySolarResource.GetTypeAndIDString())
            End If
        End If

        Return MyBase.ProcessKeyPreview(m)
    End Function

#End Region 'Standard Control Overrides

    ''' <summary>
    ''' Reload only sets flags; the grid is rebuilt here once, however many times Reload ran since
    ''' the last idle.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        If Me.DesignMode Then Return
        If _needsDataReload Then
            ReloadDataGrid()
            _needsDataReload = False
        End If
    End Sub

    Private Sub CreateDayAxisSection()
        Dim axisSectColl As AxisSectionCollection = Me.chrtDayView.AxisX.Sections
        Dim axisSect As AxisSection = New AxisSection(1.5 * 10 ^ 7, 1.7 * 10 ^ 7, Color.LightPink)
        axisSect.Text = "Day Area"
        axisSect.Visible = True
        axisSect.Series = 0 ' 1 series so set to index 0
        axisSectColl.Add(axisSect)
    End Sub

    Private Sub CreateWeekAxisSection()
        Dim weekAxisSectColl As AxisSectionCollection = Me.chrtDayView.AxisX.Sections
        Dim weekAxisSect As AxisSection = New AxisSection(2.5 * 10 ^ 7, 2.8 * 10 ^ 7, Color.LightBlue)
        weekAxisSect.Text = "Week Area"
        weekAxisSect.Visible = True
        weekAxisSect.Series = 0 ' 1 series so set to index 0
        weekAxisSectColl.Add(weekAxisSect)
    End Sub

    Private Sub ReloadDataGrid()
        Me.gridData.BeginUpdate()
        Try
            If mySolarResource Is Nothing Then
                _dataSrc.Clear()
                ' Only the fixed columns and Time Period remain when there is no resource.
                Me.gridData.Cols.Count = Me.gridData.Cols.Fixed + 1
                Exit Try
            End If

            ' Figure out how many hours are represented by each time period
            Dim hrsPerTimePer As Double = Time.TimeAccumulation.Convert(mySolarResource.PeriodUnits, TimeAccumulation.Units.Hours, mySolarResource.Period)

            ' Figure out how many time periods we have
            Dim numTimePers As Integer = mySolarResource.NumTimePeriods(TimeAccumulation.Units.Hours)

            '' First, rectify the number of entries in the DATA SOURCE
            '' Do this by detaching the grid from the data source
            '' while the entries are changed.
            '' 
            Me.gridData.DataSource = EMPTY_DAT_SRC

            '' Next we'll rectify the number of entries in the 
            '' Remove any data source entries that are too many
            While _dataSrc.Count > numTimePers
                _dataSrc.RemoveAt(_dataSrc.Count - 1)
            End While

            '' Reset any remaining data source entries to have the right
            '' time period values
            For tpCntr As Integer = 0 To _dataSrc.Count - 1
                Dim dsRow As SolarDataRow = _dataSrc(tpCntr)
                dsRow.SolarResource = mySolarResource
                ' Example: a Period of 15 Minutes gives 0.25 hours per period, so row 4 starts at
                ' 1 hour.
                dsRow.TimePeriod = TimeSpan.FromHours(tpCntr * hrsPerTimePer)
            Next

            '' Finally, add missing items to the data source
            While _dataSrc.Count < numTimePers
                ' Count before the Add is the new row's position, which becomes its index into the
                ' resource data.
                _dataSrc.Add(New SolarDataRow(mySolarResource, TimeSpan.FromHours(_dataSrc.Count * hrsPerTimePer), _dataSrc.Count))
            End While

            '' All entries in the data source should now have the right
            '' time stamp.  So, rectify the columns of the data source.
            '' Set the column count to at least one past the fixed count
            '' so we are guaranteed to have one data entry.
            Me.gridData.Cols.Count = Me.gridData.Cols.Fixed + 1 + 1

            '' Set the name of the first column of the grid
            Dim colIdx As Integer = Me.gridData.Cols.Fixed + 1
            ' The caption is the resource ID followed by DataUnitsLabel.
            Me.gridData.Cols(colIdx).Caption = Me.mySolarResource.StringID + DataUnitsLabel

            '' Ensure we get notified on ID changes.
            '' 
            RemoveHandler mySolarResource.ChangedStringID, AddressOf mySolarResource_ChangedStringID
            AddHandler mySolarResource.ChangedStringID, AddressOf mySolarResource_ChangedStringID
        Finally
            Me.gridData.DataSource = _dataSrc
            Me.gridData.AutoSizeCol(0)
            Me.gridData.Invalidate()
            Me.gridData.EndUpdate()
        End Try
    End Sub

    Private Sub ReloadDataCharts()
        ReloadCompleteDataChart()
        ReloadDayDataChart()
        ReloadWeekDataChart()
    End Sub

    Private Sub ReloadCompleteDataChart()
        LoadFullDataSet(Me.chrtRecData)
    End Sub

    Private Sub ReloadDayDataChart()
        LoadFullDataSet(Me.chrtDayView)
        ' Shows one day from the origin; the full data set is still loaded.
        Dim day As Date = REF_DT.AddDays(1)
        Me.chrtDayView.AxisX.SetScrollView(REF_DT.ToOADate, day.ToOADate)
    End Sub

    Private Sub ReloadWeekDataChart()
        LoadFullDataSet(Me.chrtWeekView)
        ' Shows one week from the origin.
        Dim week As Date = REF_DT.AddDays(7)
        Me.chrtWeekView.AxisX.SetScrollView(REF_DT.ToOADate, week.ToOADate)
    End Sub

    Private Sub LoadFullDataSet(intoChrt As Chart)
        intoChrt.Data.Points = mySolarResource.LoadDataList.Count
        intoChrt.Data.Series = 1

        intoChrt.AxisY.Max = 1.1

        Dim xdat As IDataArray = intoChrt.Data.X
        Dim ydat As IDataArray = intoChrt.Data.Y
        Dim count As Integer = 0
        Dim tempTime As Date = REF_DT
        For Each dsItem As SolarDataRow In _dataSrc
            xdat(0, count) = tempTime.ToOADate
            ydat(0, count) = dsItem(count)

            '' Reset the date
            tempTime = REF_DT + dsItem.TimePeriod
            count += 1
        Next

        intoChrt.AxisX.LabelsFormat.Format = AxisFormat.Date

        '' Only show the month here
        intoChrt.AxisX.LabelsFormat.CustomFormat = "MM"
    End Sub

    ''' <summary>
    ''' A timing change rebuilds the grid at once rather than waiting for idle.
    ''' </summary>
    Private Sub mySolarResource_ChangedDataTiming(sender As Object, args As EventArgs) Handles mySolarResource.ChangedPeriod, mySolarResource.ChangedInterval, mySolarResource.ChangedPeriodUnits, mySolarResource.ChangedIntervalUnits
        ReloadDataGrid()
    End Sub

    ''' <summary>
    ''' System.Windows.Forms.Application.Idle is a static event, so the handler must be removed here or it would keep
    ''' calling into this control.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
        _dataGenDlg.Close()
        If mySolarResource IsNot Nothing Then RemoveHandler mySolarResource.ChangedStringID, AddressOf mySolarResource_ChangedStringID
        mySolarResource = Nothing
    End Sub

    Private Sub gridData_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridData.GetUnboundValue
        Dim resIdx As Integer = e.Col - gridData.Cols.Fixed - 1
        Dim rowItem As SolarDataRow = GetBoundRowItem(Of SolarDataRow)(Me.gridData, e.Row)
        If rowItem IsNot Nothing Then
            e.Value = rowItem(resIdx)
        End If
    End Sub

    Private Sub gridData_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridData.SetUnboundValue
        Dim resIdx As Integer = e.Col - gridData.Cols.Fixed - 1
        Dim rowItem As SolarDataRow = GetBoundRowItem(Of SolarDataRow)(Me.gridData, e.Row)
        If rowItem IsNot Nothing Then
            Dim val As Double = 0
            ' Text that isn't a number, and negative numbers, are dropped without notice, leaving
            ' the stored value as it was.
            If e.Value IsNot Nothing AndAlso Double.TryParse(e.Value.ToString(), val) AndAlso val >= 0 Then
                rowItem(resIdx, _datPasteUndos) = val
            End If
        End If
    End Sub

    Private Sub mySolarResource_ChangedStringID(sender As Common.Identified.IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
        Dim colIdx As Integer = Me.gridData.Cols.Fixed + 1
        Me.gridData.Cols(colIdx).Caption = Me.mySolarResource.StringID + DataUnitsLabel
    End Sub

    Private Sub btnSaveData_Click(sender As Object, e As EventArgs) Handles btnSaveData.Click
        Dim txt As New TextBox
        Dim txtDlg As New BasicDialog(Of TextBox)("Enter a Name for this Profile:", txt, True, True)
        txtDlg.Width = 400
        Using txtDlg
            txt.SelectAll()
            ' Cancelling leaves no file written and the resource unchanged.
            If txtDlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        End Using

        ' The typed name plus ".msrd" forms the file name; FileMode.Create below replaces a file
        ' of that name.
        Dim profileFile As String = System.IO.Path.Combine(StoredProfileDataDirectory, txt.Text + ".msrd")
        Dim profile As New StoredResourceProfile(profileFile, Me.SolarResource.Site)
        profile.DataResource = Me.SolarResource

        Using prStream As New System.IO.FileStream(profileFile, System.IO.FileMode.Create)
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ' The archive is stamped with the running application's version.
        Dim prArch As New Archive(My.Application.Info.Version)

        Dim profileNote As IOutputArchiveNode = prArch.AddEmptyNode(profile.GetType(), profile.GUID.ToString())
        profile.SaveResourceData(profileNote, Nothing)
        prArch.WriteFormatted(formatter, prStream)
        prStream.Close()
        End Using

        ' Apply the stored data to the resource
        Me.SolarResource.ApplyStoredProfile(profile, Nothing)

        ' Listeners get the full path of the written file.
        RaiseEvent SavedProfile(Me, New SingleValueEventArgs(Of String)(profileFile))
    End Sub

    Private Sub btnImportCSV_Click(sender As Object, e As EventArgs) Handles btnImportCsv.Click
        Dim fileName As String = UtilFuncs.GetFileName("Open File Dialog", "CSV  |*.csv")
        If fileName IsNot Nothing Then
            ImportCSV(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Handles importing process for CSV File
    ''' </summary>
    Private Sub ImportCSV(fileName As String)
        If Me.mySolarResource IsNot Nothing Then
            Dim data As New List(Of IList(Of Double))
            Dim log As New Log 'for data import issues

            MDT.UtilFuncs.ReadCSVDataFromFile(fileName, data, log)

            ' Warnings are shown even when the import goes ahead.
            If log.Count > 0 Then
                MMImportFailed.Show(log)
            End If

            'If file didn't match expectations don't modify current data
            If Not log.HasErrors Then
                Me.mySolarResource.PopulateDataFromList(data)
                ' Rebuilds at once so the new row count shows without waiting for idle.
                Me.ReloadDataGrid()
            End If
        End If
    End Sub

    Private Sub mySolarResource_ChangePropCanceled(sender As Common.Identified.IStringIdentified, args As Common.Events.ReasonedCancelEventArgs) Handles mySolarResource.ChangeIntervalCanceled, mySolarResource.ChangePeriodCanceled, mySolarResource.ChangeNotesCanceled, mySolarResource.ChangeStringIDCanceled, mySolarResource.ChangeIntervalUnitsCanceled, mySolarResource.ChangePeriodUnitsCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    '' Catches AfterChanging settings
    '' 
    Private Sub mySolarResource_AfterChangingProp(sender As Object, args As Common.Events.ReasonedCancelEventArgs) Handles mySolarResource.AfterChangingInterval, mySolarResource.AfterChangingPeriod, mySolarResource.AfterChangingNotes, mySolarResource.AfterChangingStringID, mySolarResource.AfterChangingIntervalUnits, mySolarResource.AfterChangingPeriodUnits, mySolarResource.AfterChangingLoadDataListItem
        entity_AfterChangingProp(sender, args)
    End Sub

    '' Catches events when the data entry dialog is closed
    '' 
    Private Sub cddcGenData_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcGenData.DropDownClosed
        ' Closing the drop-down without OK generates nothing.
        If _dataGenDlg.DialogResult <> DialogResult.OK Then Exit Sub

        Dim dgc As DataGeneratorConfig = _dataGenDlg.DataConfig
        Dim dg As New DataGenerator

        '' We'll need these values
        Dim intUnits As Time.TimeAccumulation.Units = Me.mySolarResource.IntervalUnits
        Dim perUnits As Time.TimeAccumulation.Units = Me.mySolarResource.PeriodUnits
        Dim interval As Integer = Me.mySolarResource.Interval
        Dim period As Integer = Me.mySolarResource.Period
        Dim humpIsSquare As Boolean = False

        '' First, set up what MIGHT be YEARLY specs in the DAILY 
        '' specs.
        If intUnits = TimeAccumulation.Units.Years Then
            dgc.YearlyPeriod = interval
            dgc.DailyPeriods = 365 * interval
        Else
            '' If we got this far, we're going to have to do some extra
            '' conversions and changes
            dgc.YearlyPeriod = 1
            dgc.DailyPeriods = 365
            humpIsSquare = True
        End If

        '' Make sure we can convert when GETTING the hump into 
        '' the number of points that make the data array
        Dim numPtsInHump As Integer
        ' Example: Period 1 Hours gives 24 points a day and 8760 steps; 15 Minutes gives 96 and
        ' 35040. Other period units leave numPtsInHump at 0 and TimeSteps untouched.
        Select Case perUnits
            Case TimeAccumulation.Units.Hours
                dgc.TimeSteps = CInt(365 * (24 / period))

                numPtsInHump = CInt(24 / period)

            Case TimeAccumulation.Units.Minutes
                dgc.TimeSteps = CInt(365 * (24 * 60 / period))

                numPtsInHump = CInt(24 * 60 / period)

            Case TimeAccumulation.Units.Seconds
                dgc.TimeSteps = CInt(365 * (24 * 60 * 60 / period))

                numPtsInHump = CInt(24 * 60 * 60 / period)
        End Select

        ' Example: an interval of 2 years sampled hourly gives 8760 * 2 = 17520 steps.
        If dgc.YearlyPeriod <> 1 Then
            '' Now we're going to adjust things based on any YEARLY input
            '' Specifically, if we have a YEARLY period, we want the total data points in the
            '' hump to be scaled by the resolution of the period so that when we set the 
            '' number of data points in the YEAR case we get 'smooth' data.
            dgc.TimeSteps *= interval
        End If

        Dim data() As Double = dg.GenerateYear(dgc)

        If humpIsSquare Then
            '' If this situation arises, we need to "square" the hump.
            '' In this case, there is a constant value in the presence
            '' of the hump for whatever length of time the user asked.
            '' So now in the data we'll just copy that constant value
            '' to the "square" for that time.
            Dim lenHump As Integer
            ' Example: 3 days sampled hourly gives 72 points.
            If intUnits = TimeAccumulation.Units.Days Then
                lenHump = numPtsInHump * interval
            Else
                '' If we arrive here, we're doing weeks which should be
                '' the only case left.
                lenHump = numPtsInHump * 7 * interval
            End If

            Dim tmpData(lenHump - 1) As Double
            Array.Copy(data, 0, tmpData, 0, lenHump)
            data = tmpData
        End If

        ' Every value written below is collected in this one pack, named for the resource.
        Dim undos As New InvalidatingUndoPack("Generate all data for " + mySolarResource.GetTypeAndIDString(), gridData)

        Dim constCol As Integer = gridData.Cols.Count - 1
        For idx As Integer = 0 To data.Length - 1
            ' Grid rows sit one past the data index; a row that maps to no item is skipped.
            Dim rowItem As SolarDataRow = GetBoundRowItem(Of SolarDataRow)(Me.gridData, idx + 1)
            If rowItem IsNot Nothing Then
                rowItem(constCol, undos) = data(idx)
            End If
        Next


        gridData.Invalidate()
    End Sub

#Region "Handle Data Settings So Display is Right"

    ''' <summary>
    ''' The grid holds no copies; invalidating makes it read values again through GetUnboundValue.
    ''' </summary>
    Private Sub mySolarResource_ChangedResourceDataList(sender As Object, args As EventArgs) Handles mySolarResource.ChangedLoadDataList
        Me.gridData.Invalidate()
        Me._needsChartReload = True
    End Sub

    Private Sub mySolarResource_ChangedResourceDataListItem(sender As Object, args As EventArgs) Handles mySolarResource.ChangedLoadDataListItem
        Me.gridData.Invalidate()
        Me._needsChartReload = True
    End Sub

#End Region 'Handle Data Settings So Display is Right

#Region "Handle Generate Data Button Text Change"

    Private Sub cddcGenData_TextChanged(sender As Object, e As EventArgs) Handles cddcGenData.TextChanged
        ' Keeps the drop-down showing its label whatever text it is given.
        cddcGenData.Text = "Generate Data"
    End Sub

#End Region 'Handle Generate Data Button Text Change

#End Region 'Methods

#Region "Nested Classes"

    ''' <summary>
    ''' One grid row: a time stamp plus a position into the resource's data list, which holds the
    ''' actual values.
    ''' </summary>
    Public Class SolarDataRow
        Private ReadOnly _index As Integer

        Public Property TimePeriod As TimeSpan

        Public Property SolarResource As SolarResource

        Default Public Property Item(col As Integer) As Double
            Get
                If SolarResource Is Nothing Then
                    ' -1 marks a row with no resource, which sets it apart from the 0 returned
                    ' when the data list is missing or short.
                    Return -1
                Else
                    Dim dataBL As IListWithUndo(Of Double) = SolarResource.LoadDataList

                    If dataBL Is Nothing OrElse _index >= dataBL.Count Then
                        Return 0
                    Else
                        ' The value always comes from this row's own position in the resource
                        ' data; a row past the end of a shorter list reads 0.
                        Return dataBL(_index)
                    End If
                End If
            End Get
            Set(value As Double)
                ' A single edit gets its own unnamed pack; paste and generate use the two-argument
                ' setter to share one.
                Item(col, New UndoPack("")) = value
            End Set
        End Property

        ''' <summary>
        ''' Writes through the given undo pack; nothing happens if the resource or its data list is
        ''' missing, or the row lies past the end of the list.
        ''' </summary>
        Default Public WriteOnly Property Item(col As Integer, undos As IUndoPack) As Double
            Set(value As Double)
                If SolarResource IsNot Nothing AndAlso SolarResource.LoadDataList IsNot Nothing AndAlso _index < SolarResource.LoadDataList.Count Then
                    SolarResource.LoadDataList.Item(_index, undos) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' r is the row's position in the resource data and cannot change afterwards.
        ''' </summary>
        Public Sub New(rec As SolarResource, tp As TimeSpan, r As Integer)
            _index = r
            Me.SolarResource = rec
            Me.TimePeriod = tp
        End Sub

    End Class

#End Region 'Nested Classes
End Class
