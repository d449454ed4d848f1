Imports Common
Imports Common.Collections
Imports Common.Drawing.Util
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Common.Logging.GUI
Imports DRANONO

Partial Public Class frmMDT
  Inherits frmNavBaseWithTasks

#Region "Fields"
#End Region 'Fields

#Region "Constructor(s)"
#End Region 'Constructor(s)

#Region "Properties"

#End Region 'Properties

#Region "Event Handlers"

  ''' <summary>
  ''' Handles the <see cref="Driver.RemovedResultViewer"/> event of the <see cref="GUI.MyDriver"/> to
  ''' remove any run records associated with the specified run view manager.
  ''' </summary>
  ''' <param name="sender"> Driver reporting the event.                                         </param>
  ''' <param name="args">    <see cref="ModifiedListWithUndoEventArgs(Of T)"/> event arguments. </param>
  Private Sub myDriver_RemovedResultViewer(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager)) Handles myDriver.RemovedResultViewer
    ' Remove any run record with the specified run view manager from the lists of checked, 
    ' in progress, and completed run record lists.
    ' Remove any in progress records with the specified result view manager.
    Dim removedInProgRecs As New List(Of InProgressRunRecord)(_inProgRunRecords.COUNT)
    ' Matches are only collected in this loop. Removing from _inProgRunRecords inside this For
    ' Each would throw, so removal happens in the second loop.
    For Each rec As InProgressRunRecord In _inProgRunRecords
      If rec.ViewManager Is args.Item Then
        rec.Remove()
        ' Dropping the record from the checked set keeps Save Selected and Remove Selected from
        ' reaching a viewer that is gone.
        _checkedRunRecords.Remove(rec)

        ' The handlers are detached so the proxy form of a removed record no longer calls back
        ' into this form.
        RemoveHandler rec.ProxyFormClosed, AddressOf runRecord_ProxyFormClosed
        RemoveHandler rec.ProxyFormShown, AddressOf runRecord_ProxyFormShown

        ' Collect in progress records to remove.
        removedInProgRecs.Add(rec)
      End If
    Next

    ' Remove any collected in progress records from the list.
    For Each rec As InProgressRunRecord In removedInProgRecs
      _inProgRunRecords.Remove(rec)
    Next

    ' If any in progress records were removed - manage the progress monitor button.
    If removedInProgRecs.Count > 0 Then
      ' The button is refreshed only when at least one in-progress record was removed.
      ManageProgressMonitorButton()
    End If

    ' Remove any completed records with the specified result view manager.
    Dim removedCompRecs As New List(Of CompletedRunRecord)(_completeRunRecords.COUNT)
    For Each rec As CompletedRunRecord In _completeRunRecords
      If rec.ViewManager Is args.Item Then
        rec.Remove()
        _checkedRunRecords.Remove(rec)

        RemoveHandler rec.ProxyFormClosed, AddressOf runRecord_ProxyFormClosed
        RemoveHandler rec.ProxyFormShown, AddressOf runRecord_ProxyFormShown

        ' Collect completed records to remove.
        removedCompRecs.Add(rec)
        ' Only completed records have view manager handlers to detach here.
        RemoveCompleteViewMgrHandlers(rec.ViewManager)
      End If
    Next

    ' Remove any collected completed records from the list.
    For Each rec As CompletedRunRecord In removedCompRecs
      _completeRunRecords.Remove(rec)
    Next

    ' If any completed records were removed - manage the results viewer button.
    If removedCompRecs.Count > 0 Then
      ' The button is refreshed only when at least one completed record was removed.
      ManageResultViewerButton()
    End If

    ' If any solver run infos from removed view manager do not appear in a result viewer - remove them from the solver run info list.
    For Each sri As SolverRunInfo In args.Item.SolverRunInfos
      ' A solver run info is dropped only when no remaining viewer is found for it. Passing
      ' args.UndoPack puts this removal into the same undo step as the removal of the viewer.
      If FindViewManager(sri) Is Nothing Then
        myDriver.SolverRunInfos.Remove(sri, args.UndoPack)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Handles the DropDownOpening event of tsMenuResultsView control to trigger enabling/disabling
  ''' of the buttons in the the results viewer menu.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event data.                   </param>
  Private Sub tsMenuResults_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tsMenuResults.DropDownOpening
    ' The enabled state is worked out again each time the menu opens, so it matches the current
    ' run records.
    ManageResultsMenuItems()
  End Sub

  ''' <summary>
  ''' Handles the Click event of the itemResultsLoadPrev control.  This performs a result editor
  ''' open file operation.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemResultsLoadPrev_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemResultsLoadPrev.Click
    ' "OPEN OUTPUT" is an operation name that the Execute methods map to the OUTPUT data type.
    OpenFile("OPEN OUTPUT")
  End Sub

  ''' <summary>
  ''' Handles the Click event of the itemResultRemoveSelected control.  This removes the selected
  ''' results from the result viewing session list and disposes of any associated results.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemResultsRemoveSelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemResultsRemoveSelected.Click
    ' The set is copied first because the RemovedResultViewer handler removes records from
    ' _checkedRunRecords, and a For Each over a set that changes throws.
    Dim temp As New List(Of RunRecord)(_checkedRunRecords)
    For Each rec As RunRecord In temp
      myDriver.ResultViewManagers.Remove(rec.viewManager)
    Next
  End Sub

  ''' <summary>
  ''' Handles the Click event of the itemsResultsSaveSelected control.  This will set the driver
  ''' for saving the set of checked results.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemResultsSaveSelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemResultsSaveSelected.Click
    With myDriver.OutputDataToSave
      ' The list is cleared first so only the viewers checked right now are saved.
      .Clear()
      For Each rec As RunRecord In _checkedRunRecords
        .Add(rec.ViewManager)
      Next
    End With

    SaveFileAs(String.Empty, "SAVE OUTPUT")
  End Sub

  ''' <summary>
  ''' Handles the Click event of the itemResultsClear control.  This will clear all result but 
  ''' keeps the windows open.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemResultsClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemResultsClear.Click
    ' The list is copied first because the RemovedResultViewer handler removes records from
    ' _completeRunRecords while this loop runs.
    Dim temp As New List(Of RunRecord)(_completeRunRecords)
    For Each rec As RunRecord In temp
      myDriver.ResultViewManagers.Remove(rec.viewManager)
    Next
  End Sub

  ''' <summary>
  ''' Handles the Click event of the itemResultsSelectAll control.  This selects the result for 
  ''' saving.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemResultsSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemResultsSelectAll.Click

    With gridResultView.Rows
      ' The loop starts at .Fixed to skip the header rows. Only rows whose column 1 holds a
      ' completed record get checked.
      For i As Integer = .Fixed To .Count - 1 Step 1
        If TypeOf gridResultView(i, 1) Is CompletedRunRecord Then
          gridResultView.SetCellCheck(i, 1, CheckEnum.Checked)
          ' The CellChecked handler is called directly so each row updates the checked set the
          ' same way a click would.
          gridResultView_CellChecked(sender, New RowColEventArgs(i, 1))
        End If
      Next i
    End With
  End Sub

  ''' <summary>
  ''' An image opacity setter for setting the opacity of an image.
  ''' </summary>
  ''' <param name="img">     the image to change. </param>
  ''' <param name="opacity"> the opacity level.   </param>
  ''' <returns></returns>
  Private Shared Function SetImageOpacity(ByVal img As Image, ByVal opacity As Single) As Bitmap
    ' Borrowed from the StackOverflow article:
    ' http://stackoverflow.com/questions/1501446/draw-image-with-50-opacity
    Dim cm As New System.Drawing.Imaging.ColorMatrix With {.Matrix33 = opacity}
    ' Matrix33 scales the alpha of each pixel. An opacity of 0.5 turns alpha 255 into about 128,
    ' and 1 leaves the image unchanged.
    Dim ia As New System.Drawing.Imaging.ImageAttributes()
    ia.SetColorMatrix(cm, System.Drawing.Imaging.ColorMatrixFlag.[Default], System.Drawing.Imaging.ColorAdjustType.Bitmap)
    ' The returned bitmap is a new object that belongs to the caller; img itself is not changed.
    Dim result As New Bitmap(img.Width, img.Height)

    Using g As Graphics = Graphics.FromImage(result)
      g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
      g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, ia)
    End Using

    Return result
  End Function

  Private Sub driver_ChangedSolver(ByVal d As Driver, ByVal args As ModifiedValueEventArgs(Of SolverInterface))
    ManageSolverEvaluator(args.NewValue)
  End Sub

