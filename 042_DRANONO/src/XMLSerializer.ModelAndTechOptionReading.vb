' Converts a Model element and its nested option, area and variable elements from XML into an
' output archive. Each Read...Data function first checks the element name it was given and throws
' ApplicationError on a mismatch, then writes parsed values into the IOutputArchiveNode it
' receives. ReadModelData is the entry point: it writes the model's settings, passing a default to
' each lookup and parse. It then creates one typed child node per nested element and hands each
' one to its dedicated reader. The option and variable readers reuse the base readers on the same
' writer and append their own fields afterward. One Log is threaded through every call and
' returned, so problems are recorded as entries while reading continues.
Imports Common
Imports Common.Entities
Imports Common.Logging
Imports Common.Collections
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Tuples
Imports Common.Util
Imports Common.XML
Imports Common.DataManagement
Imports Common.Exceptions
Imports Common.Progress
Imports System.Xml

Imports System.Text.Json

Partial Public Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

#Region "Model Serialization"

    ''' <summary>
    ''' Writes entity data first, then the scalar settings, then the component quantity map, the
    ''' four constraint orders and the child collections; entries reach the archive in exactly this
    ''' call order, so moving a block changes the archive layout.
    ''' </summary>
    Public Overridable Function ReadModelData(ByVal modNode As System.Xml.XmlNode, _
                                   ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                   Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The name check runs before ValidateLog, so a wrong node throws even when no log was
        ' supplied.
        If Not modNode.Name = "Model" Then
            Throw New ApplicationError("ReadModelData was called with a node named " & modNode.Name & ".  ReadModelData must only be called with Model nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Fields common to all entities are read from this same Model node and written to the same
        ' writer before any model-specific field.
        ReadEntityData(modNode, writer, errLog)

        Const startDateTag As String = "StartDate"

        ' Fallback start date is January 1 of the current year at midnight; the same value is
        ' passed to FindNode and to ParseDate as their fallback argument.
        Dim startDate As DateTime = New DateTime(DateTime.Now.Year, 1, 1)

        Dim sdNode As XmlNode = XML.UtilFuncs.FindNode(modNode, startDateTag, errLog, LogCategories.Error, startDate)

        If sdNode IsNot Nothing Then
            startDate = XML.UtilFuncs.ParseDate(sdNode.InnerText, "StartDate of Model", errLog, LogCategories.Error, startDate)
        End If
        ' Every scalar setting in this method is written unconditionally, whether it came from the
        ' XML or from its default, so the archive always holds each tag.
        writer.AddDate(startDateTag, startDate)

        Const intsTag As String = "NumTimeIntervals"
        ' Ten intervals are assumed when NumTimeIntervals is absent; ParseInteger gets the same
        ' value as its fallback for unreadable text.
        Const defInts As Integer = 10

        Dim ints As Integer = defInts
        Dim iNode As XmlNode = XML.UtilFuncs.FindNode(modNode, intsTag, errLog, LogCategories.Error, defInts)
        If iNode IsNot Nothing Then
            ints = XML.UtilFuncs.ParseInteger(iNode.InnerText, "NumTimeIntervals of Model", errLog, LogCategories.Error, defInts)
        End If

        writer.AddInt32(intsTag, ints)

        Const timeUnitsTag As String = "TimeUnits"
        ' Months is assumed when TimeUnits is absent, and ParseEnum gets the same fallback for
        ' text that names no Units member.
        Const defTimeUnits As Common.Time.TimeAccumulation.Units = Time.TimeAccumulation.Units.Months

        Dim tu As Common.Time.TimeAccumulation.Units = defTimeUnits
        Dim tuNode As XmlNode = XML.UtilFuncs.FindNode(modNode, timeUnitsTag, errLog, LogCategories.Error, defTimeUnits)
        If tuNode IsNot Nothing Then
            tu = XML.UtilFuncs.ParseEnum(Of Common.Time.TimeAccumulation.Units)(tuNode.InnerText, "TimeUnits of Model", errLog, LogCategories.Error, defTimeUnits)
        End If

        ' The enum is stored as a single byte, so CByte throws OverflowException for any Units
        ' value outside 0 to 255; Units members must stay in that range.
        writer.AddByte(timeUnitsTag, CByte(tu))


        Const utilizationTag As String = "Utilization"
        ' Utilization defaults to 1 when the element is absent.
        Const defUtilization As Double = 1

        Dim util As Double = defUtilization
        Dim utilizationNode As XmlNode = XML.UtilFuncs.FindNode(modNode, utilizationTag, errLog, LogCategories.Error, defUtilization)
        If utilizationNode IsNot Nothing Then
            util = XML.UtilFuncs.ParseDouble(utilizationNode.InnerText, "Utilization of Model", errLog, LogCategories.Error, defUtilization)
        End If
        writer.AddDouble(utilizationTag, util)

        Const useFnsTag As String = "UseFunctions"
        Const defUseFns As Boolean = True

        Dim useFns As Boolean = defUseFns
        Dim ufNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useFnsTag, errLog, LogCategories.Error, defUseFns)

        If ufNode IsNot Nothing Then
            useFns = XML.UtilFuncs.ParseBoolean(ufNode.InnerText, "UseFunctions of Model", errLog, LogCategories.Error, defUseFns)
        End If
        writer.AddBoolean(useFnsTag, useFns)

        Const useRelTag As String = "UseReliability"

        ' UseReliability has no fixed default: it starts from the UseFunctions value already
        ' resolved above, so this block must stay after UseFunctions. Example: UseFunctions false
        ' and no UseReliability element gives UseReliability false.
        Dim useRel As Boolean = useFns
        Dim urNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useRelTag, errLog, LogCategories.Error, useRel)

        If urNode IsNot Nothing Then
            useRel = XML.UtilFuncs.ParseBoolean(urNode.InnerText, "UseReliability of Model", errLog, LogCategories.Error, useRel)
        End If
        writer.AddBoolean(useRelTag, useRel)

        Const useResTag As String = "UseResources"
        ' UseResources and the flags after it, including IsSelected, each start at True, so a
        ' Model element lacking them leaves every one of them enabled.
        Const defUseRes As Boolean = True

        Dim useRes As Boolean = defUseRes
        Dim ureNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useResTag, errLog, LogCategories.Error, defUseRes)

        If ureNode IsNot Nothing Then
            useRes = XML.UtilFuncs.ParseBoolean(ureNode.InnerText, "UseResources of Model", errLog, LogCategories.Error, defUseRes)
        End If
        writer.AddBoolean(useResTag, useRes)

        Const useSODTag As String = "UseSuboptionDependencies"
        Const defUseSOD As Boolean = True

        Dim useSOD As Boolean = defUseSOD
        Dim usodNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useSODTag, errLog, LogCategories.Error, defUseSOD)

        If usodNode IsNot Nothing Then
            useSOD = XML.UtilFuncs.ParseBoolean(usodNode.InnerText, "UseSuboptionDependencies of Model", errLog, LogCategories.Error, defUseSOD)
        End If
        writer.AddBoolean(useSODTag, useSOD)

        Const useTOptTag As String = "UseTechnologyOptions"
        Const defUseTOpt As Boolean = True

        Dim useTOpt As Boolean = defUseTOpt
        Dim uptNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useTOptTag, errLog, LogCategories.Error, defUseTOpt)

        If uptNode IsNot Nothing Then
            useTOpt = XML.UtilFuncs.ParseBoolean(uptNode.InnerText, "UseTechnologyOptions of Model", errLog, LogCategories.Error, defUseTOpt)
        End If
        writer.AddBoolean(useTOptTag, useTOpt)

        Const useTVarTag As String = "UseTechnologyVariables"
        Const defUseTVar As Boolean = True

        Dim useTVar As Boolean = defUseTVar
        Dim uptVNode As XmlNode = XML.UtilFuncs.FindNode(modNode, useTVarTag, errLog, LogCategories.Error, defUseTOpt)

        If uptVNode IsNot Nothing Then
            useTVar = XML.UtilFuncs.ParseBoolean(uptVNode.InnerText, "UseTechnologyVariables of Model", errLog, LogCategories.Error, defUseTVar)
        End If
        writer.AddBoolean(useTVarTag, useTVar)

        Const useTAreaTag As String = "UseTechnologyAreas"
        Const defUseTArea As Boolean = True

        Dim useTArea As Boolean = defUseTArea
        Dim uptNode2 As XmlNode = XML.UtilFuncs.FindNode(modNode, useTAreaTag, errLog, LogCategories.Error, defUseTOpt)

        If uptNode2 IsNot Nothing Then
            useTArea = XML.UtilFuncs.ParseBoolean(uptNode2.InnerText, "UseTechnologyAreas of Model", errLog, LogCategories.Error, defUseTArea)
        End If
        writer.AddBoolean(useTAreaTag, useTArea)

        Const isSelectedTag As String = "IsSelected"
        Const defIsSelected As Boolean = True

        Dim isSelected As Boolean = defIsSelected
        Dim isSelectedNode As XmlNode = XML.UtilFuncs.FindNode(modNode, isSelectedTag, errLog, LogCategories.Error, defIsSelected)
        If isSelectedNode IsNot Nothing Then
            isSelected = XML.UtilFuncs.ParseBoolean(isSelectedNode.InnerText, "Selected of Model", errLog, LogCategories.Error, defIsSelected)
        End If
        writer.AddBoolean(isSelectedTag, isSelected)

        ' ComponentQuantity elements become a Guid-to-Integer map; an element is dropped when its
        ' ComponentID attribute is missing or parses to Guid.Empty.
        Dim compQtys As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ComponentQuantity")
        Dim qtys As New Dictionary(Of Guid, Integer)(compQtys.Count)
        For Each nd As XmlNode In compQtys
            Dim id As Guid = Guid.Empty

            Dim attrib As XmlAttribute = XML.UtilFuncs.FindAttribute(nd, "ComponentID", errLog)
            If attrib Is Nothing Then
                Continue For
            End If

            id = XML.UtilFuncs.ParseGuid(attrib.Value, "ComponentID attribute of ComponentQuantity of Model", errLog)
            If id = Guid.Empty Then
                Continue For
            End If

            ' ParseInteger is called here without a fallback, unlike the scalar settings; the
            ' Integer.MinValue check below treats that result as unusable and drops the entry.
            Dim qty As Integer = XML.UtilFuncs.ParseInteger(nd.InnerText, "ComponentQuantity of Model", errLog)

            If qty <> Integer.MinValue Then
                ' Only the first ComponentQuantity for a given ComponentID is kept; a later
                ' one with the same ComponentID is logged and skipped.
                If qtys.ContainsKey(id) Then
                    errLog.AddEntry(LogCategories.Error, "Duplicate ComponentQuantity for ComponentID """ & id.ToString() & """ in Model.  Keeping only the first listed quantity.")
                Else
                    qtys.Add(id, qty)
                End If
            End If
        Next
        ' The whole dictionary is stored as one object under ComponentQuantities, and it is
        ' written even when empty.
        writer.AddObject("ComponentQuantities", qtys)

        Dim modConNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelConstraint")
        For Each mcNode As XmlNode In modConNodes
            ' Each constraint gets its own empty child node typed ModelConstraint, and only that
            ' node is passed to the child reader, so its fields stay nested under the constraint.
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelConstraint), "ModelConstraint")
            ReadModelConstraintData(mcNode, wtr, errLog)
        Next

        ' Only the Guid list (First) of each returned pair is kept; entries already went to
        ' errLog. When an order element is absent, First is Nothing and Nothing is stored under
        ' that tag.
        writer.AddObject("PreDefConOrder", ReadConOrderData(modNode, "PreDefConOrder", errLog).First)
        writer.AddObject("UserDefConOrder", ReadConOrderData(modNode, "UserDefConOrder", errLog).First)
        writer.AddObject("EffConOrder", ReadConOrderData(modNode, "EffConOrder", errLog).First)
        writer.AddObject("NonEffConOrder", ReadConOrderData(modNode, "NonEffConOrder", errLog).First)

        ' Children are gathered per element name with FindNodes, so the archive groups them by
        ' kind in this sequence (constraints, components, functions, dependencies, resources,
        ' options, shared options, areas, variables), however they are interleaved in the XML.
        Dim modCompNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelComponent")
        For Each mcNode As XmlNode In modCompNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelComponent), "ModelComponent")
            ReadModelComponentData(mcNode, wtr, errLog)
        Next

        Dim modFnNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelFunction")
        For Each mfnNode As XmlNode In modFnNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelFunction), "ModelFunction")
            ReadModelFunctionData(mfnNode, wtr, errLog)
        Next

        Dim modSODepNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelSuboptionDependency")
        For Each msodNode As XmlNode In modSODepNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelSuboptionDependency), "ModelSuboptionDependency")
            ReadModelSuboptionDependencyData(msodNode, wtr, errLog)
        Next

        Dim modResNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelResource")
        For Each mresNode As XmlNode In modResNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelResource), "ModelResource")
            ReadModelResourceData(mresNode, wtr, errLog)
        Next

        Dim modTechOptNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelTechnologyOption")
        For Each mtoNode As XmlNode In modTechOptNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelTechnologyOption), "ModelTechnologyOption")
            ReadModelTechOptData(mtoNode, wtr, errLog)
        Next

        ' Shared options get their own child type; ReadSharedModelTechOptData fills that child
        ' with the wrapped option's fields plus ParentID.
        Dim sharedModTechOptNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "SharedModelTechnologyOption")
        For Each smtoNode As XmlNode In sharedModTechOptNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SharedModelTechnologyOption), "SharedModelTechnologyOption")
            ReadSharedModelTechOptData(smtoNode, wtr, errLog)
        Next

        Dim modTechAreaNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelTechnologyArea")
        For Each mtaNode As XmlNode In modTechAreaNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelTechnologyArea), "ModelTechnologyArea")
            ReadModelTechAreaData(mtaNode, wtr, errLog)
        Next

        Dim modTechVarNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(modNode, "ModelTechnologyVariable")
        For Each mtvNode As XmlNode In modTechVarNodes
            Dim wtr As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelTechnologyVariable), "ModelTechnologyVariable")
            ReadModelTechVarData(mtvNode, wtr, errLog)
        Next

        Return errLog
    End Function

#End Region

#Region "Technology Options"

    ''' <summary>
    ''' Collects the ConID values under the child element named by tag, in document order, and
    ''' returns them with the log. Every ConID is appended, including duplicates and values equal to
    ''' Guid.Empty, so the list length equals the number of ConID elements. The list is Nothing when
    ''' the tag element is missing.
    ''' </summary>
    Public Overridable Function ReadConOrderData(ByVal reader As XmlNode, ByVal tag As String, Optional ByVal errLog As Log = Nothing) As Pair(Of IReadOnlyCollection(Of Guid), Log)
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim conOrder As XmlNode = XML.UtilFuncs.FindNode(reader, tag, errLog, LogCategories.Error, "Default Order")
        If conOrder Is Nothing Then
            Return New Pair(Of IReadOnlyCollection(Of Guid), Log)(Nothing, errLog)
        End If

        Dim idNds As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(conOrder, "ConID")
        Dim intern As New List(Of Guid)(idNds.Count)

        For Each id As XmlNode In idNds
            Dim nd As String = id.InnerText

            Dim xid As Guid = XML.UtilFuncs.ParseGuid(nd, "ConID of " & tag, errLog)
            intern.Add(xid)
        Next

        Return New Pair(Of IReadOnlyCollection(Of Guid), Log)(intern, errLog)
    End Function

#End Region

#Region "Shared Single Option State"

    ''' <summary>
    ''' Reads an SOSTechnologyOption in three steps: base option fields via ReadTechOptData, then
    ''' each suboption and suboption variant into its own typed child node, then the optional
    ''' baseline suboption ID written on the option itself.
    ''' </summary>
    Public Overridable Function ReadSOSTechOptData(ByVal stoNode As System.Xml.XmlNode, _
                                       ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                       Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        If Not stoNode.Name = "SOSTechnologyOption" Then
            Throw New ApplicationError("ReadSOSTecOptData was called with a node named " & stoNode.Name & ".  ReadSOSTecOptData must only be called with SOSTechnologyOption nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ReadTechOptData(stoNode, writer, errLog)

        ' Walking siblings directly keeps suboptions and variants in their document order, even
        ' when interleaved; elements with any other name are skipped by this loop.
        Dim childNode As System.Xml.XmlNode = stoNode.FirstChild
        While childNode IsNot Nothing
            If childNode.Name = "SOSTechnologySuboption" Then
                Dim swriter As Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SOSTechnologySuboption), childNode.Name)
                ReadSOSTechSuboptData(childNode, swriter, errLog)
            ElseIf childNode.Name = "SOSTechnologySuboptionVariant" Then
                Dim swriter As Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SOSTechnologySuboptionVariant), childNode.Name)
                ReadSOSTechSuboptVariantData(childNode, swriter, errLog)
            End If

            childNode = childNode.NextSibling
        End While

        Const tagBaseID As String = "MaintainBaselineSuboptID"

        Dim buseNode As System.Xml.XmlNode = XML.UtilFuncs.FindNode(stoNode, tagBaseID, errLog, LogCategories.Error)
        ' Without a MaintainBaselineSuboptID element nothing more is written, and a value parsing
        ' to Guid.Empty is left out too, so consumers of the archive must treat this tag as
        ' optional.
        If buseNode Is Nothing Then
            Return errLog
        End If

        Dim bid As Guid = XML.UtilFuncs.ParseGuid(buseNode.InnerText, tagBaseID & " of SOSTechnologyOption", errLog, LogCategories.Error)
        If bid <> Guid.Empty Then
            writer.AddGuid(tagBaseID, bid)
        End If

        Return errLog

    End Function

