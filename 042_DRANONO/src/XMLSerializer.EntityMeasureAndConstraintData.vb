Imports System.Xml
Imports Common.Collections
Imports Common.Serialization
Imports XMLUtils = Common.XML.UtilFuncs

' Written for this build from the callers in the other XMLSerializer pieces: the readers and
' writers these call that no piece holds. Each reader takes the layout that its writer here (or
' the existing writer) puts out, and each writer puts out what the existing reader takes, with the
' archive keys of the entities' own Serialize/Deserialize.
Partial Public Class XMLSerializer

#Region " Entity and response function data "

    ''' <summary>Reads the Entity element under <paramref name="reader"/> (see WriteEntityData): GUID, StringID, Notes.</summary>
    Public Overridable Function ReadEntityData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode,
                                               Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A Nothing parent returns at once and adds no keys to the archive, not even GUID.
        If reader Is Nothing Then Return errLog
        ' A missing Entity element is logged as an error and leaves writer without any entity
        ' keys.
        Dim entNode As XmlNode = XMLUtils.FindNode(reader, "Entity", errLog, LogCategories.Error)
        If entNode Is Nothing Then Return errLog

        Dim id As Guid = Guid.Empty
        ' Once the Entity element is found, the GUID key is always added. A missing attribute is
        ' logged, and a value that does not parse falls back to Guid.Empty, the default passed to
        ' ParseGuid.
        Dim idAttr As XmlAttribute = XMLUtils.FindAttribute(entNode, "GUID", errLog, LogCategories.Error)
        If idAttr IsNot Nothing Then id = XMLUtils.ParseGuid(idAttr.Value, "GUID of Entity", errLog, LogCategories.Error, Guid.Empty)
        writer.AddGuid("GUID", id)

        ' A missing StringID only warns. Its key is still written, as an empty string, so the
        ' archive always holds StringID after a found Entity.
        Dim sidNode As XmlNode = XMLUtils.FindNode(entNode, "StringID", errLog, LogCategories.Warning, String.Empty)
        writer.AddString("StringID", If(sidNode Is Nothing, String.Empty, sidNode.InnerText))

        ' Notes is optional and unlogged. Unlike StringID and Units, its key is added only when
        ' the element exists, so an absent Notes leaves no entry at all rather than an empty one.
        Dim notesNode As XmlNode = XMLUtils.FindNode(entNode, "Notes")
        If notesNode IsNot Nothing Then writer.AddString("Notes", notesNode.InnerText)
        Return errLog
    End Function

    ''' <summary>Reads the ResponseFunction element under <paramref name="reader"/> (see WriteResponseFunctionData).</summary>
    Public Overridable Function ReadResponseFunctionData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode,
                                                         Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' ResponseFunction is looked for under the node passed in, and Entity under it in turn, so
        ' the nesting read is reader, then ResponseFunction, then Entity.
        Dim rfNode As XmlNode = XMLUtils.FindNode(reader, "ResponseFunction", errLog, LogCategories.Error)
        If rfNode Is Nothing Then Return errLog
        ' Entity keys go into the same archive node as the response function's own keys, ahead of
        ' them.
        ReadEntityData(rfNode, writer, errLog)

        ' Each flag falls back to its default, with a warning, when its element is missing or does
        ' not parse. IsSelected and UsePeriodResponses default to True, the other two response
        ' flags to False.
        writer.AddBoolean("IsSelected", ReadBooleanElement(rfNode, "IsSelected", True, errLog))
        ' Enumerations are stored as bytes. ReadEnumElement infers its type parameter from the
        ' default, here ImprovementType, so a missing element is stored as
        ' CByte(ImprovementType.MINIMIZE).
        writer.AddByte("ImprovementType", CByte(ReadEnumElement(rfNode, "ImprovementType", ImprovementType.MINIMIZE, errLog)))
        ' Units is read without logging, and its key is always written, empty when the element is
        ' absent.
        Dim unitsNode As XmlNode = XMLUtils.FindNode(rfNode, "Units")
        writer.AddString("Units", If(unitsNode Is Nothing, String.Empty, unitsNode.InnerText))
        writer.AddBoolean("UseCumulativeResponses", ReadBooleanElement(rfNode, "UseCumulativeResponses", False, errLog))
        writer.AddBoolean("UsePeriodResponses", ReadBooleanElement(rfNode, "UsePeriodResponses", True, errLog))
        writer.AddBoolean("UseSingleValueResponse", ReadBooleanElement(rfNode, "UseSingleValueResponse", False, errLog))

        ' SingleValueResponseData is optional, but once present it must hold a ResponseData child.
        ' Without one, an error is logged and no SingleValueResponseData key is added.
        Dim svNode As XmlNode = XMLUtils.FindNode(rfNode, "SingleValueResponseData")
        If svNode IsNot Nothing Then
            Dim rdNode As XmlNode = XMLUtils.FindNode(svNode, "ResponseData", errLog, LogCategories.Error)
            If rdNode IsNot Nothing Then writer.AddObject("SingleValueResponseData", ParseResponseDataElement(rdNode, errLog))
        End If
        ' Both maps are always added, as empty maps when their element is missing, so the archive
        ' has these keys even for a function with no period or cumulative data.
        writer.AddObject("CumulativeResponseData", ReadResponseDataMap(rfNode, "CumulativeResponseData", errLog))
        writer.AddObject("PeriodResponseData", ReadResponseDataMap(rfNode, "PeriodResponseData", errLog))

        ' EvaluationMode is read last and stored as a byte, defaulting to Internal.
        writer.AddByte("EvaluationMode", CByte(ReadEnumElement(rfNode, "EvaluationMode", ResponseFunction.EvaluationModeEnum.Internal, errLog)))
        Return errLog
    End Function

    ''' <summary>The response data of the ResponseData elements under the <paramref name="tag"/> element (an empty map when there is none).</summary>
    Private Function ReadResponseDataMap(rfNode As XmlNode, tag As String, errLog As Log) As DateRangeMap(Of ResponseData)
        ' A new map is built on each call, so the cumulative and period maps never share entries.
        Dim map As New DateRangeMap(Of ResponseData)(False)
        Dim mapNode As XmlNode = XMLUtils.FindNode(rfNode, tag)
        ' An absent container element is not logged; it simply yields the empty map.
        If mapNode Is Nothing Then Return map
        For Each rdNode As XmlNode In XMLUtils.FindNodes(mapNode, "ResponseData")
            ' A ResponseData element without a DateRange attribute is logged as an error and
            ' skipped. One whose range ParseDateRange returns as Nothing is skipped too, so the
            ' map holds only elements with a usable range.
            Dim drAttr As XmlAttribute = XMLUtils.FindAttribute(rdNode, "DateRange", errLog, LogCategories.Error)
            If drAttr Is Nothing Then Continue For
            Dim dr As DateRange = ParseDateRange(drAttr.Value, "DateRange of ResponseData of " & tag, errLog)
            If dr Is Nothing Then Continue For
            ' Each element's data is stored under its date range through the map's indexer, in
            ' document order.
            map(dr) = ParseResponseDataElement(rdNode, errLog)
        Next
        Return map
    End Function

    ''' <summary>The response data of one ResponseData element (see WriteResponseDataData).</summary>
    Private Function ParseResponseDataElement(rdNode As XmlNode, errLog As Log) As ResponseData
        ' Missing or unparsable values fall back with a warning: Limit and Objective to 0.0,
        ' RelativeImportance to 1.0, and both enumerations to Medium.
        Dim limit As Double = ReadDoubleElement(rdNode, "Limit", 0.0, errLog)
        Dim objective As Double = ReadDoubleElement(rdNode, "Objective", 0.0, errLog)
        Dim stiff = ReadEnumElement(rdNode, "LimitStiffness", ResponseFunction.StiffnessLevel.Medium, errLog)
        Dim beyond = ReadEnumElement(rdNode, "ValueBeyondObjective", ResponseFunction.ValueBeyondObjective.Medium, errLog)
        Dim relImp As Double = ReadDoubleElement(rdNode, "RelativeImportance", 1.0, errLog)
        ' CreateResponseData takes relative importance first, ahead of limit and objective, though
        ' it is read last here. Keep this argument order when adding fields.
        Return ResponseFunction.CreateResponseData(relImp, limit, objective, stiff, beyond)
    End Function

    ''' <summary>
    ''' Reads a child element's text as a Boolean. An absent element gives defVal straight away, and
    ''' text that does not parse goes to ParseBoolean with defVal as its fallback. The message
    ''' context joins tag and parent name, e.g. "IsSelected of ResponseFunction".
    ''' </summary>
    Private Shared Function ReadBooleanElement(under As XmlNode, tag As String, defVal As Boolean, errLog As Log) As Boolean
        Dim n As XmlNode = XMLUtils.FindNode(under, tag, errLog, LogCategories.Warning, defVal)
        Return If(n Is Nothing, defVal, XMLUtils.ParseBoolean(n.InnerText, tag & " of " & under.Name, errLog, LogCategories.Warning, defVal))
    End Function

    ''' <summary>
    ''' Same pattern for Double values: a missing Limit under a ResponseData element is reported as
    ''' "Limit of ResponseData" and read as the caller's default.
    ''' </summary>
    Private Shared Function ReadDoubleElement(under As XmlNode, tag As String, defVal As Double, errLog As Log) As Double
        Dim n As XmlNode = XMLUtils.FindNode(under, tag, errLog, LogCategories.Warning, defVal)
        Return If(n Is Nothing, defVal, XMLUtils.ParseDouble(n.InnerText, tag & " of " & under.Name, errLog, LogCategories.Warning, defVal))
    End Function

    ''' <summary>
    ''' T is inferred from defVal, so the default's enum type decides which enumeration ParseEnum
    ''' parses. The Structure constraint only limits T to value types.
    ''' </summary>
    Private Shared Function ReadEnumElement(Of T As Structure)(under As XmlNode, tag As String, defVal As T, errLog As Log) As T
        Dim n As XmlNode = XMLUtils.FindNode(under, tag, errLog, LogCategories.Warning, defVal)
        Return If(n Is Nothing, defVal, XMLUtils.ParseEnum(Of T)(n.InnerText, tag & " of " & under.Name, errLog, LogCategories.Warning, defVal))
    End Function

    ''' <summary>Sets the entity type of <paramref name="writer"/> from the Type attribute (a type of this assembly derived from <paramref name="baseType"/>).</summary>
    Private Shared Sub ReadEntityTypeAttribute(node As XmlNode, writer As IOutputArchiveNode, baseType As Type, errLog As Log)
        ' The Type attribute is optional and unlogged; without it writer.EntityType is left as it
        ' was.
        Dim typeAttr As XmlAttribute = XMLUtils.FindAttribute(node, "Type")
        If typeAttr Is Nothing Then Return
        ' Assembly.GetType looks only in the assembly that defines XMLSerializer and takes a full
        ' type name, matching the FullName that WriteEntityTypeAttribute writes. Passing False
        ' makes an unknown name give Nothing instead of throwing.
        Dim t As Type = GetType(XMLSerializer).Assembly.GetType(typeAttr.Value, False)
        ' The named type is taken only if it is baseType or derives from it, and is not abstract.
        ' Otherwise an error is logged and EntityType is left unchanged, which the message reports
        ' as reading the element as the base kind.
        If t IsNot Nothing AndAlso baseType.IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
            writer.EntityType = t
        Else
            ' The null-conditional call lets this helper run even when no log is supplied.
            errLog?.AddEntry(LogCategories.Error, "The type """ & typeAttr.Value & """ of a " & node.Name & " element is not a kind of " & baseType.Name & ".  It is read as a " & baseType.Name & ".")
        End If
    End Sub

    ''' <summary>Writes the Type attribute that <see cref="ReadEntityTypeAttribute"/> reads.</summary>
    Private Shared Sub WriteEntityTypeAttribute(elem As XmlNode, reader As IInputArchiveNode)
        ' When the archive node has no entity type, no Type attribute is written, and the reader
        ' then leaves the writer's entity type alone.
        If reader.EntityType IsNot Nothing Then XMLUtils.AddAttribute(elem, "Type", reader.EntityType.FullName)
    End Sub

#End Region

#Region " Performance and reliability measures, resources "

    ''' <summary>The response function data of a performance measure element (its kind is read by the caller).</summary>
    Public Overridable Function ReadPerfMeasData(ByVal pmNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                 Optional ByVal errLog As Log = Nothing) As Log
        ' The measure element itself is the parent searched for ResponseFunction, so its response
        ' function data sits directly under it.
        Return ReadResponseFunctionData(pmNode, writer, errLog)
    End Function

    ''' <summary>The response function data of a reliability measure element (its kind is read by the caller).</summary>
    Public Overridable Function ReadRelMeasData(ByVal rmNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                Optional ByVal errLog As Log = Nothing) As Log
        Return ReadResponseFunctionData(rmNode, writer, errLog)
    End Function

    Public Overridable Function WriteModelPerfMeasData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                       Optional ByVal errLog As Log = Nothing) As Log
        ' Model measures use the same layout as the other measures; only the element name differs.
        Return WriteMeasureData(reader, into, under, "ModelPerformanceMeasure", errLog)
    End Function

    Public Overridable Function WriteModelRelMeasData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                      Optional ByVal errLog As Log = Nothing) As Log
        Return WriteMeasureData(reader, into, under, "ModelReliabilityMeasure", errLog)
    End Function

    ''' <summary>
    ''' Writes a measure element named <paramref name="elemName"/>: its kind as the Type attribute the
    ''' Read*PerfMeasData/Read*RelMeasData readers take, then its response function data.
    ''' </summary>
    Protected Overridable Function WriteMeasureData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                    ByVal elemName As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The element is added before its kind is known. An unknown kind therefore still yields an
        ' element, just without a Type attribute, plus an error entry.
        Dim elem As XmlNode = XMLUtils.AddElement(under, elemName)
        Dim kind As String = MeasureKind(reader.EntityType)
        If kind Is Nothing Then
            errLog.AddEntry(LogCategories.Error, "The measure of type " & If(reader.EntityType Is Nothing, "(none)", reader.EntityType.Name) &
                            " has no kind that can be written to a " & elemName & " element.")
        Else
            XMLUtils.AddAttribute(elem, "Type", kind)
        End If
        ' Response function data is written inside the new measure element, where ReadPerfMeasData
        ' and ReadRelMeasData look for it.
        Return WriteResponseFunctionData(reader, into, elem, errLog)
    End Function

    ''' <summary>The Type attribute value of a measure of type <paramref name="t"/>, or Nothing.</summary>
    Private Shared Function MeasureKind(t As Type) As String
        ' Kinds are matched by prefix on the simple type name, not on namespace or base type. A
        ' type whose name starts with MOPValue is written as "MOP Value", with a space. No listed
        ' prefix begins another, so the order of these checks does not change the result.
        If t Is Nothing Then Return Nothing
        Dim n As String = t.Name
        If n.StartsWith("MOPValue") Then Return "MOP Value"
        If n.StartsWith("Availability") Then Return "Availability"
        If n.StartsWith("MTBF") Then Return "MTBF"
        If n.StartsWith("MeanAnnualDowntime") Then Return "Mean Annual Downtime"
        If n.StartsWith("MeanDowntime") Then Return "Mean Downtime"
        Return Nothing
    End Function

    ''' <summary>Reads the Resource element under <paramref name="resNode"/> (see WriteResourceData).</summary>
    Public Overridable Function ReadResourceData(ByVal resNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                 Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Resources nest one level deeper than measures: resNode holds a Resource element, which
        ' holds the ResponseFunction element. A missing Resource is logged as an error and nothing
        ' is read.
        Dim resourceNode As XmlNode = XMLUtils.FindNode(resNode, "Resource", errLog, LogCategories.Error)
        If resourceNode Is Nothing Then Return errLog
        Return ReadResponseFunctionData(resourceNode, writer, errLog)
    End Function

    ''' <summary>Reads a ModelResource element (see WriteModelResourceData).</summary>
    Public Overridable Function ReadModelResourceData(ByVal mresNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                      Optional ByVal errLog As Log = Nothing) As Log
        ' The name check is exact and, under VB's default binary comparison, case-sensitive. A
        ' wrong node throws instead of being logged.
        If mresNode.Name <> "ModelResource" Then
            Throw New ApplicationError("ReadModelResourceData was called with a node named " & mresNode.Name & ".  ReadModelResourceData must only be called with ModelResource nodes.")
        End If
        Return ReadResourceData(mresNode, writer, errLog)
    End Function

#End Region

#Region " Constraints "

    ''' <summary>Reads a ModelConstraint element: its kind (Type attribute) and response function data.</summary>
    Public Overridable Function ReadModelConstraintData(ByVal mcNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                        Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The kind is set before the response function keys are added, with ModelConstraint as the
        ' most general type accepted.
        ReadEntityTypeAttribute(mcNode, writer, GetType(ModelConstraint), errLog)
        Return ReadResponseFunctionData(mcNode, writer, errLog)
    End Function

    ''' <summary>Reads an EchelonConstraint element: its kind (Type attribute) and response function data.</summary>
    Public Overridable Function ReadEchelonConstraintData(ByVal ecNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                          Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ReadEntityTypeAttribute(ecNode, writer, GetType(EchelonConstraint), errLog)
        Return ReadResponseFunctionData(ecNode, writer, errLog)
    End Function

    ''' <summary>Reads an SOSConstraint element: its kind, response function data and contributing constraints.</summary>
    Public Overridable Function ReadSOSConstraintData(ByVal scNode As XmlNode, ByVal writer As IOutputArchiveNode,
                                                      Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ReadEntityTypeAttribute(scNode, writer, GetType(SOSConstraint), errLog)
        ' Its returned log is not kept; errLog itself is returned at the end.
        ReadResponseFunctionData(scNode, writer, errLog)
        Dim modCons = ReadContributors(scNode, "ContributingModelConstraint", errLog)
        ' Contributor keys are added only for non-empty lists, so an SOS constraint without
        ' contributors has no such key. WriteContributors returns early when a key is absent, so
        ' both cases write nothing.
        If modCons.Count > 0 Then writer.AddObject("ContribModConIDs", modCons)
        Dim echCons = ReadContributors(scNode, "ContributingEchelonConstraint", errLog)
        If echCons.Count > 0 Then writer.AddObject("ContribEchConIDs", echCons)
        Return errLog
    End Function

    ''' <summary>
    ''' Collects one (OwnerID, ConID) pair per tag element, in document order, keeping duplicates.
    ''' An element missing either attribute is logged as an error and skipped; both GUIDs of the
    ''' rest go through ParseGuid.
    ''' </summary>
    Private Shared Function ReadContributors(scNode As XmlNode, tag As String, errLog As Log) As LinkedList(Of Pair(Of Guid, Guid))
        Dim res As New LinkedList(Of Pair(Of Guid, Guid))
        For Each n As XmlNode In XMLUtils.FindNodes(scNode, tag)
            Dim ownerAttr As XmlAttribute = XMLUtils.FindAttribute(n, "OwnerID", errLog, LogCategories.Error)
            Dim conAttr As XmlAttribute = XMLUtils.FindAttribute(n, "ConID", errLog, LogCategories.Error)
            If ownerAttr Is Nothing OrElse conAttr Is Nothing Then Continue For
            res.AddLast(New Pair(Of Guid, Guid)(XMLUtils.ParseGuid(ownerAttr.Value, "OwnerID of " & tag, errLog),
                                                XMLUtils.ParseGuid(conAttr.Value, "ConID of " & tag, errLog)))
        Next
        Return res
    End Function

    Public Overridable Function WriteModelConstraintData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                         Optional ByVal errLog As Log = Nothing) As Log
        ' The element carries the Type attribute, then the response function data under it: the
        ' layout ReadModelConstraintData reads.
        Dim elem As XmlNode = XMLUtils.AddElement(under, "ModelConstraint")
        WriteEntityTypeAttribute(elem, reader)
        Return WriteResponseFunctionData(reader, into, elem, errLog)
    End Function

    Public Overridable Function WriteEchelonConstraintData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                           Optional ByVal errLog As Log = Nothing) As Log
        ' Same layout as model constraints, under an EchelonConstraint element.
        Dim elem As XmlNode = XMLUtils.AddElement(under, "EchelonConstraint")
        WriteEntityTypeAttribute(elem, reader)
        Return WriteResponseFunctionData(reader, into, elem, errLog)
    End Function

    Public Overridable Function WriteSOSConstraintData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                       Optional ByVal errLog As Log = Nothing) As Log
        Dim elem As XmlNode = XMLUtils.AddElement(under, "SOSConstraint")
        WriteEntityTypeAttribute(elem, reader)
        ' The contributors come after the response function data. The reader finds each
        ' contributor tag by name, so their place among the children does not matter.
        errLog = WriteResponseFunctionData(reader, into, elem, errLog)
        WriteContributors(reader, elem, "ContribModConIDs", "ContributingModelConstraint")
        WriteContributors(reader, elem, "ContribEchConIDs", "ContributingEchelonConstraint")
        Return errLog
    End Function

    ''' <summary>
    ''' Writes one tag element per pair, with OwnerID from First and ConID from Second. The
    ''' LinkedList that ReadContributors builds passes the cast. A missing key, or any other kind of
    ''' object, writes nothing and logs nothing.
    ''' </summary>
    Private Shared Sub WriteContributors(reader As IInputArchiveNode, elem As XmlNode, key As String, tag As String)
        Dim ids As Object = Nothing
        If Not reader.TryGetObject(key, ids) Then Return
        Dim pairs = TryCast(ids, IEnumerable(Of Pair(Of Guid, Guid)))
        If pairs Is Nothing Then Return
        For Each p In pairs
            Dim n As XmlNode = XMLUtils.AddElement(elem, tag)
            XMLUtils.AddAttribute(n, "OwnerID", p.First)
            XMLUtils.AddAttribute(n, "ConID", p.Second)
        Next
    End Sub

    ''' <summary>Writes the constraint order <paramref name="ids"/> as the <paramref name="tag"/> element that ReadConOrderData reads (nothing for no order).</summary>
    Public Overridable Function WriteConOrderData(ByVal into As XmlDocument, ByVal under As XmlNode, ByVal tag As String,
                                                  ByVal ids As IEnumerable(Of Guid), Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A Nothing list writes no element at all, while an empty list still writes an empty tag
        ' element. ConID children follow enumeration order, so two GUIDs give two ConID elements
        ' in that order.
        If ids Is Nothing Then Return errLog
        Dim orderNode As XmlNode = XMLUtils.AddElement(under, tag)
        For Each id As Guid In ids
            XMLUtils.AddElement(orderNode, "ConID", id)
        Next
        Return errLog
    End Function

#End Region

#Region " Structure nodes and echelons "

    ''' <summary>Writes the StructureNode element that ReadStructureNodeData reads, with the echelons under the node.</summary>
    Public Overridable Function WriteStructureNodeData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                       Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim snElem As XmlNode = XMLUtils.AddElement(under, "StructureNode")
        ' Entity data is written first, inside the StructureNode element.
        errLog = WriteEntityData(reader, into, snElem, errLog)

        Dim parentID As Guid
        ' ParentNodeID is left out when it is missing or Guid.Empty, so a node without a parent
        ' has no such element.
        If reader.TryGetGuid("ParentNodeID", parentID) AndAlso parentID <> Guid.Empty Then XMLUtils.AddElement(snElem, "ParentNodeID", parentID)
        ' Each flag element is written only when the archive holds it; no default is put out.
        For Each flag In {"UseFunctions", "UseReliability", "UseResources"}
            Dim b As Boolean
            If reader.TryGetBoolean(flag, b) Then XMLUtils.AddElement(snElem, flag, b)
        Next

        ' Echelons recurse: WriteEchelonData writes its own StructureNode through this method,
        ' which writes that echelon's echelons in turn. The recursion ends where a node has no
        ' Echelon children.
        For Each echNode As IInputArchiveNode In reader.ChildrenOfType(GetType(Echelon), False)
            WriteEchelonData(echNode, into, snElem, errLog)
        Next

        Dim modelIDs As Object = Nothing
        Dim qtys As Object = Nothing
        ' Quantities are fetched before the IDs. A missing or differently typed quantity object
        ' just leaves qtyMap Nothing.
        reader.TryGetObject("ModelQuantities", qtys)
        Dim qtyMap = TryCast(qtys, System.Collections.Generic.IDictionary(Of Guid, Integer))
        ' IDs that are not an enumerable of GUIDs write no AssignedModel elements. Otherwise each
        ' ID gets an element, with Qty only when the quantity map holds that ID. For example, IDs
        ' A and B with quantities {A: 3} give A with Qty 3 and B without Qty.
        If reader.TryGetObject("ModelIDs", modelIDs) AndAlso TypeOf modelIDs Is IEnumerable(Of Guid) Then
            For Each id As Guid In DirectCast(modelIDs, IEnumerable(Of Guid))
                Dim n As XmlNode = XMLUtils.AddElement(snElem, "AssignedModel")
                XMLUtils.AddAttribute(n, "ID", id)
                Dim qty As Integer = 1
                If qtyMap IsNot Nothing AndAlso qtyMap.TryGetValue(id, qty) Then XMLUtils.AddAttribute(n, "Qty", qty)
            Next
        End If
        Return errLog
    End Function

    ''' <summary>Writes the Echelon element that ReadEchelonData reads.</summary>
    Public Overridable Function WriteEchelonData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                 Optional ByVal errLog As Log = Nothing) As Log
        ' The Echelon element holds, in this order: its StructureNode, its EchelonConstraint
        ' elements, the two constraint orders and its EchelonFunction elements.
        Dim echElem As XmlNode = XMLUtils.AddElement(under, "Echelon")
        errLog = WriteStructureNodeData(reader, into, echElem, errLog)
        For Each conNode As IInputArchiveNode In reader.ChildrenOfType(GetType(EchelonConstraint), False)
            WriteEchelonConstraintData(conNode, into, echElem, errLog)
        Next
        For Each tag In {"PreDefConOrder", "UserDefConOrder"}
            Dim ids As Object = Nothing
            ' An order stored as anything but an enumerable of GUIDs casts to Nothing, which
            ' WriteConOrderData turns into no element.
            If reader.TryGetObject(tag, ids) Then WriteConOrderData(into, echElem, tag, TryCast(ids, IEnumerable(Of Guid)), errLog)
        Next
        For Each funcNode As IInputArchiveNode In reader.ChildrenOfType(GetType(EchelonFunction), False)
            WriteEchelonFunctionData(funcNode, into, echElem, errLog)
        Next
        Return errLog
    End Function

#End Region

#Region " Functions and cutsets "

    ''' <summary>Writes the SOSFunction element that ReadSOSFunctionData reads.</summary>
    Public Overridable Function WriteSOSFunctionData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                     Optional ByVal errLog As Log = Nothing) As Log
        ' The Function element goes inside SOSFunction, and the SOS measures follow it as
        ' siblings, each under its own element name.
        Dim elem As XmlNode = XMLUtils.AddElement(under, "SOSFunction")
        errLog = WriteFunctionData(reader, into, elem, errLog)
        For Each m As IInputArchiveNode In reader.ChildrenOfType(GetType(SOSPerformanceMeasure), False)
            WriteMeasureData(m, into, elem, "SOSPerformanceMeasure", errLog)
        Next
        For Each m As IInputArchiveNode In reader.ChildrenOfType(GetType(SOSReliabilityMeasure), False)
            WriteMeasureData(m, into, elem, "SOSReliabilityMeasure", errLog)
        Next
        Return errLog
    End Function

    ''' <summary>Writes the EchelonFunction element that ReadEchelonFunctionData reads.</summary>
    Public Overridable Function WriteEchelonFunctionData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                         Optional ByVal errLog As Log = Nothing) As Log
        ' Same shape as WriteSOSFunctionData, with the echelon measure types and element names.
        Dim elem As XmlNode = XMLUtils.AddElement(under, "EchelonFunction")
        errLog = WriteFunctionData(reader, into, elem, errLog)
        For Each m As IInputArchiveNode In reader.ChildrenOfType(GetType(EchelonPerformanceMeasure), False)
            WriteMeasureData(m, into, elem, "EchelonPerformanceMeasure", errLog)
        Next
        For Each m As IInputArchiveNode In reader.ChildrenOfType(GetType(EchelonReliabilityMeasure), False)
            WriteMeasureData(m, into, elem, "EchelonReliabilityMeasure", errLog)
        Next
        Return errLog
    End Function

    ''' <summary>Writes the Function element that ReadFunctionData reads: entity data, MOP units, baseline and cutsets.</summary>
    Public Overridable Function WriteFunctionData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                  Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim funcElem As XmlNode = XMLUtils.AddElement(under, "Function")
        errLog = WriteEntityData(reader, into, funcElem, errLog)
        Dim mopUnits As String = Nothing
        ' MOPUnits and Baseline are written only when the archive holds them.
        If reader.TryGetString("MOPUnits", mopUnits) Then XMLUtils.AddElement(funcElem, "MOPUnits", mopUnits)
        Dim baseline As Double
        If reader.TryGetDouble("Baseline", baseline) Then XMLUtils.AddElement(funcElem, "Baseline", baseline)

        ' Cutsets are grouped by kind, whatever their order in the archive: all simple cutsets
        ' first, then parallel, then M-of-N.
        For Each cs As IInputArchiveNode In reader.ChildrenOfType(GetType(SimpleCutset), True)
            Dim csElem As XmlNode = AddCutsetElement(funcElem, "SimpleCutset", cs)
            Dim termID As Guid
            ' A simple cutset whose TermID is missing or Guid.Empty gets no Term element. Once a
            ' Term is written it always carries a Qty attribute, which starts at 1 before TermQty
            ' is looked up.
            If cs.TryGetGuid("TermID", termID) AndAlso termID <> Guid.Empty Then
                Dim termElem As XmlNode = XMLUtils.AddElement(csElem, "Term")
                XMLUtils.AddAttribute(termElem, "ID", termID)
                Dim qty As Integer = 1
                cs.TryGetInt32("TermQty", qty)
                XMLUtils.AddAttribute(termElem, "Qty", qty)
            End If
            ' The cutset's entity data follows the Term inside the SimpleCutset element.
            WriteCutsetEntity(cs, into, csElem, errLog)
        Next
        For Each cs As IInputArchiveNode In reader.ChildrenOfType(GetType(ParallelCutset), True)
            ' A parallel cutset is only a CompoundCutset inside its ParallelCutset element.
            WriteCompoundCutset(cs, into, AddCutsetElement(funcElem, "ParallelCutset", cs), errLog)
        Next
        For Each cs As IInputArchiveNode In reader.ChildrenOfType(GetType(MofNCutset), True)
            Dim csElem As XmlNode = AddCutsetElement(funcElem, "MofNCutset", cs)
            Dim m As Integer = 1
            ' M is written ahead of the CompoundCutset, and only when the archive holds it.
            If cs.TryGetInt32("M", m) Then XMLUtils.AddElement(csElem, "M", m)
            WriteCompoundCutset(cs, into, csElem, errLog)
        Next
        Return errLog
    End Function

    ''' <summary>A cutset element with the Variety ("Current" or "Potential") that its archive node name begins with.</summary>
    Private Shared Function AddCutsetElement(under As XmlNode, name As String, cs As IInputArchiveNode) As XmlNode
        ' Variety comes from the archive node's name, not its type. A name starting with
        ' "Potential" gives Variety="Potential", while a Nothing name or any other prefix gives no
        ' Variety attribute.
        Dim elem As XmlNode = XMLUtils.AddElement(under, name)
        If cs.Name IsNot Nothing Then
            If cs.Name.StartsWith("Current") Then
                XMLUtils.AddAttribute(elem, "Variety", "Current")
            ElseIf cs.Name.StartsWith("Potential") Then
                XMLUtils.AddAttribute(elem, "Variety", "Potential")
            End If
        End If
        Return elem
    End Function

    Private Sub WriteCutsetEntity(cs As IInputArchiveNode, into As XmlDocument, under As XmlNode, errLog As Log)
        ' A cutset's entity data is wrapped in its own Cutset element under the given parent.
        WriteEntityData(cs, into, XMLUtils.AddElement(under, "Cutset"), errLog)
    End Sub

    Private Sub WriteCompoundCutset(cs As IInputArchiveNode, into As XmlDocument, csElem As XmlNode, errLog As Log)
        ' Simple cutsets put their Cutset element straight under their own element, while compound
        ' ones put it under CompoundCutset, ahead of their Term elements.
        Dim compElem As XmlNode = XMLUtils.AddElement(csElem, "CompoundCutset")
        WriteCutsetEntity(cs, into, compElem, errLog)
        Dim ids As Object = Nothing
        Dim qtys As Object = Nothing
        ' Same quantity pattern as AssignedModel in WriteStructureNodeData: every ID gets a Term,
        ' and Qty is added only for IDs found in TermQtys.
        cs.TryGetObject("TermQtys", qtys)
        Dim qtyMap = TryCast(qtys, System.Collections.Generic.IDictionary(Of Guid, Integer))
        If cs.TryGetObject("TermIDs", ids) AndAlso TypeOf ids Is IEnumerable(Of Guid) Then
            For Each id As Guid In DirectCast(ids, IEnumerable(Of Guid))
                Dim termElem As XmlNode = XMLUtils.AddElement(compElem, "Term")
                XMLUtils.AddAttribute(termElem, "ID", id)
                Dim qty As Integer = 1
                If qtyMap IsNot Nothing AndAlso qtyMap.TryGetValue(id, qty) Then XMLUtils.AddAttribute(termElem, "Qty", qty)
            Next
        End If
    End Sub

#End Region

End Class
