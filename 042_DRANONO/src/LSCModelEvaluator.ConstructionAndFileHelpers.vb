Imports Common.Collections
Imports Common.Util
Imports Common.Serialization
Imports Common.Logging
Imports System.Runtime.Serialization.Formatters.Binary
Imports Common.Databinding
Imports System.IO
Imports System.IO.Compression
Imports Common.Identified
Imports Common.Events
Imports Common.Undoing
Imports Common.Exceptions
Imports System.Numerics
Imports Common.Reflection
Imports System.Reflection
Imports Common.Time
Imports DRANONO.EPCRemoteDLL
Imports System.Xml

Partial Public Class LSCModelEvaluator
   Inherits BasicModelEvaluator

#Region "Constants"
   ''' <summary>
   ''' A dictionary of return codes passed out from DRANONODriver.exe.
   ''' Keys are return codes, values talk about what condition they 
   ''' signify.
   ''' </summary>
   Private Shared ReadOnly DRANONO_RET_CODES As New Dictionary(Of Integer, String)(7) From
         {
            {-1, "An unhandled/unknown exception was caught at the top level."""},
            {0, "Execution completed normally."},
            {1, "License information could not be obtained."},
            {2, "Command line information was not complete and/or correct."},
            {3, "The input file failed to load properly."},
            {4, "There are errors in the input contained in the input file such that execution could not continue."},
            {5, "Errors were encountered during execution."}
         }
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>DesignFileName</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly DES_FNAME_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("DesignFileName", Type.EmptyTypes)
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>LSCConnectionString</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly LSC_CONN_STR_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("LSCConnectionString", Type.EmptyTypes)
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>AlternateFileName</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly ALT_FNAME_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("AlternateFileName", Type.EmptyTypes)
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>JobFolder</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly JOB_FOLDER_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("JobFolder", Type.EmptyTypes)
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>AutoDetectDependencies</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly DET_DEPS_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("AutoDetectDependencies", Type.EmptyTypes)
   ''' <summary>
   ''' Static constant for <see cref="PropertyInfo"/> object corresponding to the <c>CopyBackFolder</c>
   ''' property.
   ''' </summary>
   Private Shared ReadOnly COPY_BACK_DIR_PROP As PropertyInfo = GetType(LSCModelEvaluator).GetProperty("CopyBackFolder", Type.EmptyTypes)
   ''' <summary>
   ''' Assemblies that will not automatically be detected as dependencies
   ''' that must be copied to the server for proper functioning of the <see cref="LSCModelEvaluator"/>.  Loading
   ''' these are counterproductive.
   ''' </summary>
   Private Shared ReadOnly TABOO_ASSMS As New HashSet(Of String)(100) From {"System",
                                                                             "mscorlib",
                                                                             "Microsoft.VisualBasic"}
#End Region

