Imports MDT.CL.ApplicationData
Imports CommandLine
Imports DRANONO
Imports MDT.PRM
Imports MDT.OPT
Imports System.IO

Imports Common.Logging
Imports Common.Events
Imports Common.Exceptions
Imports Common.Serialization

Namespace MDT.CL

''' <summary>
''' Filled by the command line parser from the attributes on each field. The input file is the
''' default argument and may be given without a switch.
''' </summary>
Public Class ApplicationData

#Region " INNER ENUM TYPES "

  ''' <summary>
  ''' Run assigns these values straight to Driver.AnalysisTypeEnum by their numeric value. Islanded
  ''' must stay 0 and Sizing 1, matching that enum, or the wrong analysis runs.
  ''' </summary>
  Public Enum SolverTypes As Integer
    Islanded
    Sizing
  End Enum

#End Region

#Region " FIELDS "

  <DefaultArgument(ArgumentType.Required, ShortName:="i", HelpText:="The file containing the model input.  The input file.")> _
  Public ifile As String

  <Argument(ArgumentType.Required, ShortName:="o", HelpText:="The file to which to write results.  The output file.")> _
  Public ofile As String

  ''' <summary>
  ''' Defaults to True; pass the switch with "-" to skip the usability check and code 4.
  ''' </summary>
  <Argument(ArgumentType.AtMostOnce, DefaultValue:=True, ShortName:="ic", HelpText:="Whether or not to check the input supplied in the file.  Only set this flag to false if you are certain that the input in the input file is complete, correct, and usable.")> _
  Public inputcheck As Boolean

  <Argument(ArgumentType.AtMostOnce, DefaultValue:=ApplicationData.SolverTypes.Islanded, ShortName:="s", HelpText:="The type of solver to apply to the input.")> _
  Public solver As SolverTypes

#End Region

#Region " CLASS DEFINITION "

#End Region

End Class

Public Class CommandLineApplication

#Region " INNER STRUCTURES "

  ''' <summary>
  ''' Collects command line parser errors as error entries in one log.
  ''' </summary>
  Private Class CommandLineLogLoader

#Region " PROPERTIES "

    Private _Log As Log
    Public ReadOnly Property Log() As Log
      Get
        Return Me._Log
      End Get
    End Property

#End Region

#Region " METHODS "

    'Given a command line error, adds an error entry to this logger's log.
    Public Sub LogError(ByVal msg As String)
      Log.AddEntry(LogCategories.Error, msg, Nothing)
    End Sub

#End Region

#Region " CTOR(S) "

    'Creates a new logger using the given log to which to add items.  If
    'the supplied log is Nothing, a new one is created.
    Public Sub New(Optional ByVal forLog As Log = Nothing)
      Me._Log = forLog
      If (Me.Log Is Nothing) Then
        Me._Log = New Log
      End If
    End Sub

#End Region

  End Class

#End Region

