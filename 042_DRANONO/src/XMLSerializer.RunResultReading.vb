' Reads run-result XML elements (response function groups, iteration data sets, SOS upgrade
' configurations and response sets) and copies their values into a tree of output archive nodes.
' Each reader takes an XmlNode and a writer node, finds the required attributes and children,
' parses them, and writes named values. For nested elements, a reader creates a typed child writer
' with AddEmptyChildNode and hands that child to the next reader, so the output tree follows the
' XML nesting. One Log is passed down every call and returned, so all parse problems collect in
' one place. Parse failures show up as sentinel results (Guid.Empty, Integer.MinValue,
' Double.MinValue, Nothing); a reader either returns early or skips that one entry.
Imports System.Xml
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.IO
Imports Common.Logging
Imports Common.Util
Imports Common.XML

Partial Public Class XMLSerializer
  Inherits Global.Common.Serialization.XMLSerializer

#Region "Response Function Groups"
  ''' <summary>
  ''' Requires a ResponseFunctionGroup node and throws otherwise. Common entity fields go through
  ''' ReadEntityData into the same writer; then each RFID child's text is parsed into a GUID list
  ''' stored as RespFuncIDs. There is no Guid.Empty check here, so every RFID node adds exactly one
  ''' entry, in document order.
  ''' </summary>
  Public Overridable Function ReadResponseFunctionGroupData(rfGpNode As XmlNode,
                                                            writer As Serialization.IOutputArchiveNode,
                                                            Optional errLog As Log = Nothing) As Log
    If rfGpNode.Name <> "ResponseFunctionGroup" Then Throw New ApplicationError("ReadResponseFunctionGroupData was called with a node named " & rfGpNode.Name & ".  ReadResponseFunctionGroupData must only be called with ResponseFunctionGroup nodes.")
    Logging.UtilFuncs.ValidateLog(errLog)

    ReadEntityData(rfGpNode, writer, errLog)

    ' This first search only sizes the list; the loop below searches again for the nodes
    ' themselves.
    Dim rfIDs = New List(Of Guid)(FindNodes(rfGpNode, "RFID", ctxt:=LogCategories.Error).Count)
    For Each rfIDNode As XmlNode In FindNodes(rfGpNode, "RFID", ctxt:=LogCategories.Error)
      rfIDs.Add(XML.UtilFuncs.ParseGuid(rfIDNode.InnerText, "RFID of ResponseFunctionGroup", errLog:=errLog, ctxt:=LogCategories.Error))
    Next
    writer.AddObject("RespFuncIDs", rfIDs)

    Return errLog
  End Function
#End Region