#End Region

#Region "Shared Technology Options"

    ''' <summary>
    ''' Unwraps the ModelTechnologyOption nested in a SharedModelTechnologyOption and writes its
    ''' fields directly onto this writer rather than onto a child node, then appends ParentID. If
    ''' the nested option is missing, nothing is written and ParentID is never looked up; ParentID
    ''' itself is skipped when absent or Guid.Empty.
    ''' </summary>
    Public Overridable Function ReadSharedModelTechOptData(ByVal smtoNode As System.Xml.XmlNode, ByVal writer As Common.Serialization.IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If Not smtoNode.Name = "SharedModelTechnologyOption" Then
            Throw New ApplicationError("ReadSharedModelTechOptData was called with a node named " & smtoNode.Name & ".  ReadSharedModelTechOptData must only be called with SharedModelTechnologyOption nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim mtation As System.Xml.XmlNode = XML.UtilFuncs.FindNode(smtoNode, "ModelTechnologyOption", errLog)

        If mtation Is Nothing Then
            Return errLog
        End If

        ' The nested node's own name check and option fields come before ParentID, so ParentID is
        ' always the last entry on this writer.
        ReadModelTechOptData(mtation, writer, errLog)

        Dim parentIDnode As System.Xml.XmlNode = XML.UtilFuncs.FindNode(smtoNode, "ParentID", errLog)

        If parentIDnode Is Nothing Then
            Return errLog
        End If

        Dim parentID As Guid = XML.UtilFuncs.ParseGuid(parentIDnode.InnerText, "ParentID of SharedModelTechnologyOption", errLog)
        If parentID = Guid.Empty Then
            Return errLog
        End If

        writer.AddGuid("ParentID", parentID)

        Return errLog
    End Function

    ''' <summary>
    ''' Same shape as ReadSOSTechOptData, but for model options: base fields, then suboptions,
    ''' suboption variants and shared suboptions as typed child nodes in document order, then the
    ''' optional MaintainBaselineSuboptID.
    ''' </summary>
    Public Overridable Function ReadModelTechOptData(ByVal mtoNode As System.Xml.XmlNode, _
                                          ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                          Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If Not mtoNode.Name = "ModelTechnologyOption" Then
            Throw New ApplicationError("ReadModelTecOptData was called with a node named " & mtoNode.Name & ".  ReadModelTecOptData must only be called with ModelTechnologyOption nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ReadTechOptData(mtoNode, writer, errLog)

        Dim childNode As System.Xml.XmlNode = mtoNode.FirstChild
        ' Three child kinds are recognised; elements with other names, including
        ' MaintainBaselineSuboptID, are skipped by this loop, and the baseline ID is read
        ' separately below.
        While childNode IsNot Nothing
            If childNode.Name = "ModelTechnologySuboption" Then
                Dim swriter As Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelTechnologySuboption), childNode.Name)
                ReadModelTechSuboptData(childNode, swriter, errLog)
            ElseIf childNode.Name = "ModelTechnologySuboptionVariant" Then
                Dim swriter As Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ModelTechnologySuboptionVariant), childNode.Name)
                ReadModelTechSuboptVariantData(childNode, swriter, errLog)
            ElseIf childNode.Name = "SharedModelTechnologySuboption" Then
                Dim swriter As Serialization.IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SharedModelTechnologySuboption), childNode.Name)
                ReadSharedModelTechSuboptData(childNode, swriter, errLog)
            End If

            childNode = childNode.NextSibling
        End While

        Const tagBaseID As String = "MaintainBaselineSuboptID"

        Dim buseNode As System.Xml.XmlNode = XML.UtilFuncs.FindNode(mtoNode, tagBaseID, errLog, LogCategories.Error)
        If buseNode Is Nothing Then
            Return errLog
        End If

        Dim bid As Guid = XML.UtilFuncs.ParseGuid(buseNode.InnerText, tagBaseID & " of ModelTechnologyOption", errLog, LogCategories.Error)
        ' A Guid.Empty result is not written, so an absent or unusable baseline ID both leave the
        ' tag out of the archive.
        If bid <> Guid.Empty Then
            writer.AddGuid(tagBaseID, bid)
        End If

        Return errLog

    End Function

#End Region

#Region "Model Technology Area"

    ''' <summary>
    ''' Writes the nested TechnologyArea data, then two Guid lists: Options from OptionID elements
    ''' and Variables from VariableID elements, each in document order. Both lists are written even
    ''' when empty, and IDs are appended without filtering or de-duplication.
    ''' </summary>
    Public Overridable Function ReadModelTechAreaData(ByVal mtaNode As System.Xml.XmlNode, _
                                          ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                          Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If Not mtaNode.Name = "ModelTechnologyArea" Then
            Throw New ApplicationError("ReadModelTechAreaData was called with a node named " & mtaNode.Name & ".  ReadModelTechAreaData must only be called with ModelTechnologyArea nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ReadTechAreaData(mtaNode, writer, errLog)

        Dim optNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(mtaNode, "OptionID")
        Dim intern As New List(Of Guid)(optNodes.Count)
        For Each optNd As XmlNode In optNodes
            Dim nd As String = optNd.InnerText
            Dim optionID As Guid = XML.UtilFuncs.ParseGuid(nd, "Option ID of Model Technology Area", errLog)
            intern.Add(optionID)
        Next
        ' The list is stored as a single object under Options on this area's writer, not as
        ' separate child nodes.
        writer.AddObject("Options", intern)

        Dim varNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(mtaNode, "VariableID")
        Dim var As New List(Of Guid)(varNodes.Count)
        For Each varNd As XmlNode In varNodes
            Dim nd As String = varNd.InnerText
            Dim varID As Guid = XML.UtilFuncs.ParseGuid(nd, "Variable ID of Model Technology Area", errLog)
            var.Add(varID)
        Next
        writer.AddObject("Variables", var)

        Return errLog
    End Function


    ''' <summary>
    ''' Looks for a TechnologyArea child of the given node and, when it is present, writes its
    ''' entity data followed by the IsExclusive flag. When the child is absent, this call writes
    ''' nothing at all, not even IsExclusive.
    ''' </summary>
    Public Overridable Function ReadTechAreaData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tecAreaNode As XmlNode = XML.UtilFuncs.FindNode(reader, "TechnologyArea", errLog)
        If tecAreaNode Is Nothing Then
            Return errLog
        End If

        ReadEntityData(tecAreaNode, writer, errLog)

        Const IsExclusiveTag As String = "IsExclusive"
        Const defIsExclusive As Boolean = False
        Dim isExclusive As Boolean = False

        Dim ieNode As XmlNode = XML.UtilFuncs.FindNode(tecAreaNode, IsExclusiveTag, errLog, LogCategories.Error, defIsExclusive)
        If ieNode IsNot Nothing Then
            isExclusive = XML.UtilFuncs.ParseBoolean(ieNode.InnerText, "IsExclusive of TechnologyArea", errLog, LogCategories.Error, defIsExclusive)
        End If
        ' IsExclusive is written whenever the TechnologyArea element exists, falling back to False
        ' when its own element is missing.
        writer.AddBoolean(IsExclusiveTag, isExclusive)

        Return errLog
    End Function

#End Region

#Region "Model Technology Variable"

    ''' <summary>
    ''' Checks the element name and then delegates to ReadTechVarData with the same node and writer;
    ''' model variables add no fields of their own here.
    ''' </summary>
    Public Overridable Function ReadModelTechVarData(ByVal mtvNode As System.Xml.XmlNode, _
                                       ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                       Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If Not mtvNode.Name = "ModelTechnologyVariable" Then
            Throw New ApplicationError("ReadModelTechVarData was called with a node named " & mtvNode.Name & ".  ReadModelTechVarData must only be called with ModelTechnologyVariable nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ReadTechVarData(mtvNode, writer, errLog)

        Return errLog
    End Function

#End Region

    ''' <summary>
    ''' Mirrors ReadModelTechVarData but accepts SOSTechnologyVariable elements; both share
    ''' ReadTechVarData, so a change there affects both kinds of variable.
    ''' </summary>
    Public Overridable Function ReadSOSTechVarData(ByVal stvNode As System.Xml.XmlNode, _
                                        ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If Not stvNode.Name = "SOSTechnologyVariable" Then
            Throw New ApplicationError("ReadSOSTechVarData was called with a node named " & stvNode.Name & ".  ReadSOSTechVarData must only be called with SOSTechnologyVariable nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ReadTechVarData(stvNode, writer, errLog)

        Return errLog
    End Function
End Class