#End Region 'Event Handlers

#Region "Methods"

  ''' <summary>
  ''' Handles the Click event of the itemViewTabooList control.  A taboo list control is created
  ''' from the globally shared taboo list which allows the resulting control to see any changes
  ''' in the taboo list.
  ''' </summary>
  ''' <param name="sender"> Source of the event.           </param>
  ''' <param name="e">      Event information.            </param>
  Private Sub itemViewTabooList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemViewLogMsgReg.Click
    ' Create a taboo list viewer.
    Dim tabooListViewer As New ucLogRegistyContentViewer(Of Integer, String)(Driver.LogEntryRegistry)

    ' Create a dialog to use to display the added control.
    Dim dialog As New BasicDialog(Of ucLogRegistyContentViewer(Of Integer, String))("Contents Of Log Message Registry", tabooListViewer, True, True)
    ' Both buttons are hidden, so the dialog is closed from its window. Show keeps it non-modal
    ' beside the main window.
    dialog.RejectButton.Visible = False
    dialog.AcceptButton.Visible = False

    ' Show the dialog.
    dialog.Show()
  End Sub

  Private Sub ExecuteLoad(ByVal fOpData As FileOperationData, ByVal e As DoWorkEventArgs)
    ' Initialize dataType to be the file operation data type.
    Dim dataType As Object = fOpData.DataType
    Try
      ' Try to get a serialize.  Reading in a file may result in
      ' a serializer being chosen based on information contained
      ' within the file.
      Dim ser As ISerializer = Serialization.SerializerUtils.GetSerializer(dataType, fOpData.FileFormat, fOpData.FileName)
      AddHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged

      ' Quite possibly, fOpData.DataType could be SAVE INPUT or SAVE OUTPUT.  These are
      ' operations and need to be mapped to their associated data types.
      ' Using a select case can result in better performance here versus using and if statement
      ' due to resulting string hashing.
      ' Ensure that dataType is not an operation and is instead a data type.
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          ' Both of these operations are associated with INPUT.
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          ' Both of these operations are associated with OUTPUT.
          dataType = "OUTPUT"
      End Select
      ' Make serializer for input should make backups
      ser.MakeBackups = dataType.Equals("INPUT")

      Try
#Region "Start Serialization"
        ' Here we want to know where each resolveError and notification are coming from.
        ' So disable the use of storeResolveErrors, that is, routinely 
        ' copying resolveErrors to the Driver.
        myDriver.StoreResolveErrors = False
        ' Set up the serializer progress message handler and have it serialize the file..
        Dim rtn As Pair(Of FileOperationData, Log) =
         Common.Util.UtilFuncs.MakePair(fOpData, ser.Load(dataType, myDriver, Nothing))
        ' Result is stored before the completion call. If Driver_SerializationCompleted throws,
        ' the catch below then adds the error to this load's log instead of replacing it. Invoke
        ' runs that call on the UI thread and waits for it, so this worker ends only after the UI
        ' has handled the loaded data.
        e.Result = rtn

        ' Signal to re-enable storeResolveError.
        myDriver.StoreResolveErrors = True

        ' Invoke the serialization completion event handler.
        Invoke(Sub() Driver_SerializationCompleted(rtn))
#End Region ' End Serialization

      Finally
        ' Re-enable storeResolveError also when the load throws.
        myDriver.StoreResolveErrors = True
        ' Remove the progress message handler.
        RemoveHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged
      End Try

    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType().FullName &
                          " reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                          """ was caught while loading file """ & fOpData.FileName &
                          """.  The loaded data may be incomplete or no data may have been loaded at all. "
      ' e.Result is still Nothing when the failure came before any pair was stored. In that case a
      ' new log holding only the error is made. Otherwise the error is added to the log already
      ' returned, so the caller always gets a pair with fOpData and a log.
      Dim rtn As Pair(Of FileOperationData, Log) = e.Result
      If (e.Result Is Nothing) Then
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        rtn.Second.addentry(LogCategories.Error, msg, Nothing)
      End If

    End Try
  End Sub

  Private Sub ExecuteSave(ByVal fOpData As FileOperationData, ByVal e As DoWorkEventArgs)
    ' Initialize dataType to be the file operation data type.
    Dim dataType As Object = fOpData.DataType
    Try
      ' Try to get a serialize.  Reading in a file may result in
      ' a serializer being chosen based on information contained
      ' within the file.
      Dim ser As ISerializer = Serialization.SerializerUtils.GetSerializer(dataType, fOpData.FileFormat, fOpData.FileName)
      AddHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged

      ' Quite possibly, fOpData.DataType could be SAVE INPUT or SAVE OUTPUT.  These are
      ' operations and need to be mapped to their associated data types.
      ' Using a select case can result in better performance here versus using and if statement
      ' due to resulting string hashing.
      ' Ensure that dataType is not an operation and is instead a data type.
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          ' Both of these operations are associated with INPUT.
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          ' Both of these operations are associated with OUTPUT.
          dataType = "OUTPUT"
      End Select

      ' Everything after Save in this block runs only when Save returns. A throw skips the cache
      ' clear and all the Mark calls, so the model keeps counting as modified.
      Try
#Region "Start Serialization"
        ' Set up the serializer progress message handler and have it serialize the file..
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, ser.Save(dataType, myDriver, Nothing))
        ' Clear the dependency caches in the metamodel since they may not be
        ' at this point.
        ClearStoreSpecificationCaches()
        ' Since we just saved the model, the site, solvers, metamodels, 
        '  parameter studies, PRMs and Weather's have not been modified
        myDriver.MarkSiteSerialized()
        myDriver.MarkSolverSerialized()
        myDriver.MarkMSCSerialized()
        myDriver.MarkParamStudySerialized()
        myDriver.MarkPRMSerialized()
        myDriver.MarkWNTRSerialized()
#End Region

      Finally
        ' Remove the progress message handler.
        RemoveHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged
      End Try

    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType().FullName & " reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """ was caught while saving file """ & fOpData.FileName & """.  The saved data may be incomplete or no data may have been saved at all. "
      Dim rtn As Pair(Of FileOperationData, Log) = e.Result
      If (e.Result Is Nothing) Then
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        rtn.Second.addentry(LogCategories.Error, msg, Nothing)
      End If
    End Try
  End Sub

  Private Sub ExecuteBackup(ByVal fOpData As FileOperationData, ByVal e As DoWorkEventArgs)
    ' Initialize dataType to be the file operation data type.
    Dim dataType As Object = fOpData.DataType
    Try
      ' Try to get a serialize.  Reading in a file may result in
      ' a serializer being chosen based on information contained
      ' within the file.
      Dim ser As ISerializer = Serialization.SerializerUtils.GetSerializer(dataType, fOpData.FileFormat, fOpData.FileName)
      AddHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged
      ' The serializer is chosen from the original operation type, but the data is always saved as
      ' INPUT. No Mark calls follow, so a backup never counts as a save of the project.
      dataType = "INPUT"
      Try
#Region "Start Serialization"
        ' Set up the serializer progress message handler and have it serialize the file..
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, ser.Save(dataType, myDriver, Nothing))
        ' Clear the dependency caches in the metamodel since they may not be
        ' at this point.
        ClearStoreSpecificationCaches()
#End Region

      Finally
        ' Remove the progress message handler.
        RemoveHandler ser.ProgressChanged, AddressOf serializer_ProgressChanged
      End Try

    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType().FullName & " reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """ was caught while backing up file """ & fOpData.FileName & """.  The saved data may be incomplete or no data may have been saved at all. "
      Dim rtn As Pair(Of FileOperationData, Log) = e.Result
      If (e.Result Is Nothing) Then
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        rtn.Second.addentry(LogCategories.Error, msg, Nothing)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Execute a background task to import a file.
  ''' </summary>
  Private Sub ExecuteImport(ByVal fOpData As FileOperationData, ByVal e As DoWorkEventArgs)
    ' Initialize dataType to be the file operation data type.
    Dim dataType As Object = fOpData.DataType
    Try
      ' Try to get an importer.
      Dim importer As IImporter = Serialization.ImporterUtils.GetImporter(dataType, fOpData.FileFormat)

      ' Tell the importer how to notify us that it needs input from the user.
      AddHandler importer.ProgressChanged, AddressOf serializer_ProgressChanged
      AddHandler importer.OnNeedUserInput, AddressOf importer_OnNeedUserInput

      ' Only this importer type raises the binary file events. Other importers get just the
      ' progress and user input handlers.
      Dim binaryNotif As MDTProjectImporterExporter =
          TryCast(importer, MDTProjectImporterExporter)

      If binaryNotif IsNot Nothing Then
        AddHandler binaryNotif.BinaryFileExtracted, AddressOf projExp_BinaryFileExtracted
        AddHandler binaryNotif.BinaryFileRead, AddressOf projExp_BinaryFileRead
      End If

      ' Quite possibly, fOpData.DataType could be SAVE INPUT or SAVE OUTPUT.  These are
      ' operations and need to be mapped to their associated data types.
      ' Using a select case can result in better performance here versus using and if statement
      ' due to resulting string hashing.
      ' Ensure that dataType is not an operation and is instead a data type.
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          ' Both of these operations are associated with INPUT.
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          ' Both of these operations are associated with OUTPUT.
          dataType = "OUTPUT"
      End Select

      Try
