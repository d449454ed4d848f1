' Reads evaluator, fitness-assessor, normalizer and response settings from XML nodes. The section
' readers choose a concrete type from a Type attribute, open a typed child node on the output
' archive, then walk a chain of readers. Each reader finds its own named element inside the one it
' was given and passes that element to the next, more general reader, down to a general level that
' calls ReadEntityData before its own fields. Once a level's element is found, every field of that
' level is written, using a default from code when the element is missing. Each reader returns the
' log it received, so problems from the whole walk collect in one log; ReadResponseData instead
' returns that log paired with a built Response.
Imports Common.Serialization
Imports Common.Logging
Imports Common.XML.UtilFuncs
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Collections
Imports Common.Tuples

Partial Public Class XMLSerializer
  Inherits Global.Common.Serialization.XMLSerializer

#Region "Response"

  ''' <summary>
  ''' Builds a Response from a Response element. If that element is absent, the returned pair holds
  ''' the log and Nothing instead of a Response, so callers must check the second item.
  ''' </summary>
  Public Overridable Function ReadResponseData(ByVal reader As System.Xml.XmlNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As Common.Util.Pair(Of Common.Logging.Log, Response)
    Dim dataNode As System.Xml.XmlNode = FindNode(reader, "Response", errLog)
    If dataNode Is Nothing Then Return New Common.Util.Pair(Of [Common].Logging.Log, Response)(errLog, Nothing)

    'Reponse readings
    Dim singularValue As Double = Double.NegativeInfinity
    ' When there is no SingularValue element, negative infinity is kept as the value handed to
    ' Response.
    Dim singularValueNode As System.Xml.XmlNode = FindNode(dataNode, "SingularValue")
    If Not singularValueNode Is Nothing Then
      singularValue = ParseDouble(singularValueNode.InnerText, "SingularValue of ResponseData", errLog)
    End If

    ' Each PeriodValue needs a DateRange attribute, a range that parses, and a value that parses.
    ' An entry failing any of these is skipped and the loop goes on. For example, three
    ' PeriodValue elements with one lacking DateRange give a map of two entries.
    Dim singularValueNodes = FindNodes(dataNode, "PeriodValue")
    Dim responseMap As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(singularValueNodes.Count, True)
    For Each periodValueNode In singularValueNodes
      Dim dateRangeAttrib As System.Xml.XmlAttribute = FindAttribute(periodValueNode, "DateRange", errLog)
      If (dateRangeAttrib Is Nothing) Then Continue For

      Dim dateRange As DateRange = ParseDateRange(dateRangeAttrib.Value, "DateRange of PeriodValue", errLog)
      If dateRange Is Nothing Then Continue For

      Dim value = ParseDouble(periodValueNode.InnerText, "Value of PeriodValue", errLog)
      ' Entries whose parsed value equals Double.MinValue are left out of the map.
      If value = Double.MinValue Then Continue For

      responseMap.Add(dateRange, value)
    Next

    ' CumulativeValue elements follow the same skip rules as PeriodValue but fill a separate map.
    Dim cumulativeNodes = FindNodes(dataNode, "CumulativeValue")
    Dim cumulativeMap As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(singularValueNodes.Count, True)
    For Each cumulativeValueNode In cumulativeNodes
      Dim dateRangeAttrib As System.Xml.XmlAttribute = FindAttribute(cumulativeValueNode, "DateRange", errLog)
      If (dateRangeAttrib Is Nothing) Then Continue For

      Dim dateRange As DateRange = ParseDateRange(dateRangeAttrib.Value, "DateRange of CumulativeValue", errLog)
      If dateRange Is Nothing Then Continue For

      Dim value = ParseDouble(cumulativeValueNode.InnerText, "Value of CumulativeValue", errLog)
      If value = Double.MinValue Then Continue For

      cumulativeMap.Add(dateRange, value)
    Next

    ' Response takes the cumulative map first, then the period map, then the single value; keep
    ' that order if the constructor changes.
    Return MakePair(errLog, New Response(cumulativeMap, responseMap, singularValue))
  End Function
#End Region 'Response

#Region "Evaluators"

#Region "Evaluator"

  'public class Evaluator
  Public Overridable Function ReadEvaluatorSection(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ' Entry point for an Evaluator element that carries a Type attribute. Without the element or
    ' the attribute, nothing is written and the log is returned as is.
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "Evaluator", errLog)
    If (childNode Is Nothing) Then Return errLog

    Dim typeAttrib As System.Xml.XmlAttribute = FindAttribute(childNode, "Type", errLog)
    If (typeAttrib Is Nothing) Then Return errLog

    Dim typestr As String = typeAttrib.Value

    ' The child node is added with the base Evaluator type before Type is checked. An unrecognised
    ' Type therefore still leaves this empty node, typed as Evaluator, in the archive.
    Dim subWriter As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(Evaluator), "Evaluator")

    ' Each branch replaces the node's type with the concrete one. It then hands the outer
    ' Evaluator element to that type's reader, which looks for its own element nested inside it.
    If typestr = "BasicModelEvaluator" Then
      subWriter.EntityType = GetType(BasicModelEvaluator)

      ReadBasicModelEvaluatorData(childNode, subWriter, errLog)
    ElseIf typestr = "LSCModelEvaluator" Then
      subWriter.EntityType = GetType(LSCModelEvaluator)

      ReadLSCModelEvaluatorData(childNode, subWriter, errLog)
    ElseIf typestr = "BasicSOSEvaluator" Then
      subWriter.EntityType = GetType(BasicSOSEvaluator)

      ReadBasicSOSEvaluatorData(childNode, subWriter, errLog)
    End If


    Return errLog
  End Function

  ''' <summary>
  ''' Chain for this type: BasicSOSEvaluator holds SOSEvaluator, which holds the general Evaluator
  ''' element read by ReadEvaluatorData.
  ''' </summary>
  Public Overridable Function ReadBasicSOSEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "BasicSOSEvaluator", errLog)
    If (childNode Is Nothing) Then Return errLog

    ReadSOSEvaluatorData(childNode, writer, errLog)

    Return errLog
  End Function

  Public Overridable Function ReadSOSEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "SOSEvaluator", errLog)
    If (childNode Is Nothing) Then Return errLog

    ReadEvaluatorData(childNode, writer, errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' LSCModelEvaluator holds a BasicModelEvaluator element, read first so the general fields land
  ''' before the LSC-specific ones. The remaining elements are its siblings inside
  ''' LSCModelEvaluator. If BasicModelEvaluator is missing, the LSC fields below are still read.
  ''' </summary>
  Public Overridable Function ReadLSCModelEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "LSCModelEvaluator", errLog)
    If childNode Is Nothing Then Return errLog

    ReadBasicModelEvaluatorData(childNode, writer, errLog)

    Dim designFileName As String = String.Empty
    ' Each optional element passes its default to FindNode along with the Warning category. The
    ' default stays in effect when the element is absent, so the archive key is always written.
    Dim designNode As System.Xml.XmlNode = FindNode(childNode, "DesignFileName", errLog, LogCategories.Warning, designFileName)
    If Not designNode Is Nothing Then designFileName = designNode.InnerText
    writer.AddString("DesignFileName", designFileName)

    ' A built-in connection string is the fallback when LSCConnectionString is not given.
    Dim connectionString As String = "tcp://lsc:50051/EPCServer"
    Dim connectionNode As System.Xml.XmlNode = FindNode(childNode, "LSCConnectionString", errLog, LogCategories.Warning, connectionString)
    If Not connectionNode Is Nothing Then connectionString = connectionNode.InnerText
    writer.AddString("LSCConnectionString", connectionString)

    Dim altName As String = String.Empty
    Dim altNode As System.Xml.XmlNode = FindNode(childNode, "AlternateFileName", errLog, LogCategories.Warning, altName)
    If Not altNode Is Nothing Then altName = altNode.InnerText
    writer.AddString("AlternateFileName", altName)

    Dim jobFolder As String = String.Empty
    Dim jobNode As System.Xml.XmlNode = FindNode(childNode, "JobFolder", errLog, LogCategories.Warning, jobFolder)
    If Not jobNode Is Nothing Then jobFolder = jobNode.InnerText
    writer.AddString("JobFolder", jobFolder)

    Dim copyBackFolder As String = String.Empty
    Dim copyBackNode As System.Xml.XmlNode = FindNode(childNode, "CopyBackFolder", errLog, LogCategories.Warning, copyBackFolder)
    If Not copyBackNode Is Nothing Then copyBackFolder = copyBackNode.InnerText
    writer.AddString("CopyBackFolder", copyBackFolder)

    Dim autoDetectDependencies As Boolean = True
    Dim autoDetectDepsNode As System.Xml.XmlNode = FindNode(childNode, "AutoDetectDependencies", errLog, LogCategories.Warning, autoDetectDependencies)
    If Not autoDetectDepsNode Is Nothing Then autoDetectDependencies = ParseBoolean(autoDetectDepsNode.InnerText, "AutoDetectDependencies of LSC Evaluator", errLog)
    writer.AddBoolean("AutoDetectDependencies", autoDetectDependencies)

    ' FileToCopy texts are collected in document order exactly as written. No matching elements
    ' give an empty list, which is still stored as CopyFiles.
    Dim copyFilesNodes = FindNodes(childNode, Nothing, LogCategories.Information, "FileToCopy")
    Dim files As List(Of String) = New List(Of String)(copyFilesNodes.Count)
    For Each copyFileNode In copyFilesNodes
      files.Add(copyFileNode.InnerText)
    Next
    writer.AddObject("CopyFiles", files)

    Dim copyBackFilesNodes = FindNodes(childNode, Nothing, LogCategories.Information, "FileToCopyBack")
    ' A new list is created rather than clearing the old one, so the list already passed as
    ' CopyFiles is not changed by this loop.
    files = New List(Of String)(copyBackFilesNodes.Count)
    For Each copyFileNode In copyBackFilesNodes
      files.Add(copyFileNode.InnerText)
    Next
    writer.AddObject("CopyBackFiles", files)

    Return errLog
  End Function

  ''' <summary>
  ''' Chain for this type: BasicModelEvaluator holds ModelEvaluator, which holds the general
  ''' Evaluator element.
  ''' </summary>
  Public Overridable Function ReadBasicModelEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "BasicModelEvaluator", errLog)
    If (childNode Is Nothing) Then Return errLog

    ReadModelEvaluatorData(childNode, writer, errLog)

    Return errLog
  End Function

  'public interface ModelEvaluator
  Public Overridable Function ReadModelEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ' Shared middle step for model evaluators; both BasicModelEvaluator and, through it,
    ' LSCModelEvaluator arrive here.
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "ModelEvaluator", errLog)
    If (childNode Is Nothing) Then Return errLog

    ReadEvaluatorData(childNode, writer, errLog)

    Return errLog
  End Function

#End Region 'ModelEvaluator

#Region "Evaluator"
  ''' <summary>
  ''' Common end of every evaluator chain. It writes entity data, the two flags, and then the
  ''' indirect and direct helper nodes, in that order.
  ''' </summary>
  Public Overridable Function ReadEvaluatorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "Evaluator", errLog)
    If datanode Is Nothing Then Return errLog

    ReadEntityData(datanode, writer, errLog)

    Dim isBatchEvaluator As Boolean = False
    Dim batchNode As System.Xml.XmlNode = FindNode(datanode, "IsBatchEvaluator", errLog, LogCategories.Warning, isBatchEvaluator)
    ' The current value is passed to ParseBoolean as its fallback, alongside the Warning category.
    If Not batchNode Is Nothing Then isBatchEvaluator = ParseBoolean(batchNode.InnerText, "IsBatchEvaluator of Evaluator", errLog, LogCategories.Warning, isBatchEvaluator)
    writer.AddBoolean("IsBatchEvaluator", isBatchEvaluator)

    Dim trackVisitation As Boolean = False
    Dim trackVisNode As System.Xml.XmlNode = FindNode(datanode, "TrackVisitationStats", errLog, LogCategories.Warning, trackVisitation)
    If Not trackVisNode Is Nothing Then trackVisitation = ParseBoolean(trackVisNode.InnerText, "TrackVisitationStats of Evaluator", errLog, LogCategories.Warning, trackVisitation)
    writer.AddBoolean("TrackVisitationStats", trackVisitation)

    ' Both helper child nodes are always added once the Evaluator element is found. A missing
    ' ExternalEvaluator or DirectEvaluator element leaves its helper node empty rather than
    ' absent.
    Dim indirectSubWriter As Common.Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(IndirectEvaluationHelper), "IndirectHelper")
    ReadIndirectEvalHelperData(datanode, indirectSubWriter, errLog)

    Dim directSubWriter As Common.Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(DirectEvaluationHelper), "DirectHelper")
    ReadDirectEvalHelperData(datanode, directSubWriter, errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Reads the ExternalEvaluator element into the indirect helper node. Every field has a default,
  ''' so a present but empty ExternalEvaluator still yields all seven keys.
  ''' </summary>
  Public Overridable Function ReadIndirectEvalHelperData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "ExternalEvaluator", errLog)
    If childNode Is Nothing Then Return errLog

    Dim paramFilePattern As String = "params#.in.xml"
    Dim pfpNode As System.Xml.XmlNode = FindNode(childNode, "ParamFilePattern", errLog, LogCategories.Warning, paramFilePattern)
    If Not pfpNode Is Nothing Then paramFilePattern = pfpNode.InnerText
    writer.AddString("ParamFilePattern", paramFilePattern)

    Dim resultFilePattern As String = "results#.out.xml"
    Dim rfpNode As System.Xml.XmlNode = FindNode(childNode, "ResultFilePattern", errLog, LogCategories.Warning, resultFilePattern)
    If Not rfpNode Is Nothing Then resultFilePattern = rfpNode.InnerText
    writer.AddString("ResultFilePattern", resultFilePattern)

    Dim evalDriver As String = String.Empty
    Dim edNode As System.Xml.XmlNode = FindNode(childNode, "EvaluationDriver", errLog, LogCategories.Warning, evalDriver)
    If Not edNode Is Nothing Then evalDriver = edNode.InnerText
    writer.AddString("EvaluationDriver", evalDriver)

    If (Not pfpNode Is Nothing) Then paramFilePattern = pfpNode.InnerText
    writer.AddString("ParamFilePattern", paramFilePattern)

    Dim fileDir As String = "."
    Dim fdNode As System.Xml.XmlNode = FindNode(childNode, "FileDirectory", errLog, LogCategories.Warning, fileDir)
    If Not fdNode Is Nothing Then fileDir = fdNode.InnerText
    writer.AddString("FileDirectory", fileDir)

    Dim purgeFiles As Boolean = True
    ' The element name and the archive key are both spelled PergeFiles. Anything reading or
    ' writing this setting must use that exact spelling.
    Dim pfNode As System.Xml.XmlNode = FindNode(childNode, "PergeFiles", errLog, LogCategories.Warning, purgeFiles)
    If Not pfNode Is Nothing Then purgeFiles = ParseBoolean(pfNode.InnerText, "PergeFiles of IndirectEvaluator", errLog, LogCategories.Warning, purgeFiles)
    writer.AddBoolean("PergeFiles", purgeFiles)

    Dim windowStyle As String = "Hidden"
    Dim wsNode As System.Xml.XmlNode = FindNode(childNode, "WindowStyle", errLog, LogCategories.Warning, windowStyle)
    If Not wsNode Is Nothing Then windowStyle = wsNode.InnerText
    writer.AddString("WindowStyle", windowStyle)

    Return errLog
  End Function

  ''' <summary>
  ''' Reads the DirectEvaluator element into four archive entries: assembly names, assembly
  ''' mappings, evaluator type mappings and per-evaluator parameters. Each list is written even when
  ''' empty.
  ''' </summary>
  Public Overridable Function ReadDirectEvalHelperData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "DirectEvaluator", errLog)
    If childNode Is Nothing Then Return errLog

    Dim dllNames = FindNodes(childNode, "DLL",,)
    Dim assemblyNames As List(Of String) = New List(Of String)(dllNames.Count)
    For Each dllNode In dllNames
      assemblyNames.Add(dllNode.InnerText)
    Next
    writer.AddObject("AssemblyNames", assemblyNames)

    Dim dllMaps = FindNodes(childNode, "DLLMapping",,)
    Dim assembyMaps As List(Of Pair(Of System.Guid, String)) = New List(Of Pair(Of Guid, String))(dllMaps.Count)
    For Each dllMapNode In dllMaps
      ' A mapping needs an RFID attribute that parses. Mappings without one, or whose RFID equals
      ' Guid.Empty, are skipped; the element text becomes the mapped name.
      Dim rfidattrib As System.Xml.XmlAttribute = FindAttribute(dllMapNode, "RFID", errLog)
      If rfidattrib Is Nothing Then Continue For

      Dim rfid As Guid = ParseGuid(rfidattrib.Value, "RFID of AssemblyMapping", errLog)
      If rfid = Guid.Empty Then Continue For

      Dim dllName As String = dllMapNode.InnerText
      assembyMaps.Add(MakePair(rfid, dllName))
    Next
    writer.AddObject("AssemblyMappings", assembyMaps)

    Dim evalClassMaps = FindNodes(childNode, "EvaluatorMapping",,)
    Dim evalMaps As List(Of Pair(Of System.Guid, String)) = New List(Of Pair(Of Guid, String))(evalClassMaps.Count)
    For Each evalMap In evalClassMaps
      ' Same RFID rules as DLLMapping; the element text is stored as the evaluator class name.
      Dim rfidattrib As System.Xml.XmlAttribute = FindAttribute(evalMap, "RFID", errLog)
      If rfidattrib Is Nothing Then Continue For

      Dim rfid As Guid = ParseGuid(rfidattrib.Value, "RFID of EvaluatorMapping", errLog)
      If rfid = Guid.Empty Then Continue For

      Dim clsName As String = evalMap.InnerText
      evalMaps.Add(MakePair(rfid, clsName))
    Next
    writer.AddObject("EvaluatorTypeMappings", evalMaps)

    ' A Parameters element is kept only if it has both DLL and Evaluator attributes. Inside it,
    ' Param elements without a Key are skipped.
    Dim assemblyParamsNodes = FindNodes(childNode, "Parameters",,)
    Dim paramLists As List(Of Tuple(Of String, String, IDictionary(Of String, String))) = New List(Of Tuple(Of String, String, IDictionary(Of String, String)))(assemblyParamsNodes.Count)
    For Each assemblyNode In assemblyParamsNodes
      Dim dllAttrib As System.Xml.XmlAttribute = FindAttribute(assemblyNode, "DLL", errLog)
      If dllAttrib Is Nothing Then Continue For
      Dim dll As String = dllAttrib.Value

      Dim clsAttrib As System.Xml.XmlAttribute = FindAttribute(assemblyNode, "Evaluator", errLog)
      If clsAttrib Is Nothing Then Continue For
      Dim cls As String = clsAttrib.Value

      Dim paramNodes As Common.Collections.IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(assemblyNode, "Param",,)
      Dim subMap As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)(paramNodes.Count)
      For Each paramNode In paramNodes
        Dim keyAttrib As System.Xml.XmlAttribute = FindAttribute(paramNode, "Key", errLog)
        If keyAttrib Is Nothing Then Continue For
        Dim key As String = keyAttrib.Value

        ' Dictionary.Add throws on a key already present, so two Param elements with the same Key
        ' in one Parameters block stop this read with an exception.
        subMap.Add(key, paramNode.InnerText)
      Next

      ' Each entry is stored as a tuple of DLL name, evaluator name and its parameter map. For
      ' example, DLL="a" Evaluator="b" with one Param Key="k" gives ("a", "b", {k: text}).
      paramLists.Add(New Tuple(Of String, String, IDictionary(Of String, String))(dll, cls, subMap))
    Next
    writer.AddObject("EvaluatorParams", paramLists)


    Return errLog
  End Function