#Region " PROPERTIES "

  Private _ApplicationData As New ApplicationData
  Protected ReadOnly Property ApplicationData() As ApplicationData
    Get
      Return Me._ApplicationData
    End Get
  End Property

  ''' <summary>
  ''' The shared driver instance. All loads, runs and saves in this class act on that single object.
  ''' </summary>
  Private _Application As Driver = Driver.INSTANCE
  Protected ReadOnly Property Application() As Driver
    Get
      Return Me._Application
    End Get
  End Property

#End Region

#Region " MAIN "

  <STAThread()> _
  Public Shared Function Main(ByVal cmdArgs() As String) As Integer
    Try
      ' Must run before anything opens the specification database. Connection strings using
      ' |DataDirectory| resolve against the value set here.
      InitializeDB()
      Driver.INSTANCE.Interface = Driver.InterfaceEnum.COMMAND_LINE
      Dim thisApp As New CommandLineApplication
      Return thisApp.Run(cmdArgs)
    Catch e As Exception
      Console.Error.WriteLine( _
          vbCrLf _
        & "**An unhandled exception of type " & e.GetType().FullName & " was caught at the top level. " _
        & "Please contact the developer with this error.  Aborting." & vbCrLf & vbCrLf _
        & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, False) & vbCrLf & e.StackTrace)
      ' -1 is also the exit code for startup failures raised by KillFromStartup.
      Return -1
    End Try
  End Function

#End Region

#Region " METHODS "

  Public Function Run(ByVal cmdArgs() As String) As Integer

    'Handle a help request
    If (Me.HandleHelpRequest(cmdArgs)) Then
      ' A help request exits with 0 before parsing, so the required arguments need not be present.
      Return 0
    End If

    'Extract the command line parameter values that specify the desired behaviors of 
    'this application and report any errors.
    Dim errorLog As Log = Me.ExtractCommandLineInput(cmdArgs)
    If (errorLog.HasErrors) Then
      Console.Error.WriteLine( _
          vbCrLf _
        & "**The following fatal errors were detected in the supplied command line arguments." _
        & vbCrLf & vbCrLf _
        & errorLog.ToString() _
        & vbCrLf & vbCrLf)
      ' The usage and return codes go to the error stream, and version info is left out here.
      Me.PrintUsageInfo(Console.Error, cmdArgs, False, True, True)
      Return 2
    ElseIf (Not errorLog.IsEmpty) Then
      Console.WriteLine( _
          vbCrLf _
        & "**The following messages were reported while checking the supplied command line arguments. " _
        & vbCrLf & vbCrLf _
        & errorLog.ToString() _
        & vbCrLf & vbCrLf _
        & "These are non-fatal.  The application will continue.")
    End If

    'Now load the input file and report any errors.
    errorLog = Me.LoadInputFile()
    If (errorLog.HasErrors) Then
      Console.Error.WriteLine(vbCrLf _
                            & "**The following fatal errors were encountered " _
                            & "while loading from file """ & Me.ApplicationData.ifile & """" _
                            & vbCrLf & vbCrLf _
                            & errorLog.ToString())
      Return 3
    ElseIf (Not errorLog.IsEmpty) Then
      Console.WriteLine(vbCrLf _
                      & "**The following messages were reported while loading from file """ & Me.ApplicationData.ifile & """" _
                      & vbCrLf & vbCrLf _
                      & errorLog.ToString() _
                      & vbCrLf & vbCrLf _
                      & "These are non-fatal.  The application will continue.")
    End If

    'Use the solver that was requested on the command line.
    Me._solver = ApplicationData.solver

    'If we are supposed to check the input model, do so.
    If Me.ApplicationData.inputcheck Then

      'Go ahead and do the check, reporting any errors.
      Dim space As Numerics.BigInteger = Me.Application.Site.ComputeSizeOfSearchSpace()
      ' The second argument is True only when the search space holds more than one candidate. A
      ' space of 0 or 1 passes False.
      Dim inputCheckErrLog As Log = Me.Application.VerifyUsability(Me._solver, space > 1, Nothing)
      If (inputCheckErrLog.HasErrors) Then
        Console.Error.WriteLine(vbCrLf _
                              & "**The following fatal errors were encountered " _
                              & "while testing the input file data from file """ & Me.ApplicationData.ifile & """" _
                              & vbCrLf & vbCrLf _
                              & inputCheckErrLog.ToString())
        Return 4
      ElseIf (Not inputCheckErrLog.IsEmpty) Then
        Console.WriteLine(vbCrLf _
                        & "**The following messages were reported while testing the input file data from file """ & Me.ApplicationData.ifile & """" _
                        & vbCrLf & vbCrLf _
                        & inputCheckErrLog.ToString() _
                        & vbCrLf & vbCrLf _
                        & "These are non-fatal.  The application will continue.")
      End If
    End If

    'Execute according to the loaded input
    errorLog = Me.Execute()
    If (errorLog.HasErrors) Then
      Console.Error.WriteLine(vbCrLf _
                            & "**The following fatal errors were encountered " _
                            & "while executing the application " _
                            & vbCrLf & vbCrLf _
                            & errorLog.ToString())
      Return 5
    ElseIf (Not errorLog.IsEmpty) Then
      Console.WriteLine(vbCrLf _
                      & "**The following messages were reported while executing the application " _
                      & vbCrLf & vbCrLf _
                      & errorLog.ToString())
    End If

    Return 0

  End Function

  Protected Overridable Function HandleHelpRequest(ByVal cmdArgs() As String) As Boolean

    'If help was not requested nothing more to do.
    If Not Parser.ParseHelp(cmdArgs) Then
      Return False
    End If

    'If help was requested, print the usage info and return that it was printed
    Me.PrintUsageInfo(Console.Out, cmdArgs)
    Return True

  End Function

  Protected Overridable Sub PrintUsageInfo( _
      ByVal into As TextWriter, _
      Optional ByVal cmdArgs() As String = Nothing, _
      Optional ByVal writeVersion As Boolean = True, _
      Optional ByVal writeUsage As Boolean = True, _
      Optional ByVal writeReturnCodes As Boolean = True)

    ' One less than the window width, so the rule does not fill the whole line and wrap onto the
    ' next one.
    Dim consoleWidth As Integer = Parser.GetConsoleWindowWidth() - 1
    Dim hrule As String = New String("="c, consoleWidth)

    'If we are writing version information...
    If writeVersion Then
      Dim build As Date = Me.BuildDate
      Dim dispVers As String = _
          If(Not (build = [Date].MinValue), _
             build.ToString(), _
             "Build Date Not Available")
      into.WriteLine()
      into.WriteLine("Version Info: ")
      into.WriteLine(hrule)
      into.Write("MDT ")
      into.Write(Global.My.Application.Info.Version.ToString())
      into.Write(" Built: ")
      into.WriteLine(dispVers)
    End If

    'Print out the parameters that were passed.
    If (cmdArgs IsNot Nothing AndAlso cmdArgs.Length > 0) Then
      into.WriteLine()
      into.WriteLine("Arguments:")
      into.WriteLine(hrule)
      For Each arg As String In cmdArgs
        into.Write(vbTab)
        into.Write(""""c)
        into.Write(arg)
        into.WriteLine(""" ")
      Next
    End If

    'Print usage info.
    If (writeUsage) Then
      into.WriteLine()
      into.WriteLine("Usage:")
      into.WriteLine(hrule)
      into.Write(Parser.ArgumentsUsage(GetType(ApplicationData)))
    End If

    'Print return codes.
    If (writeReturnCodes) Then
      into.WriteLine()
      into.WriteLine("Return Codes:")
      into.WriteLine(hrule)
      into.WriteLine("-1 - An unhandled/unknown exception was caught at the top level.")
      into.WriteLine("0 - Execution completed normally.")
      into.WriteLine("1 - License information could not be obtained.")
      into.WriteLine("2 - Command line information was not complete and/or correct.")
      into.WriteLine("3 - The input file failed to load properly.")
      into.WriteLine("4 - There are errors in the input contained in the input file such that execution could not continue (only if /inputcheck:+).")
      into.WriteLine("5 - Errors were encountered during execution.")
    End If

  End Sub

  Protected Overridable Function ExtractCommandLineInput(ByVal cmdArgs() As String) As Log

    'Now parse the command line using the command line parser.  Note that we set up an 
    'ErrorReporter to feed into our logger.
    Dim s As New CommandLineLogLoader(Nothing)
    ' Parser errors arrive through LogError rather than the return value. Failure is detected only
    ' by the log having errors.
    Parser.ParseArguments(cmdArgs, Me.ApplicationData, AddressOf s.LogError)

    'Make sure that the parameters we obtained from command line make sense among
    'themselves.
    Return Me.VerifyCommandLineInput(s.Log)

  End Function

  Protected Overridable Function LoadInputFile() As Log

    'We do a simple file-extension-based serializer lookup and choose the first
    'serializer we find from among those available.
    Dim fileExtension As String = System.IO.Path.GetExtension(Me.ApplicationData.ifile)
    Dim serializer As ISerializer = SerializerUtils.FindSerializer("OPEN INPUT", fileExtension, Me.ApplicationData.ifile)

    '  If we have no serializer, return such info.
    If serializer Is Nothing Then
      Return New Log( _
          LogCategories.Error, _
          "Unable to find a serializer suitable for files of type """ _
        & fileExtension & """")
    Else

      'Now ask the serializer to do the load, and allow for any exceptions.
      Try
        ' Load fills the shared driver and returns its own log of problems. Exceptions become a
        ' single error entry, giving return code 3.
        Return serializer.Load("INPUT", Driver.INSTANCE, Nothing)
      Catch e As Exception
        Return New Log( _
            LogCategories.Error, _
            e.GetType().FullName & ": " & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, False))
      End Try

    End If

  End Function

  Protected Overridable Function VerifyCommandLineInput(Optional ByVal errLog As Log = Nothing) As Log

    'Should be fairly self-explanatory.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)

  End Function

  Protected Overridable Function Execute() As Log

    'We'll add some info to this log...
    Dim execLog As New Log

    'Clock it!
    Dim clock As New Stopwatch
    clock.Start()

    'Now, execute according to the contents of the currently loaded input file.
    Me.ExecuteSolverMode(execLog)

    'Stop the clock and report the duration.
    clock.Stop()

    'Give some performance info
    execLog.AddEntry( _
        LogCategories.Information, _
        "Execution took " & clock.Elapsed.TotalSeconds.ToString("0.000") & " seconds.", _
        Nothing)

    'Return the accumulated log of activity that occurred during execution.

    Return execLog
  End Function

  Protected Overridable Function WriteOutput( _
      ByVal sri As SolverRunInfo, _
      Optional ByVal errLog As Log = Nothing) As Log

    'We'll add the traces to whatever is passed in, or a new one if
    'nothing was passed in.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    'We do a simple file-extension-based serializer lookup and choose the first
    'serializer we find from among those available.
    Dim fileExtension As String = System.IO.Path.GetExtension(Me.ApplicationData.ofile)
    Dim serializer As ISerializer = Nothing
    Dim ff As FileFormat = SerializerUtils.FindFileFormat("SAVE OUTPUT", fileExtension, True)
    If ff IsNot Nothing Then
      serializer = SerializerUtils.GetSerializer("SAVE OUTPUT", ff, Me.ApplicationData.ofile)
    End If

    '  If we have no serializer, return such info.
    If serializer Is Nothing Then
      errLog.AddEntry( _
          LogCategories.Error, _
          "Unable to find a serializer suitable for output files of type """ _
          & fileExtension & """.  No output will be written.", _
          Nothing)
      Return errLog
    End If

    'Now ask the serializer to do the write, and allow for any exceptions.
    Try

      'Clear any results that may have accumulated thus far.
      Me.Application.OutputDataToSave.Clear()
      Dim rvm As New ResultViewManager
      rvm.SolverRunInfos.Add(sri)
      Application.ResultViewManagers.Add(rvm)
      Me.Application.OutputDataToSave.Add(rvm)

      'Now, be sure to mark everything as serialized.
      Me.Application.MarkSiteSerialized()
      Me.Application.MarkSolverSerialized()
      Me.Application.MarkMSCSerialized()
      Me.Application.MarkParamStudySerialized()
      Me.Application.MarkPRMSerialized()
      Me.Application.MarkWNTRSerialized()

      'Now save.
      errLog.Merge( _
          serializer.Save( _
              "OUTPUT", _
              Me.Application, _
              Nothing))

      'Note success
      If Not errLog.HasErrors Then
        errLog.AddEntry(LogCategories.Information, "Output written to " & Me.ApplicationData.ofile, Nothing)
      End If

      Return errLog

    Catch e As Exception
      errLog.AddEntry( _
          LogCategories.Error, _
          e.GetType().FullName & ": " & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, False), _
          Nothing)
      Return errLog
    End Try

  End Function

  Protected Function RetrieveLicense() As Boolean

    'Not making this a fully-fledged functional feature yet.
    Return True

  End Function

  Private ReadOnly Property BuildDate() As Date
    Get

      'Use the last write time of the entry assembly as the build date.
      Dim doc As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
      If doc Is Nothing Then Return [Date].MinValue
      Dim location As String = doc.Location
      If String.IsNullOrEmpty(location) Then
        Return [Date].MinValue
      End If
      Dim inf As New FileInfo(location)
      Try
        Return inf.LastWriteTime
      Catch
      End Try
      Return [Date].MinValue

    End Get
  End Property

  Private _solver As Driver.AnalysisTypeEnum = Driver.AnalysisTypeEnum.Islanded
  ''' <summary>
  ''' Entries are added to the passed log, which must not be Nothing. Execute reads its own log
  ''' object and ignores the return value.
  ''' </summary>
  Protected Overridable Function ExecuteSolverMode(Optional ByVal errLog As Log = Nothing) As Log

    'Since we are running things this way, the normal result view manager will not be
    'detected and the owner will not be set.  So we have to create it here and set it.
    Dim sri As SolverRunInfo = Me.Application.GetCurrentRunInfo(Me._solver)
    ' This must be set before the seed handler is attached, because solver_ChangedRandomSeed reads
    ' it. Without it, a seed change would skip the PRM reset.
    Me._currentRunInfo = sri
    Dim rvm As New ResultViewManager
    rvm.SolverRunInfos.Add(sri)
    ' The start time makes the ID of each run distinct in the saved results.
    sri.StringID &= " Started " & DateTime.Now.ToString()

    'We must also be careful to set the PRM seed if we are running a SOLLENIX.
    Dim solver As SolverInterface = sri.Solver
    Dim jsol As SOLLENIXInterface = TryCast(solver, SOLLENIXInterface)
    ' Seed rules: a non-SOLLENIX solver resets the PRM with seed 0. A SOLLENIX solver with a nonzero seed
    ' resets it now. A SOLLENIX solver with seed 0 defers the reset until ChangedRandomSeed fires with
    ' the new value.
    Dim seed As UInteger = If(jsol Is Nothing, 0UI, jsol.RandomSeed)
    If (jsol Is Nothing) Then
      MDT.PRM.PRMEvaluator.INSTANCE.ResetNativePRM(sri.PRMSettings, 0UI)
    ElseIf (seed <> 0) Then
      MDT.PRM.PRMEvaluator.INSTANCE.ResetNativePRM(sri.PRMSettings, seed)
    Else
      AddHandler jsol.ChangedRandomSeed, AddressOf Me.solver_ChangedRandomSeed
    End If

    'Add some event handlers for solver events.
    Me.AddSolverHandlers(solver)

    'Next make sure that we are handling the proper forms of solver evaluators.
    Me.ManageSolverEvaluator(solver)

    'Run it.
    Driver.INSTANCE.SolverRunInfos.Add(Me._currentRunInfo)
    ' Setup, Run and TakeDown each stop at the first error. In that case the handlers stay
    ' attached and no output is written. The log is cumulative, so each Console.Write repeats the
    ' entries of the earlier stages.
    solver.Setup(errLog)
    If (errLog.HasErrors) Then
      Return errLog
    Else
      Console.Write(errLog.ToString())
      solver.Run(errLog)
      If (errLog.HasErrors) Then
        Return errLog
      Else
        Console.Write(errLog.ToString())
        solver.TakeDown(errLog)
        If (errLog.HasErrors) Then
          Return errLog
        Else
          Console.Write(errLog.ToString())
        End If
      End If
    End If

    'Remove them
    Me.RemoveSolverHandlers(solver)

    ' Reached only when all three solver stages finished without errors.
    Return WriteOutput(sri, errLog)

  End Function

  Private Sub ManageSolverEvaluator(ByVal forSolver As SolverInterface)

    'If this is not a GA(SOLLENIX) then...
    If Not (TypeOf forSolver Is MicrogridSizingSolver) Then

      'If we aren't using the PRM...
      Dim eval As DRANONO.Evaluator = forSolver.Evaluator
      Dim pEval As PRM.Evaluator = TryCast(eval, PRM.Evaluator)
      Dim sosEval As SOSEvaluator = TryCast(eval, SOSEvaluator)
      If (pEval Is Nothing) Then
        forSolver.Evaluator = New PRM.Evaluator(sosEval, False)
      End If
    End If

  End Sub

  Private Shared Sub InitializeDB()

    'We set the data directory based on its existence on disc (following
    'Microsoft's own lead in the MSDN documentation).
    Dim db_path As String = String.Empty
    Try

      'C:\Users\Public\Documents\Microgrid Design Toolkit v<version>
      db_path = IO.Path.Combine( _
          Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), _
          "Microgrid Design Toolkit v" & Global.My.Application.Info.Version.ToString())
      ' A newly created folder has no database file in it, so the existence check below still
      ' fails on that first run.
      If Not Directory.Exists(db_path) Then
        Directory.CreateDirectory(db_path)
      End If
      AppDomain.CurrentDomain.SetData("DataDirectory", db_path)

    Catch e As Exception
      Dim errLog As New Log( _
          LogCategories.Error, _
          "Unable to find or create the Specification Database path """ & db_path & """.  The reported error is " _
        & vbCrLf & vbCrLf _
        & Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, False) _
        & vbCrLf & vbCrLf _
        & "The application cannot proceed and will now exit.")
      KillFromStartup("Database Path Not Found", errLog)
    End Try

    'Extract the DB name from the connection string and see if it appears
    'at the DB path.
    Dim dbName As String = ExtractDBName()
    If Not File.Exists(IO.Path.Combine(db_path, dbName)) Then
      Dim errLog As New Log( _
          LogCategories.Error, _
          "Unable to find the Specification Database """ & dbName & """ in path """ & db_path & """." _
        & "  The application cannot proceed and will now exit.")
      KillFromStartup("Database Not Found", errLog)
    End If

  End Sub

  Private Shared Function ExtractDBName() As String

    'Just finds the first AttachDbFilename keyword instance in the SpecificationDBConnectionString.
    Dim setting As String = Global.My.Settings.SpecificationDBConnectionString
    ' The connection string must contain AttachDbFilename followed somewhere by a semicolon. If
    ' either is absent, IndexOf returns -1 and the IndexOf or Substring call below throws.
    Dim attachDB As Integer = setting.IndexOf("AttachDbFilename")
    Dim semicolon As Integer = setting.IndexOf(";"c, attachDB)
    ' Walks back from the semicolon while characters are letters, digits or dots. For
    ' "AttachDbFilename=|DataDirectory|\Spec.mdf;" this stops at the backslash and yields
    ' "Spec.mdf". Any other character, such as "_" or "-", ends the name there.
    Dim i As Integer = semicolon - 1
    While i >= attachDB
      If Not Char.IsLetterOrDigit(setting(i)) AndAlso Not (setting(i) = "."c) Then
        Exit While
      End If
      i -= 1
    End While

    'Either way, extract the final portion in all cases.
    Return setting.Substring(i + 1, semicolon - i - 1)

  End Function

  Private Shared Sub KillFromStartup(ByVal title As String, ByVal reasons As Log)

    'Output the failure and throw to exit.
    Console.WriteLine("Application Failed: " & title)
    Console.WriteLine(reasons.ToString())
    ' Throwing is the only exit path: Main's catch prints the exception and returns -1. Code after
    ' a KillFromStartup call never runs.
    Throw New Exception("Exiting")
  End Sub

  Private _currentRunInfo As SolverRunInfo

  Private Sub solver_ChangedRandomSeed(ByVal sender As SOLLENIXInterface, ByVal args As ModifiedValueWithUndoEventArgs(Of UInteger))
    If (_currentRunInfo IsNot Nothing) Then _
       MDT.PRM.PRMEvaluator.INSTANCE.ResetNativePRM(_currentRunInfo.PRMSettings, args.NewValue)
  End Sub

  Private Sub solver_AfterStepped(ByVal who As SolverInterface, ByVal data As SingleValueEventArgs(Of Integer))
    ' The counter is redrawn in place. Backspaces remove the digits of the previous value, which
    ' is assumed to be Value - 1. For example, with Value = 101, prev = 100 and Floor(Log10(100))
    ' = 2, so three backspaces erase "100" before "101" is written. When prev is 0 or less,
    ' nothing was printed before and nothing is erased.
    Dim prev As Integer = data.Value - 1
    If prev > 0 Then
      For i As Integer = 0 To CInt(Math.Floor(Math.Log10(prev)))
        Console.Write(vbBack)
      Next
    End If
    Console.Write(data.Value)
  End Sub

  Private Sub solver_AfterSetup(ByVal who As SolverInterface, ByVal e As EventArgs)
    Console.WriteLine(vbTab & who.StringID & ": setup complete")
  End Sub

  Private Sub solver_AfterTakenDown(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": take-down complete")
  End Sub

  Private Sub solver_Paused(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": paused")
  End Sub

  Private Sub solver_Unpaused(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": un-paused")
  End Sub

  Private Sub solver_Canceled(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": canceled")
  End Sub

  Private Sub solver_Finished(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": finished")
  End Sub

  Private Sub solver_FinishedStepping(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    ' The extra line break moves output off the line holding the step counter.
    Console.WriteLine(vbCrLf)
    Console.WriteLine(vbTab & who.StringID & ": finished stepping")
  End Sub

  Private Sub solver_BeforeSetup(ByVal who As SolverInterface, ByVal e As EventArgs)
    Console.WriteLine(vbTab & who.StringID & ": about to set up")
  End Sub

  Private Sub solver_BeforeTakenDown(ByVal who As SolverInterface, ByVal iter As SingleValueEventArgs(Of Integer))
    Console.WriteLine(vbTab & who.StringID & ": about to take down")
  End Sub

  Private Sub AddSolverHandlers(ByVal solver As SolverInterface)
    AddHandler solver.AfterStepped, AddressOf Me.solver_AfterStepped
    AddHandler solver.AfterSetup, AddressOf Me.solver_AfterSetup
    AddHandler solver.AfterTakenDown, AddressOf Me.solver_AfterTakenDown
    AddHandler solver.Paused, AddressOf Me.solver_Paused
    AddHandler solver.Unpaused, AddressOf Me.solver_Unpaused
    AddHandler solver.Canceled, AddressOf Me.solver_Canceled
    AddHandler solver.Finished, AddressOf Me.solver_Finished
    AddHandler solver.BeforeSetup, AddressOf Me.solver_BeforeSetup
    AddHandler solver.FinishedStepping, AddressOf Me.solver_FinishedStepping
    AddHandler solver.BeforeTakenDown, AddressOf Me.solver_BeforeTakenDown
  End Sub

  Private Sub RemoveSolverHandlers(ByVal solver As SolverInterface)
    RemoveHandler solver.AfterStepped, AddressOf Me.solver_AfterStepped
    RemoveHandler solver.AfterSetup, AddressOf Me.solver_AfterSetup
    RemoveHandler solver.AfterTakenDown, AddressOf Me.solver_AfterTakenDown
    RemoveHandler solver.Paused, AddressOf Me.solver_Paused
    RemoveHandler solver.Unpaused, AddressOf Me.solver_Unpaused
    RemoveHandler solver.Canceled, AddressOf Me.solver_Canceled
    RemoveHandler solver.Finished, AddressOf Me.solver_Finished
    RemoveHandler solver.BeforeSetup, AddressOf Me.solver_BeforeSetup
    RemoveHandler solver.FinishedStepping, AddressOf Me.solver_FinishedStepping
    RemoveHandler solver.BeforeTakenDown, AddressOf Me.solver_BeforeTakenDown
  End Sub

#End Region

End Class

End Namespace