#Region "Start Serialization"
        ' Set up the importer progress message handler and have it serialize the file..
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, importer.Import(fOpData.FileName))

#End Region

      Finally
        ' Remove the progress monitor.
        RemoveHandler importer.ProgressChanged, AddressOf serializer_ProgressChanged
        ' Remove the notification that we need input from the user.
        RemoveHandler importer.OnNeedUserInput, AddressOf importer_OnNeedUserInput
        ' This uses the same check as when the handlers were attached, so they are removed exactly
        ' when they were added.
        If binaryNotif IsNot Nothing Then
          RemoveHandler binaryNotif.BinaryFileExtracted, AddressOf projExp_BinaryFileExtracted
          RemoveHandler binaryNotif.BinaryFileRead, AddressOf projExp_BinaryFileRead
        End If
      End Try

    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType().FullName & " reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """ was caught while loading file """ & fOpData.FileName & """.  The loaded data may be incomplete or no data may have been loaded at all. "
      Dim rtn As Pair(Of FileOperationData, Log) = e.Result
      If (e.Result Is Nothing) Then
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        rtn.Second.addentry(LogCategories.Error, msg, Nothing)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Checks whether a backup of the given file exists and, if the user agrees, restores the
  ''' file from that backup after copying the current file aside.  If no backup exists, any
  ''' stale backup files are cleared.
  ''' </summary>
  ''' <param name="forFile"> Full path of file for which to check for a backup. </param>
  ''' <returns>
  ''' True="File scheduled for restoration from backup file" where False="File opened as is".
  ''' </returns>
  Private Function CheckForBackups(ByVal forFile As String) As Boolean
    ' A null or empty path returns False without touching any backup files.
    If String.IsNullOrEmpty(forFile) Then Return False

    Dim bfFileName As String = Driver.MakeFullBackupFileName(forFile)
    ' Do nothing if the file does not exist.
    If Not file.Exists(bfFileName) Then
      ' There may be stale state files, so delete them if they exist.
      Driver.ClearBackupFiles(forFile)
      Return False
    End If

    Dim fi As New IO.FileInfo(bfFileName)
    ' Yes is the default button, so pressing Enter restores the backup.
    If MsgBox("A backup of " _
             & """" & forFile _
             & """ exists And was last written on " & fi.LastWriteTime.ToString("F") _
             & ".  It's existence likely indicates that a prior use of the MDT ended abruptly without proper shut-down" _
             & " and may have resulted in a loss of input." & vbCrLf _
             & vbCrLf _
             & "Press ""Yes"" to restore the backup or" & vbCrLf _
             & "Press ""No"" to continue with the selected file.",
                MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton1, "MDT Loss Prevention") = MsgBoxResult.Yes Then
      ' The current file is copied aside before it is overwritten, so its contents survive the
      ' restore. The backup file itself stays where it is.
      Dim backupName As String = Serialization.ImporterUtils.CreateBackupFilename(forFile, ".bak")
      ' Preserve the failed file
      file.Copy(forFile, backupName, True)

      ' Copy the backup file to the current filename.
      file.Copy(bfFileName, forFile, True)
      MsgBox("""" & forFile _
             & """ was backed up to " _
             & """" & backupName & """" & " prior to restoration.",
             MsgBoxStyle.OkOnly, "MDT Loss Prevention")
      ' True means forFile now holds the contents of the backup.
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Subtracts the file path for a data directory from all the paths in the subtractor (lhs) that begin with 
  ''' the data directory file path.  Directories with the data directory file path at the beginning of the path
  ''' are the candidates to have the data directory file path subtracted from them.
  ''' </summary>
  ''' <param name="pths"> Data directory file paths. </param>
  ''' <returns>
  ''' A copy of the original lhs with the data directory file path subtracted from each (relevant) entry.
  ''' </returns>
  Private Function SubtractDataDirectoryFromAll(ByVal pths As HashSet(Of String)) As HashSet(Of String)
    ' Different inputs can collapse into one entry. "C:\Data\a" and "a" both give "a", so the
    ' result may hold fewer entries than pths.
    Dim rtn As New HashSet(Of String)(pths.Count)

    ' Get the subtraction length
    Dim dataDir As String = Driver.GetDataDirectory
    ' Count gives the length of the directory, and the extra 1 also removes the separator after
    ' it. Example: "C:\Data" has 7 characters, so n is 8 and "C:\Data\run1" becomes "run1". A path
    ' equal to dataDir itself is shorter than n and is kept unchanged.
    Dim n As Integer = dataDir.Count + 1

    ' Subtract the data directory file path from all 
    ' entries of pths that begin with the data directory file path.
    For Each dirPath As String In pths
      ' The prefix test ignores case, so "c:\data\x" is shortened the same way as "C:\Data\x".
      If dirPath.Length >= n AndAlso dirPath.StartsWith(dataDir, StringComparison.OrdinalIgnoreCase) Then
        rtn.Add(dirPath.Remove(0, n))
      Else
        rtn.Add(dirPath)
      End If
    Next dirPath

    ' Return the result.
    Return rtn
  End Function

