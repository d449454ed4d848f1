Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Serializable object that holds the details needed to conduct indirect evaluations through an external driver program.
''' </summary>
Public Class IndirectEvaluationHelper
  Implements ISerializable, INotifyPropertyChanged

#Region " Fields and Properties "

  ' Fields
  Private _paramsPat As String
  Private _resultsPat As String
  ''' <summary>
  ''' This is the next index substituted for "#" in the file patterns. It is not serialized, and
  ''' Deserialize resets it to 0. It is compared in equality, so two helpers with the same
  ''' settings are unequal once one of them has run more evaluations.
  ''' </summary>
  Private _evalIndex As Integer = 0
  Private _evalDriver As String
  Private _fDir As String = "."
  Private _purgeFiles As Boolean = True
  Private ReadOnly _fNameLock As New Object
  Private _windowStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden

  ' Properties
  Public Property FileDirectory As String
    Get
      Return _fDir
    End Get
    Set(value As String)
      ' An unchanged value returns early and raises no PropertyChanged. The setters for the
      ' patterns, window style and purge flag raise the event on every assignment.
      If value = _fDir Then Return
      _fDir = value
      RaisePropertyChanged("FileDirectory")
    End Set
  End Property

  Public Overridable Function CheckFileDirectory(Optional errLog As Log = Nothing) As Log
    Return TestFileDirectory(_fDir, errLog)
  End Function

  Public Overridable Function TestFileDirectory(potential As String, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(New LogEntry(LogCategories.Error, "The evaluation file directory must be a non-empty string."))
      Return errLog
    Else
      Dim resolvedDir As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(potential)
      ' The resolved path is added to messages only when environment variables changed it. For
      ' example, "%TEMP%\runs" is reported together with its expanded form.
      Dim postfix As String = If(resolvedDir = potential, String.Empty, $" ({resolvedDir})")

      ' Check that path name is valid.
      If resolvedDir.IndexOfAny(Path.GetInvalidPathChars()) <> -1 Then errLog.AddEntry(New LogEntry(LogCategories.Error, $"The path ""{Path.GetDirectoryName(resolvedDir)}"" contains one or more of the invalid characters ""{ New String(Path.GetInvalidPathChars())}""."))

      ' check if exists
      Try
        ' GetFullPath is called only for the exceptions it raises on a malformed path; its
        ' result is not used.
        Path.GetFullPath(resolvedDir)
        If Not Directory.Exists(resolvedDir) Then errLog.AddEntry(New LogEntry(LogCategories.Error, $"Directory ""{potential}{postfix}"" cannot be found.  Indirect evaluations require the existence of a file directory."))
      Catch ex As Exception
        errLog.AddEntry(New LogEntry(LogCategories.Error, $"Directory ""{potential}{postfix}"" is not usable.  Exception is: {ex.GetType().FullName}: ""{Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False)}"".  Indirect evaluation requires a usable path."))
      End Try

      Return errLog
    End If
  End Function

  Public Property WindowStyle As ProcessWindowStyle
    Get
      Return _windowStyle
    End Get
    Set(value As ProcessWindowStyle)
      _windowStyle = value
      RaisePropertyChanged("WindowStyle")
    End Set
  End Property

  Public Overridable Function CheckWindowStyle(Optional errLog As Log = Nothing) As Log
    Return TestWindowStyle(_windowStyle, errLog)
  End Function

  Public Overridable Function TestWindowStyle(potential As ProcessWindowStyle, Optional errLog As Log = Nothing) As Log
    ' Every ProcessWindowStyle value is accepted; nothing is logged.
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Return errLog
  End Function

  Public Property ParameterFilePattern As String
    Get
      Return _paramsPat
    End Get
    Set(value As String)
      _paramsPat = value
      RaisePropertyChanged("ParameterFilePattern")
    End Set
  End Property

  Public Overridable Function CheckParameterFilePattern(Optional errLog As Log = Nothing) As Log
    Return TestParameterFilePattern(_paramsPat, errLog)
  End Function

  Public Overridable Function TestParameterFilePattern(potential As String, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' A missing "#" or ".xml" is only a warning, so such patterns are still accepted.
    If Not potential.Contains("#") Then errLog.AddEntry(LogCategories.Warning, "The parameters file pattern for external evaluation should have at least one wild-card (#) in it.  This will be required if the evaluation concurrency is greater than 1 or if you want old evaluation files to remain.", Nothing)
    ' EndsWith is case-sensitive here, so a ".XML" ending also produces the warning.
    If Not potential.EndsWith(".xml") Then errLog.AddEntry(LogCategories.Warning, "The parameters file pattern for external evaluation should have a "".xml"" extension since it is written in xml format.", Nothing)

    Return errLog
  End Function

  Public Property ResultFilePattern As String
    Get
      Return _resultsPat
    End Get
    Set(value As String)
      _resultsPat = value
      RaisePropertyChanged("ResultFilePattern")
    End Set
  End Property

  Public Overridable Function CheckResultFilePattern(Optional errLog As Log = Nothing) As Log
    Return TestResultFilePattern(_resultsPat, errLog)
  End Function

  Public Overridable Function TestResultFilePattern(potential As String, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If Not potential.Contains("#") Then errLog.AddEntry(LogCategories.Warning, "The results file pattern for external evaluation should have at least one wild-card (#) in it.  This will be required if the evaluation concurrency is greater than 1 or if you want old evaluation files to remain.", Nothing)
    If Not potential.EndsWith(".xml") Then errLog.AddEntry(LogCategories.Warning, "The results file pattern for external evaluation should have a "".xml"" extension since it is expected to be written in xml format.", Nothing)

    Return errLog
  End Function

  Public Property EvaluationDriver As String
    Get
      Return _evalDriver
    End Get
    Set(value As String)
      If value = _evalDriver Then Return
      _evalDriver = value
      RaisePropertyChanged("EvaluationDriver")
    End Set
  End Property

  Public Overridable Function CheckEvaluationDriver(Optional errLog As Log = Nothing) As Log
    Return TestEvaluationDriver(_evalDriver, errLog)
  End Function

  Public Overridable Function TestEvaluationDriver(potential As String, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(New LogEntry(LogCategories.Error, "The evaluation driver name must be a non-empty string."))
      Return errLog
    Else
      Dim resolvedName As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(potential)

      ' Check if file exists
      Try
        ' The file name is checked before the directory part. Only a name that passes both
        ' checks is tested for existence.
        If Path.GetFileName(resolvedName).IndexOfAny(Path.GetInvalidFileNameChars()) <> -1 Then
          errLog.AddEntry(New LogEntry(LogCategories.Error, $"The file name ""{Path.GetFileName(resolvedName)}"" contains one or more of the invalid characters ""{New String(Path.GetInvalidFileNameChars())}""."))
        ElseIf Path.GetDirectoryName(resolvedName).IndexOfAny(Path.GetInvalidPathChars()) <> -1 Then
          errLog.AddEntry(New LogEntry(LogCategories.Error, $"The path ""{Path.GetDirectoryName(resolvedName)}"" contains one or more of the invalid characters ""{New String(Path.GetInvalidPathChars())}""."))
        ElseIf Not File.Exists(resolvedName) Then
          Dim postfix As String = If(resolvedName = potential, String.Empty, $" ({resolvedName})")
          errLog.AddEntry(New LogEntry(LogCategories.Error, $"File ""{potential}{postfix}"" cannot be found.  Indirect evaluations require the existence of an external analysis file."))
        End If
      Catch ex As Exception
        Dim postfix As String = If(resolvedName = potential, String.Empty, $" ({resolvedName})")
        errLog.AddEntry(New LogEntry(LogCategories.Error, $"Directory ""{potential}{postfix}"" is not usable.  Exception is: {ex.GetType().FullName}: "".  Indirect evaluation requires a usable path."))
      End Try

      Return errLog
    End If
  End Function

  Public Property PurgeFiles As Boolean
    Get
      Return _purgeFiles
    End Get
    Set(value As Boolean)
      _purgeFiles = value
      RaisePropertyChanged("PurgeFiles")
    End Set
  End Property

  Public Overridable Function CheckPurgeFiles() As Log
    Return TestPurgeFiles(_purgeFiles)
  End Function

  Public Overridable Function TestPurgeFiles(potential As Boolean, Optional errLog As Log = Nothing) As Log
    ' Every Boolean value is accepted, so this only returns the log.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

#End Region

#Region " Constructors "

  Public Sub New()
    ' The driver name starts empty, which TestEvaluationDriver reports as an input error until
    ' it is set.
    Me.New(String.Empty)
  End Sub

  Public Sub New(evalDriver As String,
                  Optional evalDir As String = ".",
                  Optional paramPat As String = "params#.in.xml",
                  Optional resultsPat As String = "results#.out.xml",
                  Optional purgeFiles As Boolean = True,
                  Optional windowStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden)
    _paramsPat = paramPat
    _resultsPat = resultsPat
    _evalDriver = evalDriver
    _fDir = evalDir
    _purgeFiles = purgeFiles
    _windowStyle = windowStyle
  End Sub

  Public Sub New(copy As IndirectEvaluationHelper)
    ' The copy's index is not taken from the source, so it starts at 0. If both helpers share a
    ' directory, the copy's file names repeat those the source already used.
    Me.New(copy._evalDriver, copy._fDir, copy._paramsPat, copy._resultsPat, copy._purgeFiles, copy._windowStyle)
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Evaluates the responses associated with the given configuration indirectly through an external evaluation program.
  ''' </summary>
  ''' <param name="responses">An <see cref="IReadOnlyDictionary(Of Identified.IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))"/> that links the objects holding response functions and their corresponding response functions.</param>
  ''' <param name="upgConfig">An <see cref="SOSUpgradeConfiguration"/> upgrade configuration used as the basis for the response evaluation.</param>
  ''' <param name="evalNum">An <see cref="Integer"/> indexing this particular evaluation.</param>
  ''' <param name="errLog">An optional <see cref="Log"/> to which any errors are logged.  Log checking (<see cref="Log.GetMessages(LogCategory, String)"/>) can be used to investigate the errors that occurred.</param>
  ''' <returns>A <see cref="IReadOnlyDictionary(Of ResponseFunction, Response)"/> containing the associated <see cref="ResponseFunction"/>s and their resulting <see cref="Response"/>s.</returns>
  Public Overridable Function Evaluate(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                        upgConfig As SOSUpgradeConfiguration,
                                        evalNum As Integer,
                                        Optional errLog As Log = Nothing) As IReadOnlyDictionary(Of ResponseFunction, Response)
    Try
      ' Define file names
      Dim fNames As Pair(Of String, String) = CreateFilenames()

      ' Remove pre-existing files
      DoFilePurge(fNames.Second)

      ' Write a parameters file
      Dim idDict As Dictionary(Of String, IUniquelyIdentified) = WriteParamsFile(fNames.First, responses, upgConfig, evalNum)

      ' Create a process to which info is provided and runs the evaluation program.
      Dim evalDriver As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_evalDriver)
      Dim fDir As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_fDir)
      Using p As New Process()
      With p
        With .StartInfo
          .FileName = evalDriver
          ' Both paths are quoted so spaces survive, and the driver receives the parameters file
          ' first and the results file second. The working directory is not set, so a relative
          ' directory such as "." is resolved against this process's current directory.
          .Arguments = """" & Path.Combine(fDir, fNames.First) & """" & " " &
                       """" & Path.Combine(fDir, fNames.Second) & """"
          .WindowStyle = Me.WindowStyle
        End With
        ' WaitForExit has no timeout, so a driver that never exits blocks this call. The exit
        ' code is not read; the run is judged only by the results file read next.
        .Start()
        .WaitForExit()
      End With
      End Using

      ' Read results file
      Dim returnDict As IReadOnlyDictionary(Of ResponseFunction, Response) = ReadResultsFile(responses, fNames.Second, idDict, evalNum)

      ' If applicable, remove files generated by running the analysis 
      If _purgeFiles Then DoFilePurge(fNames)

      ' Return results
      Return returnDict

    Catch aEx As ArgumentException
      Throw New Exception($"The external evaluator encountered an invalid argument: {aEx.Message}  Evaluation cannot be completed.", aEx)
    Catch w32Ex As System.ComponentModel.Win32Exception
      ' Process.Start raises Win32Exception when the driver file cannot be started. It is
      ' replaced here by a message naming the driver.
      Throw New Exception($"The external evaluator was unable to find the evaluation program or script ""{_evalDriver}"".  Evaluation cannot be completed.")
    Finally
    End Try

  End Function

  ''' <summary>
  ''' This helper holds no caches, so there is nothing to clear.
  ''' </summary>
  Public Sub ClearCaches()
    'Nothing to clear here.
  End Sub

  ''' <summary>
  ''' This helper holds no references to resolve, so nothing is done.
  ''' </summary>
  Public Sub ResolveAllReferences(allRFs As Common.Collections.IReadOnlyKeyedCollection(Of System.Guid, ResponseFunction), Optional guidTransform As Converter(Of System.Guid, System.Guid) = Nothing)
    'Nothing to resolve here.
  End Sub

#Region " Equality operators "

  ''' <summary> Compares through the equality operator without checking the ID Maps. </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim other As IndirectEvaluationHelper = TryCast(obj, IndirectEvaluationHelper)
    ' This delegates to the = operator, which compares the fields, including the evaluation
    ' index.
    Return (Not other Is Nothing) AndAlso Me = other
  End Function

  Public Overridable Overloads Function Equals(other As Object, idMap As GUIDMapManager) As Boolean
    ' idMap is ignored; this is the same as the plain Equals.
    Return Me.Equals(other)
  End Function

  Public Overridable Function NonGUIDEquals(other As IndirectEvaluationHelper) As Boolean
    If other Is Nothing Then Return False
    If other Is Me Then Return True
    ' _purgeFiles is not part of this comparison, nor of the = operator.
    Return (_evalIndex = other._evalIndex AndAlso
      _evalDriver = other._evalDriver AndAlso
      _fDir = other._fDir AndAlso
      _paramsPat = other._paramsPat AndAlso
      _resultsPat = other._resultsPat AndAlso
      _windowStyle = other._windowStyle)
  End Function

  Public Shared Operator =(o1 As IndirectEvaluationHelper, o2 As IndirectEvaluationHelper) As Boolean
    If o1 Is o2 Then Return True
    If o1 Is Nothing OrElse o2 Is Nothing Then Return False
    Return (o1._evalIndex = o2._evalIndex AndAlso
      o1._evalDriver = o2._evalDriver AndAlso
      o1._fDir = o2._fDir AndAlso
      o1._paramsPat = o2._paramsPat AndAlso
      o1._resultsPat = o2._resultsPat AndAlso
      o1._windowStyle = o2._windowStyle)
  End Operator

  Public Shared Operator <>(o1 As IndirectEvaluationHelper, o2 As IndirectEvaluationHelper) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region

#End Region


#Region " Serialization "

  ''' <summary> Occurs when this object is being serialized. </summary>
  Public Event Serializing(sender As ISerializable, e As SerializeEventArgs) Implements ISerializable.Serializing

  Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Serialize
    errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

    RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

    ' Write data.
    into.AddString("ParamFilePattern", _paramsPat)
    into.AddString("ResultFilePattern", _resultsPat)
    into.AddString("EvaluationDriver", _evalDriver)
    into.AddString("FileDirectory", _fDir)
    ' The key is spelled "PergeFiles" here and in Deserialize. Both must keep the same spelling,
    ' or saved files will no longer load this setting and it will silently fall back to True.
    into.AddBoolean("PergeFiles", _purgeFiles)
    ' The style is stored by name, which Deserialize parses back with Enum.Parse.
    into.AddString("WindowStyle", _windowStyle.ToString())

    Return errLog
  End Function

  ''' <summary> Occurs when an element is being deserialized into this object. </summary>
  Public Event Deserializing(sender As ISerializable, e As DeserializeEventArgs) Implements ISerializable.Deserializing

  Public Overridable Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Dim styleStr As String

    RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

    ' Read data.
    _evalIndex = 0
    ' These assignments go through the properties, so each one raises PropertyChanged.
    ParameterFilePattern = Common.Serialization.UtilFuncs.ExtractString(from, "ParamFilePattern", "params#.in.xml", errLog, "Indirect Evaluator", "")
    ResultFilePattern = Common.Serialization.UtilFuncs.ExtractString(from, "ResultFilePattern", "results#.out.xml", errLog, "Indirect Evaluator", "")
    EvaluationDriver = Common.Serialization.UtilFuncs.ExtractString(from, "EvaluationDriver", String.Empty, errLog, "Indirect Evaluator", "")
    FileDirectory = Common.Serialization.UtilFuncs.ExtractString(from, "FileDirectory", ".", errLog, "Indirect Evaluator", "")
    PurgeFiles = Common.Serialization.UtilFuncs.ExtractBoolean(from, "PergeFiles", True, errLog, "Indirect Evaluator", "")
    styleStr = Common.Serialization.UtilFuncs.ExtractString(from, "WindowStyle", "Hidden", errLog, "Indirect Evaluator", "")

    ' Convert inputs to appropriate types.
    WindowStyle = DirectCast([Enum].Parse(GetType(ProcessWindowStyle), styleStr), ProcessWindowStyle)

    Return errLog
  End Function

#End Region


#Region " INotifyPropertyChanged "

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Sub RaisePropertyChanged(propName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
  End Sub

#End Region

#Region " Protected helpers "


  ''' <summary>
  ''' Reads the results file.
  ''' </summary>
  ''' <param name="responses">A <see cref="IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))"/> to link data responses to response functions.</param>
  ''' <param name="fName">A <see cref="String"/> containing the file's name.</param>
  ''' <param name="idMap">A <see cref="Dictionary(Of String, IUniquelyIdentified)"/> linking the string used to identify entities in the results file to the objects themselves.</param>
  ''' <param name="evalNum">An <see cref="Integer"/> containing the index of the evaluation.</param>
  Protected Function ReadResultsFile(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                            fName As String,
                            idMap As Dictionary(Of String, IUniquelyIdentified),
                            evalNum As Integer) _
                       As IReadOnlyDictionary(Of ResponseFunction, Response)
    ' Create an XML document.
    Dim doc As New XmlDocument()
    ' Clearing the resolver stops the document from fetching external DTDs or entities while
    ' loading.
    doc.XmlResolver = Nothing

    ' Load a document contained in the file.
    Dim resolveFDir As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_fDir)

    doc.Load(Path.Combine(resolveFDir, fName))
    ' The indexer returns the first child element with this name, so the root element of the
    ' results file must be named "IndirectResultsFile".
    Dim resultsNode As XmlElement = doc("IndirectResultsFile")

    If resultsNode Is Nothing Then Throw New System.Exception("Xml results document read with no ""IndirectResultsFile"" node.")

    ' Read nodes
    Dim returnDict As New UIDDictionary(Of ResponseFunction, Response)(50)
    For Each resultsChildNode As XmlNode In resultsNode
      Dim resString As String

      Select Case resultsChildNode.LocalName
        Case "SOSResults"
          resString = "SOSResults"
        Case Else

          ' Ignore any node we're not expecting.
          Continue For
      End Select

      ' Read in the attributes corresponding to which component of the SOS is being identified for response output.
      Dim idAttrib As XmlAttribute = resultsChildNode.Attributes("Entity")
      ' The Entity value on SOSResults is required but not used further. Each ModelResults node
      ' below carries its own Entity, which picks the object.
      If idAttrib Is Nothing Then Throw New Exception(resString & " node found with no ""Entity"" attribute")

      ' Read in the responses of interest.
      For Each modChildNode As XmlNode In resultsChildNode
        Select Case modChildNode.LocalName
          Case "ModelResults"
            ReadSuppliedResponses(responses, modChildNode, idMap, returnDict)
          Case Else
            ' IGNORE! 
            Continue For
        End Select
      Next
    Next

    Return returnDict
  End Function

  Protected Function ReadSuppliedResponses(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                            resNode As XmlNode,
                                            idMap As Dictionary(Of String, IUniquelyIdentified),
                                            Optional retDict As IDictionary(Of ResponseFunction, Response) = Nothing) _
                                       As IDictionary(Of ResponseFunction, Response)
    Dim idAttrib As XmlAttribute = resNode.Attributes("Entity")
    If idAttrib Is Nothing Then Throw New Exception($"{resNode.LocalName} node found with no ""Entity"" attribute.  Evaluation cannot complete.")


    ' Figure out which entity we're looking at.
    Dim resID As String = idAttrib.Value
    ' The Entity string must be one written to the parameters file; an unknown string throws
    ' KeyNotFoundException. The entity must also have an entry in responses, or the next line
    ' throws.
    Dim resEnt As IUniquelyIdentified = idMap(resID)
    Dim subsidiaryResponses As IReadOnlyDictionary(Of String, ResponseFunction) = responses(resEnt)

    ' Fetch the component's requested responses.
    Dim requestsNode As XmlElement = resNode("RequestedResponses")
    If requestsNode Is Nothing Then Throw New Exception($"Node ""{resNode.LocalName}"" does not have a ""RequestedResponses"" node within it.  Evaluation cannot complete.")

    ' Initialize a return dictionary if it's not already defined.
    If retDict Is Nothing Then retDict = New UIDDictionary(Of ResponseFunction, Response)(subsidiaryResponses.Count)
    For Each reqChildNode As XmlNode In requestsNode
      Select Case reqChildNode.LocalName
        Case "Response"
          ' Do nothing
        Case Else
          ' Ignore anything else.
          Continue For
      End Select

      ' Read in the name of the response.
      Dim RIDAttrib As XmlAttribute = reqChildNode.Attributes("ID")
      If RIDAttrib Is Nothing Then Throw New Exception($"Response node found that does not have an ""ID"" attribute.  Evaluation cannot complete.")

      Dim curResID As String = RIDAttrib.Value
      ' A response type missing from the file leaves its map as Nothing, or the single value as
      ' NegativeInfinity. The Response is still built from whatever was found.
      Dim prdResult As DateRangeMap(Of Double) = Nothing
      Dim cumResult As DateRangeMap(Of Double) = Nothing
      Dim svResult As Double = Double.NegativeInfinity

      ' Read in the values for it.
      For Each valChildNode As XmlNode In reqChildNode
        Select Case valChildNode.LocalName
          Case "ResponseType"
            ' Do nothing
          Case Else
            ' Ignore anything else.
            Continue For
        End Select

        ' Read in this respone type.
        Dim typeAttrib As XmlAttribute = valChildNode.Attributes("Type")
        If typeAttrib Is Nothing Then Throw New Exception($"ResponseType node found that does not have a ""Type"" attribute.  Evaluation cannot complete.")

        ' Look for appropriate to read
        Select Case typeAttrib.Value
          Case "Per-Period"
            prdResult = ReadResponseDict(valChildNode)
          Case "Cumulative"
            cumResult = ReadResponseDict(valChildNode)
          Case "Single Value"
            svResult = ReadSingValResp(valChildNode)
          Case Else
            ' Ignore anything else.
            Continue For
        End Select
      Next

      ' Store it in the dictionary.
      retDict.Add(subsidiaryResponses(curResID), New Response(cumResult, prdResult, svResult))
    Next

    Return retDict
  End Function

  Protected Shared Function ReadResponseDict(fromNode As XmlNode) As DateRangeMap(Of Double)
    ' The capacity counts all child nodes, including any that are not Value elements.
    Dim retObj As New DateRangeMap(Of Double)(fromNode.ChildNodes.Count, True)
    For Each resultsChildNode As XmlNode In fromNode
      Select Case resultsChildNode.LocalName
        Case "Value"
          ' Read in the date range of the value.
          Dim idAttrib As XmlAttribute = resultsChildNode.Attributes("DateRange")
          ' Every Value element must carry a DateRange attribute; without one this line throws.
          Dim dr As DateRange = DateRange.Parse(idAttrib.Value)

          ' Read in the actual value.
          Dim val As Double = Double.Parse(resultsChildNode.InnerText)

          ' Add the responses.
          retObj.Add(dr, val)
        Case Else
          ' IGNORE!
      End Select
    Next

    Return retObj
  End Function

  Protected Shared Function ReadSingValResp(fromNode As XmlNode) As Double
    ' If there is no Value child, NegativeInfinity is returned, the same marker
    ' ReadSuppliedResponses uses for "no single value read".
    Dim resultValue As Double = Double.NegativeInfinity
    For Each resultsChildNode As XmlNode In fromNode
      Select Case resultsChildNode.LocalName
        Case "Value"
          ' Read in the actual value.
          Return Double.Parse(resultsChildNode.InnerText)
        Case Else
          ' IGNORE!
      End Select
    Next
    Return resultValue
  End Function

  ''' <summary> Writes the parameters file. </summary>
  ''' <param name="fName"> Name of the file. </param>
  ''' <param name="responses"> The responses. </param>
  ''' <param name="config"> The configuration. </param>
  ''' <param name="evalNum"> The evaluation number. </param>
  Protected Function WriteParamsFile(fName As String,
                                      responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                      config As SOSUpgradeConfiguration,
                                      evalNum As Integer) _
                                 As Dictionary(Of String, IUniquelyIdentified)
    Dim writer As XmlTextWriter = Nothing
    Try
      Dim fDir As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_fDir)

      ' Open a file for output.
      writer = New XmlTextWriter(Path.Combine(fDir, fName), System.Text.Encoding.ASCII)

      ' Format the output
      writer.Formatting = Formatting.Indented

      ' Write basic structure
      writer.WriteStartElement("IndirectParameterFile") ' Start a new Parameter file.
      ' The Name attribute holds only the file name, not the directory.
      writer.WriteAttributeString("Name", fName)
      writer.WriteAttributeString("EvaluationNumber", evalNum.ToString())

      Dim idDict As Dictionary(Of String, IUniquelyIdentified) = WriteUpgrades(config, responses, writer)

      ' End the parameter file.
      writer.WriteEndElement()

      Return idDict
    Finally
      ' Flush and Close run even if writing throws. The exception then propagates, so the driver
      ' is never started, though a partial file may remain.
      If writer IsNot Nothing Then
        writer.Flush()
        writer.Close()
      End If
    End Try
  End Function

  ''' <summary> Writes out the upgrades associated with the system of systems. </summary>
  ''' <param name="sosConfig"> The system of systems upgrade configuration. </param>
  ''' <param name="responses"> The responses. </param>
  ''' <param name="writer"> The writer to use for writing. </param>
  ''' <returns> A Dictionary  containing entity names and their ids. </returns>
  Protected Function WriteUpgrades(sosConfig As SOSUpgradeConfiguration,
                                    responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                    writer As XmlWriter) _
                               As Dictionary(Of String, IUniquelyIdentified)

    Dim upgMaps As IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) = sosConfig.GetUpgradeMaps()
    ' The capacity is one slot for the SOS plus one per model configuration and one per echelon.
    Dim idDict As New Dictionary(Of String, IUniquelyIdentified)(1 + sosConfig.ModelUpgradeConfigs.Count + sosConfig.EchelonResponses.Count)

    ' Link System of Systems response functions to their responses.
    Dim sos As SystemOfSystems = sosConfig.SystemOfSystems
    writer.WriteStartElement("SOSUpgrades")
    ' Entity strings use the "{0} - {1}" format and must be unique. Add throws ArgumentException
    ' if two entities produce the same string, and the driver must echo the strings back
    ' unchanged.
    Dim sosName As String = sos.GetTypeAndIDString("{0} - {1}")
    writer.WriteAttributeString("Entity", sosName)
    idDict.Add(sosName, sos)

    ' Write out desired SOS upgrades
    For Each tKVP As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In upgMaps
      writer.WriteStartElement("SOSOption")
      writer.WriteAttributeString("ID", tKVP.Key.GetTypeAndIDString("{0} - {1}"))
      For Each suKVP As KeyValuePair(Of DateRange, SOSTechnologySuboption) In tKVP.Value
        writer.WriteStartElement("SOSUpgrade")
        writer.WriteAttributeString("DateRange", suKVP.Key.ToString("d"))
        writer.WriteString(suKVP.Value.StringID)
        writer.WriteEndElement()
      Next
      writer.WriteEndElement()
    Next

    ' Write the nested elements with in the model node.
    For Each modConfig As ModelUpgradeConfiguration In sosConfig.ModelUpgradeConfigs.Values
      ' Model and echelon elements are written before the SOSUpgrades end element below, so they
      ' nest inside it.
      WriteUpgrades(modConfig, responses, writer, idDict)
    Next

    ' Write the nested elements with in the echelon node.
    For Each echConfig As EchelonResponseSet In sosConfig.EchelonResponses.Values
      ' The echelon overload writes nothing and adds nothing to idDict. Results naming an
      ' echelon entity therefore cannot be looked up when reading.
      WriteUpgrades(echConfig, responses, writer, idDict)
    Next

    ' Write the responses desired for the SOS
    Dim resps As IReadOnlyDictionary(Of String, ResponseFunction) = Nothing
    ' If the SOS has no requested responses, resps stays Nothing and an empty RequestedResponses
    ' element is written.
    responses.TryGetValue(sos, resps)
    WriteDesiredResponses(resps, writer)

    ' Finish up
    writer.WriteEndElement()

    Return idDict
  End Function

  ''' <summary> Writes out the upgrades associated with a model; <paramref name="modConfig"/> is the model upgrade configuration. </summary>
  ''' <param name="modConfig"> The model upgrade configuration. </param>
  ''' <param name="responses"> The responses. </param>
  ''' <param name="writer"> The writer to use for writing. </param>
  ''' <param name="idMap"> A Dictionary  containing entity names and their ids. </param>
  ''' <returns> An XmlWriter containing the associated XML writer. </returns>
  Protected Function WriteUpgrades(modConfig As ModelUpgradeConfiguration,
                                    responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                    writer As XmlWriter,
                                    idMap As Dictionary(Of String, IUniquelyIdentified)) _
                               As XmlWriter
    Dim upgMaps As IReadOnlyDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) = modConfig.GetUpgradeMaps()

    ' Link models to their system dynamics-based response functions.
    Dim mod_ As Model = modConfig.Model
    writer.WriteStartElement("ModelUpgrades")
    Dim modName As String = mod_.GetTypeAndIDString("{0} - {1}")
    writer.WriteAttributeString("Entity", modName)
    idMap.Add(modName, mod_)

    ' Write out desired model upgrades
    For Each tKVP As KeyValuePair(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) In upgMaps
      writer.WriteStartElement("ModelOption")
      writer.WriteAttributeString("ID", tKVP.Key.GetTypeAndIDString("{0} - {1}"))
      For Each suKVP As KeyValuePair(Of DateRange, ModelTechnologySuboption) In tKVP.Value
        writer.WriteStartElement("ModelUpgrade")
        writer.WriteAttributeString("DateRange", suKVP.Key.ToString("d"))
        writer.WriteString(suKVP.Value.StringID)
        writer.WriteEndElement()
      Next
      writer.WriteEndElement()
    Next

    ' Grab the Model system-dynamics data responses
    Dim resps As IReadOnlyDictionary(Of String, ResponseFunction) = Nothing
    responses.TryGetValue(mod_, resps)
    WriteDesiredResponses(resps, writer)

    writer.WriteEndElement()

    ' The writer is returned so calls can be chained; its state has already advanced past the
    ' closed ModelUpgrades element.
    Return writer
  End Function

  ''' <summary> Writes out the upgrades associated with an echelon. </summary>
  ''' <param name="echConfig"> The echelon to which the data pertains. </param>
  ''' <param name="responses"> The responses. </param>
  ''' <param name="writer"> The writer. </param>
  ''' <param name="idMap"> A Dictionary  containing entity names and their ids. </param>
  ''' <returns> An XmlWriter containing the associated writer. </returns>
  Protected Function WriteUpgrades(echConfig As EchelonResponseSet,
                                    responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)),
                                    writer As XmlWriter,
                                    idMap As Dictionary(Of String, IUniquelyIdentified)) _
                               As XmlWriter
    ' Nothing is written for an echelon, and idMap is left unchanged.
    Return writer
  End Function

  ''' <summary> Writes out the desired responses of interest. </summary>
  ''' <param name="responses"> The responses. </param>
  ''' <param name="writer"> The writer to use for writing. </param>
  ''' <returns> The associated XmlWriter. </returns>
  Protected Function WriteDesiredResponses(responses As IReadOnlyDictionary(Of String, ResponseFunction), writer As XmlWriter) As XmlWriter
    writer.WriteStartElement("RequestedResponses")

    ' An empty RequestedResponses element is still written, so every entity element has one.
    If responses Is Nothing Then
      writer.WriteEndElement()
      Return writer
    End If

    For Each kvp As KeyValuePair(Of String, ResponseFunction) In responses
      writer.WriteStartElement("Response")
      writer.WriteAttributeString("ID", kvp.Key)
      ' One ResponseType element is written for each enabled kind. These strings must match the
      ' Type values handled in ReadSuppliedResponses. A function with no kinds enabled gets a
      ' Response element with no types.
      If kvp.Value.UseCumulativeResponses Then writer.WriteElementString("ResponseType", "Cumulative")
      If kvp.Value.UsePeriodResponses Then writer.WriteElementString("ResponseType", "Per-Period")
      If kvp.Value.UseSingleValueResponse Then writer.WriteElementString("ResponseType", "Single Value")
      writer.WriteEndElement()
    Next
    writer.WriteEndElement()

    Return writer
  End Function

  Protected Function CreateFilenames() As Pair(Of String, String)
    SyncLock _fNameLock
      ' The index is read and incremented inside one lock, so concurrent Evaluate calls get
      ' distinct names. For example, with "params#.in.xml", index 3 gives "params3.in.xml" and
      ' "results3.out.xml", and the next call uses 4. A pattern without "#" gives the same name
      ' on every call.
      Dim indexStr As String = _evalIndex.ToString()
      ' Replace substitutes every "#" in the pattern, not only the first.
      Dim retVal As New Pair(Of String, String)(_paramsPat.Replace("#", indexStr), _resultsPat.Replace("#", indexStr))

      _evalIndex += 1

      Return retVal
    End SyncLock
  End Function

  Private Sub DoFilePurge(files As Pair(Of String, String))
    DoFilePurge(files.First)
    DoFilePurge(files.Second)
  End Sub

  Private Sub DoFilePurge(fName As String)
    ' A null or empty name is skipped, so no delete is attempted.
    If String.IsNullOrEmpty(fName) Then Return

    Dim fDir_ As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_fDir)
    ' File.Delete does nothing when the file is absent, but it throws if the directory is
    ' missing or the file is in use.
    File.Delete(Path.Combine(fDir_, fName))
  End Sub

#End Region

End Class