#Region "Member Variables"
   ''' <summary>
   ''' Name of the character string that holds the <see cref="LSCConnectionString">connection string</see>
   ''' to a LSC instance.
   ''' </summary>
   Private _lscConnStr As String = "tcp://lsc:50051/EPCServer"
   ''' <summary>
   ''' Collection of assemblies loaded by <see cref="LoadAssemblyFiles"/>
   ''' </summary>
   Private ReadOnly _loadedAssms As New Dictionary(Of String, String)
   ''' <summary>
   ''' A running counter of how many times this evaluator has been called.  This
   ''' determines things such as in which sub-directory (of the data folder
   ''' and <see cref="CopyBackFolder"/>) files should reside.
   ''' </summary>
   Private _callNum As Integer = 0
   ''' <summary>
   ''' The connection used to interact with the LSC server.
   ''' </summary>
   Private ReadOnly _lscConn As New EPCSubmit()
#End Region

#Region "Properties"
   ''' <summary>
   ''' The <see cref="ObservableBindingListWithUndo(Of T)"/> of files that this <see cref="LSCModelEvaluator"/>
   ''' will copy to the <c>Job</c> folder.
   ''' </summary>
   Private WithEvents myCopyFiles As New ObservableBindingListWithUndo(Of String)(0, SortType.Default)
   ''' <summary>
   ''' The <see cref="ObservableBindingListWithUndo(Of T)"/> of files that this <see cref="LSCModelEvaluator"/>
   ''' will direct the <see cref="CopyBackFolder"/>.
   ''' </summary>
   Private WithEvents myCopyBackFiles As New ObservableBindingListWithUndo(Of String)(0, SortType.Default)
#End Region

#Region "Constructors"
   ''' <summary>
   ''' Creates a new <see cref="LSCModelEvaluator"/> for the given model with the default name.
   ''' </summary>
   ''' <param name="forModel">The model this evaluator belongs to.</param>
   Public Sub New(forModel As Model)
      Me.New(forModel, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of LSCModelEvaluator)("Name")))
   End Sub
   ''' <summary>
   ''' Creates a new <see cref="LSCModelEvaluator"/> for the given model with the given name.
   ''' </summary>
   ''' <param name="forModel">The model this evaluator belongs to.</param>
   ''' <param name="name">Name of the evaluator.</param>
   Protected Sub New(forModel As Model, name As String)
      MyBase.New(forModel, name)
      IsBatchEvaluator = True
      ConnectToServer()
   End Sub
   ''' <summary>
   ''' Creates a new <see cref="LSCModelEvaluator"/> with all of its settings given.
   ''' </summary>
   ''' <param name="forModel">The model this evaluator belongs to.</param>
   ''' <param name="name">Name of the evaluator.</param>
   ''' <param name="desFName">Name of the design file.</param>
   ''' <param name="altIFileName">Name of the alternate I-file.</param>
   ''' <param name="jFolder">Name of the job folder.</param>
   ''' <param name="copyBackDir">Name of the copy-back folder; if <c>Nothing</c>, the solver's data directory.</param>
   ''' <param name="autoDetDeps">Whether dependent assemblies are detected automatically.</param>
   ''' <param name="lscConnStr">Connection string to the LSC server.</param>
   Protected Sub New(forModel As Model, name As String, desFName As String, Optional altIFileName As String = "",
                     Optional jFolder As String = "", Optional copyBackDir As String = Nothing,
                     Optional autoDetDeps As Boolean = True, Optional lscConnStr As String = "tcp://lsc:50051/EPCServer")
      MyBase.New(forModel, name)
      IsBatchEvaluator = True
      _desFileName = desFName
      _altIFileName = altIFileName
      _jobFolder = jFolder
      If copyBackDir Is Nothing Then copyBackDir = DRANONODriver.INSTANCE.Solver.DataDirectory
      _copyBackFolder = copyBackDir
      _lscConnStr = lscConnStr
      _autoDetDeps = autoDetDeps
      ConnectToServer()
   End Sub
   ''' <summary>
   ''' Creates a copy of another <see cref="LSCModelEvaluator"/> for the given model.
   ''' </summary>
   ''' <param name="copy">The evaluator to copy.</param>
   ''' <param name="forModel">The model the copy belongs to.</param>
   ''' <param name="copyUID">Whether the unique identifier is copied too.</param>
   Public Sub New(copy As LSCModelEvaluator, forModel As Model, Optional copyUID As Boolean = False)
      MyBase.New(copy, forModel, copyUID)
      IsBatchEvaluator = True
      _desFileName = copy._desFileName
      _altIFileName = copy._altIFileName
      _altInputFile = copy._altInputFile
      _jobFolder = copy._jobFolder
      _copyBackFolder = copy._copyBackFolder
      _lscConnStr = copy._lscConnStr
      _autoDetDeps = copy._autoDetDeps
      myCopyFiles = New ObservableBindingListWithUndo(Of String)(copy.myCopyFiles, SortType.Default)
      myCopyBackFiles = New ObservableBindingListWithUndo(Of String)(copy.myCopyBackFiles, SortType.Default)
      _loadedAssms = New Dictionary(Of String, String)(copy._loadedAssms)
      If copy.IsConnectedToServer Then ConnectToServer()
   End Sub
   ''' <summary>
   ''' Creates a copy of another <see cref="LSCModelEvaluator"/> for the same model.
   ''' </summary>
   ''' <param name="copy">The evaluator to copy.</param>
   ''' <param name="copyUID">Whether the unique identifier is copied too.</param>
   Public Sub New(copy As LSCModelEvaluator, Optional copyUID As Boolean = False)
      Me.New(copy, copy.Model, copyUID)
   End Sub
   ''' <summary>
   ''' Creates a <see cref="LSCModelEvaluator"/> from another <see cref="ModelEvaluator"/> for the given model,
   ''' using default LSC settings.
   ''' </summary>
   ''' <param name="copy">The evaluator to copy.</param>
   ''' <param name="forModel">The model the copy belongs to.</param>
   ''' <param name="copyUID">Whether the unique identifier is copied too.</param>
   Public Sub New(copy As ModelEvaluator, forModel As Model, Optional copyUID As Boolean = False)
      MyBase.New(copy, forModel, copyUID)
      IsBatchEvaluator = True
      _desFileName = String.Empty
      _altIFileName = String.Empty
      _jobFolder = String.Empty
      _jobFolder = String.Empty
      _copyBackFolder = String.Empty
      _lscConnStr = "tcp://lsc:50051/EPCServer"
      _autoDetDeps = True
      ConnectToServer()
   End Sub
   ''' <summary>
   ''' Creates a <see cref="LSCModelEvaluator"/> from another <see cref="ModelEvaluator"/> for the same model.
   ''' </summary>
   ''' <param name="copy">The evaluator to copy.</param>
   ''' <param name="copyUID">Whether the unique identifier is copied too.</param>
   Public Sub New(copy As ModelEvaluator, Optional copyUID As Boolean = False)
      Me.New(copy, copy.Model, copyUID)
   End Sub
#End Region

   ''' <summary>
   ''' Handles remove of the file from the <see cref="FilesToCopyBack"/> list.  This raises
   ''' <see cref="LSCModelEvaluator.RemovedCopyBackFile"/>.
   ''' </summary>
   ''' <param name="sender">Not used directly.</param>
   ''' <param name="args">Holds data about what was modified.</param>
   Private Sub myCopyBackFiles_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of String)) _
         Handles myCopyBackFiles.RemovedItem
      RaisePropertyChanged(NameOf(FilesToCopyBack))
      Dim removed As IUndoPack = myCopyBackFiles.LastUndoPack
      If removed Is Nothing OrElse Not removed.Behavior = ICompoundUndoable.BehaviorType.Sequential Then
         If RemovedCopyBackFileEvent Is Nothing Then Exit Sub
         Dim tmp As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
         If removed IsNot Nothing Then removed.Add(tmp)
         removed = tmp
      End If
      removed.Add(New CheckedUndoableListRemove(Of String)(myCopyBackFiles, args.Item, args.Index,
                                                   "Remove file to copy back " + args.Item + " from LSC Evaluator."))
      RaiseEvent RemovedCopyBackFile(Me, New ModifiedListWithUndoEventArgs(Of String)(args, removed))
   End Sub
   ''' <summary>
   ''' Handles cancel of remove of the file from the <see cref="FilesToCopyBack"/> list.  This raises
   ''' <see cref="LSCModelEvaluator.RemoveCopyBackFileCanceled"/>.
   ''' </summary>
   ''' <param name="sender">Not used directly.</param>
   ''' <param name="args">Holds data about what would have happened if this was not canceled.</param>
   Private Sub myCopyBackFiles_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of String)) _
         Handles myCopyBackFiles.RemoveItemCanceled
      RaiseEvent RemoveCopyBackFileCanceled(Me, args)
   End Sub

   Private Sub myCopyBackFiles_CreateNewItem(forList As Object, ByRef item As String) _
         Handles myCopyBackFiles.CreateNewItem
      item = String.Empty
   End Sub