#Region "Import Event Handling"
  ''' <summary>
  ''' Handles asking users for a yes/no or multiple answers within a given time
  ''' until the default answer.
  ''' </summary>
  ''' <param name="args"> additional information about the message to prompt to the user. </param>
  Private Sub importer_OnNeedUserInput(ByVal sender As IImporter, ByVal args As ImporterExporterInputArgs)
    ' The messages are compared exactly, so any other text falls through to the generic question.
    ' Invoke runs each prompt on the UI thread and blocks the importer until it returns, so the
    ' answer is in args before the import goes on.
    If args.Message = "Process Unresolved Specs" Then
      Invoke(Sub() ProcessUnResolvedSpecs())
      Return
    End If

    ' Ask the user for the type of generator that corresponds to each ReNCAT generator ' for
    ' the chosen Solution.
    If args.Message = "Please select the type for each generator." Then
      Invoke(Sub() GetReNCATGeneratorTypes(args))
      Return
    End If

    ' Get the chosen solution from a list of solutions.
    If args.Message = "Please choose a ReNCAT solution to read." Then
      Invoke(Sub() ExtractChosenReNCATSolution(args))
      Return
    End If

    Invoke(Sub() AskUserInputQuestion(args))

  End Sub

  ''' <summary>
  ''' Calls a user control to get the chosen generator types for each generator in the ReNCAT
  ''' solution selected to be loaded into MDT and woraround the normally used
  ''' Common.Serialization.ImporterExporterInputArgs.
  ''' </summary>
  ''' <param name="args"> the Importer Exporter Input Arguments. </param>
  Private Sub GetReNCATGeneratorTypes(ByVal args As ImporterExporterInputArgs)
    Dim generatorSelections As New ucChooseReNCATGeneratorTypes(args)

    Dim contDialog As New BasicDialog(Of ucChooseReNCATGeneratorTypes)("Select ReNCAT Generator Types to Load Into MDT", generatorSelections, True, True)

    ' Cancel leaves args.Answer as it was, and the importer sees its earlier value.
    If contDialog.ShowDialog() <> DialogResult.Cancel Then
      args.Answer = generatorSelections.GeneratorSelections
    End If
  End Sub

  ''' <summary>
  ''' Calls a user control to get the chosen ReNCAT solution to load into MDT and 
  ''' work around the normally used Common.Serialization.ImporterExporterInputArgs.
  ''' </summary>
  ''' <param name="args"> the Importer Exporter Input Arguments. </param>
  Private Sub ExtractChosenReNCATSolution(ByVal args As ImporterExporterInputArgs)
    Dim solutionSelection As New ucChooseReNCATSolution(args)

    Dim contDialog As New BasicDialog(Of ucChooseReNCATSolution)("Select a ReNCAT Solution to Load Into MDT", solutionSelection, True, True)

    ' Cancel leaves args.Answer as it was, and the importer sees its earlier value.
    If contDialog.ShowDialog() <> DialogResult.Cancel Then
      args.Answer = solutionSelection.SelectedSolution
    End If
  End Sub

