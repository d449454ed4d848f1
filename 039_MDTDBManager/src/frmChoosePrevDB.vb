' Lists earlier database folders in a grid, lets the user pick one by double-click, by Accept or
' by browsing to a folder, then copies that folder's data and log files into a directory named
' after the running application version and upgrades the copy until its VersionInfo row matches
' that version. ExecuteCopyAndUpdate drives the flow: ExecuteCopy returns the new file paths as a
' key/value pair, and ExecuteUpdate opens one SqlConnection on them and hands it to shared helpers
' that run version-gated schema and data steps in a fixed order. Each helper opens that shared
' connection itself and closes it in a Finally block, so the connection must be closed whenever a
' helper starts. That is why query results are read fully into lists before any update runs.
' Status text is appended as steps run, and the dialog closes with OK only when both the copy and
' the update succeed.
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' The form that allows the user to select either a previously used database
''' to start with or to just use a (mostly) blank database as the starting point.
''' </summary>
Public Class frmChoosePrevDB

    ''' <summary>
    ''' Snapshot of one row's Id and its old single charging and discharging efficiencies, filled by
    ''' CopyOldEfficiencies while the reader is open so the per-level updates can run after the
    ''' connection is closed again.
    ''' </summary>
    Public Structure EffUpdateInfo
        Public Property ID As Integer
        Public Property ChargeEff As Single
        Public Property DischargeEff As Single
    End Structure


    ''' <summary>
    ''' Snapshot of one row's Id with its 25 and 50 level values, which Extrapolate0thValues reads
    ''' first and then uses to compute the 0 level value once the reader is closed.
    ''' </summary>
    Public Structure EffExtrapolateInfo
        Public Property ID As Integer
        Public Property Val25 As Double
        Public Property Val50 As Double
    End Structure

    ''' <summary>
    ''' Snapshot of one generator row for UpdateFossileIdleFuelValues: Val100 is multiplied by
    ''' Capacity to get the full-load figure that IdleVal is checked against.
    ''' </summary>
    Public Structure FUse0FixInfo
        Public Property ID As Integer
        Public Property Val100 As Double
        Public Property IdleVal As Double
        Public Property Capacity As Double
    End Structure

    ''' <summary>
    ''' Bound to gridPrevDBs as its data source and built once in the constructor. When it is empty,
    ''' OnLoad closes the form before it is shown unless the ignore switch is on the command line.
    ''' </summary>
    Private ReadOnly _prevDBEntries As ComponentModel.BindingList(Of PreviousDBEntry)

    ''' <summary>
    ''' Set by SelChange and by a double click, and cleared by Cancel. It is Nothing until one of
    ''' those runs, so Accept does nothing before a row has been selected.
    ''' </summary>
    Private _selEntry As PreviousDBEntry = Nothing
    ''' <summary>
    ''' If present, the PreviousDBEntry selected by the user, or nothing if the
    ''' user opted to start with a blank database.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property SelectedEntry As PreviousDBEntry
        Get
            Return _selEntry
        End Get
    End Property

    ''' <summary>
    ''' Runs the empty-list check before MyBase.OnLoad, so when the form cancels itself the base
    ''' Load processing never runs and the grid is never bound.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)

        Dim isIgnoreList = False
        ' Each argument must equal the switch text exactly, in the same case; a partial or
        ' differently cased argument does not count.
        For Each cmd In My.Application.CommandLineArgs
            If cmd = "ignore_empty_prev_db_list" Then
                isIgnoreList = True
                Exit For
            End If
        Next

        ' With no previous databases and no switch, the dialog ends as Cancel, the same result as
        ' pressing the Cancel button.
        If (Not isIgnoreList) AndAlso (_prevDBEntries.Count = 0) Then
            DialogResult = DialogResult.Cancel
            Close()
        Else
            MyBase.OnLoad(e)

            ' Binding has to come before SetRowStyles, because that method and GetEntry read each
            ' row's DataSource, which is only filled once the list is bound.
            gridPrevDBs.DataSource = _prevDBEntries
            CenterButtons()
            SetRowStyles()
        End If
    End Sub


    ''' <summary>
    ''' Gives rows whose entry reports FoundDBFiles as False a light pink style derived from Normal,
    ''' and gives the other rows Normal. It adds the "Bad" style each time it runs, and OnLoad is
    ''' its only caller.
    ''' </summary>
    Private Sub SetRowStyles()

        Dim badStyle = gridPrevDBs.Styles.Add("Bad", "Normal")
        badStyle.BackColor = Color.LightPink
        Dim normStyle = gridPrevDBs.Styles.Normal
        With gridPrevDBs.Rows
            ' Starts at Rows.Fixed so header rows are skipped. Rows whose DataSource is not a
            ' PreviousDBEntry keep whatever style they already had.
            For r = .Fixed To .Count - 1
                Dim entry = GetEntry(r)
                If entry IsNot Nothing Then
                    With .Item(r)
                        .Style = If(entry.FoundDBFiles, normStyle, badStyle)
                    End With
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the grid tooltip from the row under the mouse. Rows with missing DB files get the
    ''' warning, and any other data row gets an empty string, which clears a tip left by an earlier
    ''' row.
    ''' </summary>
    Private Sub gridPrevDBs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPrevDBs.MouseMove
        Dim hti = gridPrevDBs.HitTest
        ' The range check drops header rows and positions below the last row, where HitTest
        ' reports a row outside the data range.
        If (hti.Row >= gridPrevDBs.Rows.Fixed) AndAlso (hti.Row < gridPrevDBs.Rows.Count) Then
            Dim entry = GetEntry(hti.Row)
            Dim tipText As String = String.Empty
            If Not entry.FoundDBFiles Then
                tipText = "Required DB files were not found in this directory."
            End If
            toolTip.SetToolTip(gridPrevDBs, tipText)
        End If
    End Sub

    Private Sub frmChoosePrevDB_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        CenterButtons()
    End Sub

    ''' <summary>
    ''' Centers the three buttons as one block. Each of the two gaps is 8 pixels, which is why 16 is
    ''' added to the widths. Example: form width 400 and three 75-pixel buttons give w 241 and l
    ''' 79.5, which VB rounds to 80 when it assigns it to Left. Cancel then sits at 163 and Browse
    ''' at 246.
    ''' </summary>
    Private Sub CenterButtons()

        Dim w = btnAccept.Width + btnCancel.Width + btnBrowse.Width + 16
        Dim l = (Me.Width - w) / 2
        btnAccept.Left = l
        btnCancel.Left = btnAccept.Right + 8
        btnBrowse.Left = btnCancel.Right + 8
    End Sub

    ''' <summary>
    ''' Reads the row under the grid cursor rather than trusting the SelChange value. When that row
    ''' holds no PreviousDBEntry, OnAcceptSelection returns False and the form stays open.
    ''' </summary>
    Private Sub gridPrevDBs_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridPrevDBs.MouseDoubleClick
        _selEntry = GetEntry()
        OnAcceptSelection()
    End Sub

    ''' <summary>
    ''' Returns False without touching DialogResult when nothing is selected, so the dialog stays
    ''' open. Otherwise it returns the result of ExecuteCopyAndUpdate, which closes the form whether
    ''' or not the work succeeded.
    ''' </summary>
    Private Function OnAcceptSelection() As Boolean
        Dim entry = Me.SelectedEntry
        If entry Is Nothing Then
            Return False
        End If

        Return ExecuteCopyAndUpdate(entry.Path)
    End Function
    ''' <summary>
    ''' Execute the database copy code from the given old path and then use the
    ''' details on the MDT DB Manager to update the old DB to the new version.
    ''' </summary>
    ''' <param name="fromPth"></param>
    ''' <returns></returns>
    Private Function ExecuteCopyAndUpdate(ByVal fromPth As String) As Boolean

        ' The dialog reports OK only when the copy and update succeed, and Cancel otherwise. The
        ' form is disabled while they run, so input is not handled in the middle of them.
        Me.Enabled = False

        ' Stays False when the copy fails, because the update is skipped in that case and the
        ' dialog then closes as Cancel.
        Dim res = False

        AddStatusLine(vbCrLf & "Copying Database Files..." & vbCrLf)
        Dim copyRes = ExecuteCopy(fromPth)
        ' "done" is written even after a failed copy, because ExecuteCopy reports failure only
        ' through its return value and a message box.
        AddStatusLine("done" & vbCrLf)

        ' A Nothing key is the failure signal from both ExecuteCopy overloads. A successful copy,
        ' or a copy skipped because the paths match, returns the new MDF path as the key.
        If Not String.IsNullOrEmpty(copyRes.Key) Then
            AddStatusLine("Updating Database..." & vbCrLf)
            res = ExecuteUpdate(copyRes)
        End If

        Me.Enabled = True
        ' The form closes on failure as well, so the user cannot retry in the same dialog and the
        ' caller sees Cancel.
        DialogResult = If(res, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel)
        Close()

        Return res
    End Function

    ''' <summary>
    ''' Appends text with no newline of its own; callers add vbCrLf where they want one. Moving the
    ''' caret to the end and scrolling keeps the newest text in view.
    ''' </summary>
    Private Sub AddStatusLine(ByVal txt As String)
        txtStatus.Text &= txt
        txtStatus.Select(txtStatus.Text.Length, 0)
        txtStatus.ScrollToCaret()
        ' DoEvents repaints the status box during the synchronous copy and update. It also
        ' processes queued input, which the form ignores while ExecuteCopyAndUpdate keeps it disabled.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The default of -1 stands for the grid's current row. TryCast returns Nothing for any row
    ''' whose DataSource is not a PreviousDBEntry, such as a header row.
    ''' </summary>
    Private Function GetEntry(Optional ByVal onRow As Integer = -1) As PreviousDBEntry
        If onRow = -1 Then
            onRow = gridPrevDBs.Row
        End If

        Return TryCast(gridPrevDBs.Rows(onRow).DataSource, PreviousDBEntry)
    End Function

    ''' <summary>
    ''' Keeps _selEntry in step with the grid cursor, so Accept uses whichever row the user last
    ''' moved to.
    ''' </summary>
    Private Sub gridPrevDBs_SelChange(sender As Object, e As EventArgs) Handles gridPrevDBs.SelChange
        Dim rowSource = gridPrevDBs.Rows(gridPrevDBs.Row).DataSource
        _selEntry = TryCast(rowSource, PreviousDBEntry)
    End Sub

    Private Sub btnAccept_Click(sender As Object, e As EventArgs) Handles btnAccept.Click
        OnAcceptSelection()
    End Sub

    ''' <summary>
    ''' Clearing the selection makes SelectedEntry report Nothing, which the property's summary
    ''' describes as choosing to start from a blank database.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        _selEntry = Nothing
        Close()
    End Sub

    ''' <summary>
    ''' The designer controls must exist before OnLoad binds the list. The list of previous
    ''' databases is gathered here, before the form is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' The BindingList wraps the entries returned by UtilFuncs.FindPreviousDatabases, and
        ' OnLoad binds that list to the grid.
        _prevDBEntries = New ComponentModel.BindingList(Of PreviousDBEntry)(UtilFuncs.FindPreviousDatabases())
    End Sub
    ''' <summary>
    ''' If we're committed to a previously used DB, then this method should be called (after
    ''' validating that SelectedEntry is present) to setup the new DB files to start off and
    ''' use.  If this returns a key value with at least the key present then you know that the
    ''' copy worked.
    ''' </summary>
    ''' <returns></returns>
    Private Function ExecuteCopy() As KeyValuePair(Of String, String)

        ' Uses the stored selection instead of taking a path. When nothing is selected it returns
        ' the same Nothing-key failure value as a failed copy.
        Dim selEntry = SelectedEntry
        If selEntry Is Nothing Then
            Return New KeyValuePair(Of String, String)(Nothing, Nothing)
        Else
            Return ExecuteCopy(selEntry.Path)
        End If
    End Function
    ''' <summary>
    ''' Copy the new DB files from a previous version (in the parameter fromPth)
    ''' into the version directory.  If fails, returns the empty KeyValuePair
    ''' of type (String, String). A successful operation will return a KeyValuePair
    ''' with both the MDF and LDF key/value set both with paths. Even if the copy is
    ''' skipped the return will happen if the paths are the same.
    ''' </summary>
    ''' <param name="fromPth"></param>
    ''' <returns></returns>
    Private Function ExecuteCopy(ByVal fromPth As String) As KeyValuePair(Of String, String)

        ' The target directory is UtilFuncs.NEW_PTH_PRE followed by the full four-part version
        ' string of the running application. Directory.CreateDirectory also creates any missing
        ' parent directories.
        Dim newPth = UtilFuncs.NEW_PTH_PRE & My.Application.Info.Version.ToString()
        If Not IO.Directory.Exists(newPth) Then
            IO.Directory.CreateDirectory(newPth)
        End If

        Dim prevMDFPth = IO.Path.Combine(fromPth, UtilFuncs.DBFNAME)
        Dim prevLDFPth = IO.Path.Combine(fromPth, UtilFuncs.DBLOGFNAME)
        Dim newMDFPth = IO.Path.Combine(newPth, UtilFuncs.DBFNAME)
        Dim newLDFPth = IO.Path.Combine(newPth, UtilFuncs.DBLOGFNAME)

        ' The comparison is case-sensitive and textual. Paths that differ only in letter case or
        ' in a trailing separator count as different, and the copy goes ahead.
        If String.Compare(fromPth, newPth, False) = 0 Then
            'Then don't bother because this is the case of "upgrading" too!
            AddStatusLine("    Source and destination paths are the same.  Skipping copy." & vbCrLf)
            ' When the paths match, the files are already in the version directory, so
            ' ExecuteUpdate upgrades them in place.
            Return New KeyValuePair(Of String, String)(newMDFPth, newLDFPth)
        End If

        Try
            AddStatusLine("    Copying " & prevMDFPth & " to " & newMDFPth & "...")
            ' Passing True overwrites any files already in the version directory. If the MDF copy
            ' succeeds and the LDF copy then throws, the new MDF stays on disk while the method
            ' returns the failure value.
            IO.File.Copy(prevMDFPth, newMDFPth, True)
            AddStatusLine("done" & vbCrLf)
            AddStatusLine("    Copying " & prevLDFPth & " to " & newLDFPth & "...")
            IO.File.Copy(prevLDFPth, newLDFPth, True)
            AddStatusLine("done" & vbCrLf)
        Catch e As Exception
            MsgBox("Exception encountered when trying to copy database files reading """ & e.Message & """.", MsgBoxStyle.OkOnly, "MDT DB Manager")
            Return New KeyValuePair(Of String, String)(Nothing, Nothing)
        End Try

        Return New KeyValuePair(Of String, String)(newMDFPth, newLDFPth)
    End Function
    ''' <summary>
    ''' This executes the specific database update operation with the given DB file paths (as
    ''' would be returned by the method ExecuteCopy).  If there was a problem executing
    ''' the version table will not be modified (so it doesn't appear updated).
    ''' </summary>
    ''' <param name="newFiles"></param>
    ''' <returns></returns>
    Private Function ExecuteUpdate(ByVal newFiles As KeyValuePair(Of String, String)) As Boolean
        ' The key is the MDF path, which fills the connection string. The log path is read but the
        ' update steps do not use it.
        Dim newMDFPth = newFiles.Key
        Dim newLDFPth = newFiles.Value

        ' Each Version marks the release that brought one schema or data change. The steps below
        ' compare the database's stored version against these values in ascending order.
        Dim ver1_0_740 As New Version(1, 0, 740, 0)
        Dim ver1_1_856 As New Version(1, 1, 856, 0) 'weight added
        Dim ver1_1_860 As New Version(1, 1, 860, 0) 'charge/discharge corrected
        Dim ver1_1_1015 As New Version(1, 1, 1015, 0) 'OpsCost added
        Dim ver1_2_1103 As New Version(1, 2, 1103, 0) 'heat recovery
        Dim ver1_2_1377 As New Version(1, 2, 1377, 0) 'hydro
        Dim ver1_2_1419 As New Version(1, 2, 1419, 0) 'line/xfmr/switch sp changes plus bat/gen vg changes.
        Dim ver1_2_1450 As New Version(1, 2, 1450, 0)
        Dim ver1_4_1790 As New Version(1, 4, 1790, 0) 'water components table and pump head info
        Dim ver1_4_1835 As New Version(1, 4, 1835, 0) 'pump head vs flow info
        Dim ver1_4_1842 As New Version(1, 4, 1842, 0) 'tank volume vs level info and shape column
        Dim ver1_4_1860 As New Version(1, 4, 1860, 0) 'Valves - diameter, pressure, tcvloss
        Dim ver1_4_1929 As New Version(1, 4, 1929, 0) 'Add UnitSystem
        Dim ver1_4_2149 As New Version(1, 4, 2149, 0) 'Add propane fuel type
        Dim ver1_4_2799 As New Version(1, 4, 2799, 0) 'Combustion Efficiency Model

        ' The running application's version is both the target of the upgrade and the value
        ' written to VersionInfo at the end.
        Dim mngrVer = My.Application.Info.Version
        Try
            ' The settings value is a format string whose {0} receives the MDF path. The Using
            ' block disposes the connection on every exit, including the early Returns.
            Dim connStr = String.Format(My.Settings.SpecificationDBConnectionString, newMDFPth)
            Using conn As New SqlClient.SqlConnection(connStr)
                ' ContainsTable, like the other helpers, opens and closes the connection itself.
                ' hasVerEnts later decides whether UpdateVersionTable updates the existing rows or
                ' inserts a first row.
                Dim hasVerTab = ContainsTable(conn, "VersionInfo")
                Dim hasVerEnts = False

                ' A database with no VersionInfo table, or with an empty one, is treated as
                ' 1.0.740, so every step below runs.
                Dim curVer = ver1_0_740
                If hasVerTab Then
                    Dim fileVer = ReadVersion(conn)
                    If fileVer IsNot Nothing Then
                        curVer = fileVer
                        hasVerEnts = True
                    End If
                End If

                ' Version comparison uses all four parts. Example: a file at 1.4.2799.0 opened by
                ' 1.4.2799.1 counts as older and is upgraded, so the steps gated at 1.4.2799 run
                ' again.
                If curVer = mngrVer Then
                    'Then there's nothing to do!
                    AddStatusLine("    Selected database is current.  Skipping update. " & vbCrLf)
                    Return True
                ElseIf curVer > mngrVer Then
                    'Don't want to go backwards!
                    AddStatusLine("    Selected database is newer than used for this version of the MDT.  Skipping update." & vbCrLf)
                    ' A newer database is left untouched but still counts as success, so the
                    ' dialog returns OK and the caller uses it as it is.
                    Return True
                Else
                    'apply our corrections
                    AddStatusLine("    Updating from DB version " & curVer.ToString() & " to " & mngrVer.ToString())

                    ' Most steps use <= against the version that brought their change, so a database
                    ' at exactly that version runs the step again. AddColumnIfNotExits and
                    ' ContainsTable turn repeated schema changes into no-ops. The 1.1.860 data step
                    ' uses < instead, so a database already at that version keeps its values.
                    If (curVer <= ver1_0_740) Then
                        'Then apply the Battery/UPS effeciency value updates
                        AddStatusLine(vbCrLf & "    Updating Battery/UPS Tables...")
                        ' Must run before the 1.1.860 step, which reads ChargeEff25 and
                        ' ChargeEff50 from these tables.
                        ExpandBatterySpecEffValues(conn, "BatterySpecs")
                        ExpandBatterySpecEffValues(conn, "UPSSpecs")
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_1_856) Then 'weight added
                        AddStatusLine(vbCrLf & "    Adding Weight Columns...")
                        AddAllSpecWeightColumns(conn)
                        AddStatusLine("done")
                    End If

                    ' Add5thPerformanceValues extrapolates from the 25 and 50 columns that the
                    ' 1.0.740 step fills. It also writes to the diesel and natural gas tables and
                    ' adds their 0 level columns.
                    If (curVer < ver1_1_860) Then 'charge/discharge corrected
                        AddStatusLine(vbCrLf & "    Updating Performance Tables...")
                        Add5thPerformanceValues(conn)
                    End If

                    If (curVer <= ver1_1_1015) Then 'OpsCost added
                        AddStatusLine(vbCrLf & "    Adding Operational Cost Tables...")
                        AddAllOpCostColumns(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_2_1103) Then 'heat recovery
                        AddStatusLine(vbCrLf & "    Adding Heat Recovery Columns...")
                        AddAllHeatRecoveryColumns(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_2_1377) Then 'hydro
                        AddStatusLine(vbCrLf & "    Adding Hydro Specifications Table...")
                        AddHydroSpecsTable(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_2_1419) Then 'line sp changes plus bat/gen vg changes.
                        ' RenameColumn discards any error, so when Impedance no longer exists, for
                        ' example on a rerun at exactly 1.2.1419, the rename quietly does nothing
                        ' and the Reactance and voltage columns are still added.
                        RenameColumn(conn, "LineSpecs", "Impedance", "Resistance") 'impedance removed

                        ' A Double 0.0 default is written as DEFAULT(0), and every existing row
                        ' receives 0.
                        AddColumnIfNotExits(conn, "LineSpecs", "Reactance", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "TransformerSpecs", "Resistance", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "TransformerSpecs", "Reactance", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "SwitchSpecs", "Resistance", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "SwitchSpecs", "Reactance", "float", False, 0.0)

                        AddColumnIfNotExits(conn, "BatterySpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "BatterySpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "DieselGeneratorSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "DieselGeneratorSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "HydroGeneratorSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "HydroGeneratorSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "InverterSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "InverterSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "NaturalGasGeneratorSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "NaturalGasGeneratorSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "SolarGeneratorSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "SolarGeneratorSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "UPSSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "UPSSpecs", "VoltageReactive", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "WindGeneratorSpecs", "VoltageReal", "float", False, 0.0)
                        AddColumnIfNotExits(conn, "WindGeneratorSpecs", "VoltageReactive", "float", False, 0.0)
                    End If

                    If (curVer <= ver1_2_1450) Then
                        ' This step is gated at 1.2.1450, so it runs for databases up to and
                        ' including that version.
                        AddColumnIfNotExits(conn, "LineSpecs", "Capacity", "float", False, 0.0)
                    End If

                    If (curVer <= ver1_4_1790) Then 'water components
                        AddStatusLine(vbCrLf & "    Adding Water Component Specifications Tables...")
                        ' These tables are created only when absent, and they already contain the
                        ' Flow, Pressure, TCVLossCoefficient, Shape and UnitSystem columns. That
                        ' makes the later AddColumnIfNotExits calls on them no-ops for databases
                        ' that come through this step.
                        AddWaterValveSpecsTable(conn)
                        AddWaterPipeSpecsTable(conn)
                        AddWaterTankSpecsTable(conn)
                        AddWaterPumpSpecsTable(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_4_1835) Then 'pump head vs flow info
                        AddStatusLine(vbCrLf & "    Adding Flow Rate vs. Head Table for Pumps...")
                        ' The table is skipped when it already exists. Its PumpID column is a
                        ' UNIQUEIDENTIFIER, the same type as the GUID columns in the spec tables.
                        AddHeadVsFlowTable(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_4_1842) Then 'tank vol vs level info and shape column
                        AddStatusLine(vbCrLf & "    Adding Volume vs. Level Table for Tanks...")
                        AddVolumeVsLevelTable(conn)
                        AddStatusLine("done")

                        AddStatusLine(vbCrLf & "    Adding shape column for Tanks...")
                        ' An Integer 0 default gives DEFAULT(0), which matches the Shape
                        ' definition in AddWaterTankSpecsTable.
                        AddColumnIfNotExits(conn, "WaterStorageTankSpecs", "Shape", "int", False, 0)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_4_1860) Then 'Valves - diameter, pressure, tcvloss
                        AddStatusLine(vbCrLf & "    Adding flow column for Valves...")
                        AddColumnIfNotExits(conn, "WaterValveSpecs", "Flow", "float", False, 0)
                        AddStatusLine(vbCrLf & "    Adding pressure column for Valves...")
                        AddColumnIfNotExits(conn, "WaterValveSpecs", "Pressure", "float", False, 0.0)
                        AddStatusLine(vbCrLf & "    Adding TCV loss coefficient column for Valves...")
                        ' A Double 1.0 default is written as DEFAULT(1), the same default that
                        ' AddWaterValveSpecsTable declares, so both routes leave existing valves
                        ' with a coefficient of 1.
                        AddColumnIfNotExits(conn, "WaterValveSpecs", "TCVLossCoefficient", "float", False, 1.0)
                        AddStatusLine(vbCrLf & "    Adding Head Loss Table for Valves...")
                        AddHeadLossTable(conn)
                        AddStatusLine("done")
                    End If

                    If (curVer <= ver1_4_1929) Then 'Add UnitSystem
                        ' A String default is quoted, so this gives DEFAULT('SI') on a text
                        ' column, and every existing row becomes 'SI'.
                        AddColumnIfNotExits(conn, "BatterySpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "DieselGeneratorSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "DieselTankSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "HydroGeneratorSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "InverterSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "LineSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "NaturalGasGeneratorSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "SolarGeneratorSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "SwitchSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "TransformerSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "UPSSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "WaterPipeSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "WaterPumpSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "WaterStorageTankSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "WaterValveSpecs", "UnitSystem", "text", False, "SI")
                        AddColumnIfNotExits(conn, "WindGeneratorSpecs", "UnitSystem", "text", False, "SI")
                    End If
                    ' The propane tables must exist before the 1.4.2799 step, which reads
                    ' PropaneGeneratorSpecs. On any database old enough to reach that step, this
                    ' step runs first because it is gated at the lower version.
                    If (curVer <= ver1_4_2149) Then
                        AddStatusLine(vbCrLf & "    Adding propane generator and specification tables...")
                        AddPropaneSpecsTable(conn)
                        AddPropaneTankSpecsTable(conn)
                        AddStatusLine("done" & vbCrLf)
                    End If

                    If (curVer <= ver1_4_2799) Then
                        AddStatusLine(vbCrLf & "    Updating Fossil Idle Values...")

                        ' The message box only informs the user and blocks until it is dismissed.
                        ' It offers no way to cancel, and the update runs right after it closes.
                        MsgBox("A change to the idle values for all fossil generator specifications (diesel, natural gas, and propane) must be made.  Any values you have specialized will be overwritten unless they appear to be in the range of correct.")
                        UpdateAllFossilIdleFuelUseValues(conn)
                        AddStatusLine("done" & vbCrLf)
                    End If

                    AddStatusLine(vbCrLf & "    Updating Version Table...")
                    ' Runs last, so when an earlier step throws, control jumps to the Catch and
                    ' the stored version stays old. The next attempt then starts again from that
                    ' version.
                    UpdateVersionTable(conn, "VersionInfo", mngrVer, hasVerTab, hasVerEnts)
                    AddStatusLine("done" & vbCrLf)
                End If
            End Using
        Catch ex As Exception
            ' Any exception from a step, including the ones AddColumnIfNotExits and
            ' ExpandBatterySpecEffValues rethrow, lands here, and the method returns False so the
            ' dialog closes as Cancel.
            AddStatusLine("failed" & vbCrLf)
            ' ExtractFullMessage includes the inner exception messages but no stack traces.
            MsgBox("Database update to " & mngrVer.ToString() & " format failed.  Message Is:" & vbCrLf & vbCrLf & ExtractFullMessage(ex), MsgBoxStyle.OkOnly, "MDT DB Manager")
            Return False
        Finally
            ' The Finally block runs on every exit, including the early Returns and this failure
            ' path, so "done" is always appended last.
            AddStatusLine("done" & vbCrLf)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Applies the same idle-value check to the three fossil generator tables in turn. The propane
    ''' table is created by the 1.4.2149 step before this one runs.
    ''' </summary>
    Private Shared Sub UpdateAllFossilIdleFuelUseValues(ByVal conn As SqlClient.SqlConnection)
        UpdateFossileIdleFuelValues(conn, "DieselGeneratorSpecs")
        UpdateFossileIdleFuelValues(conn, "NaturalGasGeneratorSpecs")
        UpdateFossileIdleFuelValues(conn, "PropaneGeneratorSpecs")
    End Sub

    ''' <summary>
    ''' Reads every row into a list, closes the connection, and then runs one update per row through
    ''' ExecNonQuery. ExecNonQuery opens the connection itself, so the reader must be closed before
    ''' any update starts.
    ''' </summary>
    Private Shared Sub UpdateFossileIdleFuelValues(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String)

        Dim cmd As New SqlClient.SqlCommand("SELECT Id,fUse0,fUse100,Capacity FROM " & tabName, conn)
        cmd.CommandType = CommandType.Text
        Dim reader As SqlClient.SqlDataReader = Nothing
        ' The 50 sets only the list's starting capacity; tables with more rows still work.
        Dim reads As New List(Of FUse0FixInfo)(50)
        Try
            conn.Open()
            reader = cmd.ExecuteReader()
            While reader.Read()
                ' CInt and CDbl throw on a NULL column value. That exception leaves through the
                ' Finally block and ends up in ExecuteUpdate's Catch.
                reads.Add(New FUse0FixInfo() With {
                    .ID = CInt(reader("Id")),
                    .IdleVal = CDbl(reader("fUse0")),
                    .Val100 = CDbl(reader("fUse100")),
                    .Capacity = CDbl(reader("Capacity"))
                })
            End While
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            cmd.Dispose()
            conn.Close()
        End Try

        For Each er In reads
            ' Example: Val100 0.3 and Capacity 100 give fUse100 30, so the accepted idle range is
            ' 5.7 to 7.8. An IdleVal of 10 is replaced by 6.75, which is 0.225 times 30, halfway
            ' between the two factors. An IdleVal of 6 stays unchanged.
            Dim fUse100 = er.Val100 * er.Capacity
            Dim goodLow = fUse100 * 0.19
            Dim goodHih = fUse100 * 0.26
            ' Writing the test with Not means a NaN idle value, which fails both comparisons, is
            ' also replaced.
            If Not (er.IdleVal >= goodLow) OrElse Not (er.IdleVal <= goodHih) Then
                'Some weird value so assing a "good" one.
                Dim newIdleVal = fUse100 * 0.225
                Dim updCmd = "UPDATE " & tabName & " SET fUse0=@val WHERE Id=@id"
                ' The new value is sent as a Single. Rows inside the range get no UPDATE at all.
                ExecNonQuery(updCmd, conn, New SqlClient.SqlParameter("@val", CSng(newIdleVal)), New SqlClient.SqlParameter("@id", er.ID))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Given a DB connection to a specification DB, return the associated version or NOTHING if the
    ''' version table doesn't exist or otherwise lacks any version entries at all.
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <returns></returns>
    Private Shared Function ReadVersion(ByVal conn As SqlClient.SqlConnection) As Version
        ' ExecuteUpdate calls this only after ContainsTable finds VersionInfo. The version is
        ' built from the first row returned, and any further rows are ignored.
        Dim cmd As New SqlClient.SqlCommand("SELECT * FROM VersionInfo", conn)
        cmd.CommandType = CommandType.Text
        Dim vers As Version = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            conn.Open()
            reader = cmd.ExecuteReader()
            While reader.Read()
                ' Each of the four columns must hold a non-null integer, because CInt throws on
                ' NULL.
                Dim major = CInt(reader("Major"))
                Dim minor = CInt(reader("Minor"))
                Dim build = CInt(reader("Build"))
                Dim rev = CInt(reader("Revision"))
                Return New Version(major, minor, build, rev)
            End While
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            cmd.Dispose()
            conn.Close()
        End Try

        ' Reached only when the query returns no rows, which gives Nothing, and the caller then
        ' falls back to 1.0.740.
        Return vers
    End Function

    ''' <summary>
    ''' Adds a non-null float Weight column with default 0 to each listed table. Tables that already
    ''' have the column are skipped.
    ''' </summary>
    Private Shared Sub AddAllSpecWeightColumns(ByVal conn As SqlClient.SqlConnection)
        AddWeightColumn(conn, "BatterySpecs")
        AddWeightColumn(conn, "DieselGeneratorSpecs")
        AddWeightColumn(conn, "DieselTankSpecs")
        AddWeightColumn(conn, "InverterSpecs")
        AddWeightColumn(conn, "LineSpecs")
        AddWeightColumn(conn, "NaturalGasGeneratorSpecs")
        AddWeightColumn(conn, "SolarGeneratorSpecs")
        AddWeightColumn(conn, "SwitchSpecs")
        AddWeightColumn(conn, "TransformerSpecs")
        AddWeightColumn(conn, "UPSSpecs")
        AddWeightColumn(conn, "WindGeneratorSpecs")
    End Sub
    ''' <summary>
    ''' Adds OpCost as a non-null money column with default 0, skipping tables that already have it.
    ''' </summary>
    Private Shared Sub AddAllOpCostColumns(ByVal conn As SqlClient.SqlConnection)
        AddOpCostColumn(conn, "BatterySpecs")
        AddOpCostColumn(conn, "DieselGeneratorSpecs")
        AddOpCostColumn(conn, "DieselTankSpecs")
        AddOpCostColumn(conn, "InverterSpecs")
        AddOpCostColumn(conn, "LineSpecs")
        AddOpCostColumn(conn, "NaturalGasGeneratorSpecs")
        AddOpCostColumn(conn, "SolarGeneratorSpecs")
        AddOpCostColumn(conn, "SwitchSpecs")
        AddOpCostColumn(conn, "TransformerSpecs")
        AddOpCostColumn(conn, "UPSSpecs")
        AddOpCostColumn(conn, "WindGeneratorSpecs")
    End Sub
    ''' <summary>
    ''' Only the diesel and natural gas tables get RecoverableHeatRate here. The propane and hydro
    ''' tables are created with their columns already in place.
    ''' </summary>
    Private Shared Sub AddAllHeatRecoveryColumns(ByVal conn As SqlClient.SqlConnection)
        AddHeatRecoveryColumn(conn, "DieselGeneratorSpecs")
        AddHeatRecoveryColumn(conn, "NaturalGasGeneratorSpecs")
    End Sub
    ''' <summary>
    ''' Convert the Charge/DischargeEff single values into their 4 value versions and
    ''' drop the old single value columns.
    ''' </summary>
    ''' <param name="conn">The connection to the database</param>
    ''' <param name="tabName">Either BatterySpecs or UPSSpecs</param>
    Private Shared Sub ExpandBatterySpecEffValues(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String)
        'First make sure the columns exist!
        AddBatteryColumn(conn, tabName, "ChargeEff25")
        AddBatteryColumn(conn, tabName, "ChargeEff50")
        AddBatteryColumn(conn, tabName, "ChargeEff75")
        AddBatteryColumn(conn, tabName, "ChargeEff100")
        AddBatteryColumn(conn, tabName, "DischargeEff25")
        AddBatteryColumn(conn, tabName, "DischargeEff50")
        AddBatteryColumn(conn, tabName, "DischargeEff75")
        AddBatteryColumn(conn, tabName, "DischargeEff100")

        'Now drop the old columns.
        Dim hasCharOldCol = ContainsColumn(conn, tabName, "ChargingEfficiency")
        Dim hasDisCharOldCol = ContainsColumn(conn, tabName, "DischargingEfficiency")
        ' Copying and dropping happen only when both old columns exist. If only one is present,
        ' the new columns keep their default and the old column stays.
        If hasCharOldCol AndAlso hasDisCharOldCol Then
            'First copy the values into their proper places.
            CopyOldEfficiencies(conn, tabName)

            'Then drop any constraints
            ' --- need this section because they're naming is random.  Another option is to use
            ' --- EXEC sp_help 'BatterySpecs' to get the col names and constraints
            ' --- or ALTER TABLE .. DROP CONSTRAINT IF EXISTS ..
            Dim dropRemainingConstraints = True
            ' Tries to drop both old columns, and on failure drops the constraint named in the
            ' error and tries again. The flag turns False only when a DROP CONSTRAINT returns an
            ' exception. A successful column drop does not end the loop by itself, so the next
            ' pass attempts the column drop again and goes through the same handling.
            While dropRemainingConstraints
                Dim ex = ExecNonQuery("ALTER TABLE " & tabName & " DROP " _
                                              & "COLUMN ChargingEfficiency," _
                                              & "DischargingEfficiency", conn)
                If ex IsNot Nothing Then
                    Dim msg = ex.Message
                    ' Takes the text between the first two single quotes of the error message.
                    ' Example: for the message "a 'DF1' b", the first quote is at 2, so ind is 3
                    ' and end_ind is 6, and constName becomes "DF1". With no quote, IndexOf gives
                    ' -1, ind becomes 0 and constName stays Nothing.
                    Dim ind = msg.IndexOf("'"c) + 1
                    Dim end_ind As Integer
                    Dim constName As String = Nothing
                    If (ind > 0) Then
                        end_ind = msg.IndexOf("'"c, ind + 1)
                        If end_ind > ind Then
                            constName = msg.Substring(ind, end_ind - ind)
                        End If
                    End If
                    If constName Is Nothing Then
                        ' A failure that names no quoted object is rethrown, and ExecuteUpdate
                        ' reports it as a failed update.
                        Throw ex
                    End If
                    Dim dropEx = ExecNonQuery("ALTER TABLE " & tabName & " DROP " _
                                                   & "CONSTRAINT " & constName, conn)
                    If dropEx IsNot Nothing Then
                        dropRemainingConstraints = False
                    End If
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Each new 0 column is added with default '1.0' before it is overwritten, because the UPDATE
    ''' statements need the column to exist. Battery and UPS rows get extrapolated values. For the
    ''' generator tables, Eff0 is set to 0 for every row and FUse0 is extrapolated.
    ''' </summary>
    Private Shared Sub Add5thPerformanceValues(ByVal conn As SqlClient.SqlConnection)
        'Battery/UPS charge and discharge eff is now determined by linear regression.
        'first add ChargeEff0 (the y-int of the regression) and update to the formula
        'based value.
        AddPerformanceColumn(conn, "BatterySpecs", "ChargeEff0")
        Extrapolate0thValues(conn, "BatterySpecs", "ChargeEff")
        AddPerformanceColumn(conn, "BatterySpecs", "DischargeEff0")
        Extrapolate0thValues(conn, "BatterySpecs", "DischargeEff")
        AddPerformanceColumn(conn, "UPSSpecs", "ChargeEff0")
        Extrapolate0thValues(conn, "UPSSpecs", "ChargeEff")
        AddPerformanceColumn(conn, "UPSSpecs", "DischargeEff0")
        Extrapolate0thValues(conn, "UPSSpecs", "DischargeEff")

        'Next diesel and natural gas FUse0 and Eff0 values are now determined by linear regression.
        AddPerformanceColumn(conn, "DieselGeneratorSpecs", "Eff0")
        ' The Integer literal 0 is widened to the Single parameter and then sent as the @val
        ' parameter.
        SetAll0thValues(conn, "DieselGeneratorSpecs", "Eff", 0)
        AddPerformanceColumn(conn, "DieselGeneratorSpecs", "FUse0")
        Extrapolate0thValues(conn, "DieselGeneratorSpecs", "FUse")

        AddPerformanceColumn(conn, "NaturalGasGeneratorSpecs", "Eff0")
        SetAll0thValues(conn, "NaturalGasGeneratorSpecs", "Eff", 0)
        AddPerformanceColumn(conn, "NaturalGasGeneratorSpecs", "FUse0")
        Extrapolate0thValues(conn, "NaturalGasGeneratorSpecs", "FUse")
    End Sub

    ''' <summary>
    ''' Fits a straight line through the points (0.25, Val25) and (0.5, Val50) and stores its value
    ''' at 0 in the colPrefix &amp; "0" column. It reads all rows before updating, for the same
    ''' connection reason as the other read-then-update helpers.
    ''' </summary>
    Private Shared Sub Extrapolate0thValues(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colPrefix As String)

        Dim col25 = colPrefix & "25"
        Dim col50 = colPrefix & "50"
        Dim col0 = colPrefix & "0"

        Dim cmd As New SqlClient.SqlCommand("SELECT Id," & col50 & "," & col25 & " FROM " & tabName, conn)
        cmd.CommandType = CommandType.Text
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim reads As New List(Of EffExtrapolateInfo)(50)
        Try
            conn.Open()
            reader = cmd.ExecuteReader()
            While reader.Read()
                reads.Add(New EffExtrapolateInfo() With {
                    .ID = CInt(reader("Id")),
                    .Val25 = CDbl(reader(col25)),
                    .Val50 = CDbl(reader(col50))
                })
            End While
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            cmd.Dispose()
            conn.Close()
        End Try

        For Each er In reads
            ' The 25 and 50 points are 0.25 apart on the load axis, so dividing by 0.25 gives the
            ' slope per unit of load.
            Dim m = (er.Val50 - er.Val25) / 0.25
            ' The slope term below is multiplied by 0, so v0 is b clamped at 0. Example: Val25
            ' 0.80 and Val50 0.90 give m 0.4 and b 0.70, which is stored as a Single. Val25 0.10
            ' and Val50 0.60 give b -0.40, which is stored as 0.
            Dim b = er.Val25 - (m * 0.25)
            Dim v0 = Math.Max((m * 0) + b, 0)

            ' Column and table names are concatenated into the SQL text, while the value and Id go
            ' in as parameters.
            Dim updCmd = "UPDATE " & tabName & " SET " & col0 & "=@val WHERE Id=@id"
            ExecNonQuery(updCmd, conn, New SqlClient.SqlParameter("@val", CSng(v0)), New SqlClient.SqlParameter("@id", er.ID))
        Next
    End Sub

    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every row in the table gets zeroVal.
    ''' </summary>
    Private Shared Sub SetAll0thValues(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colPrefix As String, ByVal zeroVal As Single)
        Dim col0 = colPrefix & "0"
        Dim updCmd = "UPDATE " & tabName & " SET " & col0 & "=@val"
        ExecNonQuery(updCmd, conn, New SqlClient.SqlParameter("@val", zeroVal))
    End Sub
    ''' <summary>
    ''' This copies the old properties for charging and discharging efficiency into the 4 levels
    ''' of efficiency
    ''' </summary>
    ''' <param name="conn">The connection to copy in</param>
    ''' <param name="tabName">DB table name to update</param>
    Private Shared Sub CopyOldEfficiencies(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String)
        'read out
        Dim cmd As New SqlClient.SqlCommand("SELECT Id,ChargingEfficiency,DischargingEfficiency FROM " & tabName, conn)
        cmd.CommandType = CommandType.Text
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim reads As New List(Of EffUpdateInfo)(50)
        Try
            conn.Open()
            reader = cmd.ExecuteReader()
            ' CSng throws on a NULL efficiency. The read stops there, and the exception leaves
            ' through the Finally block to the caller.
            While reader.Read()
                reads.Add(New EffUpdateInfo() With {
                    .ID = CInt(reader("Id")),
                    .ChargeEff = CSng(reader("ChargingEfficiency")),
                    .DischargeEff = CSng(reader("DischargingEfficiency"))
                })
            End While
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            cmd.Dispose()
            conn.Close()
        End Try

        'and back in
        For Each er In reads
            ' The single old value is copied unchanged into all four levels, with {0} filled by
            ' 25, 50, 75 and 100. That makes eight updates per row, and each one runs in its own
            ' transaction through ExecNonQuery.
            Dim updCmd = "UPDATE " & tabName & " SET ChargeEff{0}=@val WHERE Id=@id"
            ExecNonQuery(String.Format(updCmd, "25"), conn, New SqlClient.SqlParameter("@val", er.ChargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "50"), conn, New SqlClient.SqlParameter("@val", er.ChargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "75"), conn, New SqlClient.SqlParameter("@val", er.ChargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "100"), conn, New SqlClient.SqlParameter("@val", er.ChargeEff), New SqlClient.SqlParameter("@id", er.ID))

            updCmd = "UPDATE " & tabName & " SET DischargeEff{0}=@val WHERE Id=@id"
            ExecNonQuery(String.Format(updCmd, "25"), conn, New SqlClient.SqlParameter("@val", er.DischargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "50"), conn, New SqlClient.SqlParameter("@val", er.DischargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "75"), conn, New SqlClient.SqlParameter("@val", er.DischargeEff), New SqlClient.SqlParameter("@id", er.ID))
            ExecNonQuery(String.Format(updCmd, "100"), conn, New SqlClient.SqlParameter("@val", er.DischargeEff), New SqlClient.SqlParameter("@id", er.ID))
        Next
    End Sub

    ''' <summary>
    ''' Builds a text command with the given parameters and runs it. Failures come back as the
    ''' return value instead of being thrown, so each caller chooses what to do: AddColumnIfNotExits
    ''' rethrows, ExpandBatterySpecEffValues reads the message, and most others ignore it.
    ''' </summary>
    Private Shared Function ExecNonQuery(ByVal cmd As String, ByVal conn As SqlClient.SqlConnection, ByVal ParamArray sqlParams() As SqlClient.SqlParameter) As Exception
        Dim sqlCmd As New SqlClient.SqlCommand(cmd, conn) With {
                            .CommandType = CommandType.Text
                            }
        sqlCmd.Parameters.AddRange(sqlParams)
        Return ExecNonQuery(sqlCmd)
    End Function

    ''' <summary>
    ''' Opens the connection, wraps the command in BEGIN and COMMIT TRANSACTION, and always closes
    ''' the connection again. An open connection on entry makes Open throw, and that exception is
    ''' returned like any other. The Finally block also disposes the caller's command, so a command
    ''' cannot be reused after this call.
    ''' </summary>
    Private Shared Function ExecNonQuery(ByVal cmd As SqlClient.SqlCommand) As Exception
        Dim conn = cmd.Connection
        Dim transactionOpenerCmd As New SqlClient.SqlCommand("BEGIN TRANSACTION", conn) With {.CommandType = CommandType.Text}
        Dim transactionCloserCmd As New SqlClient.SqlCommand("COMMIT TRANSACTION", conn) With {.CommandType = CommandType.Text}
        Try
            conn.Open()
            'Now start a transaction
            transactionOpenerCmd.ExecuteNonQuery()

            cmd.ExecuteNonQuery()

            'Commit the transaction
            transactionCloserCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' When the command fails, COMMIT is not reached and the exception is handed back
            ' instead of raised.
            Return ex
        Finally
            transactionOpenerCmd.Dispose()
            cmd.Dispose()
            transactionCloserCmd.Dispose()
            conn.Close()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Has three outcomes. With no table, AddVersionTable creates it with one row. With existing
    ''' rows, every row is updated, because no Id is below Integer.MinValue, and its Title is
    ''' cleared. With an empty table, a single row with Id 1 is inserted.
    ''' </summary>
    Private Shared Sub UpdateVersionTable(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal newVer As Version, ByVal haveVerTab As Boolean, ByVal haveVerEnts As Boolean)
        'Then apply the version updates
        If Not haveVerTab Then
            AddVersionTable(conn, newVer)
        Else
            Dim updateTabCmd As String = Nothing
            If (haveVerEnts) Then
                updateTabCmd = "UPDATE " & tabName & " " _
                                   & "SET Major=@major," _
                                   & "Minor=@minor," _
                                   & "Build=@build," _
                                   & "Revision=@revision," _
                                   & "Title='' " _
                                   & "WHERE Id>@minId"
            Else
                updateTabCmd = "INSERT INTO " & tabName & "(Id,Title,Major,Minor,Build,Revision) " _
                                   & "VALUES " _
                                   & "(1,'',@major,@minor,@build,@revision)"
            End If
            ' Any error from the version write is discarded, so this step cannot make
            ' ExecuteUpdate fail.
            ExecNonQuery(updateTabCmd, conn,
                         New SqlClient.SqlParameter("@major", newVer.Major),
                         New SqlClient.SqlParameter("@minor", newVer.Minor),
                         New SqlClient.SqlParameter("@build", newVer.Build),
                         New SqlClient.SqlParameter("@revision", newVer.Revision),
                         New SqlClient.SqlParameter("@minId", Integer.MinValue))
        End If
    End Sub

    ''' <summary>
    ''' sp_rename takes the old name as 'Table.Column' and the new name as a bare column name. The
    ''' returned exception is discarded.
    ''' </summary>
    Private Shared Sub RenameColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal oldColName As String, ByVal newColName As String)
        ExecNonQuery("EXEC sp_rename @objname=@oldName, @newname=@newName, @objtype='COLUMN'", conn,
                     New SqlClient.SqlParameter("@oldName", tabName & "." & oldColName),
                     New SqlClient.SqlParameter("@newName", newColName))
    End Sub
    ''' <summary>
    ''' Add the table with the latest hydro values.
    ''' </summary>
    ''' <param name="conn">DB connection to updat</param>
    Private Shared Sub AddHydroSpecsTable(ByVal conn As SqlClient.SqlConnection)
        ' Creates the table only when it is missing, with every column that the later steps add to
        ' the other generator tables. That makes the 1.2.1419 and 1.4.1929 column additions on
        ' HydroGeneratorSpecs no-ops.
        If Not ContainsTable(conn, "HydroGeneratorSpecs") Then
            'add with newest spec values.
            ExecNonQuery("CREATE TABLE HydroGeneratorSpecs (" _
                         & "Id INT NOT NULL," _
                         & "GUID UNIQUEIDENTIFIER NOT NULL," _
                         & "StringID Text NOT NULL," _
                         & "Notes Text NULL," _
                         & "Capacity FLOAT(53) NULL," _
                         & "Cost MONEY NOT NULL DEFAULT(0.0) ," _
                         & "Volume FLOAT(53) NOT NULL DEFAULT(0.0)," _
                         & "Weight FLOAT(53) NOT NULL DEFAULT (0)," _
                         & "OpCost MONEY NOT NULL DEFAULT (0)," _
                         & "VoltageReal FLOAT(53) DEFAULT ((0)) Not NULL," _
                         & "VoltageReactive FLOAT(53) DEFAULT ((0)) Not NULL," _
                         & "UnitSystem Text DEFAULT ('SI') NOT NULL," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the table with the full generator column set, including Eff0, FUse0,
    ''' RecoverableHeatRate, the voltage columns and UnitSystem, because no earlier step adds
    ''' columns to it. Only the missing-table check guards it.
    ''' </summary>
    Private Shared Sub AddPropaneSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "PropaneGeneratorSpecs") Then
            'Taken and edited from add propane specs table command in migrate db.
            ExecNonQuery("CREATE TABLE PropaneGeneratorSpecs (" _
                    & "Id INT NOT NULL," _
                    & "GUID UNIQUEIDENTIFIER NOT NULL," _
                    & "StringID TEXT NOT NULL," _
                    & "Notes TEXT NULL," _
                    & "Capacity FLOAT (53) NULL," _
                    & "StartupTime FLOAT (53) DEFAULT ((0.00625)) NOT NULL," _
                    & "StartProbabilities TEXT DEFAULT ('1.0') NOT NULL," _
                    & "StartFailMTTRDistStr TEXT DEFAULT ('2;E[0.25;0]') NOT NULL," _
                    & "Cost MONEY DEFAULT ((0.0)) NOT NULL," _
                    & "Eff25 FLOAT (53) DEFAULT ((0.16)) NOT NULL," _
                    & "Eff50 FLOAT (53) DEFAULT ((0.21)) NOT NULL," _
                    & "Eff75 FLOAT (53) DEFAULT ((0.24)) NOT NULL," _
                    & "Eff100 FLOAT (53) DEFAULT ((0.25)) NOT NULL," _
                    & "FUse25 FLOAT (53) DEFAULT ((0.021)) NOT NULL," _
                    & "FUse50 FLOAT (53) DEFAULT ((0.156)) NOT NULL," _
                    & "FUse75 FLOAT (53) DEFAULT ((0.143)) NOT NULL," _
                    & "FUse100 FLOAT (53) DEFAULT ((0.013)) NOT NULL," _
                    & "Volume FLOAT (53) DEFAULT ((0.0)) NOT NULL," _
                    & "Weight FLOAT (53) DEFAULT ((0)) NOT NULL," _
                    & "Eff0 FLOAT (53) DEFAULT ((1.0)) NOT NULL," _
                    & "FUse0 FLOAT (53) DEFAULT ((1.0)) NOT NULL," _
                    & "OpCost MONEY DEFAULT ((0)) NOT NULL," _
                    & "RecoverableHeatRate FLOAT (53) DEFAULT ((0)) NOT NULL," _
                    & "VoltageReal FLOAT (53) DEFAULT ((0)) NOT NULL," _
                    & "VoltageReactive FLOAT (53) DEFAULT ((0)) NOT NULL," _
                    & "UnitSystem TEXT DEFAULT ('SI') NOT NULL," _
                    & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Unlike most spec tables here, Capacity is NOT NULL with no default, so inserted rows must
    ''' supply it.
    ''' </summary>
    Private Shared Sub AddPropaneTankSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "PropaneTankSpecs") Then
            ExecNonQuery("CREATE TABLE PropaneTankSpecs (" _
                & "Id INT NOT NULL," _
                & "GUID UNIQUEIDENTIFIER NOT NULL," _
                & "StringID TEXT NOT NULL," _
                & "Notes TEXT NULL," _
                & "Capacity FLOAT (53) NOT NULL," _
                & "Cost MONEY DEFAULT ((0.0)) NOT NULL," _
                & "Volume FLOAT (53) DEFAULT ((0.0)) NOT NULL," _
                & "Weight FLOAT (53) DEFAULT ((0)) NOT NULL," _
                & "OpCost MONEY DEFAULT ((0)) NOT NULL," _
                & "UnitSystem TEXT DEFAULT ('SI') NOT NULL," _
                & "PRIMARY KEY CLUSTERED (Id ASC));", conn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the valve table with the columns that the 1.4.1860 and 1.4.1929 steps would
    ''' otherwise add, and does nothing when the table already exists.
    ''' </summary>
    Private Shared Sub AddWaterValveSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "WaterValveSpecs") Then
            ExecNonQuery("CREATE TABLE WaterValveSpecs (" _
                         & "Id INT NOT NULL," _
                         & "GUID UNIQUEIDENTIFIER NOT NULL," _
                         & "StringID Text NOT NULL," _
                         & "Notes Text NULL," _
                         & "Capacity FLOAT(53) NULL," _
                         & "Cost MONEY NOT NULL DEFAULT(0.0) ," _
                         & "Volume FLOAT(53) NOT NULL DEFAULT(0.0)," _
                         & "Weight FLOAT(53) NOT NULL DEFAULT (0)," _
                         & "OpCost MONEY NOT NULL DEFAULT (0)," _
                         & "Diameter FLOAT(53) DEFAULT ((0)) Not NULL," _
                         & "MinorLossCoeff FLOAT(53) Default ((0)) Not NULL," _
                         & "Type Int DEFAULT ((0)) Not NULL," _
                         & "Flow FLOAT(53) DEFAULT ((0)) Not NULL," _
                         & "Pressure FLOAT(53) DEFAULT ((0)) Not NULL," _
                             & "TCVLossCoefficient FLOAT(53) DEFAULT ((1)) Not NULL," _
                             & "UnitSystem Text DEFAULT ('SI') NOT NULL," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)

        End If
    End Sub

    ''' <summary>
    ''' Creates the pipe table with UnitSystem already included, so the 1.4.1929 step finds the
    ''' column and skips it.
    ''' </summary>
    Private Shared Sub AddWaterPipeSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "WaterPipeSpecs") Then
            ExecNonQuery("CREATE TABLE WaterPipeSpecs (" _
                         & "Id INT Not NULL," _
                         & "GUID UNIQUEIDENTIFIER Not NULL," _
                         & "StringID Text Not NULL," _
                         & "Notes Text NULL," _
                         & "Capacity FLOAT(53) NULL," _
                         & "Cost MONEY Not NULL Default(0.0) ," _
                         & "Volume FLOAT(53) Not NULL Default(0.0)," _
                         & "Weight FLOAT(53) Not NULL Default (0)," _
                         & "OpCost MONEY Not NULL Default (0)," _
                         & "Diameter FLOAT(53) Default ((0)) Not NULL," _
                         & "RoughnessCoeff  FLOAT(53) Default ((0)) Not NULL," _
                         & "MinorLossCoeff FLOAT(53) Default ((0)) Not NULL," _
                         & "UnitSystem Text DEFAULT ('SI') NOT NULL," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' This table has no Capacity column, unlike the other water spec tables.
    ''' </summary>
    Private Shared Sub AddWaterPumpSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "WaterPumpSpecs") Then
            ExecNonQuery("CREATE TABLE WaterPumpSpecs (Id INT Not NULL," _
                         & "GUID UNIQUEIDENTIFIER Not NULL," _
                         & "StringID Text Not NULL," _
                         & "Notes Text NULL," _
                         & "Cost MONEY Not NULL Default(0.0) ," _
                         & "Volume FLOAT(53) Not NULL Default(0.0)," _
                         & "Weight FLOAT(53) Not NULL Default (0)," _
                         & "OpCost MONEY Not NULL Default (0)," _
                         & "VoltageReal FLOAT (53) Default ((0)) Not NULL," _
                         & "VoltageReactive FLOAT(53) Default ((0)) Not NULL," _
                         & "Type INT Default ((0)) Not NULL," _
                         & "PowerSetting FLOAT(53) Default ((0.0)) Not NULL," _
                         & "UnitSystem Text DEFAULT ('SI') NOT NULL," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Rows have their own Id key. Pumps are referenced through PumpID by value only, because no
    ''' foreign key is declared.
    ''' </summary>
    Private Shared Sub AddHeadVsFlowTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "HeadVsFlowValues") Then
            ExecNonQuery("CREATE TABLE HeadVsFlowValues (" _
                             & "Id INT Not NULL, " _
                             & "PumpID UNIQUEIDENTIFIER Not NULL, " _
                             & "Head FLOAT(53) Not NULL Default(0.0), " _
                             & "Flowrate FLOAT(53) Not NULL Default(0.0)," _
                             & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Valves are referenced through ValveID by value only, with no foreign key. Rows carry their
    ''' own Id primary key.
    ''' </summary>
    Private Shared Sub AddHeadLossTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "HeadLossValues") Then
            ExecNonQuery("CREATE TABLE HeadLossValues (" _
                         & "Id INT Not NULL, " _
                         & "ValveID UNIQUEIDENTIFIER Not NULL, " _
                         & "Flowrate FLOAT(53) Not NULL Default(0.0)," _
                         & "HeadLoss FLOAT(53) Not NULL Default(0.0), " _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Tanks are referenced through TankID by value only, with no foreign key declared.
    ''' </summary>
    Private Shared Sub AddVolumeVsLevelTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "VolumeVsLevelValues") Then
            ExecNonQuery("CREATE TABLE VolumeVsLevelValues (" _
                         & "Id INT Not NULL, " _
                         & "TankID UNIQUEIDENTIFIER Not NULL, " _
                         & "Volume FLOAT(53) Not NULL Default(0.0), " _
                         & "Level FLOAT(53) Not NULL Default(0.0)," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Shape and UnitSystem are created here, which makes the 1.4.1842 and 1.4.1929 column
    ''' additions on this table no-ops.
    ''' </summary>
    Private Shared Sub AddWaterTankSpecsTable(ByVal conn As SqlClient.SqlConnection)
        If Not ContainsTable(conn, "WaterStorageTankSpecs") Then
            ExecNonQuery("CREATE TABLE WaterStorageTankSpecs (Id INT Not NULL," _
                         & "GUID UNIQUEIDENTIFIER Not NULL," _
                         & "StringID Text Not NULL," _
                         & "Notes Text NULL," _
                         & "Capacity FLOAT(53) NULL," _
                         & "Cost MONEY Not NULL Default(0.0) ," _
                         & "Volume FLOAT(53) Not NULL Default(0.0)," _
                         & "Weight FLOAT(53) Not NULL Default (0)," _
                         & "OpCost MONEY Not NULL Default (0)," _
                         & "Diameter FLOAT (53) Default ((0)) Not NULL," _
                         & "MinWaterLevel FLOAT(53) Default ((0)) Not NULL," _
                         & "MaxWaterLevel FLOAT(53) Default ((0)) Not NULL," _
                         & "Overflow BIT Default ((1)) Not NULL," _
                         & "MinVolume FLOAT(53) Default ((0)) Not NULL," _
                         & "Shape INT DEFAULT ((0)) Not NULL," _
                         & "UnitSystem Text DEFAULT ('SI') NOT NULL," _
                         & "PRIMARY KEY CLUSTERED (Id ASC))", conn)
        End If
    End Sub

    ''' <summary>
    ''' Creates VersionInfo and inserts a single row with Id 1 holding the four version parts. It
    ''' does nothing, including no insert, when the table already exists.
    ''' </summary>
    Private Shared Sub AddVersionTable(ByVal conn As SqlClient.SqlConnection, ByVal ver As Version)
        If Not ContainsTable(conn, "VersionInfo") Then
            ExecNonQuery("CREATE TABLE VersionInfo (Id int Not NULL,Title text NULL,Major int Not NULL Default(1),Minor int Not NULL Default(1),Build int Not NULL Default(1),Revision int Not NULL Default(1),PRIMARY KEY CLUSTERED ([Id] ASC))", conn)
            ExecNonQuery("INSERT INTO VersionInfo (Id, Title, Major, Minor, Build, Revision) VALUES (1,'',@major,@minor,@build,@revision)", conn,
                         New SqlClient.SqlParameter("@major", ver.Major),
                         New SqlClient.SqlParameter("@minor", ver.Minor),
                         New SqlClient.SqlParameter("@build", ver.Build),
                         New SqlClient.SqlParameter("@revision", ver.Revision))
        End If
    End Sub

    ''' <summary>
    ''' The String "1.0" becomes DEFAULT('1.0') on a float column. SQL Server converts the text, so
    ''' existing rows start at 1 until CopyOldEfficiencies overwrites them.
    ''' </summary>
    Private Shared Function AddBatteryColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colName As String) As Boolean
        Return AddColumnIfNotExits(conn, tabName, colName, "float", False, "1.0")
    End Function

    Private Shared Function AddWeightColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String) As Boolean
        Return AddColumnIfNotExits(conn, tabName, "Weight", "float", False, 0.0)
    End Function

    Private Shared Function AddOpCostColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String) As Boolean
        Return AddColumnIfNotExits(conn, tabName, "OpCost", "money", False, 0.0)
    End Function

    Private Shared Function AddHeatRecoveryColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String) As Boolean
        Return AddColumnIfNotExits(conn, tabName, "RecoverableHeatRate", "float", False, 0.0)
    End Function

    ''' <summary>
    ''' Like AddBatteryColumn, this uses a quoted '1.0' default. Add5thPerformanceValues then
    ''' overwrites the value or sets it to 0.
    ''' </summary>
    Private Shared Function AddPerformanceColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colName As String) As Boolean
        Return AddColumnIfNotExits(conn, tabName, colName, "float", False, "1.0")
    End Function

    Private Shared Function AddColumnIfNotExits(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colName As String, ByVal datType As String, ByVal canBeNull As Boolean, Optional ByVal def As Object = "1.0") As Boolean
        ' ContainsColumn opens and closes the connection itself, so it must run before
        ' ExecNonQuery opens the connection again.
        If ContainsColumn(conn, tabName, colName) Then
            Return False
        End If

        ' String defaults are quoted and other values go through ToString. For example, 0.0
        ' becomes DEFAULT(0), "1.0" becomes DEFAULT('1.0') and Nothing becomes DEFAULT(NULL).
        ' Adding a NOT NULL column with a default fills existing rows with that default. Returns
        ' True only when the column was added; it returns False when the column exists and
        ' throws when the ALTER fails.
        Dim isStrType = TypeOf def Is String
        Dim defStr = If(def Is Nothing, "NULL", def.ToString())
        If isStrType Then
            defStr = "'" & defStr & "'"
        End If

        ' Example: the arguments ("LineSpecs", "Reactance", "float", False, 0.0) build "ALTER
        ' TABLE LineSpecs ADD Reactance float NOT NULL DEFAULT(0)". The table name, column name
        ' and type are inserted as text, not as parameters.
        Dim alterEx = ExecNonQuery("ALTER TABLE " & tabName & " ADD " & colName & " " & datType & " " & If(canBeNull, "NULL", "NOT NULL") & " DEFAULT(" & defStr & ")", conn)
        If alterEx IsNot Nothing Then
            Throw alterEx
        End If
        Return True
    End Function

    ''' <summary>
    ''' The restriction array filters the Columns schema by catalog, schema, table and column, where
    ''' Nothing means no filter. Return runs inside the Try, so the Finally block closes the
    ''' connection after the result is computed.
    ''' </summary>
    Private Shared Function ContainsColumn(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String, ByVal colName As String) As Boolean
        Try
            conn.Open()
            Return ContainsItem(conn.GetSchema("Columns", {Nothing, Nothing, tabName, colName}), colName)
        Finally
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' The Tables schema is filtered by table name only. ContainsItem then looks for an exact match
    ''' among the returned values.
    ''' </summary>
    Private Shared Function ContainsTable(ByVal conn As SqlClient.SqlConnection, ByVal tabName As String) As Boolean
        Try
            conn.Open()
            Return ContainsItem(conn.GetSchema("Tables", {Nothing, Nothing, tabName, Nothing}), tabName)
        Finally
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when a column header or any cell's text equals item exactly, using
    ''' case-sensitive string comparison on the cells. An empty schema result has no matching cells
    ''' and returns False.
    ''' </summary>
    Private Shared Function ContainsItem(ByVal dt As DataTable, ByVal item As String) As Boolean

        If dt.Columns.Contains(item) Then
            Return True
        Else
            For Each row As DataRow In dt.Rows
                For Each col As DataColumn In dt.Columns
                    If row(col).ToString() = item Then
                        Return True
                    End If
                Next
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Defaults to including inner exceptions without stack traces. Example: an outer message "A"
    ''' with an inner message "B" gives "A", a blank line, "Inner 1:" and then "B".
    ''' </summary>
    Private Shared Function ExtractFullMessage(ByVal ex As Exception, Optional ByVal withInner As Boolean = True, Optional ByVal withCallStacks As Boolean = False) As String
        Dim sb As New StringBuilder(512)
        AppendException(sb, ex, withInner, withCallStacks, 0)

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Append the message (and optionally stack trace and inner exceptions)
    ''' to the string builder.
    ''' </summary>
    ''' <param name="onto">The string builder</param>
    ''' <param name="ex">The exception to add, possibly nothing.</param>
    ''' <param name="withInner">optionally append just the message for inner exceptions.</param>
    ''' <param name="withCallStacks">optionally include the call stack for all exceptions.</param>
    ''' <param name="depth">The current recursive depth.</param>
    Private Shared Sub AppendException(ByVal onto As StringBuilder, ByVal ex As Exception, ByVal withInner As Boolean, ByVal withCallStacks As Boolean, ByVal depth As Integer)

        ' A Nothing exception appends nothing, which also ends the recursion below the innermost
        ' exception.
        If ex IsNot Nothing Then
            If depth > 0 Then
                onto.Append("Inner ").Append(depth).AppendLine(":")
            End If
            onto.Append(ex.Message)
            If withCallStacks Then
                onto.AppendLine() 'already ends in period
                onto.Append(ex.StackTrace)
            End If
            ' Recursion follows InnerException one level at a time, and depth numbers each level
            ' for the "Inner n:" heading.
            If withInner Then
                Dim iex = ex.InnerException
                If iex IsNot Nothing Then
                    onto.AppendLine.AppendLine()
                    AppendException(onto, iex, withInner, withCallStacks, depth + 1)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lets the user pick any folder that UtilFuncs.HasDBFiles accepts, then passes its path
    ''' straight to ExecuteCopyAndUpdate. _selEntry is not changed, so SelectedEntry still reports
    ''' the last grid row afterwards.
    ''' </summary>
    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using fbd = New FolderBrowserDialog()
            fbd.ShowNewFolderButton = False
            ' Cancelling the folder dialog leaves this form open and unchanged.
            If fbd.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If

            Dim selFolder = fbd.SelectedPath
            If Not UtilFuncs.HasDBFiles(selFolder) Then
                MsgBox("The required specification DB files were not found in the folder """ & selFolder & """", MsgBoxStyle.OkOnly, "MDT DB Manager")
                Exit Sub
            End If

            ' This closes the form with OK or Cancel, and the Using block still disposes the
            ' folder dialog.
            ExecuteCopyAndUpdate(selFolder)
        End Using
    End Sub
End Class
