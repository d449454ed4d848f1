Imports Common.Collections
Imports Common.Exceptions
Imports Common.Graphics
Imports Common.IO
Imports Common.Logging
Imports Common.Mathematics
Imports Common.Mathematics.Probability
Imports Common.Serialization
Imports Common.Time
Imports Common.XML
Imports UtilFuncs = Common.XML.UtilFuncs
Imports DM = DataManagement
Imports RENDAVAN_Classes
Imports ProOpta

Partial Public Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

#Region "Method Definitions"

    ''' <summary>
    ''' Reads an SOSFunction node into writer. The base function data is written first, then one
    ''' child per SOSPerformanceMeasure, then one per SOSReliabilityMeasure. The node name check
    ''' runs before anything is written.
    ''' </summary>
    Public Overridable Function ReadSOSFunctionData(ByVal sfNode As Xml.XmlNode,
                                                 ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                 Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                 As Common.Logging.Log
        If sfNode.Name <> "SOSFunction" Then
            Throw New Common.Exceptions.ApplicationError("ReadSOSFunctionData was called with a node named " & sfNode.Name & ".  ReadSOSFunctionData must only be called with SOSFunction nodes.")
        End If

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Read the SOSFunction's superclass information.
        ReadFunctionData(sfNode, writer, errLog)

        'Read in the SOS Performance Measures.
        Dim perfMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(sfNode, "SOSPerformanceMeasure", Nothing, LogCategories.Error)
        ' FindNodes gets no log here, so a function with zero measures is valid and silent.
        For Each perfMeasNode As Xml.XmlNode In perfMeasNodes
            ' The child starts out typed as the base SOSPerformanceMeasure.
            ' ReadSOSPerfMeasData narrows it through EntityType once the Type attribute is
            ' known.
            Dim perfMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(SOSPerformanceMeasure), "SOSPerformanceMeasure")
            ReadSOSPerfMeasData(perfMeasNode, perfMeasWriter, errLog)
        Next

        'Read in the SOS Reliability Measures too.
        Dim relMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(sfNode, "SOSReliabilityMeasure", Nothing, LogCategories.Error)
        For Each relMeasNode As Xml.XmlNode In relMeasNodes
            Dim relMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(SOSReliabilityMeasure), "SOSReliabilityMeasure")
            ReadSOSRelMeasData(relMeasNode, relMeasWriter, errLog)
        Next

        ' The same log object is returned that was filled by the nested readers.
        Return errLog
    End Function

    ''' <summary>
    ''' Same steps as ReadSOSFunctionData, for EchelonFunction nodes and the Echelon measure
    ''' types.
    ''' </summary>
    Public Overridable Function ReadEchelonFunctionData(ByVal efNode As Xml.XmlNode,
                                                        ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                        Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                        As Common.Logging.Log
        If efNode.Name <> "EchelonFunction" Then
            Throw New Common.Exceptions.ApplicationError("ReadEchelonFunctionData was called with a node named " & efNode.Name & ".  ReadEchelonFunctionData must only be called with EchelonFunction nodes.")
        End If

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Read the EchelonFunction's superclass information.
        ReadFunctionData(efNode, writer, errLog)

        'Read in the Echelon Performance Measures.
        Dim perfMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(efNode, "EchelonPerformanceMeasure", Nothing, LogCategories.Error)
        For Each perfMeasNode As Xml.XmlNode In perfMeasNodes
            Dim perfMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(EchelonPerformanceMeasure), "EchelonPerformanceMeasure")
            ReadEchelonPerfMeasData(perfMeasNode, perfMeasWriter, errLog)
        Next

        'Read in the Echelon Reliability Measures too.
        Dim relMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(efNode, "EchelonReliabilityMeasure", Nothing, LogCategories.Error)
        For Each relMeasNode As Xml.XmlNode In relMeasNodes
            Dim relMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(EchelonReliabilityMeasure), "EchelonReliabilityMeasure")
            ReadEchelonRelMeasData(relMeasNode, relMeasWriter, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Same steps as ReadSOSFunctionData, for ModelFunction nodes and the Model measure types.
    ''' </summary>
    Public Overridable Function ReadModelFunctionData(ByVal mfNode As Xml.XmlNode,
                                                       ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                       Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                       As Common.Logging.Log
        If mfNode.Name <> "ModelFunction" Then
            Throw New Common.Exceptions.ApplicationError("ReadModelFunctionData was called with a node named " & mfNode.Name & ".  ReadModelFunctionData must only be called with ModelFunction nodes.")
        End If

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Read the ModelFunction's superclass information.
        ReadFunctionData(mfNode, writer, errLog)

        'Read in the Model Performance Measures.
        Dim perfMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(mfNode, "ModelPerformanceMeasure", Nothing, LogCategories.Error)
        For Each perfMeasNode As Xml.XmlNode In perfMeasNodes
            Dim perfMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(ModelPerformanceMeasure), "ModelPerformanceMeasure")
            ReadModelPerfMeasData(perfMeasNode, perfMeasWriter, errLog)
        Next

        'Read in the Model Reliability Measures too.
        Dim relMeasNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(mfNode, "ModelReliabilityMeasure", Nothing, LogCategories.Error)
        For Each relMeasNode As Xml.XmlNode In relMeasNodes
            Dim relMeasWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(ModelReliabilityMeasure), "ModelReliabilityMeasure")
            ReadModelRelMeasData(relMeasNode, relMeasWriter, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Maps the Type attribute to a concrete performance measure type on writer, then reads the
    ''' shared performance measure data. EntityType must be set before ReadPerfMeasData runs.
    ''' </summary>
    Public Overridable Function ReadSOSPerfMeasData(ByVal pmNode As Xml.XmlNode,
                                                    ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                    Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If pmNode.Name <> "SOSPerformanceMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadSOSPerfMeasData was called with a node named " & pmNode.Name & ".  ReadSOSPerfMeasData must only be called with SOSPerformanceMeasure nodes.")
        End If  'checks

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of perf. measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        ' With no Type attribute the child node the caller already added keeps its base type
        ' and gets no data.
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of performance measure we want to create in the writer passed by reference.
        If typeAttrString = "MOP Value" Then
            writer.EntityType = GetType(MOPValueSOSPerformanceMeasure)
        Else
            ' An unknown Type is logged and nothing more is read. The child node added by the
            ' caller stays in the archive with its base type.
            errLog.AddEntry(LogCategories.Error, "Unknown performance measure type (""" & typeAttrString _
                            & """ encountered in SOS Performance Measure node.  ""MOP Value"" is the only currently acceptable value.")
            Return errLog
        End If

        'Create the performance measure object.
        ReadPerfMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Maps the Type attribute to one of four concrete reliability measure types, then reads
    ''' the shared reliability measure data. EntityType has to be set first.
    ''' </summary>
    Public Overridable Function ReadSOSRelMeasData(ByVal pmNode As Xml.XmlNode,
                                                   ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                   Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If pmNode.Name <> "SOSReliabilityMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadSOSRelMeasData was called with a node named " & pmNode.Name & ".  ReadSOSRelMeasData must only be called with SOSReliabilityMeasure nodes.")
        End If  'checks

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of reliability measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of reliability measure we want to create in the writer passed by reference.
        If typeAttrString = "Availability" Then
            writer.EntityType = GetType(AvailabilitySOSReliabilityMeasure)
        ElseIf typeAttrString = "MTBF" Then
            writer.EntityType = GetType(MTBFSOSReliabilityMeasure)
        ElseIf typeAttrString = "Mean Annual Downtime" Then
            writer.EntityType = GetType(MeanAnnualDowntimeSOSReliabilityMeasure)
        ElseIf typeAttrString = "Mean Downtime" Then
            writer.EntityType = GetType(MeanDowntimeSOSReliabilityMeasure)
        Else
            ' The listed values must match the branches above. A new type needs a new branch
            ' and an update to this message.
            errLog.AddEntry(LogCategories.Error, "Unknown reliability measure type (""" & typeAttrString _
                            & """ encountered in SOS Reliability Measure node." _
                            & "  Acceptable values are ""Availability"", ""MTBF"", " _
                                   & """Mean Annual Downtime"", and ""Mean Downtime"".")
            Return errLog
        End If

        'Create the reliability measure object.
        ReadRelMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Echelon form of ReadSOSPerfMeasData. Only "MOP Value" is accepted.
    ''' </summary>
    Public Overridable Function ReadEchelonPerfMeasData(ByVal pmNode As Xml.XmlNode,
                                                        ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                        Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                        As Common.Logging.Log
        If pmNode.Name <> "EchelonPerformanceMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadEchelonPerfMeasData was called with a node named " & pmNode.Name & ".  ReadEchelonPerfMeasData must only be called with EchelonPerformanceMeasure nodes.")
        End If

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of perf. measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of performance measure we want to create in the writer passed by reference.
        If typeAttrString = "MOP Value" Then
            writer.EntityType = GetType(MOPValueEchelonPerformanceMeasure)
        Else
            errLog.AddEntry(LogCategories.Error, "Unknown performance measure type (""" & typeAttrString _
                            & """ encountered in Echelon Performance Measure node.  ""MOP Value"" is the only currently acceptable value.")
            Return errLog
        End If

        'Create the performance measure object.
        ReadPerfMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Echelon form of ReadSOSRelMeasData. It uses the same four Type strings, mapped to the
    ''' Echelon classes.
    ''' </summary>
    Public Overridable Function ReadEchelonRelMeasData(ByVal pmNode As Xml.XmlNode,
                                                       ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                       Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                       As Common.Logging.Log
        If pmNode.Name <> "EchelonReliabilityMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadEchelonRelMeasData was called with a node named " & pmNode.Name & ".  ReadEchelonRelMeasData must only be called with EchelonReliabilityMeasure nodes.")
        End If  'checks

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of reliability measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of reliability measure we want to create in the writer passed by reference.
        If typeAttrString = "Availability" Then
            writer.EntityType = GetType(AvailabilityEchelonReliabilityMeasure)
        ElseIf typeAttrString = "MTBF" Then
            writer.EntityType = GetType(MTBFEchelonReliabilityMeasure)
        ElseIf typeAttrString = "Mean Annual Downtime" Then
            writer.EntityType = GetType(MeanAnnualDowntimeEchelonReliabilityMeasure)
        ElseIf typeAttrString = "Mean Downtime" Then
            writer.EntityType = GetType(MeanDowntimeEchelonReliabilityMeasure)
        Else
            errLog.AddEntry(LogCategories.Error, "Unknown reliability measure type (""" & typeAttrString _
                            & """ encountered in Echelon Reliability Measure node." _
                            & "  Acceptable values are ""Availability"", ""MTBF"", " _
                                   & """Mean Annual Downtime"", and ""Mean Downtime"".")
            Return errLog
        End If

        'Create the reliability measure object.
        ReadRelMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Model form of ReadSOSPerfMeasData. Only "MOP Value" is accepted.
    ''' </summary>
    Public Overridable Function ReadModelPerfMeasData(ByVal pmNode As Xml.XmlNode,
                                                      ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                      Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                      As Common.Logging.Log
        If pmNode.Name <> "ModelPerformanceMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadModelPerfMeasData was called with a node named " & pmNode.Name & ".  ReadModelPerfMeasData must only be called with ModelPerformanceMeasure nodes.")
        End If

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of perf. measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of performance measure we want to create in the writer passed by reference.
        If typeAttrString = "MOP Value" Then
            writer.EntityType = GetType(MOPValueModelPerformanceMeasure)
        Else
            errLog.AddEntry(LogCategories.Error, "Unknown performance measure type (""" & typeAttrString _
                            & """ encountered in Model Performance Measure node.  ""MOP Value"" is the only currently acceptable value.")
            Return errLog
        End If

        'Create the performance measure object.
        ReadPerfMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Model form of ReadSOSRelMeasData. It uses the same four Type strings, mapped to the
    ''' Model classes.
    ''' </summary>
    Public Overridable Function ReadModelRelMeasData(ByVal pmNode As Xml.XmlNode,
                                                     ByVal writer As Common.Serialization.IOutputArchiveNode,
                                                     Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                                     As Common.Logging.Log
        If pmNode.Name <> "ModelReliabilityMeasure" Then
            Throw New Common.Exceptions.ApplicationError("ReadModelRelMeasData was called with a node named " & pmNode.Name & ".  ReadModelRelMeasData must only be called with ModelReliabilityMeasure nodes.")
        End If  'checks

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of reliability measure this is.
        Dim typeAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(pmNode, "Type", errLog, LogCategories.Error)
        If typeAttr Is Nothing Then Return errLog
        Dim typeAttrString As String = typeAttr.Value

        'Set the type of reliability measure we want to create in the writer passed by reference.
        If typeAttrString = "Availability" Then
            writer.EntityType = GetType(AvailabilityModelReliabilityMeasure)
        ElseIf typeAttrString = "MTBF" Then
            writer.EntityType = GetType(MTBFModelReliabilityMeasure)
        ElseIf typeAttrString = "Mean Annual Downtime" Then
            writer.EntityType = GetType(MeanAnnualDowntimeModelReliabilityMeasure)
        ElseIf typeAttrString = "Mean Downtime" Then
            writer.EntityType = GetType(MeanDowntimeModelReliabilityMeasure)
        Else
            errLog.AddEntry(LogCategories.Error, "Unknown reliability measure type (""" & typeAttrString _
                            & """ encountered in Model Reliability Measure node." _
                            & "  Acceptable values are ""Availability"", ""MTBF"", " _
                                   & """Mean Annual Downtime"", and ""Mean Downtime"".")
            Return errLog
        End If

        'Create the reliability measure object.
        ReadRelMeasData(pmNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Reads the Function node nested inside an SOS, Echelon or Model function node. It writes
    ''' the entity data, MOPUnits and Baseline, then the cutset children. The children are
    ''' grouped by kind: every SimpleCutset, then every ParallelCutset, then every MofNCutset.
    ''' Their interleaving in the file is not kept.
    ''' </summary>
    Public Overridable Function ReadFunctionData(ByVal reader As Xml.XmlNode, _
                                              ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                              Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Access the Function node, which should be the first child node of the reader.
        Dim funcNode As Xml.XmlNode = Common.XML.UtilFuncs.FindNode(reader, "Function", errLog, LogCategories.Error)

        'Make sure that we did access the Function node before we proceed.
        If funcNode Is Nothing Then Return errLog

        'Read the Entity data.
        ReadEntityData(funcNode, writer, errLog)

        'Make sure that we can access the Function node.
        If funcNode Is Nothing Then Return errLog

        'Read in the MOPUnits.
        Dim mopUnits As String = String.Empty
        ' MOPUnits is optional. The empty string is handed to FindNode as the default and is
        ' written when the node is absent.
        Dim mopUnitsNode As Xml.XmlNode = _
           Common.XML.UtilFuncs.FindNode(funcNode, "MOPUnits", errLog, LogCategories.Warning, mopUnits)
        If mopUnitsNode IsNot Nothing Then mopUnits = mopUnitsNode.InnerText
        writer.AddString("MOPUnits", mopUnits)

        'Read in the baseline MOP value.
        Dim baseline As Double = 0.0
        ' Baseline is optional and defaults to 0.0. The same value is the fallback given to
        ' ParseDouble when the text is present.
        Dim baselineNode As Xml.XmlNode = _
           Common.XML.UtilFuncs.FindNode(funcNode, "Baseline", errLog, LogCategories.Warning, baseline)
        If baselineNode IsNot Nothing Then _
           baseline = Common.XML.UtilFuncs.ParseDouble(baselineNode.InnerText, "Baseline of Function", errLog, _
                                            LogCategories.Warning, baseline)
        ' Baseline is always written, so readers of this archive node can count on the field
        ' existing.
        writer.AddDouble("Baseline", baseline)

        'Read in all the SimpleCutsets (if any).
        Dim scNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(funcNode, "SimpleCutset", Nothing, LogCategories.Error)
        ' FindNodes is called here with no log, so a function with no cutsets of a kind adds
        ' no log entry.
        For Each scNode As Xml.XmlNode In scNodes
            Dim scWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(SimpleCutset), "SimpleCutset")
            ReadSimpleCutsetData(scNode, scWriter, errLog)
        Next

        'Read in all the ParallelCutsets (if any).
        Dim pcNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(funcNode, "ParallelCutset", Nothing, LogCategories.Error)
        For Each pcNode As Xml.XmlNode In pcNodes
            Dim pcWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(ParallelCutset), "ParallelCutset")
            ReadParallelCutsetData(pcNode, pcWriter, errLog)
        Next

        'Read in all the MofNCutsets (if any).
        Dim mcNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(funcNode, "MofNCutset", Nothing, LogCategories.Error)
        ' Each child node is created with its base cutset type before reading.
        ' ReadCutsetVariety then renames it with the Current or Potential prefix.
        For Each mcNode As Xml.XmlNode In mcNodes
            Dim mcWriter As IOutputArchiveNode = _
               writer.AddEmptyChildNode(GetType(MofNCutset), "MofNCutset")
            ReadMofNCutsetData(mcNode, mcWriter, errLog)
        Next

        Return errLog
    End Function

    '''<summary>
    '''Reads in the Current or Potential variety of a node and modifies the node types to show them to be either "Current Simple Cutset" or "Potential Simple Cutset".
    '''</summary>
    Public Overridable Function ReadCutsetVariety(ByVal csNode As Xml.XmlNode, _
                                                  ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                  Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Find out what kind of cutset this is.
        Dim varAttr As Xml.XmlAttribute = _
           Common.XML.UtilFuncs.FindAttribute(csNode, "Variety", errLog, LogCategories.Error)
        ' With no Variety attribute the name is left unchanged. The callers do not check the
        ' returned log and go on reading the rest of the cutset.
        If varAttr Is Nothing Then Return errLog
        Dim varAttrString As String = varAttr.Value

        'Prepend "Current" or "Potential" to the cutset type we want to create.
        If varAttrString = "Current" Then
            ' This prepends to whatever name the caller gave the child node. For example,
            ' "SimpleCutset" becomes "Current SimpleCutset" and "MofNCutset" becomes
            ' "Potential MofNCutset". It must therefore run after AddEmptyChildNode has set
            ' the name, and only once per node.
            writer.Name = "Current " & writer.Name
        ElseIf varAttrString = "Potential" Then
            writer.Name = "Potential " & writer.Name
        Else
            ' An unrecognised variety is logged and the node name keeps its unprefixed form.
            ' Only the exact strings "Current" and "Potential" are accepted.
            errLog.AddEntry(LogCategories.Error, "Invalid cutset variety of """ & varAttrString _
                            & """ encountered.  Acceptable values are ""Current"" and ""Potential"".")
            Return errLog
        End If

        Return errLog
    End Function

    '''<summary>
    '''Reads in a MofNCutset from the MofNCutset XML node passed in.
    '''</summary>
    '''<param name="mcNode">The MofNCutset Xml node to read the data from.</param>
    '''<param name="writer">A new IOutputArchiveNode that the reader can execute Writes on 
    '''to write the data read in to the provided output archive node.</param>
    '''<exception cref="ApplicationError">If the node passed in is not a MofNCutset node.</exception>
    Public Overridable Function ReadMofNCutsetData(ByVal mcNode As Xml.XmlNode, _
                                                   ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                   Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Order matters here. The variety must change the node name before M and the compound
        ' cutset data are written.
        If mcNode.Name <> "MofNCutset" Then _
           Throw New ApplicationError("ReadMofNCutsetData was called with a node named " & mcNode.Name & _
                                      ".  ReadMofNCutsetData must only be called with MofNCutset nodes.")

        'Read in the cutset Current/Potential variety.
        ReadCutsetVariety(mcNode, writer, errLog)

        'Read in the M.
        Dim m As Integer = 1
        ' M defaults to 1 when the M node is absent. The same 1 is passed to ParseInteger as
        ' its fallback.
        Dim mNode As Xml.XmlNode = Common.XML.UtilFuncs.FindNode(mcNode, "M", errLog, LogCategories.Warning, m)
        If mNode IsNot Nothing Then m = Common.XML.UtilFuncs.ParseInteger(mNode.InnerText, "M of MofNCutset", errLog, _
                                                               LogCategories.Warning, m)
        ' M is written before TermIDs and TermQtys, so it precedes the compound cutset fields
        ' in the archive.
        writer.AddInt32("M", m)

        'Read in the standard compound cutset stuff.
        Return ReadCompoundCutsetData(mcNode, writer, errLog)
    End Function

    '''<summary>
    '''Reads in a ParallelCutset from the ParallelCutset XML node passed in.
    '''</summary>
    '''<param name="pcNode">The ParallelCutset Xml node to read the data from.</param>
    '''<param name="writer">A new IOutputArchiveNode that the reader can execute Writes on 
    '''to write the data read in to the provided output archive node.</param>
    '''<exception cref="ApplicationError">If the node passed in is not a ParallelCutset node.</exception>
    Public Overridable Function ReadParallelCutsetData(ByVal pcNode As Xml.XmlNode, _
                                                       ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                       Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Same steps as ReadMofNCutsetData without the M value: variety first, then the
        ' compound cutset data.
        If pcNode.Name <> "ParallelCutset" Then _
           Throw New ApplicationError("ReadParallelCutsetData was called with a node named " & pcNode.Name & _
                                      ".  ReadParallelCutsetData must only be called with ParallelCutset nodes.")

        'Read in the cutset Current/Potential variety.
        ReadCutsetVariety(pcNode, writer, errLog)

        'Read in the standard compound cutset stuff.
        Return ReadCompoundCutsetData(pcNode, writer, errLog)
    End Function

    ''' <summary>
    ''' Reads the layout shared by ParallelCutset and MofNCutset. The outer node holds a
    ''' CompoundCutset node, which holds the Cutset entity node and the Term nodes. A
    ''' SimpleCutset has no CompoundCutset layer, and its Cutset node sits directly under it.
    ''' </summary>
    Public Overridable Function ReadCompoundCutsetData(ByVal csNode As Xml.XmlNode, _
        ByVal writer As Common.Serialization.IOutputArchiveNode, _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Access the CompoundCutset node, which should be the first child node of the cutset Xml node.
        Dim cutsetNode As Xml.XmlNode = Common.XML.UtilFuncs.FindNode(csNode, "CompoundCutset", errLog, LogCategories.Error)

        'Make sure that we did access the Cutset node before we proceed.
        If cutsetNode Is Nothing Then Return errLog

        'Read the Cutset's Entity data.
        ReadCutsetData(cutsetNode, writer, errLog)

        'Determine how many term nodes there are now so that we can initialize the collections below.
        Dim termNodes As Common.Collections.IReadOnlyCollection(Of Xml.XmlNode) = _
           Common.XML.UtilFuncs.FindNodes(cutsetNode, "Term", errLog, LogCategories.Error)
        ' Both collections are sized to the number of Term nodes found. Terms skipped for a
        ' missing or empty ID leave them with fewer entries than that count.
        Dim termIDs As New Common.Collections.List(Of System.Guid)(termNodes.Count)
        Dim termQtys As New Common.Collections.Dictionary(Of System.Guid, Integer)(termNodes.Count)

        'Read in the term info.
        For Each termNode As Xml.XmlNode In termNodes
            'Find the term's ID.
            Dim termIDAttr As Xml.XmlAttribute = _
               Common.XML.UtilFuncs.FindAttribute(termNode, "ID", errLog, LogCategories.Error)

            'Skip to the next term if we couldn't find this term's ID.
            If termIDAttr Is Nothing Then Continue For

            'Parse the term's ID.
            Dim termID As Guid = Common.XML.UtilFuncs.ParseGuid(termIDAttr.Value, "ID of Term of CompoundCutset", errLog, _
                                                     LogCategories.Error)

            'Skip to the next term if the term's ID was actually null.
            If termID = Guid.Empty Then Continue For

            'Determine this term's Qty.
            Dim qty As Integer = 1
            ' The Qty attribute is optional and defaults to 1. The default is handed to
            ' FindAttribute and ParseInteger under the minor category, so an absent Qty still
            ' keeps the term.
            Dim qtyAttr As Xml.XmlAttribute = _
               Common.XML.UtilFuncs.FindAttribute(termNode, "Qty", errLog, LogCategories.Warning, qty)
            If qtyAttr IsNot Nothing Then _
               qty = Common.XML.UtilFuncs.ParseInteger(qtyAttr.Value, "Qty of Term of CompoundCutset", errLog, _
                                            LogCategories.Warning, qty)

            'Add the term and its quantity to the dictionary.
            termIDs.Add(termID)
            ' Only quantities other than 1 go into termQtys, so a term ID missing from the
            ' dictionary means a quantity of 1. For example, Term A with Qty="3" and Term B
            ' with no Qty give TermIDs = [A, B] and TermQtys = {A: 3}. A Qty of 0 or a
            ' negative value is also stored, because only exactly 1 is left out.
            If qty <> 1 Then termQtys.Add(termID, qty)
        Next

        'Write the term IDs and quantities to the output archive node.
        writer.AddObject("TermIDs", termIDs)
        ' TermQtys is always written, even when it is empty. In that case every term has
        ' quantity 1.
        writer.AddObject("TermQtys", termQtys)

        Return errLog
    End Function

    '''<summary>
    '''Reads in a SimpleCutset from the SimpleCutset XML node passed in.
    '''</summary>
    '''<param name="scNode">The SimpleCutset Xml node to read the data from.</param>
    '''<param name="writer">A new IOutputArchiveNode that the reader can execute Writes on 
    '''to write the data read in to the provided output archive node.</param>
    '''<exception cref="ApplicationError">If the node passed in is not a SimpleCutset node.</exception>
    Public Overridable Function ReadSimpleCutsetData(ByVal scNode As Xml.XmlNode, _
                                                     ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                     Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Writes, in order, the variety prefix on the node name, then TermID and TermQty, then
        ' the Cutset entity data. A missing Term node is logged as minor and gives TermID =
        ' Guid.Empty and TermQty = 1.
        If scNode.Name <> "SimpleCutset" Then _
           Throw New ApplicationError("ReadSimpleCutsetData was called with a node named " & scNode.Name & _
                                      ".  ReadSimpleCutsetData must only be called with SimpleCutset nodes.")

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Change the variety of cutset if it is potential.
        ReadCutsetVariety(scNode, writer, errLog)

        'Read in the component info, if there is any.
        Dim termNode As Xml.XmlNode = _
           Common.XML.UtilFuncs.FindNode(scNode, "Term", errLog, LogCategories.Warning, "No Term")

        'Check whether we found a Term node before we proceed.
        If termNode Is Nothing Then
            'If we didn't find a Term node then the entity ID of the term will just be a Guid of all zeros.
            writer.AddGuid("TermID", Guid.Empty)

            'The default quantity will be 1.
            writer.AddInt32("TermQty", 1)
        Else
            'Read in the term info.

            'Find the term's ID.
            Dim termID As Guid = Guid.Empty
            ' Here, unlike in compound cutsets, a term whose ID attribute is absent is not
            ' skipped. Guid.Empty stays in termID and is written as the TermID.
            Dim termIDAttr As Xml.XmlAttribute = _
               Common.XML.UtilFuncs.FindAttribute(termNode, "ID", errLog, LogCategories.Warning, termID)
            If termIDAttr IsNot Nothing Then termID = Common.XML.UtilFuncs.ParseGuid(termIDAttr.Value, "Term ID of Simple Cutset", errLog, _
                                                                         LogCategories.Warning, termID)

            'Write the Term ID to the output archive node.
            writer.AddGuid("TermID", termID)

            'Determine this term's Qty.
            Dim qty As Integer = 1
            ' Qty defaults to 1 when the attribute is absent, matching the no-Term case above.
            Dim qtyAttr As Xml.XmlAttribute = _
               Common.XML.UtilFuncs.FindAttribute(termNode, "Qty", errLog, LogCategories.Warning, qty)
            If qtyAttr IsNot Nothing Then _
               qty = Common.XML.UtilFuncs.ParseInteger(qtyAttr.Value, "Term Quantity of Simple Cutset", errLog, _
                                            LogCategories.Warning, qty)

            'Write the term Qty to the output archive node.
            writer.AddInt32("TermQty", qty)
        End If

        'Read the cutset's data.
        Return ReadCutsetData(scNode, writer, errLog)
    End Function

    ''' <summary>
    ''' Writes the entity data of the Cutset node found directly under reader. For compound
    ''' cutsets, reader is the CompoundCutset node, not the outer cutset node.
    ''' </summary>
    Public Overridable Function ReadCutsetData(ByVal reader As Xml.XmlNode, _
        ByVal writer As Common.Serialization.IOutputArchiveNode, _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Access the Cutset node, which should be the first child node of the reader.
        Dim cutsetNode As Xml.XmlNode = Common.XML.UtilFuncs.FindNode(reader, "Cutset", errLog, LogCategories.Error)

        'Read the Entity data.
        ReadEntityData(cutsetNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' The node name is checked before the shared component reader writes anything.
    ''' </summary>
    Public Overridable Function ReadModelComponentData(ByVal compNode As Xml.XmlNode, _
                                                       ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                       Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        If compNode.Name <> "ModelComponent" Then _
           Throw New ApplicationError("ReadModelComponentData was called with a node named " & compNode.Name & _
                                      ".  ReadModelComponentData must only be called with ModelComponent nodes.")

        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Read in the component data.
        Return ReadComponentData(compNode, writer, errLog)
    End Function
    ''' <summary>
    ''' Reads the Component node nested under reader. It writes its entity data, then Downtime
    ''' and FailureRate.
    ''' </summary>
    Public Overridable Function ReadComponentData(ByVal reader As Xml.XmlNode, _
                                                 ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                 Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Access the Component node, which should be the first child node of the reader.
        Dim comp As Xml.XmlNode = Common.XML.UtilFuncs.FindNode(reader, "Component", errLog, LogCategories.Error)

        'Read in the Entity data.
        ReadEntityData(comp, writer, errLog)

        'Read in the Downtime.
        Dim jDowntime As New TimeAccumulation(0, TimeAccumulation.Units.Years)
        ' Downtime defaults to zero years. The default is passed along with both log
        ' categories to ReadTimeAccumulation.
        writer.AddObject("Downtime", ReadTimeAccumulation(comp, "Downtime", errLog, _
                                                          LogCategories.Warning, LogCategories.Error, _
                                                          jDowntime))

        'Read in the Failure Rate.
        Dim failRate As New FailureRate(0, FailureRate.UnitsEnum.FailuresPerYear)
        ' FailureRate defaults to zero in FailuresPerYear and is read the same way as Downtime.
        writer.AddObject("FailureRate", ReadFailureRate(comp, "FailureRate", errLog, LogCategories.Warning, _
                                     LogCategories.Error, failRate))

        Return errLog
    End Function

    ''' <summary>
    ''' SOS resources carry only the data common to all resources, so this reader adds nothing
    ''' after ReadResourceData.
    ''' </summary>
    Public Overridable Function ReadSOSResourceData(ByVal resNode As Xml.XmlNode, _
                                                    ByVal writer As Common.Serialization.IOutputArchiveNode, _
                                                    Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If resNode.Name <> "SOSResource" Then _
           Throw New ApplicationError("ReadSOSResourceData was called with a node named " & resNode.Name & _
                                      ".  ReadSOSResourceData must only be called with SOSResource nodes.")


        'Validate our arguments.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Read the resource's superclass information.
        ReadResourceData(resNode, writer, errLog)

        'There is no more data to be read in for SOS resources other than what exists with all resources.

        Return errLog
    End Function
#End Region

End Class