#Region "File Loading/Copying Methods"
   ''' <summary>
   ''' Reads a compressed file that comes back from the server to get 
   ''' the <see cref="IterationData"/> that contains the information 
   ''' needed here so that the information can be "back-added".
   ''' </summary>
   ''' <param name="fName">Full path to the <c>.binout</c> file to 
   ''' decompress and read.</param>
   ''' <param name="errLog">
   ''' <see cref="Log"/> to which we add issues encountered during
   ''' this deserialization process.  Must be a real, modifiable, valid
   ''' object.</param>
   ''' <param name="itNum">Number of the iteration for the <paramref name="fName"/>
   ''' to deserialize.</param>
   ''' <returns>The <see cref="IterationData"/> that we retrieved.  If 
   ''' something went wrong on the output side of the job, this
   ''' will not have much that can be used.</returns>
   Private Function ReadResultsFile(fName As String, errLog As Log, itNum As Integer) _
         As IterationData
      Dim fStream As FileStream = File.OpenRead(fName)
      Dim inflStr As DeflateStream = New DeflateStream(fStream, CompressionMode.Decompress, True)
      Dim bf As New BinaryFormatter() With {.Binder = New UtilFuncs.CustomSerializationBinder}
      Dim ar As New Archive
      Try
         ar.ReadFormatted(bf, inflStr)
      Finally
         ' First clean up.
         inflStr.Close()
         fStream.Close()
      End Try
      File.Delete(fName)

      ' Then, find the ErrorLog that was serialized and add those issues to
      ' the log we are using.
      Dim objLog As Object = Nothing
      ar.GlobalData.TryGetObject("ErrorLog", objLog)
      Dim els As Log = TryCast(objLog, Log)
      If els IsNot Nothing Then
         errLog.Merge(els)
      End If

      ' Finally, read the IterationData
      Dim dat As ArchiveNodeImpl = ar.FirstNodeOfType(GetType(IterationData))
      Dim rv As IterationData =
         dat.Deserialize(Of IterationData)("OUTPUT", errLog, mySOS, itNum).First
      rv.ResolveAllReferences()
      Return rv
   End Function
   ''' <summary>
   ''' Copies a single file from one place to another.
   ''' </summary>
   ''' <param name="src">The file to copy.</param>
   ''' <param name="dest">The destination for the copied <paramref name="src"/>.</param>
   ''' <param name="errLog">
   ''' <see cref="Log"/> to which we log any error encountered during 
   ''' the copy.</param>
   ''' <returns><paramref name="errLog"/> after any logging is done in this method. </returns>
   Private Function DoFileCopy(src As String, dest As String, Optional errLog As Log = Nothing) _
         As Log
      ValidateLog(errLog)

      Try
         File.Copy(src, dest, True)
      Catch ex As Exception
         errLog.AddEntry(LogCategories.Error, "Unable to copy file """ + src +
                         """ to destination """ + dest + """.  Exception is: " +
                         ex.GetType.FullName() + ": " + """" + ex.ExtractFullMessage(True) +
                         """.", Nothing)
      End Try
      Return errLog
   End Function
   ''' <summary>
   ''' Copies an entire group of files in one directory to another directory.
   ''' </summary>
   ''' <param name="pth">The directory in which to look for all the files.</param>
   ''' <param name="pattern">The file patterns to search for in the directory.</param>
   ''' <param name="dest">The destination for the copied <paramref name="pattern"/>s.</param>
   ''' <param name="errLog">
   ''' <see cref="Log"/> to which we log any error encountered during the copy.</param>
   ''' <returns><paramref name="errLog"/> after any logging is done in this method. </returns>
   Private Function DoFileCopy(pth As String, pattern As String, dest As String, Optional errLog As Log = Nothing) _
         As Log
      ValidateLog(errLog)

      Try
         Dim foundFiles() As String = Directory.GetFiles(pth, pattern)
         For Each ffStr As String In foundFiles
            Dim newLoc As String = Path.Combine(dest, Path.GetFileName(ffStr))
            DoFileCopy(ffStr, newLoc, errLog)
         Next
      Catch ex As Exception
         errLog.AddEntry(LogCategories.Error, "Unable to copy all files with pattern """ +
                         pattern + """ in folder """ + pth + """ to destination """ +
                         dest + """.  Exception is: " + ex.GetType.FullName() +
                         ": " + """" + ex.ExtractFullMessage(True) + """.", Nothing)
      End Try
      Return errLog
   End Function
#End Region

   ''' <summary>
   ''' Loads a given file and finds any dependencies that need to go with it to
   ''' copy to the server, assuming that <paramref name="fName"/> is the only file that
   ''' the <see cref="LSCModelEvaluator"/> will load to implement its
   ''' evaluations.  Also checks that needed
   ''' assemblies can be located for copy and logs issues it can't find on disk.
   ''' </summary>
   ''' <param name="fName">
   ''' The file to load, which needs to be either an assembly 
   ''' (directly-added assembly)
   ''' for this evaluator or the <see cref="DesignFileName">design file</see>.</param>
   ''' <param name="errLog">
   ''' The <see cref="Log"/> to which we add any problems/warnings encountered during method
   ''' execution.</param>
   ''' <returns>The resultant log after the method is done.  If <paramref name="errLog"/>
   ''' was <c>Nothing</c>, a new <see cref="Log"/> is created and returned.</returns>
   ''' <see cref="AutoDetectDependencies"/>
   Private Function LoadAssemblyFiles(fName As String, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      Try
         fName = Common.Util.UtilFuncs.ResolveEnvironmentVariables(fName)
         Dim fileA As Assembly = Assembly.LoadFrom(fName)
         Dim fileFolder As String = Path.GetDirectoryName(fName)
         Dim foName As String = Path.GetFileName(fName)
         If Not _loadedAssms.ContainsKey(foName) Then
            _loadedAssms.Add(foName, fileA.Location)
         End If
         For Each assmName As AssemblyName In fileA.GetReferencedAssemblies
            If TABOO_ASSMS.Contains(assmName.Name) Then
               ' Do nothing.
            ElseIf assmName.Name.StartsWith("System.") Then
               ' Also don't do anything
            Else
               Dim codeBase As String = assmName.CodeBase
               If String.IsNullOrEmpty(codeBase) Then
                  ' Try looking for the file.  For now this can only handle one level of folders.
                  Dim first As String = fileFolder + Path.DirectorySeparatorChar +
                                        assmName.Name + ".dll"
                  Dim second As String = fileFolder + Path.DirectorySeparatorChar +
                                        assmName.Name + ".exe"
                  If File.Exists(first) Then
                     codeBase = first
                  ElseIf File.Exists(second) Then
                     codeBase = second
                  End If
               Else
                  codeBase = codeBase.Replace("file:///", String.Empty)
               End If

               If String.IsNullOrEmpty(codeBase) Then
                  errLog.AddEntry(LogCategories.Information, "Unable to resolve location of assembly """ + assmName.FullName +
                                  """ referenced by """ + fName + """. Make sure to have this assembly in place before " +
                                  "evaluations begin.", Nothing)
               Else
                  ' Make sure the "real" name is inserted in the "copy files"
                  Dim fName2 As String = Path.GetFileName(codeBase)
                  Dim other As String = String.Empty
                  If _loadedAssms.TryGetValue(fName2, other) Then
                     ' Ignore this one, since it should already be there.
                     If Not other = codeBase Then
                        errLog.AddEntry(LogCategories.Information, "Found ""same-named"" assemblies at locations """ +
                                        other + """ and """ + codeBase + """.  Both cannot be copied to the working " +
                                        "directories so the latter will be ignored.", Nothing)
                     End If
                  Else
                     _loadedAssms.Add(fName2, codeBase)
                     If Not myCopyFiles.Contains(codeBase) Then
                        myCopyFiles.Add(codeBase)
                     End If
                  End If
               End If
            End If
         Next
      Catch ex As Exception
         errLog.AddEntry(LogCategories.Information, "The LSC evaluator was unable to completely load dependencies of """ +
                         fName + """ due to the following Exception: " + ex.GetType.FullName() + ": """ +
                         ex.ExtractFullMessage(True) + """.", Nothing)
      End Try

      Return errLog
   End Function
   ''' <summary>
   ''' Creates an Xml Element to describe what input file went to solve what trial.
   ''' </summary>
   Private Function CreateFileNode(xmlDoc As XmlDocument, ifName As String, tfName As String) As XmlElement
      Dim rv As XmlElement = xmlDoc.CreateElement("File")
      Dim inA As XmlAttribute = xmlDoc.CreateAttribute("Input")
      Dim trA As XmlAttribute = xmlDoc.CreateAttribute("Trial")
      inA.Value = ifName
      trA.Value = tfName
      rv.Attributes.Append(inA)
      rv.Attributes.Append(trA)
      Return rv
   End Function

#Region "My Events"
   ''' <summary>
   ''' Handles when an indirect driver
   ''' is changed by:
   ''' <list type="number">
   ''' <item><description>Clearing out <see cref="_loadedAssms"/></description></item>
   ''' <item><description>Re-running <c>DetectDependentAssemblies</c></description></item>
   ''' </list>
   ''' </summary>
   ''' <param name="sender">The <see cref="ModelEvaluator"/> whose driver changed.</param>
   ''' <param name="args">Information about the change.</param>
   Private Sub me_ChangedIndirectEvaluationDriver(sender As [Evaluator], args As ModifiedValueWithUndoEventArgs(Of String)) _
         Handles Me.ChangedIndirectEvaluationDriver
      If Not _autoDetDeps Then Exit Sub

      _loadedAssms.Clear()
      DetectDependentAssemblies(Nothing)
   End Sub
   ''' <summary>
   ''' Handles when a new assembly is directly added
   ''' to the list of assemblies to load by:
   ''' <list type="number">
   ''' <item><description>Loading that assembly and its dependencies if <see cref="AutoDetectDependencies"/> 
   ''' is <c>True</c></description></item>
   ''' </list>
   ''' </summary>
   ''' <param name="sender">The <see cref="ModelEvaluator"/> that had the add to its list of 
   ''' directly added assemblies.</param>
   ''' <param name="args">Information about the modification, such as the <c>Item</c> 
   ''' just added.</param>
   Private Sub me_AddedDirectAssembly(sender As [Evaluator], args As ModifiedListWithUndoEventArgs(Of String)) _
         Handles Me.AddedDirectAssembly
      If Not _autoDetDeps Then Exit Sub

      LoadAssemblyFiles(args.Item, Nothing)
   End Sub
   ''' <summary>
   ''' Handles when an assembly is removed
   ''' from the list of assemblies to load by:
   ''' <list type="number">
   ''' <item><description>Clearing <see cref="_loadedAssms"/> if 
   ''' <see cref="AutoDetectDependencies"/> is <c>True</c></description></item>
   ''' <item><description>Re-running <c>DetectDependentAssemblies</c></description></item>
   ''' </list> 
   ''' </summary>
   ''' <param name="sender">The <see cref="ModelEvaluator"/> that had the remove of the assembly.</param>
   ''' <param name="args">Describes the <see cref="ModifiedListWithUndoEventArgs(Of T)">item removed</see>.</param>
   Private Sub me_RemovedDirectAssembly(sender As [Evaluator], args As ModifiedListWithUndoEventArgs(Of String)) _
         Handles Me.RemovedDirectAssembly
      If Not _autoDetDeps Then Exit Sub

      _loadedAssms.Clear()
      DetectDependentAssemblies(Nothing)
   End Sub
   ''' <summary>
   ''' Handles when a file is about to be added to the list of 
   ''' files that will be copied to the <c>Job</c> folder.  This cancels
   ''' that event if the file to add (<c>args.Item</c>) is
   ''' already there.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> object on which the
   ''' <c>AddingCopyFile</c> event was raised.</param>
   ''' <param name="args">Holds the data about the item to be added 
   ''' (<c>args.<see cref="ModifyingListEventArgs(Of T).Item"/></c>).</param>
   Private Sub me_AddingCopyFile(sender As LSCModelEvaluator, args As ModifyingListEventArgs(Of String)) _
         Handles Me.AddingCopyFile
      If myCopyFiles.Contains(args.Item) Then
         args.CancelWithReason("Cannot have duplicate files to copy to the Job folder.  The file " +
                               "named """ + args.Item + """ is already on record.", LogCategories.Error)
      End If
   End Sub
   ''' <summary>
   ''' Handles when the <see cref="AutoDetectDependencies"/> is being toggled.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose flag was toggled.</param>
   ''' <param name="args">Arguments information that was toggled.</param>
   Private Sub me_ChangedAutoDetectDependencies(sender As LSCModelEvaluator, args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
         Handles Me.ChangedAutoDetectDependencies
      For Each assm As String In _loadedAssms.Values
         myCopyFiles.Remove(assm)
      Next
      _loadedAssms.Clear()
      If args.NewValue Then DetectDependentAssemblies(Nothing)
   End Sub
#End Region

#Region "My Checking Methods"
   ''' <summary>
   ''' Handle when the <see cref="AlternateFileName"/> is changing.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="AlternateFileName"/> is
   ''' changing.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangingAlternateFileName(sender As LSCModelEvaluator, args As ModifyingValueEventArgs(Of String)) _
         Handles Me.ChangingAlternateFileName
      ' Don't set the new value if there are errors.
      args.CancelIfErrors(TestAlternateFileName(args.NewValue, Nothing))
   End Sub
   ''' <summary>
   ''' Handle when the <see cref="AutoDetectDependencies"/> is changing.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="AutoDetectDependencies"/>
   '''  is changing.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangingAutoDetectDependencies(sender As LSCModelEvaluator, args As ModifyingValueEventArgs(Of Boolean)) _
         Handles Me.ChangingAutoDetectDependencies
      ' Don't set the new value if there are errors.
      args.CancelIfErrors(TestAutoDetectDependencies(args.NewValue, Nothing))
   End Sub
   ''' <summary>
   ''' Handle when the <see cref="DesignFileName"/> is changing.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="DesignFileName"/>
   ''' is changing.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangingDesignFileName(sender As LSCModelEvaluator, args As ModifyingValueEventArgs(Of String)) _
         Handles Me.ChangingDesignFileName
      ' Don't set the new value if there are errors.
      args.CancelIfErrors(TestDesignFileName(args.NewValue, Nothing))
   End Sub
   ''' <summary>
   ''' Handle when the <see cref="JobFolder"/> is changing.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="JobFolder"/>
   ''' is changing.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangingJobFolder(sender As LSCModelEvaluator, args As ModifyingValueEventArgs(Of String)) _
         Handles Me.ChangingJobFolder
      ' Don't set the new value if there are errors.
      args.CancelIfErrors(TestJobFolder(args.NewValue, Nothing))
   End Sub
   ''' <summary>
   ''' Handle when the <see cref="CopyBackFolder"/> is changing.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="CopyBackFolder"/>
   ''' is changing.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangingCopyBackFolder(sender As LSCModelEvaluator, args As ModifyingValueEventArgs(Of String)) _
         Handles Me.ChangingCopyBackFolder
      ' Don't set the new value if there are errors.
      args.CancelIfErrors(TestCopyBackFolder(args.NewValue, Nothing))
   End Sub

   ''' <summary>
   ''' Handles when the <see cref="LSCConnectionString"/> is changed by setting up
   ''' the connection.
   ''' </summary>
   ''' <param name="sender">The <see cref="LSCModelEvaluator"/> whose <see cref="LSCConnectionString"/>
   ''' changed.</param>
   ''' <param name="args">Holds the actual object.</param>
   Private Sub me_ChangedLSCConnectionString(sender As LSCModelEvaluator, args As ModifiedValueWithUndoEventArgs(Of String)) _
      Handles Me.ChangedLSCConnectionString
      ConnectToServer()
   End Sub
#End Region

End Class
