' Adds pvlib solar data generation to a single load container grid. A button is shown when the
' pvlib plugin is present and enabled when exactly one column past the leading columns is
' selected. Clicking it can first reshape the container to one year of hourly periods, then runs
' the pvlib executable on a background worker. Output lines that parse as numbers are collected
' and, on completion, written into the grid's last column under one undo pack. The fields carry
' state from the click through the worker to the completion handler, and every completion path
' resets them.
Imports System.CodeDom
Imports System.ComponentModel
Imports System.Runtime.Remoting.Messaging

Imports Common
Imports Common.Collections
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports System.IO

Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1Common.FlexGrid

Imports DRANONO

Public Class ucSolarDataContainer
  Inherits ucSingleLoadContainer

#Region "Messages"

  'g   Call .Show with an empty argument rather than a Log instance in order for the base
  'g  class-provided instance to be used.
  'g    Does not need any value substitutions.
  Protected Shared ReadOnly MMPVLIBLoadContChanged As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing,
                                                                           "", "", -1, True, False, "PVLIB Generation Failed")

  'g    Does not need any value substitutions.
  Protected Shared ReadOnly MMPVLIBCanceledWrongDatasetSize As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing,
                                                                                    "", "", -1, True, False, "PVLIB Generation Canceled")

#End Region


#Region "Overrides"

  ''' <summary>
  ''' This method can help to determine if the pvlib data generator should be enabled/disabled.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    ManageGeneratePVLibDataControl()
  End Sub

#End Region


#Region "Member Variables"

  Private _exitCode As Integer
  Private _stdErr As New Text.StringBuilder(1024)
  Private _pvLibValues As New Generic.List(Of Double)(8760)
  Private _pvLibUndos As IUndoPack = Nothing
  Private _pvLibLoadCont As ILoadContainer = Nothing


#End Region

