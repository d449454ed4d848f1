Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Imports System.IO

Partial Public Class LSCModelEvaluator
  Inherits BasicModelEvaluator

#Region " EVALUATOR USABILITY VERIFICATION METHODS "

  ''' <summary>
  ''' verifies that this LSC evaluator is configured so that it can be used.
  ''' </summary>
  ''' <param name="errLog"> optional logging object </param>
  ''' <returns> the logging object into which problems are logged </returns>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Base checks run first and may supply the log; every check below writes into that same log
    ' and none stops the rest, so one call reports all configuration problems together.
    errLog = MyBase.VerifyUsability(errLog)

    CheckDesignFileName(errLog)
    CheckLSCConnectionString(errLog)
    CheckAlternateFileName(errLog)
    CheckJobFolder(errLog)
    CheckAutoDetectDependencies(errLog)
    CheckIsOnlineWithServer(errLog)
    CheckCopyBackFolder(errLog)
    TestAllFilesToCopy(errLog)
    TestAllFilesToCopyBack(errLog)

    Return errLog
  End Function
#End Region

#Region " EQUALITY TESTING "
  ''' <summary>
  ''' tests whether this evaluator is equal to the object provided.
  ''' </summary>
  ''' <param name="obj"> object to test against </param>
  ''' <returns> True if the object is equal to this LSC evaluator </returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim other As LSCModelEvaluator = TryCast(obj, LSCModelEvaluator)
    If other Is Nothing Then Return False

    Return Me = other
  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False

    Dim LSCEvaluator As LSCModelEvaluator = TryCast(other, LSCModelEvaluator)
    If LSCEvaluator Is Nothing Then Return False

    ' This field list is repeated in NonGUIDEquals, the = operator, Serialize and Deserialize; a
    ' new persisted field has to be added to all of them or equality and saved state fall out of
    ' step.
    If Me._desFileName <> LSCEvaluator._desFileName OrElse
       Me._altIFileName <> LSCEvaluator._altIFileName OrElse
       Me._autoDetDeps <> LSCEvaluator._autoDetDeps OrElse
       Me._lscConnStr <> LSCEvaluator._lscConnStr OrElse
       Me._jobFolder <> LSCEvaluator._jobFolder OrElse
       Me._copyBackFolder <> LSCEvaluator._copyBackFolder Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(myCopyBackFiles,
                                                         LSCEvaluator.myCopyBackFiles) Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(myCopyFiles, LSCEvaluator.myCopyFiles) Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Differs from the IEntity Equals only in the base call; the LSC-specific fields are compared
  ''' the same way in both.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False

    Dim LSCEvaluator As LSCModelEvaluator = TryCast(other, LSCModelEvaluator)
    If LSCEvaluator Is Nothing Then Return False

    If Me._desFileName <> LSCEvaluator._desFileName OrElse
       Me._altIFileName <> LSCEvaluator._altIFileName OrElse
       Me._autoDetDeps <> LSCEvaluator._autoDetDeps OrElse
       Me._lscConnStr <> LSCEvaluator._lscConnStr OrElse
       Me._jobFolder <> LSCEvaluator._jobFolder OrElse
       Me._copyBackFolder <> LSCEvaluator._copyBackFolder Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(myCopyBackFiles,
                                                         LSCEvaluator.myCopyBackFiles) Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(myCopyFiles, LSCEvaluator.myCopyFiles) Then Return False

    Return True
  End Function
#End Region

  ''' <summary>
  ''' The casts select the Evaluator-level operator for the inherited state; comparing o1 = o2
  ''' uncast here would call this operator again without end.
  ''' </summary>
  Public Shared Operator =(o1 As LSCModelEvaluator, o2 As LSCModelEvaluator) As Boolean
    If o1 Is o2 Then Return True
    If Not (CType(o1, Evaluator) = CType(o2, Evaluator)) Then Return False

    If o1._desFileName <> o2._desFileName OrElse
       o1._altIFileName <> o2._altIFileName OrElse
       o1._autoDetDeps <> o2._autoDetDeps OrElse
       o1._lscConnStr <> o2._lscConnStr OrElse
       o1._jobFolder <> o2._jobFolder OrElse
       o1._copyBackFolder <> o2._copyBackFolder Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(o1.myCopyBackFiles, o2.myCopyBackFiles) Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(o1.myCopyFiles, o2.myCopyFiles) Then Return False

    Return True
  End Operator

  Public Shared Operator <>(o1 As LSCModelEvaluator, o2 As LSCModelEvaluator) As Boolean
    ' Comparison binds tighter than Not in Visual Basic, so this reads Not (o1 = o2).
    Return Not o1 = o2
  End Operator

#Region " SERIALIZABLE INTERFACE "
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddString("DesignFileName", _desFileName)
    into.AddString("LSCConnectionString", _lscConnStr)
    into.AddString("AlternateFileName", _altIFileName)
    into.AddString("JobFolder", _jobFolder)
    into.AddString("CopyBackFolder", _copyBackFolder)
    into.AddBoolean("AutoDetectDependencies", _autoDetDeps)

    ' Empty copy lists are left out of the archive; Deserialize falls back to an empty list for a
    ' missing entry, so empty and absent load the same.
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myCopyFiles) Then
      into.AddObject("CopyFiles", New Common.Collections.List(Of String)(myCopyFiles))
    End If

    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myCopyBackFiles) Then
      into.AddObject("CopyBackFiles", New Common.Collections.List(Of String)(myCopyBackFiles))
    End If

    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Clear first so entries held before loading do not survive alongside the loaded ones.
    myCopyFiles.Clear()
    myCopyBackFiles.Clear()

    Dim copyFiles =
          Common.Serialization.UtilFuncs.ExtractObject(Of IEnumerable(Of String))(from, "CopyFiles", New Common.Collections.List(Of String)(0), Nothing,
                                                             "LSC Model Evaluator", "An Empty List")
    Common.Collections.UtilFuncs.CopyTo(Of String, ObservableBindingListWithUndo(Of String))(copyFiles, myCopyFiles)

    Dim copyBackFiles =
          Common.Serialization.UtilFuncs.ExtractObject(Of IEnumerable(Of String))(from, "CopyBackFiles", New Common.Collections.List(Of String)(0), Nothing,
                                                             "LSC Model Evaluator", "An Empty List")

    Common.Collections.UtilFuncs.CopyTo(Of String, ObservableBindingListWithUndo(Of String))(copyBackFiles, myCopyBackFiles)

    _desFileName = Common.Serialization.UtilFuncs.ExtractString(from, "DesignFileName", String.Empty, errLog, StringID, "")
    _lscConnStr = Common.Serialization.UtilFuncs.ExtractString(from, "LSCConnectionString", "tcp://lsc" & ":" & "50051/EPCServer",
                                          errLog, StringID, "")
    ' Must stay after _lscConnStr is read; called earlier, it would use whatever connection string
    ' the object held before loading.
    ConnectToServer() 'LSC specific, connects to remote server.
    _altIFileName = Common.Serialization.UtilFuncs.ExtractString(from, "AlternateFileName", String.Empty, errLog, StringID, "")
    _jobFolder = Common.Serialization.UtilFuncs.ExtractString(from, "JobFolder", String.Empty, errLog, StringID, "")
    _copyBackFolder = Common.Serialization.UtilFuncs.ExtractString(from, "CopyBackFolder", String.Empty, errLog, StringID, "")
    _autoDetDeps = Common.Serialization.UtilFuncs.ExtractBoolean(from, "AutoDetectDependencies", True, errLog, StringID, "")

    ' LSC evaluators are kept batch-only, so a stored False is logged as routine status and
    ' overwritten instead of failing the load.
    If Not IsBatchEvaluator Then
      errLog.AddEntry(LogCategories.Information,
                "The loaded batch status for the " & TypeName &
                " was False.  The LSC evaluators must be batch evaluators. The value is being reset to True.", Nothing)
      ResetIsBatchEvaluator(True)
    End If

    ' DetectDependentAssemblies reads DirectAssemblies and IndirectEvaluationDriver, so it stays
    ' after MyBase.Deserialize. It does nothing if assemblies were already loaded.
    If _autoDetDeps Then DetectDependentAssemblies(errLog)

    Return errLog
  End Function

#End Region

#Region " IEVALUATOR WORK FILE COPY IN/OUT METHODS "
  ''' <summary>
  ''' Creates the design file based on the passed SOSUpgrade configurations
  ''' </summary>
  ''' <param name="configs"> </param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Protected Overridable Function CreateDesignFile(configs As IEnumerable(Of SOSUpgradeConfiguration),
                                                  Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The job folder must already exist (see CreateJobFolder); if it does not, opening the writer
    ' throws and the exception is logged below rather than raised.
    Dim dPath As String = Path.Combine(FullJobPath, _desFileName)
    Try
      'get rid of anything existing at the file location.
      Try
        ' A failed delete is ignored here; if the file is locked, opening the writer below fails
        ' and that is what gets logged.
        File.Delete(dPath)
      Catch
      End Try

      ' set up to write the design file
      Dim outStrm As StreamWriter = New StreamWriter(dPath)

      ' Line breaks go before every line except the first, so the file has no trailing newline.
      ' Two configurations numbered 7 and 8 with values 0, 2.5 and 1, 3 give "7: 0,2.5" then "8:
      ' 1,3".
      Dim allItemsFirst As Boolean = True  ' keeps track of when to write a line break at the beginning
      ' of each line

      ' generate dsMap if it has not already been created
      If _dsMap Is Nothing Then _dsMap = ModelConfigurationFormulator.MapDesignSpace(myModel)

      ' for each model configuration write out its parameter-values along with the
      ' associated Evaluation-Number.
      Dim config As SOSUpgradeConfiguration
      For Each config In configs

        ' Numbers are taken one per configuration in iteration order and are consumed even if
        ' writing fails later. The same number is stored on the configuration and written as the
        ' line prefix, which ties each line to its configuration.
        Dim outEvalNum As Integer = IncrementEvaluationNumber(1)

        config.EvaluationNumber = outEvalNum

        '(9.20.2005.2) [from .1] The second index on ModelUpgradeConfigs should not be Me.Model.
        '     The typing of a Design GenerationAlgorithm indicates that it operates on configurations of
        '     a Model derived from BasicModel. This Model may or may not be the same as Me.myModel, the
        '     BasicModel of the LSC (or any) Evaluator.

        '(9.20.2005.1) The second index on ModelUpgradeConfigs should not be Me.myModel.
        '     see the associated set of comments in BasicModelEvaluator.CreateObservations().
        '     This is an issue in how data is transferred generally, and is being ignored for the moment.
        '       In part: there is nothing to distinguish Responses and Configurations from different
        '                models from one another.  This would be useful also for LineupModels and other
        '                quasi-considered simulation model possibilities.

        Dim uConfig As ModelUpgradeConfiguration

        ' The upgrade configuration is looked up by this evaluator's own model.
        uConfig = config.ModelUpgradeConfigs(myModel)

        '[from 2.18.2005.2] no longer call the yearlyVariationMap here, it may not be applicable.
        '    could be a LineupModel in a STARS SOS.
        '    also dsmap contains need to know info that cannot be written to a file in a usable manner.

        Dim valueList As Common.Collections.IList(Of Double) =
        ModelConfigurationFormulator.GetUpgradeList(uConfig, _dsMap, myModel.EnumerateTimeframe())

        'write out the run number and all the variables and their values on the line
        If Not allItemsFirst Then outStrm.WriteLine()

        outStrm.Write(outEvalNum.ToString)
        outStrm.Write(": ")

        ' All values but the last get a trailing comma; the last is written alone below. An empty
        ' value list makes the index below -1, which throws, and the outer handler logs it; no
        ' further configurations are written.
        For ind As Integer = 0 To valueList.Count - 2

          outStrm.Write(valueList(ind))
          outStrm.Write(","c)

        Next

        outStrm.Write(valueList(valueList.Count - 1))
        allItemsFirst = False
      Next

      ' close the stream and the file
      outStrm.Flush()
      outStrm.Close()

    Catch ex As Exception
      ' Errors leave this method only through the log, so callers must check errLog after the
      ' call.
      errLog.AddEntry(LogCategories.Error,
                "Exception of type " & ex.GetType().FullName & " caught while creating the design file """ & dPath &
                """ reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex) & """.")
    End Try

    Return errLog
  End Function

  ''' <summary>
  ''' Every file is copied flat into the job folder under its file name alone, after environment
  ''' variables are resolved, so two sources with the same file name target the same job-folder
  ''' path. These targets must match the paths rewritten in CreateAlternativeInputFile.
  ''' </summary>
  Protected Overridable Function CopyAllWorkFiles(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Dim designSpaceFile As String

    'Copy all files necessary to run the LSC files to the job folder
    'these include all dynamically linked assemblies needed to run the evaluator, the LSC input file
    'and the normal job files.

    'copy all direct assemblies
    For Each file As String In DirectAssemblies
      Dim actFile As String = ResolveEnvironmentVariables(file)
      'copy to the job folder
      Dim jFileName As String = Path.Combine(FullJobPath, Path.GetFileName(actFile))
      DoFileCopy(actFile, jFileName, errLog)
    Next

    'copy all extra copy files
    For Each file As String In myCopyFiles
      Dim actFile As String = ResolveEnvironmentVariables(file)
      'copy to the job folder
      Dim jFileName As String = Path.Combine(FullJobPath, Path.GetFileName(actFile))
      DoFileCopy(actFile, jFileName, errLog)
    Next

    ' An empty driver setting means there is no driver file to copy.
    designSpaceFile = ResolveEnvironmentVariables(IndirectEvaluationDriver)

    If Not String.IsNullOrEmpty(designSpaceFile) Then
      DoFileCopy(designSpaceFile, Path.Combine(FullJobPath, Path.GetFileName(designSpaceFile)))
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Copies only the listed file names from the job folder; nothing else produced there comes back.
  ''' </summary>
  Protected Overridable Function CopyAllFilesBack(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    'Copy all files back from the job folder

    'get the folder at which all files should be copied back to.
    Dim copyBackFldr As String = ResolveEnvironmentVariables(CopyBackFolder)
    Dim jobFldr As String = FullJobPath

    ' CreateDirectory also creates missing parent folders; exceptions from it are not caught here
    ' and reach the caller.
    If Not Directory.Exists(copyBackFldr) Then Directory.CreateDirectory(copyBackFldr)
    For Each file As String In myCopyBackFiles
      DoFileCopy(jobFldr, file, copyBackFldr, errLog)
    Next

    Return errLog
  End Function
#End Region

#Region " DIRECT EVALUATOR FOLDER "

  Protected Overridable Function DetectDependentAssemblies(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Any already loaded assembly ends the method, so repeated calls, such as one per Deserialize,
    ' do not load again; later edits to DirectAssemblies are not picked up this way.
    If _loadedAssms.Count > 0 Then Return errLog

    For Each file As String In DirectAssemblies
      LoadAssemblyFiles(file, errLog)
    Next

    'IndirectEvaluationDriver could refer to an executable itself, in such cases check to make sure
    'that the extension is .exe and if so add this to the assembly files
    Dim indirectDriverExe As String = ResolveEnvironmentVariables(IndirectEvaluationDriver)
    ' Only a driver ending in ".exe" is loaded as an assembly; other driver files are only copied
    ' by CopyAllWorkFiles.
    If Not String.IsNullOrEmpty(indirectDriverExe) AndAlso
       Path.GetExtension(indirectDriverExe) = ".exe" Then
      LoadAssemblyFiles(indirectDriverExe, errLog)
    End If

    Return errLog
  End Function
#End Region

#Region " AVAILABLE ACTIONS "

  ''' <summary>
  '''   A property ('get' only) that returns the full path to the job files, 
  '''   i.e. the combination of this evaluator's JobFolderPath and JobFolder values.
  ''' </summary>
  Protected ReadOnly Property FullJobPath As String
    Get
      ' Path.Combine drops JobFolderPath when _jobFolder is rooted: "C:\jobs" with "run1" gives
      ' "C:\jobs\run1", but with "D:\run1" gives "D:\run1". An empty _jobFolder yields
      ' JobFolderPath itself.
      Return Path.Combine(JobFolderPath, _jobFolder)
    End Get
  End Property

  Protected Overridable Function CreateJobFolder(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    'Determine if the folder exists. if it does not create it.
    ' It appears that now things get copied directly to the network job folder.
    'Future extensions are to run LSC within analysis based environments and to
    '  consider running LSC through SAM/TIM.  It would, for such consideration,
    '  be useful to have the ability to reconfigure the LSC interface as
    '  Copy To a job folder via SAM/TIM and work Copy Ins and Outs.
    Dim jobPath As String = FullJobPath
    Dim exists As Boolean = Directory.Exists(jobPath)

    If Not exists Then
      Try
        ' Creates every missing level of the path. A failure is logged, not thrown, so later steps
        ' that write into the folder fail on their own.
        Directory.CreateDirectory(jobPath)
      Catch ex As Exception
        errLog.AddEntry(LogCategories.Error,
                  "Unable to create some part of job folder """ & jobPath & """.")
      End Try
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Lazy evaluation invokes this routine before the first evaluation.  It is not designed to be
  ''' invoked multiple times.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Protected Overridable Function CreateAlternativeInputFile(Optional errLog As Log = Nothing) As Log
    ' The last step sets _altInputFile to _altIFileName, so repeat calls return at the check below
    ' until _altIFileName changes.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' does not create the alternate input file if it is already equal to itself( i.e. 
    ' a file is not needed, presumably because it is set up by the solver or driver).
    If _altInputFile = _altIFileName Then Return errLog

    'INSTANCE is aware of the active Evaluator.
    Dim driver As TMODriver = TMODriver.INSTANCE
    Dim theSolver As SolverInterface = driver.Solver
    ' The evaluator is taken from the solver of the shared driver instance, not from Me. Anything
    ' other than an LSCModelEvaluator there stops the method with ApplicationError before the
    ' driver is changed.
    Dim thisEvaluator As LSCModelEvaluator = TryCast(theSolver.Evaluator, LSCModelEvaluator)

    If thisEvaluator Is Nothing Then _
            Throw New ApplicationError("An attempt was made to create the alternative input file for an " &
                                         "LSC Model Evaluator and the detected type of the Evaluator in the driver " &
                                         "solver is """ & theSolver.Evaluator.GetType().Name &
                                         """. An LSC Model Evaluator was expected.")

    'Create a duplicate version of the driver with its evaluator disconnected, so it can be written.
    '    
    ' Temporarily create a limited writable model and use it to write the input file
    '  When we create this version with isBatchEval set to False, we make sure that the 
    '  operational version of the object, which is in charge of distribution of what is needed,
    '  always has the isBatchEval property equal to True (unless explicitly reset by the user). 
    '  This is a stop-gap measure to prevent modeling and configuration errors from preventing 
    '  implicit batch solves, i.e. lazy evaluation and optimization.
    Dim appVersion As Version = My.Application.Info.Version
    Dim tmpEvaluator As BasicModelEvaluator

    tmpEvaluator = New BasicModelEvaluator(thisEvaluator, True) ' we resolve references in the next line.
    tmpEvaluator.ResolveAllReferences()
    ' The flag is set on the temporary copy only, so the written input describes a non-batch
    ' evaluator while the live evaluator keeps its own setting.
    tmpEvaluator.IsBatchEvaluator = False 'for an LSC evaluator
    ' prevent identifier conflicts.
    tmpEvaluator.StringID = EachWordUpper(tmpEvaluator.TypeName)

    'create a solver that has the single evaluator that we have created.
    Dim tmpSolver As ManualModelSolver = New ManualModelSolver(tmpEvaluator.Model)

    ' The temporary solver takes the live solver's fitness assessor and response groups so the
    ' written input carries them.
    tmpSolver.FitnessAssessor = theSolver.FitnessAssessor
    tmpSolver.Evaluator = tmpEvaluator
    tmpSolver.CopyResponseGroups(theSolver)

    'copy all assemblies to the job folder and change the locations in the tmpSolver and tmpEvaluator
    'THIS ARE REQUIRED TO DO THE LSC VERIFICATION RUN
    Dim lscDriver As String = ResolveEnvironmentVariables(tmpEvaluator.IndirectEvaluationDriver)
    If Not String.IsNullOrEmpty(lscDriver) Then
      ' This path and the assembly paths below must equal the targets CopyAllWorkFiles copies to,
      ' which is the job folder plus the file name only. For example "%TOOLS%\bin\drv.exe" becomes
      ' FullJobPath\drv.exe.
      tmpEvaluator.IndirectEvaluationDriver = Path.Combine(FullJobPath, Path.GetFileName(lscDriver))
    End If

    'cache the details on the direct files.
    Dim allAssmlies As Common.Collections.List(Of String) = New Common.Collections.List(Of String)(
                                                                    tmpEvaluator.DirectAssemblies
                                                                  )
    Dim allEvaluators As Common.Collections.Dictionary(Of String, Common.Collections.List(Of Type)) =
    New Common.Collections.Dictionary(Of String, Common.Collections.List(Of System.Type))(allAssmlies.Count)
    Dim allResponseFunc As Common.Collections.List(Of ResponseFunction) =
          New Common.Collections.List(Of ResponseFunction)(tmpEvaluator.GetAllDirectResponseFunctions())
    Dim allDirectAssms As Common.Databinding.UIDDictionary(Of ResponseFunction, String) =
      New UIDDictionary(Of ResponseFunction, String)(allResponseFunc.Count)
    Dim allDirectTypes As Common.Databinding.UIDDictionary(Of ResponseFunction, Type) =
      New UIDDictionary(Of ResponseFunction, Type)(allResponseFunc.Count)

    ' Assembly and evaluator type per response function are captured before any path is rewritten,
    ' so the resolved original file names are available for the rewrite.
    For Each respFunc As ResponseFunction In allResponseFunc
      allDirectAssms(respFunc) = ResolveEnvironmentVariables(tmpEvaluator.DirectAssembly(respFunc))
      allDirectTypes(respFunc) = tmpEvaluator.DirectEvaluator(respFunc)
    Next

    For Each assmbly As String In allAssmlies
      Dim dirEvalTypes As Common.Collections.List(Of Type) = New Common.Collections.List(Of System.Type)(tmpEvaluator.DirectEvaluatorClasses(assmbly))
      allEvaluators.Add(assmbly, dirEvalTypes)
    Next

    ' Rewrites the assembly list entries of the temporary evaluator in place.
    For i As Integer = 0 To tmpEvaluator.DirectAssemblies().Count - 1
      Dim instanceFileName As String = ResolveEnvironmentVariables(tmpEvaluator.DirectAssemblies()(i))
      tmpEvaluator.DirectAssemblies()(i) = Path.Combine(FullJobPath, Path.GetFileName(instanceFileName))
    Next

    For Each pair As KeyValuePair(Of ResponseFunction, String) In allDirectAssms
      Dim instanceFileName As String = ResolveEnvironmentVariables(pair.Value)
      tmpEvaluator.DirectAssembly(pair.Key) = Path.Combine(FullJobPath, Path.GetFileName(instanceFileName))
    Next
    For Each pair As KeyValuePair(Of ResponseFunction, Type) In allDirectTypes
      ' Evaluator types are written back after the assembly paths change, so each response
      ' function ends with the type it had before the rewrite.
      tmpEvaluator.DirectEvaluator(pair.Key) = pair.Value
    Next

    'add the new solver to the driver
    driver.Solver = tmpSolver
    Try
      'now serialize the driver and throw away the tmpSolver.
      Dim simpleName As String = ResolveEnvironmentVariables(_altIFileName)
      ' The alternative input file sits in the job folder; its name is resolved for environment
      ' variables first.
      Dim alternativeFile As String = Path.Combine(FullJobPath, simpleName)

      ' The serializer is chosen from the file name's extension.
      Dim serializer As ISerializer = SerializerUtils.FindSerializer("OPEN INPUT", Path.GetExtension(simpleName), alternativeFile)

      ' The whole shared driver is saved while it holds the temporary solver, so the archive
      ' describes the single temporary evaluator.
      errLog.Merge({serializer.Save("INPUT", driver, appVersion)})
    Finally
      ' Runs even when no serializer fits or the save throws; until this line every user of the
      ' shared driver sees the temporary solver.
      driver.Solver = theSolver  'replace the old solver in the driver.
    End Try
    ' Marks the file as written for the check at the top of this method.
    _altInputFile = _altIFileName
    Return errLog
  End Function

#End Region

#Region " RETURN VALUE INTERPRETATION PROPERTY "

  ''' <summary>The messages of the known return codes of the evaluation run (0 alone is known here).</summary>
  Private Shared ReadOnly TMO_RET_CODES As New Dictionary(Of Integer, String) From {{0, "The evaluation completed successfully."}}

  ''' <summary>
  ''' Define a Dictionary that is able to interpret a return value as a useful string
  ''' </summary>
  ''' <value>string returned</value>
  '''<remarks>Uses the TMO_RET_CODES dictionary. </remarks>
  Protected Shared ReadOnly Property TMOReturnMsg(errCode As Integer) As String
    Get
      Dim message As String = String.Empty
      ' Unknown codes never yield Nothing: a code 42 missing from TMO_RET_CODES returns "Unknown
      ' error code 42".
      If Not TMO_RET_CODES.TryGetValue(errCode, message) Then
        Return "Unknown error code " & errCode
      Else
        Return message
      End If
    End Get
  End Property

#End Region

#Region " AddingCopyFile, AddedCopyFile, AddCopyFileCanceled Event Trappers "

  ' Links related events from the ObservableBindingListWithUndo to the LSC Evaluator event raiser.
  '    code is not generated for empty event trapper methods.

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_AddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyFiles.AddingItem
    ' AddingCopyFileEvent is the hidden delegate of the AddingCopyFile event; with no subscribers,
    ' Context is left unset and nothing is raised.
    If AddingCopyFileEvent Is Nothing Then Return
    args.Context = "Addition of file to copy """ & args.Item & """ to LSC Evaluator"
    RaiseEvent AddingCopyFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyFiles.AfterAddingItem
    RaiseEvent AfterAddingCopyFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_AddedItem(sender As Object, args As ModifiedListEventArgs(Of String)) _
  Handles myCopyFiles.AddedItem
    ' Raised before the undo check so bound views refresh even when no undo record is kept.
    RaisePropertyChanged("FilesToCopy")

    ' When ResolveUndoPack returns no pack, the insert is not recorded and AddedCopyFile is not
    ' raised.
    Dim uPack As IUndoPack = ResolveUndoPack(myCopyFiles, AddedCopyFileEvent)
    If uPack Is Nothing Then Return

    uPack.Add(New UndoableListInsert(Of String)(myCopyFiles,
                                                 args.Item, args.Index,
                                                 "Add file to copy to LSC Evaluator."))
    RaiseEvent AddedCopyFile(Me, New ModifiedListWithUndoEventArgs(Of String)(args, uPack))
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of String)) _
    Handles myCopyFiles.AddItemCanceled
    RaiseEvent AddCopyFileCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyFiles.RemovingItem
    If RemovingCopyFileEvent Is Nothing Then Return
    args.Context = "Removal of file to copy """ & args.Item & _
                  """ from LSC Evaluator."
    RaiseEvent RemovingCopyFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyFiles.AfterRemovingItem
    RaiseEvent AfterRemovingCopyFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of String)) _
    Handles myCopyFiles.RemovedItem
    RaisePropertyChanged("FilesToCopy")

    Dim uPack As IUndoPack
    uPack = myCopyFiles.LastUndoPack

    ' Removals reuse a last undo pack that collects siblings, so several removals undo together.
    ' Otherwise a new collecting pack is made and nested in the existing pack if there is one.
    ' With no such pack and no RemovedCopyFile subscribers, the removal is not recorded.
    If uPack Is Nothing OrElse uPack.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
      If RemovedCopyFileEvent Is Nothing Then Return
      Dim newPack As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
      If uPack IsNot Nothing Then uPack.Add(newPack)
      uPack = newPack
    End If

    uPack.Add(New CheckedUndoableListRemove(Of String)(myCopyFiles,
                                                         args.Item, args.Index,
                                                         "Remove file to copy " &
                                                         args.Item & " from LSC Evaluator."))
    RaiseEvent RemovedCopyFile(Me, New ModifiedListWithUndoEventArgs(Of String)(args, uPack))
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyFiles_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of String)) _
    Handles myCopyFiles.RemoveItemCanceled
    RaiseEvent RemoveCopyFileCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Returns a string that identifies the new copy-file entry,
  ''' showing that no file has been selected
  ''' </summary>
  ''' <param name="forList"> the CopyFiles property List that will contain the new entry</param>
  ''' <param name="item">returns the new file entry to add to forList</param>
  ''' <remarks>Implements the CreateNewItem events of ObservableBindingListWithUndo.</remarks>
  Private Sub myCopyFiles_CreateNewItem(forList As Object, ByRef item As String) _
    Handles myCopyFiles.CreateNewItem
    ' An empty string marks an entry with no file chosen yet.
    item = String.Empty
  End Sub
#End Region

#Region " AddingCopyBackFile, AddedCopyBackFile, AddCopyBackFileCanceled Event Trappers "

  ' Links related events from the ObservableBindingListWithUndo to the LSC Evaluator event raiser.
  '    code is not generated for empty event trapper methods.

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_AddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyBackFiles.AddingItem
    ' Same pattern as the copy-file handlers: Context is set and the event raised only when
    ' someone subscribes.
    If AddingCopyBackFileEvent Is Nothing Then Return
    args.Context = "Addition of file to copy back """ & args.Item & """ to LSC Evaluator"
    RaiseEvent AddingCopyBackFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyBackFiles.AfterAddingItem
    RaiseEvent AfterAddingCopyBackFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_AddedItem(sender As Object, args As ModifiedListEventArgs(Of String)) _
    Handles myCopyBackFiles.AddedItem
    ' Same order as for copy files: the property change first, then the insert is recorded only
    ' when ResolveUndoPack returns a pack.
    RaisePropertyChanged("FilesToCopyBack")

    Dim uPack As IUndoPack = ResolveUndoPack(myCopyBackFiles, AddedCopyBackFileEvent)
    If uPack Is Nothing Then Return

    uPack.Add(New UndoableListInsert(Of String)(myCopyBackFiles,
                                                 args.Item, args.Index,
                                                 "Add file to copy back to LSC Evaluator."))
    RaiseEvent AddedCopyBackFile(Me, New ModifiedListWithUndoEventArgs(Of String)(args, uPack))
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_AddItemCanceled(sender As Object,
                                                args As ModifyListCanceledEventArgs(Of String)) _
    Handles myCopyBackFiles.AddItemCanceled
    RaiseEvent AddCopyBackFileCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyBackFiles.RemovingItem
    If RemovingCopyBackFileEvent Is Nothing Then Return
    args.Context = "Removal of file to copy back """ & args.Item & _
                  """ from LSC Evaluator."
    RaiseEvent RemovingCopyBackFile(Me, args)
  End Sub

  ''' <summary>
  ''' This method is invoked by the associated Framework object event.
  ''' </summary>
  ''' <param name="sender">the object raising the event</param>
  ''' <param name="args"> 
  '''    the event argument type is parameterized with the type of the items 
  '''    in the List.  The latter argument has the following elements:
  ''' <list type="bullet">
  '''   <item>ListObject: The list being modified and informed of the change</item>
  '''   <item>Item: The item being added to the list.</item>
  '''   <item>Index: The index of this item relative to other items in the collection (−1 if N/A)</item>
  '''   <item>Reason: The event specific reason for this change</item>
  '''   <item>EventArgs: The event args used to fill in the data for the original invocation.</item>
  ''' </list>
  ''' </param>
  Private Sub myCopyBackFiles_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) _
    Handles myCopyBackFiles.AfterRemovingItem
    RaiseEvent AfterRemovingCopyBackFile(Me, args)
  End Sub

#End Region

End Class
