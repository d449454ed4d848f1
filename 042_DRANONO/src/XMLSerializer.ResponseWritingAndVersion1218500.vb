' Converts cost-model optimization data between archive nodes and XML elements, in both
' directions. The base part writes a response function as a single ResponseFunction element:
' entity data first, then flags, then its single-value, cumulative and period ResponseData
' entries, each written by WriteResponseDataData. It also supplies small shared helpers for times,
' failure rates, DateRange text and the driver node. XMLSerializer1218500 overrides the
' evaluator-helper methods, turning IndirectEvaluator and DirectEvaluator XML into archive entries
' and back. The XML element names and archive keys used in each Read method are the same ones its
' matching Write method emits, so the two must be changed together.
Imports System.Xml

Imports TMO.CostModel

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Databinding.Archivers
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.XML
Imports Common.XML.UtilFuncs

Imports XMLUtils = Common.XML.UtilFuncs
Imports CurveUtils = TMO.UtilFuncs
Imports MathUtils = Common.Util.UtilFuncs

Partial Public Class XMLSerializer
  Inherits Common.Serialization.XMLSerializer

#Region "Helper Methods"

#Region "Optimization"

  ''' <summary>
  ''' Reads every response-function field from the archive node and appends a ResponseFunction
  ''' element under the given parent. The log returned by WriteEntityData is the one handed back to
  ''' the caller.
  ''' </summary>
  Public Overridable Function WriteResponseFunctionData(ByVal reader As IInputArchiveNode,
                                                ByVal into As XmlDocument,
                                                ByVal under As XmlNode,
                                                Optional ByVal errLog As Log = Nothing) As Log
    ' Every element this method writes, including the entity data, hangs off this one node rather
    ' than off the parent.
    Dim rfElem As XmlNode = XMLUtils.AddElement(under, "ResponseFunction")

    'First, add entity data
    errLog = WriteEntityData(reader, into, rfElem, errLog)

    'Is Selected
    XMLUtils.AddElement(rfElem, "IsSelected", reader.GetBoolean("IsSelected"))

    'Improvement Type
    Dim impType As ImprovementType = CType(reader.GetByte("ImprovementType"), ImprovementType)
    XMLUtils.AddElement(rfElem, "ImprovementType", impType)

    'Units String
    XMLUtils.AddElement(rfElem, "Units", reader.GetString("Units"))

    'Using/Not Using Period, Cumulative Response Data
    XMLUtils.AddElement(rfElem, "UseCumulativeResponses", reader.GetBoolean("UseCumulativeResponses"))
    XMLUtils.AddElement(rfElem, "UsePeriodResponses", reader.GetBoolean("UsePeriodResponses"))

    'Using Single Value or Multiple Response Data
    XMLUtils.AddElement(rfElem, "UseSingleValueResponse", reader.GetBoolean("UseSingleValueResponse"))

    'Next, add the single-dated (as opposed to cumulative or period) Response Data
    Dim srd As ResponseData = CType(reader.GetObject("SingleValueResponseData"), ResponseData)
    ' A missing single-value ResponseData produces no SingleValueResponseData element at all. The
    ' DateRange-less overload is used for it, so its ResponseData carries no DateRange attribute.
    If srd Is Nothing = False Then
      Dim srdElem As XmlNode = XMLUtils.AddElement(rfElem, "SingleValueResponseData")
      WriteResponseDataData(srd, into, srdElem, errLog)
    End If

    'Next, add Cumulative Response Data Map, if it exists
    Dim cRdMap As DateRangeMap(Of ResponseData) = CType(reader.GetObject("CumulativeResponseData"), DateRangeMap(Of ResponseData))
    ' A null map and an empty map both result in no CumulativeResponseData element, so a reader
    ' sees the same absence in either case.
    If cRdMap Is Nothing = False Then
      If cRdMap.Count > 0 Then
        Dim cRdElem As XmlNode = XMLUtils.AddElement(rfElem, "CumulativeResponseData")
        ' Each map entry becomes a ResponseData child that carries its key range as an attribute.
        ' For example, a map with two ranges yields two ResponseData children, each with a
        ' different DateRange.
        For Each pair As KeyValuePair(Of DateRange, ResponseData) In cRdMap
          WriteResponseDataData(pair.Key, pair.Value, into, cRdElem, errLog)
        Next
      End If
    End If

    'Next, add Period Response Data, if it exists
    Dim pRdMap As DateRangeMap(Of ResponseData) = CType(reader.GetObject("PeriodResponseData"), DateRangeMap(Of ResponseData))
    ' Follows the same rules as the cumulative map, so null or empty period data writes nothing.
    If pRdMap Is Nothing = False Then
      If pRdMap.Count > 0 Then
        Dim pRdElem As XmlNode = XMLUtils.AddElement(rfElem, "PeriodResponseData")
        For Each pair As KeyValuePair(Of DateRange, ResponseData) In pRdMap
          WriteResponseDataData(pair.Key, pair.Value, into, pRdElem, errLog)
        Next
      End If
    End If

    'Evaluation Mode
    Dim evalMode As ResponseFunction.EvaluationModeEnum = CType(reader.GetByte("EvaluationMode"), ResponseFunction.EvaluationModeEnum)
    XMLUtils.AddElement(rfElem, "EvaluationMode", evalMode)

    Return errLog
  End Function

  ''' <summary>
  ''' Writes a ResponseData with no date range by forwarding Nothing as the range, which suppresses
  ''' the DateRange attribute.
  ''' </summary>
  Public Overridable Function WriteResponseDataData(ByVal rd As ResponseData,
                                            ByVal into As XmlDocument,
                                            ByVal under As XmlNode,
                                            Optional ByVal errLog As Log = Nothing) As Log
    Return WriteResponseDataData(Nothing, rd, into, under, errLog)
  End Function

  ''' <summary>
  ''' Appends one ResponseData element holding limit, objective, stiffness, value-beyond-objective
  ''' and importance as child elements. rd must not be Nothing, because its members are read without
  ''' a check.
  ''' </summary>
  Public Overridable Function WriteResponseDataData(ByVal dr As DateRange, ByVal rd As ResponseData,
                                            ByVal into As XmlDocument,
                                            ByVal under As XmlNode,
                                            Optional ByVal errLog As Log = Nothing) As Log
    ' Called before any writing so the method works on whatever log ValidateLog settles on.
    ' Callers in this file ignore the returned log.
    ValidateLog(errLog)

    Dim rdNode As XmlNode = XMLUtils.AddElement(under, "ResponseData")

    'DateRange (Optional attribute - only necessary if data is cumulative or Period-based)
    If dr Is Nothing = False Then
      AddAttribute(rdNode, "DateRange", dr)
    End If

    'Limit
    XMLUtils.AddElement(rdNode, "Limit", rd.Limit)

    'Objective
    XMLUtils.AddElement(rdNode, "Objective", rd.Objective)

    'LimitStiffness
    XMLUtils.AddElement(Of ResponseFunction.StiffnessLevel)(rdNode, "LimitStiffness", rd.LimitStiffness)

    'Value Beyond Objective
    XMLUtils.AddElement(Of ResponseFunction.ValueBeyondObjective)(rdNode, "ValueBeyondObjective", rd.ValueBeyondObjective)

    'Response Importance
    XMLUtils.AddElement(rdNode, "RelativeImportance", rd.RelativeImportance)

    Return errLog
  End Function

  ''' <summary>
  ''' Records a time as its value in primary units together with the unit enum, both as attributes
  ''' on a new element named by elemTag. This lets a reader rebuild the time without a fixed unit.
  ''' </summary>
  Protected Shared Sub WriteTimeAccumulation(ByVal into As XmlNode, ByVal time As TimeAccumulation, ByVal elemTag As String)
    Dim tNode As XmlNode = XMLUtils.AddElement(into, elemTag)
    XMLUtils.AddAttribute(tNode, "Value", time.InPrimaryUnits())
    XMLUtils.AddAttribute(Of TimeAccumulation.Units)(tNode, "Units", time.PrimaryUnits)
  End Sub

  ''' <summary>
  ''' Writes a failure rate as a Rate attribute plus a Units attribute on a new element, so the
  ''' number is never separated from its unit.
  ''' </summary>
  Protected Shared Sub WriteFailureRate(ByVal into As XmlNode, ByVal fr As FailureRate, ByVal elemTag As String)
    Dim fRateNode As XmlNode = XMLUtils.AddElement(into, elemTag)
    XMLUtils.AddAttribute(fRateNode, "Rate", fr.Rate)
    XMLUtils.AddAttribute(Of FailureRate.UnitsEnum)(fRateNode, "Units", fr.Units)
  End Sub

  ''' <summary>
  ''' Finds the single TMODriver node in an archive; the True argument is passed through to
  ''' NodesOfType.
  ''' </summary>
  Protected Shared Function GetDriverNode(ByVal fromArchvive As Archive) As ArchiveNodeImpl

    Dim nodes As IReadOnlyCollection(Of ArchiveNodeImpl) = fromArchvive.NodesOfType(GetType(TMODriver), True)
    ' Zero matches throw, and so do two or more; for example, an archive holding two TMODriver
    ' nodes raises ApplicationError reporting a count of 2.
    If nodes.Count <> 1 Then Throw New ApplicationError("An incorrect number of archive nodes for type TMODriver (" & CStr(nodes.Count) & ") were found in the supplied archive.  There must be exactly 1.")

    Return nodes.First 'By now, we know that there is one and only one.

  End Function

  ' The DateRange overloads below hide the module helpers of the same names, so these
  ' forward to them.
  Protected Shared Function AddElement(ByVal under As XmlNode, ByVal name As String) As XmlNode
    Return XMLUtils.AddElement(under, name)
  End Function

  ''' <summary>
  ''' Passes the generic element helper through unchanged, keeping the type argument explicit.
  ''' </summary>
  Protected Shared Function AddElement(Of T)(ByVal under As XmlNode, ByVal name As String, ByVal value As T) As XmlNode
    Return XMLUtils.AddElement(Of T)(under, name, value)
  End Function

  ''' <summary>
  ''' Forwards a date together with its format string to the module helper.
  ''' </summary>
  Protected Shared Function AddElement(ByVal under As XmlNode, ByVal name As String, ByVal value As Date, ByVal format As String) As XmlNode
    Return XMLUtils.AddElement(under, name, value, format)
  End Function

  Protected Shared Function AddAttribute(Of T)(ByVal under As XmlNode, ByVal name As String, ByVal value As T) As XmlAttribute
    Return XMLUtils.AddAttribute(Of T)(under, name, value)
  End Function

  ''' <summary>
  ''' Stores a DateRange as element text by converting it through ToString(DateRange).
  ''' ParseDateRange is the matching reader for that text.
  ''' </summary>
  Protected Shared Function AddElement(ByVal under As XmlNode, ByVal name As String, ByVal value As DateRange) As XmlNode
    Return XMLUtils.AddElement(under, name, ToString(value))
  End Function

  ''' <summary>
  ''' Same text conversion as the element overload, but the result goes into an attribute;
  ''' WriteResponseDataData uses this for ResponseData ranges.
  ''' </summary>
  Protected Shared Function AddAttribute(ByVal under As XmlNode, ByVal name As String, ByVal value As DateRange) As XmlAttribute
    Return XMLUtils.AddAttribute(under, name, ToString(value))
  End Function

  ''' <summary>
  ''' Parses DateRange text and returns Nothing if parsing throws. Any exception from
  ''' DateRange.Parse is caught here, and none reaches the caller.
  ''' </summary>
  Protected Shared Function ParseDateRange(ByVal txt As String, ByVal context As String, _
                                            ByVal errLog As Log, _
                                            Optional ByVal failParseCat As LogCategories = LogCategories.Error) As DateRange
    Dim value As DateRange = Nothing
    Try
      value = DateRange.Parse(txt)
    Catch e As Exception
      ' With no log, a parse failure is silent and the caller just gets Nothing.
      If errLog Is Nothing Then Exit Try

      ' The entry category defaults to Error, but callers may log a failure at a milder category.
      errLog.AddEntry(failParseCat, "Failed to parse """ & txt & """ in """ & context & """ as a DateRange.")
    End Try
    Return value
  End Function

  ''' <summary>
  ''' Variant that returns defVal instead of Nothing when parsing fails. Logging follows the same
  ''' rules as the first overload, and the category must be given explicitly.
  ''' </summary>
  Protected Shared Function ParseDateRange(ByVal txt As String, ByVal context As String, _
                                           ByVal errLog As Log, _
                                            ByVal failParseCat As LogCategories, _
                                           ByVal defVal As DateRange) As DateRange
    Dim value As DateRange = defVal
    Try
      value = DateRange.Parse(txt)
    Catch e As Exception
      ' Resets to the default explicitly, since the failed Parse call never assigned value.
      value = defVal

      If errLog Is Nothing Then Exit Try

      errLog.AddEntry(failParseCat, "Failed to parse """ & txt & """ in """ & context & """ as a DateRange.")
    End Try
    Return value
  End Function

#End Region 'Optimization

#End Region 'Helper Methods

  ''' <summary>
  ''' An omitted file name passes an empty string to the base serializer.
  ''' </summary>
  Public Sub New(Optional ByVal fileName As String = "")
    MyBase.New(fileName)
  End Sub

End Class 'XMLSerializer


''' <summary>
''' Serializer whose evaluator-helper methods read and write IndirectEvaluator and DirectEvaluator
''' XML; everything else is inherited from XMLSerializer.
''' </summary>
Public Class XMLSerializer1218500
  Inherits XMLSerializer

#Region "Helper Methods"

  ''' <summary>
  ''' Copies the IndirectEvaluator settings from XML into the archive writer. Any setting whose
  ''' element is absent is written with its local default: "params#.in.xml", "results#.out.xml", an
  ''' empty driver, ".", True, or "Hidden".
  ''' </summary>
  Public Overrides Function ReadIndirectEvalHelperData(ByVal reader As System.Xml.XmlNode,
                                                       ByVal writer As IOutputArchiveNode,
                                                       Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ValidateLog(errLog)

    Dim iEvalNode As XmlNode = FindNode(reader, "IndirectEvaluator", errLog)
    ' Without an IndirectEvaluator element nothing at all is added to the writer, not even the
    ' defaults.
    If iEvalNode Is Nothing Then Return errLog

    'e.g.    paramFile = c:\tmp\#####.in.xml
    Dim paramFilePattern As String = "params#.in.xml"
    Dim paramFileNode As XmlNode = FindNode(iEvalNode, "ParamFilePattern", errLog, , paramFilePattern)
    ' The element text replaces the default even when that text is empty.
    If paramFileNode Is Nothing = False Then paramFilePattern = paramFileNode.InnerText

    writer.AddString("ParamFilePattern", paramFilePattern)

    'e.g.    resultsFile = c:\tmp\#####.out.xml
    Dim resultsFilePattern As String = "results#.out.xml"
    Dim resultsFileNode As XmlNode = FindNode(iEvalNode, "ResultFilePattern", errLog, , resultsFilePattern)
    If resultsFileNode Is Nothing = False Then resultsFilePattern = resultsFileNode.InnerText

    writer.AddString("ResultFilePattern", resultsFilePattern)

    ' An absent EvaluationDriver element leaves the driver as an empty string.
    Dim evalDriver As String = String.Empty
    Dim evalDriverNode As XmlNode = FindNode(iEvalNode, "EvaluationDriver", errLog, , evalDriver)
    If evalDriverNode Is Nothing = False Then evalDriver = evalDriverNode.InnerText

    writer.AddString("EvaluationDriver", evalDriver)

    If paramFileNode Is Nothing = False Then paramFilePattern = paramFileNode.InnerText

    writer.AddString("ParamFilePattern", paramFilePattern)

    'e.g.    fileDirectory = c:\tmp (optional - "" is simply app path.)
    Dim fileDirectory As String = "."
    Dim fileDirectoryNode As XmlNode = FindNode(iEvalNode, "FileDirectory", errLog, , fileDirectory)
    If fileDirectoryNode Is Nothing = False Then fileDirectory = fileDirectoryNode.InnerText
    writer.AddString("FileDirectory", fileDirectory)

    Dim pergeFiles As Boolean = True
    Dim pergeFilesNode As XmlNode = FindNode(iEvalNode, "PergeFiles", errLog, , pergeFiles)
    ' The element text goes through ParseBoolean with the current value True passed along as its
    ' last argument. A missing element keeps True.
    If pergeFilesNode Is Nothing = False Then pergeFiles = ParseBoolean(pergeFilesNode.InnerText, "PergeFiles of IndirectEvaluator", errLog, , pergeFiles)
    writer.AddBoolean("PergeFiles", pergeFiles)

    ' Any text in the WindowStyle element is copied as-is; the string is not checked here.
    Dim windowStyle As String = "Hidden" '"Hidden" (default) 
    Dim windowStyleNode As XmlNode = FindNode(iEvalNode, "WindowStyle", errLog, , windowStyle)
    If windowStyleNode Is Nothing = False Then windowStyle = windowStyleNode.InnerText

    writer.AddString("WindowStyle", windowStyle)

    Return errLog
  End Function

  ''' <summary>
  ''' Copies DirectEvaluator data from XML into four archive lists: assembly names, RFID-to-assembly
  ''' mappings, RFID-to-evaluator-type mappings, and per-evaluator parameter dictionaries. Each list
  ''' is created even when it stays empty.
  ''' </summary>
  Public Overrides Function ReadDirectEvalHelperData(ByVal reader As System.Xml.XmlNode,
                                                  ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                  Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ValidateLog(errLog)

    Dim dEvalNode As XmlNode = FindNode(reader, "DirectEvaluator", errLog)
    ' A missing DirectEvaluator element returns before any list is written to the archive.
    If dEvalNode Is Nothing Then Return errLog

    'e.g.    Grab lists of assembly names, type names, and parameter dictionaries
    Dim assemblyNodes As IReadOnlyCollection(Of XmlNode) = FindNodes(dEvalNode, "Assembly", Nothing)
    Dim assemblies As New List(Of String)(assemblyNodes.Count)
    For Each node As XmlNode In assemblyNodes
      assemblies.Add(node.InnerText)
    Next

    writer.AddObject("AssemblyNames", assemblies)

    'e.g.    For old version param files, include assembly and evaluator mappings
    'assembly
    Dim assemblyMapNodes As IReadOnlyCollection(Of XmlNode) = FindNodes(dEvalNode, "AssemblyMapping", Nothing)
    ' Each entry pairs an RFID Guid with assembly text and keeps document order.
    Dim assemblyMaps As New List(Of Pair(Of Guid, String))(assemblyMapNodes.Count)
    For Each node As XmlNode In assemblyMapNodes
      Dim rfidAttrib As XmlAttribute = FindAttribute(node, "RFID", errLog)
      ' A mapping without an RFID attribute is skipped. So is one whose RFID equals Guid.Empty,
      ' which drops it from the list entirely.
      If rfidAttrib Is Nothing Then Continue For

      Dim rfid As Guid = ParseGuid(rfidAttrib.Value, "RFID of AssemblyMapping", errLog)
      If rfid = Guid.Empty Then Continue For

      Dim assembly As String = node.InnerText

      assemblyMaps.Add(Common.Util.UtilFuncs.MakePair(rfid, assembly))
    Next

    writer.AddObject("AssemblyMappings", assemblyMaps)

    'Type / EvaluatorType
    Dim evaluatorMapNodes As IReadOnlyCollection(Of XmlNode) = FindNodes(dEvalNode, "EvaluatorMapping", Nothing)
    Dim evaluatorMaps As New List(Of Pair(Of Guid, String))(evaluatorMapNodes.Count)
    For Each node As XmlNode In evaluatorMapNodes
      ' Uses the same filtering as the assembly mappings, but the pair's second value is an
      ' evaluator type name.
      Dim rfidAttrib As XmlAttribute = FindAttribute(node, "RFID", errLog)
      If rfidAttrib Is Nothing Then Continue For

      Dim rfid As Guid = ParseGuid(rfidAttrib.Value, "RFID of EvaluatorMapping", errLog)
      If rfid = Guid.Empty Then Continue For

      Dim evalType As String = node.InnerText

      evaluatorMaps.Add(Common.Util.UtilFuncs.MakePair(rfid, evalType))
    Next

    writer.AddObject("EvaluatorTypeMappings", evaluatorMaps)

    'e.g.    Grab lists of parameters
    Dim evaluatorParamNodes As IReadOnlyCollection(Of XmlNode) = FindNodes(dEvalNode, "Parameters", Nothing)
    ' Each entry is a triple of assembly, evaluator and a key-to-text parameter dictionary.
    Dim evaluatorParams As New List(Of Tuple(Of String, String, IDictionary(Of String, String)))(evaluatorParamNodes.Count)
    For Each node As XmlNode In evaluatorParamNodes
      Dim assemblyAttrib As XmlAttribute = FindAttribute(node, "Assembly", errLog)
      ' A Parameters element missing either its Assembly or its Evaluator attribute is skipped
      ' entirely, along with all of its Param children.
      If assemblyAttrib Is Nothing Then Continue For
      Dim assembly As String = assemblyAttrib.Value

      Dim evaluatorAttrib As XmlAttribute = FindAttribute(node, "Evaluator", errLog)
      If evaluatorAttrib Is Nothing Then Continue For
      Dim evaluator As String = evaluatorAttrib.Value

      ' Param children without a Key attribute are ignored.
      Dim paramNodes As IReadOnlyCollection(Of XmlNode) = FindNodes(node, "Param", Nothing)
      Dim params As New Dictionary(Of String, String)(paramNodes.Count)
      For Each paramNode As XmlNode In paramNodes
        Dim keyAttrib As XmlAttribute = FindAttribute(paramNode, "Key", errLog)
        If keyAttrib Is Nothing Then Continue For
        Dim key As String = keyAttrib.Value

        ' Dictionary.Add throws ArgumentException when two Param elements under the same
        ' Parameters share a key, and this method does not catch it.
        params.Add(key, paramNode.InnerText)
      Next

      evaluatorParams.Add(New Tuple(Of String, String, IDictionary(Of String, String))(assembly, evaluator, params))
    Next

    writer.AddObject("EvaluatorParams", evaluatorParams)

    Return errLog
  End Function

  ''' <summary>
  ''' Reverses ReadIndirectEvalHelperData, writing each archived setting as a child of a new
  ''' IndirectEvaluator element. Every key must exist in the archive, as the read method supplies.
  ''' </summary>
  Public Overrides Function WriteIndirectEvalHelperData(ByVal reader As IInputArchiveNode,
                                         ByVal into As System.Xml.XmlDocument,
                                         ByVal under As System.Xml.XmlNode,
                                         Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ValidateLog(errLog)

    Dim iEvalNode As XmlNode = XMLUtils.AddElement(under, "IndirectEvaluator")

    'e.g.    paramFilePattern = c:\tmp\params#.in.xml
    XMLUtils.AddElement(iEvalNode, "ParamFilePattern", reader.GetString("ParamFilePattern"))

    'e.g.    resultFilePattern = c:\tmp\results#.in.xml
    XMLUtils.AddElement(iEvalNode, "ResultFilePattern", reader.GetString("ResultFilePattern"))

    'e.g.    evaluationDriver = CostModelDrivers.exe
    XMLUtils.AddElement(iEvalNode, "EvaluationDriver", reader.GetString("EvaluationDriver"))

    'e.g.    fileDirectory = c:\tmp (optional - "" is simply app path.)
    XMLUtils.AddElement(iEvalNode, "FileDirectory", reader.GetString("FileDirectory"))

    ' The boolean is written with the generic element helper; the read side parses it back with
    ' ParseBoolean.
    XMLUtils.AddElement(iEvalNode, "PergeFiles", reader.GetBoolean("PergeFiles"))

    'e.g.    windowStyle = "Hidden" (default) 
    XMLUtils.AddElement(iEvalNode, "WindowStyle", reader.GetString("WindowStyle"))


    Return errLog
  End Function

  ''' <summary>
  ''' Reverses ReadDirectEvalHelperData. The archive must hold all four lists, because each is
  ''' DirectCast and enumerated without a null check.
  ''' </summary>
  Public Overrides Function WriteDirectEvalHelperData(ByVal reader As IInputArchiveNode,
                                                      ByVal into As System.Xml.XmlDocument,
                                                      ByVal under As System.Xml.XmlNode,
                                                      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    Dim dEvalNode As XmlNode = XMLUtils.AddElement(under, "DirectEvaluator")

    'e.g.    assembly = Tmo.dll
    Dim assemblyNames As ICollection(Of String) = DirectCast(reader.GetObject("AssemblyNames"), ICollection(Of String))
    For Each assemblyName As String In assemblyNames
      XMLUtils.AddElement(dEvalNode, "Assembly", assemblyName)
    Next

    'Assemblies and Types for old version of direct eval param file
    Dim assemblyMaps As ICollection(Of Pair(Of Guid, String)) = DirectCast(reader.GetObject("AssemblyMappings"), ICollection(Of Pair(Of Guid, String)))
    ' Produces AssemblyMapping elements that carry the assembly as text and the Guid as an RFID
    ' attribute, the same shape the read method parses.
    For Each map As Pair(Of Guid, String) In assemblyMaps
      Dim assemblyNode As XmlNode = XMLUtils.AddElement(dEvalNode, "AssemblyMapping", map.Second)
      XMLUtils.AddAttribute(assemblyNode, "RFID", map.First)
    Next

    Dim evaluatorMaps As ICollection(Of Pair(Of Guid, String)) = DirectCast(reader.GetObject("EvaluatorTypeMappings"), ICollection(Of Pair(Of Guid, String)))
    ' Writes EvaluatorMapping elements in the same shape, with the evaluator type as text and the
    ' Guid as an RFID attribute.
    For Each map As Pair(Of Guid, String) In evaluatorMaps
      Dim evaluatorNode As XmlNode = XMLUtils.AddElement(dEvalNode, "EvaluatorMapping", map.Second)
      XMLUtils.AddAttribute(evaluatorNode, "RFID", map.First)
    Next

    'e.g.    parameters 
    Dim args As ICollection(Of Tuple(Of String, String, IDictionary(Of String, String))) = DirectCast(reader.GetObject("EvaluatorParams"), ICollection(Of Tuple(Of String, String, IDictionary(Of String, String))))
    ' Each triple becomes a Parameters element with Assembly and Evaluator attributes. Its
    ' dictionary entries become Param children, with the value as text and the key as an
    ' attribute.
    For Each tri As Tuple(Of String, String, IDictionary(Of String, String)) In args
      Dim paramsNode As XmlNode = XMLUtils.AddElement(dEvalNode, "Parameters")
      XMLUtils.AddAttribute(paramsNode, "Assembly", tri.First)

      XMLUtils.AddAttribute(paramsNode, "Evaluator", tri.Second)

      For Each kvp As KeyValuePair(Of String, String) In tri.Third
        Dim paramNode As XmlNode = XMLUtils.AddElement(paramsNode, "Param", kvp.Value)
        XMLUtils.AddAttribute(paramNode, "Key", kvp.Key)
      Next
    Next

    Return errLog
  End Function

#End Region 'Helper Methods

  ''' <summary>
  ''' Creates a serializer through the base class's default constructor, without naming a file.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Passes the file name straight to the base XMLSerializer.
  ''' </summary>
  Public Sub New(ByVal fileName As String)
    MyBase.New(fileName)
  End Sub
End Class 'XMLSerializer1218500