#Region "IterationDataSets"
  ''' <summary>
  ''' Takes the parent of an IterationDataSet element, not the element itself. If the GUID attribute
  ''' is missing or parses to Guid.Empty, it returns before anything is written, leaving the writer
  ''' without a GUID or Name.
  ''' </summary>
  Public Overridable Function ReadIterationDataSetData(reader As XmlNode,
                                                       writer As Serialization.IOutputArchiveNode,
                                                       Optional errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)
    Dim idsNode = FindNode(reader, "IterationDataSet", errLog, LogCategories.Error)
    If idsNode Is Nothing Then Return errLog

    Dim guidAttr = FindAttribute(idsNode, "GUID", errLog, LogCategories.Error)
    If guidAttr Is Nothing Then Return errLog
    Dim idsID = ParseGuid(guidAttr.Value, "GUID of IterationDataSet", errLog, LogCategories.Error)
    If idsID = Guid.Empty Then Return errLog
    writer.AddGuid("GUID", idsID)
    ' The writer node is named after the GUID string, the same way the other readers here name
    ' their nodes.
    writer.Name = idsID.ToString

    ' StringID is optional; when the element is absent, an empty string is written so the key
    ' always exists.
    Dim stringID As String = String.Empty
    Dim stringIDNode = FindNode(idsNode, "StringID", errLog, LogCategories.Error, stringID)
    If stringIDNode IsNot Nothing Then
      stringID = stringIDNode.InnerText
    End If
    writer.AddString("StringID", stringID)

    ' Each IterationData gets its own typed child writer. All children share errLog, so one bad
    ' child is logged without stopping its siblings.
    For Each idNode In FindNodes(idsNode, "IterationData", errLog, LogCategories.Error)
      Dim idChildNode = writer.AddEmptyChildNode(GetType(IterationData), "IterationData")
      ReadIterationDataData(idNode, idChildNode, errLog)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Requires an IterationData node and throws otherwise. GUID and Iteration are both required. A
  ''' missing or unparsable Iteration (Integer.MinValue) returns after GUID and Name are written but
  ''' before UserData and any upgrade configurations.
  ''' </summary>
  Public Overridable Function ReadIterationDataData(idNode As XmlNode,
                                                    writer As Serialization.IOutputArchiveNode,
                                                    Optional errLog As Log = Nothing) As Log
    If idNode.Name <> "IterationData" Then Throw New ApplicationError("ReadIterationDataData was called with a node named " & idNode.Name & ".  ReadIterationDataData must only be called with IterationData nodes.")
    Logging.UtilFuncs.ValidateLog(errLog)

    Dim guidAttr = FindAttribute(idNode, "GUID", errLog, LogCategories.Error)
    If guidAttr Is Nothing Then Return errLog
    Dim idID = ParseGuid(guidAttr.Value, "GUID of IterationData", errLog, LogCategories.Error)
    If idID = Guid.Empty Then Return errLog
    writer.AddGuid("GUID", idID)
    writer.Name = idID.ToString

    Dim iterationNode = FindNode(idNode, "Iteration", errLog, LogCategories.Error)
    If iterationNode Is Nothing Then Return errLog
    Dim iteration = ParseInteger(iterationNode.InnerText, "Iteration of IterationData", errLog, LogCategories.Error)
    If iteration = Integer.MinValue Then Return errLog
    writer.AddInt32("Iteration", iteration)

    ' UserData is optional. When absent, it is written as Double.MinValue, the same value the
    ' other readers treat as a parse failure.
    Dim userData As Double = Double.MinValue
    Dim userDataNode = FindNode(idNode, "UserData", errLog, LogCategories.Error, userData)
    If userDataNode IsNot Nothing Then
      userData = ParseDouble(userDataNode.InnerText, "UserData of IterationData", errLog, LogCategories.Error)
    End If
    writer.AddDouble("UserData", userData)

    ' Every SOSUpgradeConfiguration child is read into its own typed child writer, in document
    ' order.
    For Each scNode In FindNodes(idNode, "SOSUpgradeConfiguration", errLog, LogCategories.Error)
      Dim childNode = writer.AddEmptyChildNode(GetType(SOSUpgradeConfiguration), "SOSUpgradeConfiguration")
      ReadSOSUpgradeConfigData(scNode, childNode, errLog)
    Next

    Return errLog
  End Function
#End Region

