' Holds the LSC evaluator's configuration properties and their validation, and runs a batch of
' configurations as one remote LSC job. Each editable setting has a plain property whose setter
' builds an undo pack and forwards to an indexed write-only setter. That setter routes the change
' through UndoManager with changing, after-changing, changed and canceled events. Paired Check
' methods run the matching Test method on the current value and add entries to a shared log.
' ComputeAllResponses uses the job folder, file lists, design file name and alternate file name to
' build a job request, submits it over _lscConn, waits, and copies results back. It then copies
' each trial's output into the matching configuration, while ConnectToServer and
' IsConnectedToServer expose the state of that same connection.
Imports System.IO
Imports System.Text
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Partial Public Class LSCModelEvaluator
  Inherits BasicModelEvaluator

#Region "LSC Evaluation Configuration"

  ''' <summary>
  ''' Sets the LSC base folder name where the results will be written
  ''' </summary>
  ''' <param name="undos"> The undo pack to which to add this change</param>
  Public WriteOnly Property JobFolder(undos As IUndoPack) As String
    Set(value As String)

      ' The stored job folder always ends in a separator, so the prefix strip below and later path
      ' joins see one form; "jobs\run1" becomes "jobs\run1\". The value must not be Nothing, since
      ' EndsWith is called on it.
      If Not value.EndsWith(Path.DirectorySeparatorChar) Then
        value += Path.DirectorySeparatorChar
      End If
      ' Absolute paths under the user space are cut to their relative part: with JobFolderPath
      ' "D:\lsc\", the value "D:\lsc\jobs\run1\" is stored as "jobs\run1\". Paths outside it are
      ' kept whole, and TestJobFolder reports an error for any rooted value.
      If value.StartsWith(JobFolderPath) Then
        value = value.Remove(0, JobFolderPath.Length)
      End If

      ' The normalized value goes to UndoManager with this property's four events and a callback
      ' that raises PropertyChanged, and the change is recorded in the supplied undo pack.
      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(JobFolder), _jobFolder, value, _
        ChangingJobFolderEvent, AfterChangingJobFolderEvent, ChangedJobFolderEvent, ChangeJobFolderCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        JOB_FOLDER_PROP, "Job folder change", String.Empty, undos)

    End Set
  End Property
  ''' <summary>
  ''' Each Check method in this file runs its Test counterpart on the property's current value.
  ''' Callers can therefore test a candidate before assigning it and recheck it afterwards with the
  ''' same rules.
  ''' </summary>
  Public Overridable Function CheckJobFolder(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestJobFolder(JobFolder, errLog)
  End Function
  Public Overridable Function TestJobFolder(potential As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ' ValidateLog runs before any test because every entry below is added to errLog directly.
    ValidateLog(errLog)

    ' An empty or Nothing folder is an error, and the remaining tests are skipped.
    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, $"The job folder for {GetTypeAndIDString()} can not be an empty string.")
      Return errLog
    End If

    ' A value with any root, such as "C:\x" or "\x", is rejected. Only relative names like
    ' "jobs\run1\" pass, because the folder is meant to lie under JobFolderPath.
    If Not String.IsNullOrEmpty(Path.GetPathRoot(potential)) Then
      errLog.AddEntry(LogCategories.Error, $"The LSC job folder (""{potential}"") must be rooted in your user space (""{JobFolderPath}"").  The supplied path is not.")
      Return errLog
    End If

    ' The existence test looks at FullJobPath, the resolved job location. A missing folder is
    ' logged only as Information, not Error, since the message states the path is created when the
    ' job runs.
    Dim jobPath As String = FullJobPath
    If Not String.IsNullOrEmpty(jobPath) AndAlso
       Not Directory.Exists(jobPath) Then
      errLog.AddEntry(LogCategories.Information, $"The location of the job folder (""{jobPath}"") does not exist.  The entire path will be created if possible when the job runs.")
      Return errLog
    End If

    Return errLog

  End Function


  ''' <summary>
  ''' Assigning this property builds an undo pack from the old and new values and forwards to the
  ''' indexed setter, so normalization and events are the same either way.
  ''' </summary>
  Public Property CopyBackFolder As String
    Get
      Return _copyBackFolder
    End Get
    Set(value As String)
      Me.CopyBackFolder(BuildChangeUndoPack("copy back folder", Me, _copyBackFolder, value)) = value
    End Set
  End Property
  Public WriteOnly Property CopyBackFolder(undos As IUndoPack) As String
    Set(value As String)

      ' Same trailing-separator rule as JobFolder, but with no prefix strip, so the copy-back
      ' folder may be an absolute path anywhere.
      If Not value.EndsWith(Path.DirectorySeparatorChar) Then
        value += Path.DirectorySeparatorChar
      End If

      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(CopyBackFolder), _copyBackFolder, value,
        ChangingCopyBackFolderEvent, AfterChangingCopyBackFolderEvent, ChangedCopyBackFolderEvent, ChangeCopyBackFolderCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        COPY_BACK_DIR_PROP, "Copy back folder change", String.Empty, undos)

    End Set
  End Property
  Public Overridable Function CheckCopyBackFolder(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestCopyBackFolder(CopyBackFolder, errLog)
  End Function
  Public Overridable Function TestCopyBackFolder(potential As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    'Skip if not in use
    If myCopyBackFiles.Count = 0 Then
      Return errLog
    End If

    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, $"The copy back folder for {GetTypeAndIDString()} can not be an empty string.")
      Return errLog
    End If

    ' Unlike the job folder test, the candidate itself is checked on disk, and a missing folder is
    ' again only Information.
    If Not Directory.Exists(potential) Then
      errLog.AddEntry(LogCategories.Information, $"The copy back folder (""{potential}"") does not exist.  The entire path will be created if possible when the time comes.")
      Return errLog
    End If

    Return errLog

  End Function

  ''' <summary>
  ''' Gets the path to the LSC user space path
  ''' </summary>
  ''' <returns>The path name</returns>
  Public ReadOnly Property JobFolderPath As String
    Get
      ' Read from the LSC connection on every access, so it follows whatever user path the
      ' connection currently reports.
      Return _lscConn.UserPath
    End Get
  End Property


  Public Property AutoDetectDependencies As Boolean
    Get
      Return _autoDetDeps
    End Get
    Set(value As Boolean)
      Me.AutoDetectDependencies(BuildChangeUndoPack("auto detect dependencies", Me, _autoDetDeps, value)) = value
    End Set
  End Property
  Public WriteOnly Property AutoDetectDependencies(undos As IUndoPack) As Boolean
    Set(detDeps As Boolean)

      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(AutoDetectDependencies), _autoDetDeps, detDeps,
        ChangingAutoDetectDependenciesEvent, AfterChangingAutoDetectDependenciesEvent, ChangedAutoDetectDependenciesEvent, ChangeAutoDetectDependenciesCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        DET_DEPS_PROP, "Auto detect dependencies change", String.Empty, undos)

    End Set
  End Property
  Public Overridable Function CheckAutoDetectDependencies(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestAutoDetectDependencies(AutoDetectDependencies, errLog)
  End Function
  ''' <summary>
  ''' No rule applies to this flag, so both values pass and the log is returned with nothing added.
  ''' </summary>
  Public Overridable Function TestAutoDetectDependencies(potential As Boolean, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    Return ValidateLog(errLog)

  End Function


  ''' <summary>
  ''' Checks if the Evaluator is is currently connected to the LSC
  ''' </summary>
  ''' <returns>Any errors</returns>
  Public Overridable Function CheckIsOnlineWithServer(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' An Error is added only when offline; a connected evaluator leaves the log untouched.
    If Not IsConnectedToServer Then
      errLog.AddEntry(LogCategories.Error, $"The LSC Evaluator is in use but there is no connection to the server.")
    End If

    Return errLog

  End Function





  Public Property DesignFileName As String
    Get
      Return _desFileName
    End Get
    Set(value As String)
      Me.DesignFileName(BuildChangeUndoPack("design file name", Me, _desFileName, value)) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the name of the design file to be used (by each worker node)
  ''' </summary>
  ''' <param name="undos"> The undo pack to which to add this change</param>
  Public WriteOnly Property DesignFileName(undos As IUndoPack) As String
    Set(dFName As String)

      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(DesignFileName), _desFileName, dFName,
        ChangingDesignFileNameEvent, AfterChangingDesignFileNameEvent, ChangedDesignFileNameEvent, ChangeDesignFileNameCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        DES_FNAME_PROP, "Design file name change", String.Empty, undos)

    End Set
  End Property
  Public Overridable Function CheckDesignFileName(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestDesignFileName(DesignFileName, errLog)
  End Function
  Public Overridable Function TestDesignFileName(potential As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' Empty names stop the test here. Otherwise only a bare name is allowed because the job folder
    ' supplies the location.
    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, $"The design file name for {GetTypeAndIDString()} can not be an empty string.")
      Return errLog
    End If

    ' "inputs\d.txt" gives directory "inputs" and an error, while "d.txt" gives an empty directory
    ' and passes.
    Dim dirName As String = Path.GetDirectoryName(potential)
    If Not String.IsNullOrEmpty(dirName) Then
      errLog.AddEntry(LogCategories.Error, $"The design file input is to be only a file name.  The path to it will be defined by the Job Folder input.")
    End If

    Return errLog

  End Function

  Public Property LSCConnectionString As String
    Get
      Return _lscConnStr
    End Get
    Set(value As String)
      ' An unchanged string returns before an undo pack is built, so reassigning the same value
      ' leaves no undo entry and raises no events. The indexed setter repeats the test for callers
      ' that pass their own pack.
      If value = _lscConnStr Then Return
      Me.LSCConnectionString(BuildChangeUndoPack("LSC connection string", Me, _lscConnStr, value)) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the connection string for the LSC server
  ''' </summary>
  ''' <param name="undos"> The undo pack to which to add this change</param>
  Public WriteOnly Property LSCConnectionString(undos As IUndoPack) As String
    Set(connStr As String)
      If connStr = _lscConnStr Then Return
      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(LSCConnectionString), _lscConnStr, connStr,
        ChangingLSCConnectionStringEvent, AfterChangingLSCConnectionStringEvent, ChangedLSCConnectionStringEvent, ChangeLSCConnectionStringCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        LSC_CONN_STR_PROP, "LSC connection string change", String.Empty, undos)

    End Set
  End Property
  Public Overridable Function CheckLSCConnectionString(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestLSCConnectionString(LSCConnectionString, errLog)
  End Function
  Public Overridable Function TestLSCConnectionString(potential As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' Only emptiness is tested here; the string itself is handed to ServerConnect by
    ' ConnectToServer.
    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, $"The LSC connection string for {GetTypeAndIDString()} can not be an empty string.")
    End If

    Return errLog

  End Function


  Public Property AlternateFileName As String
    Get
      Return _altIFileName
    End Get
    Set(value As String)
      Me.AlternateFileName(BuildChangeUndoPack("alternate file name", Me, _altIFileName, value)) = value
    End Set
  End Property
  ''' <summary>
  ''' Sets the name of the alternate input file or the response of the simulator
  ''' </summary>
  ''' <param name="undos"> The undo pack to which to add this change</param>
  Public WriteOnly Property AlternateFileName(undos As IUndoPack) As String
    Set(aFName As String)

      UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(AlternateFileName), _altIFileName, aFName,
        ChangingAlternateFileNameEvent, AfterChangingAlternateFileNameEvent, ChangedAlternateFileNameEvent, ChangeAlternateFileNameCanceledEvent,
        Sub(s As String)
          RaisePropertyChanged(s)
        End Sub,
        ALT_FNAME_PROP, "Alternate file name change", String.Empty, undos)

    End Set
  End Property
  Public Overridable Function CheckAlternateFileName(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Return TestAlternateFileName(AlternateFileName, errLog)
  End Function
  Public Overridable Function TestAlternateFileName(potential As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, $"The alternate file name for {GetTypeAndIDString()} can not be an empty string.")
      Return errLog
    End If

    ' The tests after the empty check do not return early, so a name like "in\data.txt" collects
    ' both the directory error and the extension error.
    Dim dirName As String = Path.GetDirectoryName(potential)
    If Not String.IsNullOrEmpty(dirName) Then
      errLog.AddEntry(LogCategories.Error, $"The alternative file input is to be only a file name.  The path to it will be defined by the Job Folder input.")
    End If

    Dim ext As String = Path.GetExtension(potential)
    ' The extension must be exactly ".xml": "run.xml" passes, "run.txt" is reported with ".txt",
    ' and "run" has an empty extension and fails too. ComputeAllResponses relies on the dot this
    ' guarantees when it inserts the trial token.
    If String.IsNullOrEmpty(ext) OrElse ext <> ".xml" Then
      errLog.AddEntry(LogCategories.Error, $"Alternative filenames must have an xml extension. The supplied extension ""{ext}"" is not usable. This is required because certain text manipulations must take place on worker nodes of the LSC and xml is the only text format supported by TMO.")
    End If

    Return errLog

  End Function

  ''' <summary>
  ''' Gets the list of all files to be copied
  ''' </summary>
  Public ReadOnly Property FilesToCopy As IListWithUndo(Of String)
    Get
      ' The live undo-aware list is returned, so edits made through it change what
      ' ComputeAllResponses stages and copies.
      Return myCopyFiles
    End Get
  End Property
  Public Overridable Function TestAllFilesToCopy(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' Every entry is tested against the whole list, and all findings accumulate in the one log
    ' passed in.
    For Each f As String In myCopyFiles
      TestFileToCopy(f, errLog)
    Next

    Return errLog

  End Function
  Public Overridable Function TestFileToCopy(fName As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' Names are compared in resolved form, matching how ComputeAllResponses resolves each name
    ' before adding it to the job.
    Dim resCopyFileName As String = ResolveEnvironmentVariables(fName)

    'Check for collision with direct assembly file names and files to copy
    For Each fDA As String In DirectAssemblies
      Dim resFAName As String = ResolveEnvironmentVariables(fDA)
      If resFAName = resCopyFileName Then
        errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" is the same as one of the direct evaluation assemblies.  This will result in a problem with name collision when copying files into the LSC job directory.")
      ElseIf IO.Path.GetFileName(resFAName) = IO.Path.GetFileName(resCopyFileName) Then
        errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" has the same file name as the direct evaluation assembly ""{resFAName}"".  This will result in a problem with name collision when copying files into the LSC job directory.")
      End If
    Next
    ' The indirect evaluation driver is also staged by bare name, so it gets the same two checks.
    Dim resEDriverName As String = ResolveEnvironmentVariables(IndirectEvaluationDriver)
    If resEDriverName = resCopyFileName Then
      errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" is the same as the external evaluation driver file.  This will result in a problem with name collision when copying files into the LSC job directory.")
    ElseIf IO.Path.GetFileName(resEDriverName) = IO.Path.GetFileName(resCopyFileName) Then
      errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" has the same file name as the external evaluation driver file ""{resEDriverName}"".  This will result in a problem with name collision when copying files into the LSC job directory.")
    End If

    'Check for collision with other files to copy.
    For in1 As Integer = 0 To myCopyFiles.Count - 1
      Dim resOtherName As String = ResolveEnvironmentVariables(myCopyFiles(in1))
      If resOtherName Is resCopyFileName Then Continue For
      If resOtherName = resCopyFileName Then
        errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" is the same as the one at index {in1}.  Duplicates are not allowed.")
      ElseIf IO.Path.GetFileName(resOtherName) = IO.Path.GetFileName(resCopyFileName) Then
        errLog.AddEntry(LogCategories.Error, $"The file to copy named ""{resCopyFileName}"" has the same file name as ""{resOtherName}"" at index {in1}.  This will result in a problem with name collision when copying files into the LSC job directory.")
      End If
    Next

    ' Existence is checked on the resolved path, and a missing file is an Error, unlike missing
    ' folders, which are only Information.
    If Not System.IO.File.Exists(resCopyFileName) Then
      errLog.AddEntry(LogCategories.Error, $"The file ""{resCopyFileName}"" does not exist.")
    End If


    Return errLog

  End Function

  ''' <summary>
  ''' Gets the list of all files to be copied back
  ''' </summary>
  Public ReadOnly Property FilesToCopyBack As IListWithUndo(Of String)
    Get
      Return myCopyBackFiles
    End Get
  End Property
  ''' <summary>
  ''' Tests all files to copy back
  ''' </summary>
  ''' <param name="errLog">The log for storing any results</param>
  ''' <returns>The log passed in or a new log as necessary</returns>
  Public Overridable Function TestAllFilesToCopyBack(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    ' TestFileToCopyBack adds no entries, so this loop returns the log unchanged.
    For Each f As String In myCopyBackFiles
      TestFileToCopyBack(f, errLog)
    Next

    Return errLog

  End Function
  ''' <summary>
  ''' Tests a file to copy back
  ''' </summary>
  ''' <param name="fName">The file name to be tested</param>
  ''' <param name="errLog">The log for storing any results</param>
  ''' <returns>The log passed in or a new log as necessary</returns>
  Public Overridable Function TestFileToCopyBack(fName As String, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    Return errLog

  End Function

#End Region 'LSC Evaluation Configuration


#Region "Evaluation"

  ''' <summary>
  ''' Both Clone overloads hand off to copy constructors; the second also passes forModel so the
  ''' clone is built for that model.
  ''' </summary>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

    Return New LSCModelEvaluator(Me, copyUID)

  End Function
  Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity

    Return New LSCModelEvaluator(Me, forModel, copyUID)

  End Function

  ''' <summary>
  ''' Runs every configuration as one trial of a single LSC job and writes results into the passed
  ''' configurations in place. The returned list element stays Nothing, so callers read results from
  ''' configs and problems from the log.
  ''' </summary>
  Public Overrides Function ComputeAllResponses(configs As IReadOnlyList(Of SOSUpgradeConfiguration), Optional errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))

    'Input validation
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    'Increment the count of evaluations
    IncrementEvaluationsInProgress(configs.Count)

    'No result list is made; it stays Nothing
    Dim eUpgs As List(Of SOSUpgradeConfiguration) = Nothing

    ' The in-progress count rises before the Try and falls in Finally. Early returns and
    ' exceptions therefore leave the counters balanced and still count the evaluations as
    ' complete.
    Try
      'Get the call number for this evaluation
      Dim callNum As Integer = System.Threading.Interlocked.Increment(_callNum)

      'Create the job folder
      CreateJobFolder(errLog)
      ' Nothing can be staged without the job folder, so a folder error ends the call here.
      If errLog.HasErrors Then Return MakePair(errLog, eUpgs)

      'Prep all files to be copied
      CopyAllWorkFiles(errLog)

      'Create working design file with config data
      CreateDesignFile(configs, errLog)

      'Create the input file with new config data
      CreateAlternativeInputFile(errLog)

      ' Errors from copying work files, writing the design file and writing the alternate input
      ' file are collected first and checked together, so one call reports every preparation
      ' problem.
      If errLog.HasErrors Then Return MakePair(errLog, eUpgs)

      Dim jobReq As New EPCRemoteDLL.JobRequest

      'Add the files to copy
      For Each fName As String In myCopyFiles
        ' Each file is named by its bare file name in the job folder, which is why TestFileToCopy
        ' flags bare-name collisions.
        Dim inFName As String = IO.Path.GetFileName(ResolveEnvironmentVariables(fName))
        jobReq.AddInputFile(inFName, inFName)
      Next
      'Add the new files with config data.
      Dim altIFileName As String = ResolveEnvironmentVariables(_altIFileName)
      Dim tFName As String = IO.Path.GetFileName(altIFileName)
      ' The per-trial token goes before the last dot, so "input.xml" becomes "input<TRIAL>.xml".
      ' The name needs a dot: without one, LastIndexOf returns -1 and Insert throws.
      ' TestAlternateFileName ensures this for the alternate file, and the design file name must
      ' carry an extension too.
      Dim newAltInName As String = tFName.Insert(tFName.LastIndexOf("."c), "<TRIAL>")
      jobReq.AddInputFile(tFName, newAltInName)
      Dim tDName As String = IO.Path.GetFileName(ResolveEnvironmentVariables(_desFileName))
      Dim newDesInName As String = tDName.Insert(tDName.LastIndexOf("."c), "<TRIAL>")
      jobReq.AddInputFile(tDName, newDesInName)

      'Add 1 file copy command to the trial commands for each direct assembly and then another copy command for the driver file
      For Each daPath As String In DirectAssemblies
        Dim resDAPath As String = ResolveEnvironmentVariables(daPath)
        Dim inFName As String = IO.Path.GetFileName(resDAPath)
        jobReq.AddInputFile(inFName, inFName)
      Next
      Dim edPath As String = ResolveEnvironmentVariables(IndirectEvaluationDriver)
      ' The indirect driver is optional, and an empty resolved path adds no input.
      If Not String.IsNullOrEmpty(edPath) Then
        Dim inFName As String = IO.Path.GetFileName(edPath)
        jobReq.AddInputFile(inFName, inFName)
      End If

      'Define the job
      Dim fullPath As String = FullJobPath
      ' Trailing separators are trimmed so the command gets the path in one form;
      ' "D:\lsc\jobs\run1\" becomes "D:\lsc\jobs\run1".
      Dim fPathRStrip As String = fullPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)

      'copy in the new input file where it needs to be to be read in. 
      jobReq.AddCommandTrial($"SimpleSearchReplace.exe ""<PATH>\{newAltInName}"" ""{fPathRStrip}"" ""<PATH>""")

      'execute file to read and set the input data and then the design file and then execute the model
      jobReq.AddCommandTrial($"TMO-SM-Cl.exe ""<PATH>\{newAltInName}"" /cfile:""<PATH>\{newDesInName}"" /ofile:""<PATH>\eval_<TRIAL>_out.tbf"" /mode:BatchEvaluation /index:<TRIAL> /inputcheck:-")

      'Copy back with model run results plus any other files specified
      Dim cBackStr As String = $"FileDeleter.exe ""<PATH>"" ""eval_<TRIAL>_out.tbf"""
      ' Each copy-back name is appended as its own quoted argument after the results file, so
      ' names with spaces stay whole. With no copy-back files, only the results file is named.
      For Each cbFile As String In myCopyBackFiles
        cBackStr &= $" ""{cbFile}"""
      Next
      jobReq.AddCommandTrial(cBackStr)

      ' The job is named by the stored relative folder, and the tag carries callNum so concurrent
      ' evaluations from this evaluator differ.
      jobReq.Name = _jobFolder
      jobReq.Tag = $"TMO Evaluation {callNum}"
      jobReq.Type = "TMOv1.2"
      ' There is one trial per configuration, and the output of trial i is later read back into
      ' configs(i - 1).
      jobReq.NumberOfTrials = configs.Count
      jobReq.Priority = 0

      'Submit the job for processing
      Dim submitOK As Boolean = _lscConn.SubmitJob(jobReq)
      ' A rejected submission returns before any waiting; the Finally block still adjusts the
      ' counters.
      If Not submitOK Then
        errLog.AddEntry(LogCategories.Error, "Failed to submit job to the LSC.")
        Return MakePair(errLog, eUpgs)
      End If

      'Wait until it's done
      _lscConn.WaitForJobComplete(250)

      'Copy back the files
      CopyAllFilesBack(errLog)

      'Attempt to read the results from the server section
      _lscConn.UpdateJobStatus()
      ' Job detail, status and header are read after UpdateJobStatus so they describe the finished
      ' job.
      Dim lscJob As EPCRemoteDLL.Job = _lscConn.JobDetail
      Dim jStatus As EPCRemoteDLL.eJobStatus = _lscConn.JobStatus
      Dim jHead As EPCRemoteDLL.JobHeader = _lscConn.JobHeader
      ' Canceled, failed and partly failed jobs are logged only as Information so that result
      ' collection below still runs. Any other status adds nothing.
      Select Case jStatus
        Case EPCRemoteDLL.eJobStatus.Canceled
          errLog.AddEntry(LogCategories.Information, $"The LSC job was canceled during execution.  Some or all of the results may be missing.  TMO will attempt to gather what results it can.  Missing results will be reported.  The job header indicates:{jHead.Message}")
        Case EPCRemoteDLL.eJobStatus.Failed
          errLog.AddEntry(LogCategories.Information, $"The LSC job did not complete successfully.  Some or all of the results may be missing.  TMO will attempt to gather what results it can.  Missing results will be reported.  The job report indicates:{Environment.NewLine}{GetJobDetails(lscJob)}")
        Case EPCRemoteDLL.eJobStatus.Complete
          If jHead.TrialFailed > 0 Then
            errLog.AddEntry(LogCategories.Information, $"{jHead.TrialFailed} evaluations failed.  The results of those trials will likely be missing.  TMO will attempt to gather what results it can.  Missing results will be reported.  The job report indicates:{Environment.NewLine}{GetJobDetails(lscJob)}")
          End If
      End Select

      'Parse the file into a solution set
      For i As Integer = 1 To configs.Count
        ' Trial i is read from a zero-padded name: "eval_001_out.tbf" for i = 1 and
        ' "eval_012_out.tbf" for i = 12.
        Dim filePath As String = IO.Path.Combine(fullPath, $"eval_{i.ToString("000")}_out.tbf")
        ' A missing file is logged and that configuration is left as it was.
        If Not IO.File.Exists(filePath) Then
          errLog.AddEntry(LogCategories.Information, $"No results could be found for evaluation #{i}.  {filePath} not found.")
        Else
          ' Each file has its own Try, so one unreadable result is logged and the remaining trials
          ' are still read.
          Try
            ' callNum - 1 is passed, so the first call on this evaluator passes 0.
            Dim eVals As IterationData = ReadResultsFile(filePath, errLog, callNum - 1)
            If eVals IsNot Nothing Then
              If eVals.Configurations.Count > 0 Then
                If eVals.Configurations.Count > 1 Then
                  errLog.AddEntry(LogCategories.Information, $"Unexpectedly encountered more than 1 solution ({eVals.Configurations.Count}) in the solution set for evaluation #{i}.  The first will be used and the remaining will be ignored.")
                End If
                ' Only the first configuration in the file is copied, by position, into configs(i
                ' - 1). A file with no configurations leaves its config unchanged.
                configs(i - 1).CopyAllData(eVals.Configurations(0))
                UpdateVisitationStats(configs(i - 1))
              End If
            End If
          Catch ex As Exception
            errLog.AddEntry(LogCategories.Information, $"The following exception of type {ex.GetType.FullName} was encountered while reading {filePath} for evaluation of trial #{i}:""{ExtractFullMessage(ex)}"". The results were not successfully obtained.")
          End Try
        End If
      Next

      'Remove the job folder
      _lscConn.DeleteJob()

    Finally

      'Decrement the count of evaluations
      DecrementEvaluationsInProgress(configs.Count)
      ' Every configuration is counted as complete, whether or not its results were read.
      IncrementEvaluationsComplete(configs.Count)

    End Try

    Return MakePair(errLog, eUpgs)

  End Function

  ''' <summary>
  ''' Builds a report of failed trials only. For each, it gives the ID, start time and error
  ''' message, then the error stream of each of its runs, one per line.
  ''' </summary>
  Private Function GetJobDetails(j As EPCRemoteDLL.Job) As String

    Dim sb As New StringBuilder
    For Each trial As EPCRemoteDLL.Trial In j.Trials
      If trial.Status <> EPCRemoteDLL.eTrialStatus.Failed Then Continue For

      sb.Append("Trial #").Append(trial.ID).Append(" Started ").Append(trial.TimeStarted).AppendLine(" Error:")
      sb.AppendLine(trial.ErrorMessage)
      For Each rd As EPCRemoteDLL.RunDetails In trial.RunDetails
        sb.AppendLine(rd.ErrorStream)
      Next

    Next

    Return sb.ToString

  End Function


  ''' <summary>
  ''' Checks if we are connected to the LSC server specified by <see cref="LSCConnectionString"/>
  ''' </summary>
  Public ReadOnly Property IsConnectedToServer As Boolean
    Get
      Return _lscConn.IsOnline
    End Get
  End Property
  ''' <summary>
  ''' Attempts to connect to the LSC specified with the current string
  ''' </summary>
  ''' <returns>current connection status</returns>
  Public Function ConnectToServer() As Boolean

    ' The status is read before and after connecting so the event fires only on a real change.
    Dim prevCS As Boolean = IsConnectedToServer

    Try
      ' Any exception from ServerConnect is swallowed, so a failed attempt shows only through the
      ' status read afterwards.
      _lscConn.ServerConnect(_lscConnStr)
    Catch ex As Exception
      'Do nothing...
    End Try

    Dim connStatus As Boolean = IsConnectedToServer

    If connStatus <> prevCS Then RaiseEvent ChangedServerConnection(Me, New ModifiedValueEventArgs(Of Boolean)(prevCS, connStatus))

    Return connStatus

  End Function

  Public Overrides Function ComputeAllResponses(sosConfig As SOSUpgradeConfiguration, Optional errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
    ' A single configuration is wrapped in a one-element list so it runs through the same job path
    ' as a batch.
    Dim configs As New List(Of SOSUpgradeConfiguration)(1)
    configs.Add(sosConfig)
    Return ComputeAllResponses(configs, errLog)
  End Function

  Public Overrides Sub ClearCaches()
    ' The base caches are cleared first, then this evaluator's own.
    MyBase.ClearCaches()

    _dsMap = Nothing
    _altInputFile = String.Empty
    ' Every path held in _loadedAssms is removed from the copy list before the map is cleared, so
    ' those paths leave FilesToCopy together with the cache.
    For Each f As String In _loadedAssms.Values
      myCopyFiles.Remove(f)
    Next
    _loadedAssms.Clear()

  End Sub

#End Region 'Evaluation

End Class