#End Region 'Evaluator

#End Region 'Evaluators

#Region "Normalizer"

  ''' <summary>
  ''' Entry point for a FitnessAssessor element with a Type attribute, mirroring
  ''' ReadEvaluatorSection.
  ''' </summary>
  Public Overridable Function ReadFitnessAssessorSection(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "FitnessAssessor", errLog)
    If childNode Is Nothing Then Return errLog

    Dim typeAttrib As System.Xml.XmlAttribute = FindAttribute(childNode, "Type", errLog)
    If typeAttrib Is Nothing Then Return errLog

    Dim typeString As String = typeAttrib.Value
    ' As with evaluators, the node is added before Type is checked. An unrecognised Type leaves an
    ' empty node typed as FitnessAssessor.
    Dim subWriter As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(FitnessAssessor), "FitnessAssessor")
    If typeString = "SummingModelFitnessAssessor" Then
      subWriter.EntityType = GetType(SummingModelFitnessAssessor)
      ReadSummingModelFitnessAssessorData(childNode, subWriter, errLog)
    ElseIf typeString = "SummingFlatSOSFitnessAssessor" Then
      subWriter.EntityType = GetType(SummingFlatSOSFitnessAssessor)
      ReadSummingFlatSOSFitnessAssessorData(childNode, subWriter, errLog)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Chain for this type: SummingFlatSOSFitnessAssessor holds SummingSOSFitnessAssessor, then
  ''' SOSFitnessAssessor, then the general FitnessAssessor element.
  ''' </summary>
  Public Overridable Function ReadSummingFlatSOSFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "SummingFlatSOSFitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog

    ' These readers return the log from the next reader directly instead of returning their own
    ' copy afterwards.
    Return ReadSummingSOSFitnessAssessorData(datanode, writer, errLog)
  End Function

  Public Overridable Function ReadSummingSOSFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "SummingSOSFitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog

    Return ReadSOSFitnessAssessorData(datanode, writer, errLog)
  End Function

  Public Overridable Function ReadSOSFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "SOSFitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog

    Return ReadFitnessAssessorData(datanode, writer, errLog)
  End Function

  ''' <summary>
  ''' Chain for this type: SummingModelFitnessAssessor holds ModelFitnessAssessor, which holds the
  ''' general FitnessAssessor element.
  ''' </summary>
  Public Overridable Function ReadSummingModelFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "SummingModelFitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog

    Return ReadModelFitnessAssessorData(datanode, writer, errLog)
  End Function

  Public Overridable Function ReadModelFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "ModelFitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog

    Return ReadFitnessAssessorData(datanode, writer, errLog)
  End Function

  ''' <summary>
  ''' Common end of both assessor chains. Note that the general element is named FitnessAssessor,
  ''' the same as the outer section element, but is found nested inside the type-specific elements.
  ''' </summary>
  Public Overridable Function ReadFitnessAssessorData(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim datanode As System.Xml.XmlNode = FindNode(reader, "FitnessAssessor", errLog)
    If datanode Is Nothing Then Return errLog
    ReadEntityData(datanode, writer, errLog)

    ' InstallIndividualRFFits defaults to true when the element is missing.
    Dim install As Boolean = True
    Dim instNode As System.Xml.XmlNode = FindNode(datanode, "InstallIndividualRFFits", errLog, LogCategories.Warning, install)
    If Not instNode Is Nothing Then install = ParseBoolean(instNode.InnerText, "InstallIndividualRFFits of FitnessAssessor", errLog, LogCategories.Warning, install)
    writer.AddBoolean("InstallIndividualRFFits", install)

    ' The normalizer is read from inside this same general FitnessAssessor element and written
    ' under the same writer, after the assessor's own fields.
    Return ReadNormalizerSection(datanode, writer, errLog)
  End Function

  ''' <summary>
  ''' Reads the Normalizer element by its Type attribute. Unlike the evaluator and assessor
  ''' sections, the child node is added only for a recognised type. A missing element, a missing
  ''' Type, or any Type other than QuadQuadQuadNormalizer therefore adds nothing to the archive.
  ''' </summary>
  Public Overridable Function ReadNormalizerSection(ByVal reader As System.Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As [Common].Logging.Log = Nothing) As [Common].Logging.Log
    ValidateLog(errLog)

    Dim childNode As System.Xml.XmlNode = FindNode(reader, "Normalizer", errLog)
    If childNode Is Nothing Then Return errLog

    Dim typeAttrib As System.Xml.XmlAttribute = FindAttribute(childNode, "Type", errLog)
    If typeAttrib Is Nothing Then Return errLog

    Dim typeString As String = typeAttrib.Value
    If typeString = "QuadQuadQuadNormalizer" Then
      ' The child node is created with the concrete normalizer type directly, so no later type
      ' change is needed.
      Dim subWriter As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(QuadQuadQuadNormalizer), "Normalizer")
      ReadQuadQuadQuadNormalizerData(childNode, subWriter, errLog)
    End If

    Return errLog
  End Function

#End Region 'Normalizer

End Class