#Region "SOSUpgradeConfiguration"
  ''' <summary>
  ''' Requires an SOSUpgradeConfiguration node and throws otherwise. The embedded ResponseSet is
  ''' written straight into this writer, not into a child, so this node's GUID and Name come from
  ''' the response set. Then the shared configuration, every ModelUpgradeConfiguration and every
  ''' EchelonResponseSet are read into their own children.
  ''' </summary>
  Public Overridable Function ReadSOSUpgradeConfigData(scNode As XmlNode,
                                                       writer As Serialization.IOutputArchiveNode,
                                                       Optional errLog As Log = Nothing) As Log
    If scNode.Name <> "SOSUpgradeConfiguration" Then Throw New ApplicationError("ReadSOSUpgradeConfigData was called with a node named " & scNode.Name & ".  ReadSOSUpgradeConfigData must only be called with SOSUpgradeConfiguration nodes.")

    ' The returned log is assigned back so later calls use whatever ReadResponseSetData returned.
    ' Reading goes on even if the response set was missing or had a bad GUID.
    errLog = ReadResponseSetData(scNode, writer, errLog)

    ' This child is created before the lookup, so it exists even when ReadSharedUpgradeData finds
    ' no SharedUpgradeConfiguration element and writes nothing into it.
    Dim sugWriter = writer.AddEmptyChildNode(GetType(SharedUpgradeConfiguration), "SharedUpgradeConfiguration")
    ReadSharedUpgradeData(scNode, sugWriter, errLog)

    Dim modelUCNodes = FindNodes(scNode, "ModelUpgradeConfiguration", ctxt:=LogCategories.Error)
    For Each muNode In modelUCNodes
      Dim muWriter = writer.AddEmptyChildNode(GetType(ModelUpgradeConfiguration), "ModelUpgradeConfiguration")
      ReadModelUpgradeConfigData(muNode, muWriter, errLog)
    Next

    Dim escResponseNodes = FindNodes(scNode, "EchelonResponseSet", ctxt:=LogCategories.Error)
    For Each escNode In escResponseNodes
      Dim escWriter = writer.AddEmptyChildNode(GetType(EchelonResponseSet), "EchelonResponseSet")
      ReadEchelonResponseSetData(escNode, escWriter, errLog)
    Next

    Return errLog

  End Function

  ''' <summary>
  ''' Requires a ModelUpgradeConfiguration node and throws otherwise. The response set fields go
  ''' into this same writer, then ModelID is required. A missing or empty ModelID returns before the
  ''' optional UpgradeData and VariableData are read.
  ''' </summary>
  Public Overridable Function ReadModelUpgradeConfigData(muNode As XmlNode,
                                                         writer As Serialization.IOutputArchiveNode,
                                                         Optional errLog As Log = Nothing) As Log
    If muNode.Name <> "ModelUpgradeConfiguration" Then Throw New ApplicationError("ReadModelUpgradeConfigData was called with a node named " & muNode.Name & ".  ReadModelUpgradeConfigData must only be called with ModelUpgradeConfiguration nodes.")

    errLog = ReadResponseSetData(muNode, writer, errLog)

    Dim modelIDNode = FindNode(muNode, "ModelID", errLog, LogCategories.Error)
    If modelIDNode Is Nothing Then Return errLog

    Dim modelID = ParseGuid(modelIDNode.InnerText, "ModelID of ModelUpgradeConfiguration", errLog, LogCategories.Error)
    If modelID = Guid.Empty Then Return errLog
    writer.AddGuid("ModelID", modelID)

    Dim upgradeDataNode = FindNode(muNode, "UpgradeData", ctxt:=LogCategories.Error)
    If upgradeDataNode IsNot Nothing Then
      ' Only the list half of the returned pair is stored. An element with no Roadmap children
      ' yields an empty list, not Nothing.
      writer.AddObject("UpgradeData", ReadOptionUpgradeData(upgradeDataNode, writer, errLog).Second)
    End If

    Dim variableDataNode = FindNode(muNode, "VariableData", ctxt:=LogCategories.Error)
    If variableDataNode IsNot Nothing Then
      writer.AddObject("VariableData", ReadVariableUpgradeData(variableDataNode, writer, errLog).Second)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Requires an EchelonResponseSet node and throws otherwise. It writes the response set fields,
  ''' then the required EchelonID, into the same writer.
  ''' </summary>
  Public Overridable Function ReadEchelonResponseSetData(muNode As XmlNode,
                                                         writer As Serialization.IOutputArchiveNode,
                                                         Optional errLog As Log = Nothing) As Log
    If muNode.Name <> "EchelonResponseSet" Then Throw New ApplicationError("ReadEchelonResponseSetData was called with a node named " & muNode.Name & ".  ReadEchelonResponseSetData must only be called with EchelonResponseSet nodes.")

    errLog = ReadResponseSetData(muNode, writer, errLog)

    Dim echIDNode = FindNode(muNode, "EchelonID", errLog, LogCategories.Error)
    If echIDNode Is Nothing Then Return errLog

    Dim echelonID = ParseGuid(echIDNode.InnerText, "EchelonID of EchelonResponseSet", errLog, LogCategories.Error)
    If echelonID = Guid.Empty Then Return errLog
    writer.AddGuid("EchelonID", echelonID)

    Return errLog
  End Function

  ''' <summary>
  ''' Takes the parent and searches it for the SharedUpgradeConfiguration element. The GUID
  ''' attribute and the SOSID child are required, in that order. UpgradeData and VariableData are
  ''' optional and are stored as lists the same way as for a model configuration.
  ''' </summary>
  Public Overridable Function ReadSharedUpgradeData(reader As XmlNode,
                                                    writer As Serialization.IOutputArchiveNode,
                                                    Optional errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)
    Dim sucNode = FindNode(reader, "SharedUpgradeConfiguration", ctxt:=LogCategories.Error)
    If sucNode Is Nothing Then Return errLog

    Dim guidAttr = FindAttribute(sucNode, "GUID", errLog, LogCategories.Error)
    If guidAttr Is Nothing Then Return errLog
    Dim sucID = ParseGuid(guidAttr.Value, "GUID of SharedUpgradeConfiguration", errLog, LogCategories.Error)
    If sucID = Guid.Empty Then Return errLog
    writer.AddGuid("GUID", sucID)
    writer.Name = sucID.ToString

    Dim sosIDNode = FindNode(sucNode, "SOSID", errLog, LogCategories.Error)
    If sosIDNode Is Nothing Then Return errLog
    Dim sosID = ParseGuid(sosIDNode.InnerText, "SOSID of SharedUpgradeConfiguration", errLog, LogCategories.Error)
    If sosID = Guid.Empty Then Return errLog
    writer.AddGuid("SOSID", sosID)

    Dim upgradeDataNode = FindNode(sucNode, "UpgradeData", ctxt:=LogCategories.Error)
    If upgradeDataNode IsNot Nothing Then
      writer.AddObject("UpgradeData", ReadOptionUpgradeData(upgradeDataNode, writer, errLog).Second)
    End If

    Dim variableDataNode = FindNode(sucNode, "VariableData", ctxt:=LogCategories.Error)
    If variableDataNode IsNot Nothing Then
      writer.AddObject("VariableData", ReadVariableUpgradeData(variableDataNode, writer, errLog).Second)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Builds one (OptionID, date-range map) pair per Roadmap child. A Roadmap without a valid
  ''' OptionID is dropped entirely. Within a kept Roadmap, a SuboptID with a missing or unparsable
  ''' DateRange, or a bad GUID, is skipped, but the Roadmap is still added, possibly with an empty
  ''' map. For example, a Roadmap with three SuboptID children, one holding a bad GUID, gives a map
  ''' of two entries. A Nothing reader returns an empty list.
  ''' </summary>
  Public Overridable Function ReadOptionUpgradeData(reader As XmlNode,
                                                    writer As Serialization.IOutputArchiveNode,
                                                    Optional errLog As Log = Nothing) As Pair(Of Log, List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))
    Logging.UtilFuncs.ValidateLog(errLog)

    If reader Is Nothing Then Return Util.UtilFuncs.MakePair(errLog, New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))

    Dim roadmaps = XML.UtilFuncs.FindNodes(reader, "Roadmap", ctxt:=LogCategories.Error)
    ' Capacity is sized to the Roadmap count, although skipped Roadmaps can leave the final list
    ' shorter.
    Dim upgradeData = New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))(roadmaps.Count)
    For Each roadmap In roadmaps
      Dim optAttr = FindAttribute(roadmap, "OptionID", errLog, LogCategories.Error)
      If optAttr Is Nothing Then Continue For
      Dim optID = XML.UtilFuncs.ParseGuid(optAttr.Value, "OptionID of Roadmap", errLog:=errLog, ctxt:=LogCategories.Error)
      If optID = Guid.Empty Then Continue For

      Dim suboptNodes = FindNodes(roadmap, "SuboptID", ctxt:=LogCategories.Error)
      ' The map's capacity is sized to the SuboptID count; each entry is keyed by its parsed date
      ' range.
      Dim drm = New DateRangeMap(Of Guid)(suboptNodes.Count, True)
      For Each suboptNode In suboptNodes
        Dim drAttr = XML.UtilFuncs.FindAttribute(suboptNode, "DateRange", errLog, LogCategories.Error)
        If drAttr Is Nothing Then Continue For
        Dim dr = ParseDateRange(drAttr.Value, "Date Range of Suboption of Roadmap", errLog:=errLog, failParseCat:=LogCategories.Error)
        If dr Is Nothing Then Continue For
        Dim suboptID = XML.UtilFuncs.ParseGuid(suboptNode.InnerText, "SuboptID of Roadmap", errLog:=errLog, ctxt:=LogCategories.Error)
        If suboptID = Guid.Empty Then Continue For
        ' The date range is parsed before the GUID, so an entry with both values bad logs only the
        ' range failure before being skipped.
        drm.Add(dr, suboptID)
      Next
      upgradeData.Add(New Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))(optID, drm))
    Next

    Return Util.UtilFuncs.MakePair(errLog, upgradeData)
  End Function

  ''' <summary>
  ''' Mirrors ReadOptionUpgradeData for numeric values: each Roadmap needs a VariableID attribute,
  ''' and each Value child maps its DateRange to a Double. A value that parses to Double.MinValue is
  ''' skipped like a bad GUID, and a Roadmap whose values all fail is still added with an empty map.
  ''' </summary>
  Public Overridable Function ReadVariableUpgradeData(reader As XmlNode,
                                                      writer As Serialization.IOutputArchiveNode,
                                                      Optional errLog As Log = Nothing) As Pair(Of Log, List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))))
    Logging.UtilFuncs.ValidateLog(errLog)

    If reader Is Nothing Then Return Util.UtilFuncs.MakePair(errLog, New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))))

    Dim roadmaps = XML.UtilFuncs.FindNodes(reader, "Roadmap", ctxt:=LogCategories.Error)
    Dim upgradeData = New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double)))(roadmaps.Count)
    For Each roadmap In roadmaps
      Dim varAttr = FindAttribute(roadmap, "VariableID", errLog, LogCategories.Error)
      If varAttr Is Nothing Then Continue For
      Dim varID = XML.UtilFuncs.ParseGuid(varAttr.Value, "VariableID of Roadmap", errLog:=errLog, ctxt:=LogCategories.Error)
      If varID = Guid.Empty Then Continue For

      Dim valNodes = FindNodes(roadmap, "Value", ctxt:=LogCategories.Error)
      Dim drm = New DateRangeMap(Of Double)(valNodes.Count, True)
      For Each valNode In valNodes
        Dim drAttr = XML.UtilFuncs.FindAttribute(valNode, "DateRange", errLog, LogCategories.Error)
        If drAttr Is Nothing Then Continue For
        Dim dr = ParseDateRange(drAttr.Value, "Date Range of Suboption of Roadmap", errLog:=errLog, failParseCat:=LogCategories.Error)
        If dr Is Nothing Then Continue For
        Dim val = XML.UtilFuncs.ParseDouble(valNode.InnerText, "Value of Roadmap", errLog:=errLog, ctxt:=LogCategories.Error)
        If val = Double.MinValue Then Continue For
        drm.Add(dr, val)
      Next
      upgradeData.Add(New Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))(varID, drm))
    Next

    Return Util.UtilFuncs.MakePair(errLog, upgradeData)
  End Function