#Region "Methods"

  Protected Function ManageGeneratePVLibDataControl() As Boolean
    ' Visibility depends only on the plugin, while the enabled state is decided by the checks
    ' below.
    btnGeneratePVLib.Visible = UtilFuncs.HavePVLibPlugin

    If LoadContainer Is Nothing Then
      btnGeneratePVLib.Enabled = False
      Return False
    End If

    Dim selCols As IReadOnlyCollection(Of Column) = C1Common.FlexGrid.UtilFuncs.SelectedColumns(gridData, False)
    If selCols.Count <> 1 Then
      btnGeneratePVLib.Enabled = False
      Return False
    End If

    ' The selected column must lie past the fixed columns plus one more. With one fixed column,
    ' index 2 passes and index 1 fails.
    If selCols.First.Index - gridData.Cols.Fixed - 1 < 0 Then
      btnGeneratePVLib.Enabled = False
      Return False
    End If

    btnGeneratePVLib.Enabled = True
    Return btnGeneratePVLib.Enabled

  End Function

  Private Function Is8760() As Boolean
    Dim lc As ILoadContainer = LoadContainer

    ' True only when a year holds 8760 periods and the interval is hours, which means one value
    ' per hour.
    Return lc.NumTimePeriods(TimeAccumulation.Units.Years) = 8760 AndAlso lc.IntervalUnits = TimeAccumulation.Units.Hours

  End Function

  Private Sub gridData_SelChange(sender As Object, e As EventArgs) Handles gridData.SelChange
    ManageGeneratePVLibDataControl()
  End Sub


  Private Sub btnGeneratePVLib_Click(sender As Object, e As EventArgs) Handles btnGeneratePVLib.Click
    If Not Is8760() Then
      ' Created here so the period change and the later cell writes share one sequential undo
      ' pack. If the user declines, the pack is discarded and nothing runs.
      _pvLibUndos = New InvalidatingUndoPack("Generate pvlib solar data for " & Common.Entities.UtilFuncs.GetTypeAndIDString(LoadContainer), ICompoundUndoable.BehaviorType.Sequential, gridData)
      If MsgBox("In order to generate data using pvlib, the solar resource time frame must be 1 year of hourly increments. Would you like the change made for you?",
                MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
        LoadContainer.SetPeriodAndInterval(1, TimeAccumulation.Units.Years, 1, TimeAccumulation.Units.Hours, _pvLibUndos, True)
      Else
        MMPVLIBCanceledWrongDatasetSize.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, "pvlib execution canceled.  The dataset period and increment are not correct."))
        _pvLibUndos = Nothing
        Return
      End If
    End If

    ' The control stays disabled until RunWorkerCompleted re-enables it, whether the run succeeds
    ' or fails.
    Enabled = False
    bgwPVLib.RunWorkerAsync()
  End Sub

  Private Sub LockForPVLibExecution()
    Enabled = False
  End Sub

  Private Sub bgwPVLib_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwPVLib.DoWork
    ' The container is captured so the completion handler can tell whether the active container
    ' changed during the run.
    _pvLibLoadCont = LoadContainer
    _stdErr.Clear()

    'Turn off the user interface so they can't do anything while running the external exe
    BeginInvoke(Sub() LockForPVLibExecution())

    'Get the executable file path
    Dim fn As String = UtilFuncs.GetPVLibExe()

    ' The path is quoted so spaces survive. Output is redirected without a shell or window so each
    ' line can be read as data.
    Dim psi As ProcessStartInfo = New ProcessStartInfo With {
      .UseShellExecute = False,
      .RedirectStandardOutput = True,
      .RedirectStandardError = True,
      .CreateNoWindow = True,
      .FileName = $"""{fn}""",
      .Arguments = "writetoconsole"
    }
    Dim process As New Process With {
      .StartInfo = psi
    }

    AddHandler process.OutputDataReceived, AddressOf process_OutputDataReceived
    AddHandler process.ErrorDataReceived, AddressOf process_ErrorDataReceived

    'Start the process
    Try
      process.Start()

      ' Start the asynchronous read of the standard output stream.
      process.BeginErrorReadLine()
      process.BeginOutputReadLine()

      process.WaitForExit()

      'Assign the exit code
      _exitCode = process.ExitCode

      RemoveHandler process.OutputDataReceived, AddressOf process_OutputDataReceived
      RemoveHandler process.ErrorDataReceived, AddressOf process_ErrorDataReceived

    Catch ex As Exception
      ' The rethrown exception reaches RunWorkerCompleted as e.Error.
      Throw
    Finally
      process.Dispose()
    End Try

  End Sub

  Private Sub process_OutputDataReceived(sender As Object, e As DataReceivedEventArgs)
    Dim value As Double
    ' Empty or non-numeric lines are dropped, so the list holds only parsed values, in output
    ' order.
    If Not String.IsNullOrEmpty(e.Data) AndAlso Double.TryParse(e.Data, value) Then _pvLibValues.Add(value)
  End Sub

  Private Sub process_ErrorDataReceived(sender As Object, e As DataReceivedEventArgs)
    _stdErr.AppendLine(e.Data)
  End Sub

  Private Sub bgwPVLib_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwPVLib.RunWorkerCompleted
    Enabled = True

    ' A worker exception is reported in preference to the exit code. Otherwise the collected
    ' stderr text becomes the reason.
    If e.Error IsNot Nothing OrElse _exitCode <> 0 Then
      Dim reason As String = If(e.Error IsNot Nothing, e.Error.Message, _stdErr.ToString())
      MMPVLIBLoadContChanged.Log = New Common.Logging.Log(Common.Logging.LogCategories.Error, "pvlib execution failed.  " & reason)
      MMPVLIBLoadContChanged.Show()
      _pvLibUndos = Nothing
      _pvLibValues.Clear()
      _pvLibLoadCont = Nothing
      Return
    End If

    ' Values are discarded rather than written into a container other than the one captured in
    ' DoWork.
    If Not LoadContainer Is _pvLibLoadCont Then
      MMPVLIBLoadContChanged.Log = New Common.Logging.Log(Common.Logging.LogCategories.Warning, "The solar data container that was active when pvlib was invoked is no longer the current container.  The pvlib data will be discarded.")
      MMPVLIBLoadContChanged.Show()
      _pvLibUndos = Nothing
      _pvLibValues.Clear()
      _pvLibLoadCont = Nothing
      Return
    End If

    ' A pack is made here only when the click did not already create one for a period change.
    If _pvLibUndos Is Nothing Then
      _pvLibUndos = New InvalidatingUndoPack("Generate pvlib solar data for " & Common.Entities.UtilFuncs.GetTypeAndIDString(LoadContainer), ICompoundUndoable.BehaviorType.Sequential, gridData)
    End If

    Dim lastColIndex = gridData.Cols.Count - 1

    For rowIdx As Integer = 0 To _pvLibValues.Count - 1
      ' Value i goes to grid row i + 1, so the first value lands in row 1. Rows with no bound
      ' LoadDataRow are skipped.
      Dim ldr As ucSingleLoadContainer.LoadDataRow = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ucSingleLoadContainer.LoadDataRow)(gridData, rowIdx + 1)
      If ldr IsNot Nothing Then
        ' Each write goes to the last column through the undo pack, so the whole fill undoes as
        ' one action.
        ldr(lastColIndex, _pvLibUndos) = _pvLibValues(rowIdx)
      End If
    Next

    gridData.Cols(lastColIndex).Invalidate()
    ' Resetting here, as both early exits also do, leaves the value list empty for the next run.
    _pvLibUndos = Nothing
    _pvLibValues.Clear()
    _pvLibLoadCont = Nothing

  End Sub

#End Region

#Region "Constructors"

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

#End Region


End Class