#End Region 'Import Event Handling

#Region "Export Event Handling"
  ''' <summary>
  ''' Handles asking users for a yes/no or multiple answers within a given time
  ''' until the default answer.
  ''' </summary>
  ''' <param name="sender"> the sender of the message to the user. </param>
  ''' <param name="args">   additional information about the message to prompt to the user. </param>
  Private Sub exporter_OnNeedUserInput(ByVal sender As IExporter, ByVal args As ImporterExporterInputArgs)
    Invoke(Sub() AskUserInputQuestion(args))
  End Sub

  ''' <summary>
  ''' Asks the user a question and gathers feedback either using a log message manager or a 
  ''' graphical message manager.  It updates the response in <paramref name="args"/>.
  ''' </summary>
  ''' <param name="args">
  ''' Is an object which contains information about the question to ask to the user along
  ''' with the users response.
  ''' </param>
  Private Shared Sub AskUserInputQuestion(ByVal args As ImporterExporterInputArgs)
    ' This method is Shared and uses the shared message managers, so both import and export
    ' prompts share their state. Both callers reach it through Invoke, which keeps it on the UI
    ' thread.
    If args.Messages.IsEmpty Then
      MMImporterInputLogless.Message = args.Message
      MMImporterInputLogless.Show(args.Responses)
      args.Response = MMImporterInputLogless.LastResponse
    Else
      MMImporterInput.FooterText = args.Message
      MMImporterInput.Show(args.Responses, args.Messages)
      args.Response = MMImporterInput.LastResponse
    End If
  End Sub

  Private Sub ExecuteExport(ByVal fOpData As FileOperationData, ByVal e As DoWorkEventArgs)
    ' Initialize dataType to be the file operation data type.
    Dim dataType As Object = fOpData.DataType
    Try
      ' Try to get an exporter
      Dim exporter As IExporter = Serialization.ExporterUtils.GetExporter(dataType, fOpData.FileFormat)
      ' Tell the exporter how to notify us that it needs input from the user.
      AddHandler exporter.ProgressChanged, AddressOf serializer_ProgressChanged
      ' Exporter questions always go to the generic prompt; unlike imports, no message is matched
      ' for special dialogs.
      AddHandler exporter.OnNeedUserInput, AddressOf exporter_OnNeedUserInput

      ' Quite possibly, fOpData.DataType could be SAVE INPUT or SAVE OUTPUT.  These are
      ' operations and need to be mapped to their associated data types.
      ' Using a select case can result in better performance here versus using and if statement
      ' due to resulting string hashing.
      ' Ensure that dataType is not an operation and is instead a data type.
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          ' Both of these operations are associated with INPUT.
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          ' Both of these operations are associated with OUTPUT.
          dataType = "OUTPUT"
      End Select

      Try
#Region "Start Exporter"
        ' Set the exporter progress message handler and have it export the file..
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, exporter.Export(fOpData.FileName))

#End Region

      Finally
        ' Remove the progress monitor.
        RemoveHandler exporter.ProgressChanged, AddressOf serializer_ProgressChanged
        ' Remove the notification that we need input from the user.
        RemoveHandler exporter.OnNeedUserInput, AddressOf exporter_OnNeedUserInput
      End Try

    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType().FullName & " reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """ was caught while exporting file """ & fOpData.FileName & """.  The exported data may be incomplete or no data may have been exported at all. "
      Dim rtn As Pair(Of FileOperationData, Log) = e.Result
      If (e.Result Is Nothing) Then
        e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        rtn.Second.addentry(LogCategories.Error, msg, Nothing)
      End If

    End Try
  End Sub

#End Region 'Export Event Handling

#End Region 'Methods

End Class