#End Region

#Region "Responses"
  ''' <summary>
  ''' Takes the parent and finds its ResponseSet child. Everything is written into the caller's
  ''' writer, including GUID and Name, which overwrite any Name set earlier on that node. Reading
  ''' stops early only when the ResponseSet element or its GUID is missing or invalid.
  ''' </summary>
  Public Overridable Function ReadResponseSetData(reader As XmlNode,
                                                  writer As Serialization.IOutputArchiveNode,
                                                  Optional errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)

    Dim responseSetNode = FindNode(reader, "ResponseSet", ctxt:=LogCategories.Error)
    If responseSetNode Is Nothing Then Return errLog

    Dim guidAttr = FindAttribute(responseSetNode, "GUID", errLog, LogCategories.Error)
    If guidAttr Is Nothing Then Return errLog
    Dim responseSetID = ParseGuid(guidAttr.Value, "GUID of ResponseSet", errLog, LogCategories.Error)
    If responseSetID = Guid.Empty Then Return errLog
    writer.AddGuid("GUID", responseSetID)
    writer.Name = responseSetID.ToString

    Dim tResponseNodes = FindNodes(responseSetNode, "TransformedResponse", ctxt:=LogCategories.Error)
    ' Maps each TransformedResponse Name attribute to its parsed value. Entries without a Name, or
    ' whose value parses to Double.MinValue, are skipped. Because Dictionary.Add throws on an
    ' existing key, two entries with the same Name raise ArgumentException.
    Dim tResponses = New Dictionary(Of String, Double)(tResponseNodes.Count)
    For Each tResponseNode In tResponseNodes
      Dim nameAttr = FindAttribute(tResponseNode, "Name", errLog, ctxt:=LogCategories.Error)
      If nameAttr Is Nothing Then Continue For
      Dim tResponse = ParseDouble(tResponseNode.InnerText, "Value of TransformedResponse " & nameAttr.Value, errLog, LogCategories.Error)
      If tResponse = Double.MinValue Then Continue For
      tResponses.Add(nameAttr.Value, tResponse)
    Next
    writer.AddObject("TransformedResponses", tResponses)

    ' The five response kinds share one reader and differ only by element tag and ID attribute. A
    ' kind with no elements is stored as Nothing, not as an empty list.
    writer.AddObject("PerformanceMeasureResponses", ReadAllResponseData(responseSetNode, "PerfMeasResponse", "PMID", errLog).Second)
    writer.AddObject("ReliabilityMeasureResponses", ReadAllResponseData(responseSetNode, "RelMeasResponse", "RMID", errLog).Second)
    writer.AddObject("ConstraintResponses", ReadAllResponseData(responseSetNode, "ConResponse", "ConID", errLog).Second)
    writer.AddObject("ResourceResponses", ReadAllResponseData(responseSetNode, "ResResponse", "ResID", errLog).Second)
    writer.AddObject("SuboptionDependencyResponses", ReadAllResponseData(responseSetNode, "SODResponse", "SODID", errLog).Second)

    ' EvaluationNumber defaults to -1 when the element is absent; when present, whatever
    ' ParseInteger returns is written.
    Dim evaluationNumber = -1
    Dim evalNoNode = FindNode(responseSetNode, "EvaluationNumber", errLog, LogCategories.Error)
    If evalNoNode IsNot Nothing Then
      evaluationNumber = ParseInteger(evalNoNode.InnerText, "EvaluationNumber of ResponseSet", errLog, LogCategories.Error)
    End If
    writer.AddInt32("EvaluationNumber", evaluationNumber)

    ' Annotations defaults to Nothing rather than an empty string, so callers must handle a null
    ' value.
    Dim annotations As String = Nothing
    Dim annotationsNode = FindNode(responseSetNode, "Annotations", ctxt:=LogCategories.Error)
    If annotationsNode IsNot Nothing Then
      annotations = annotationsNode.InnerText
    End If
    writer.AddString("Annotations", annotations)

    Return errLog
  End Function

  ''' <summary>
  ''' Collects (ID, Response) pairs for every elemTag child of reader, where the GUID comes from the
  ''' idAttrTag attribute. With zero matching children, the list half of the pair is Nothing rather
  ''' than an empty list. An element missing its ID or with an unparsable one is skipped, so three
  ''' PerfMeasResponse nodes with one lacking PMID give a list of two.
  ''' </summary>
  Public Overridable Function ReadAllResponseData(reader As XmlNode,
                                                  elemTag As String,
                                                  idAttrTag As String,
                                                  Optional errLog As Log = Nothing) As Pair(Of Log, List(Of Pair(Of Guid, Response)))
    Logging.UtilFuncs.ValidateLog(errLog)

    Dim pResponseNodes = FindNodes(reader, elemTag, ctxt:=LogCategories.Error)
    Dim pResponses As List(Of Pair(Of Guid, Response)) = Nothing
    If pResponseNodes.Count > 0 Then
      pResponses = New List(Of Pair(Of Guid, Response))(pResponseNodes.Count)
      For Each pResponseNode In pResponseNodes
        Dim idAttr = FindAttribute(pResponseNode, idAttrTag, errLog, LogCategories.Error)
        If idAttr Is Nothing Then Continue For

        ' The log context is built from the tags, for example "PMID of PerfMeasResponse", so one
        ' message format serves all five response kinds.
        Dim pmID = ParseGuid(idAttr.Value, idAttrTag & " of " & elemTag, errLog, LogCategories.Error)
        If pmID = Guid.Empty Then Continue For

        ' ReadResponseData is passed Nothing as its second argument rather than errLog, and only
        ' the Response half of its result is kept.
        Dim res = ReadResponseData(pResponseNode, Nothing).Second
        pResponses.Add(Util.UtilFuncs.MakePair(pmID, res))
      Next
    End If

    Return Util.UtilFuncs.MakePair(errLog, pResponses)
  End Function

#End Region

End Class
