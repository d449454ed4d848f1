' Converts an archive to and from an XML document whose root element is TMOFile. Writing reads the
' archive's FileType and ApplicationVersion globals, accepts only INPUT or OUTPUT, stamps both
' values on the root as attributes and hands off to the driver input or output writer. Reading
' checks the same root and attributes first, then adds a Driver node to the archive and walks down
' through the system of systems, its structure node, its echelons and their children, giving each
' child element to a per-type reader that fills a matching archive child node. One error log is
' passed down the whole chain; most readers record problems in it and carry on, and optional
' elements fall back to defaults.
Imports Common.Logging
Imports Common.Serialization
Imports Common.XML

Partial Public Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

    ''' <summary>
    ''' Used whenever the time of day is not exactly zero. A value one tick past midnight still
    ''' takes this form and prints as 0:00:00.000, because fff shows only whole milliseconds.
    ''' </summary>
    Private Const FULL_DATETIME_FORMAT As String = "M/d/yyyy H:mm:ss.fff"
    Private Const DATE_ONLY_FORMAT As String = "M/d/yyyy"

    ''' <summary>
    ''' Chooses the date-only form only when the time of day is exactly zero ticks, so a midnight
    ''' value written with it carries no time part.
    ''' </summary>
    Protected Shared Function GetFormat(dt As Date) As String
        If (dt.TimeOfDay.Ticks = 0) Then
            Return DATE_ONLY_FORMAT
        Else
            Return FULL_DATETIME_FORMAT
        End If
    End Function

    ''' <summary>
    ''' Converts the date range to a string where the lower bound is a full datetime and the upper bound includes only the date if
    ''' the upper bound is the first instant of a day.
    ''' </summary>
    Protected Shared Function ToString(dr As DateRange) As String
        ' Each bound gets its own format from GetFormat, so a lower bound at exactly midnight is
        ' also written date-only, and an upper bound with any time of day gets the full form.
        Return dr.ToString(GetFormat(dr.Lower()), GetFormat(dr.Upper))
    End Function

#Region " Base Writing Functions "

    ''' <summary>
    ''' Builds the whole document under one new TMOFile root. Every failure is written to the log,
    ''' not thrown, and the same log is returned to the caller.
    ''' </summary>
    Protected Overrides Function WriteXML(ByVal from As Archive, ByVal into As System.Xml.XmlDocument, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Try
            Dim ftObj As Object
            Dim tmoFile As Xml.XmlElement
            Dim appVersionObj As Object
            Dim appVersionVal As System.Version

            ' Category used for the log entries made in this method.
            Dim tmoExpCategory = LogCategories.Error

            ftObj = from.GlobalData.GetObject("FileType")
            ' Without a FileType global the write stops before anything is added to the document.
            If ftObj Is Nothing Then
                errLog.AddEntry(tmoExpCategory, "Unable to find a file type tag object in the supplied archive keyed by ""FileType"".  File is """ & Me.Filename & """.")
                Return errLog
            End If
            ' Object.Equals against string literals is an exact, case-sensitive match, so a
            ' lowercase "input" is rejected here. ReadXML, by contrast, upper-cases the attribute
            ' before comparing.
            If Not (ftObj.Equals("INPUT") OrElse ftObj.Equals("OUTPUT")) Then
                errLog.AddEntry(tmoExpCategory, "An attempt was made to use the XML input/output data loader to save data to file """ & Me.Filename & """ as """ & _
                                ftObj.ToString() & """ data.  Only input and output data can be read and written with this serializer.")
                Return errLog
            End If
            appVersionObj = from.GlobalData.GetObject("ApplicationVersion")
            ' If the stored object is not a Version, CType throws InvalidCastException. If it is
            ' Nothing, the ToString call below throws. Either exception ends up in the Catch block
            ' and is logged.
            appVersionVal = CType(appVersionObj, System.Version)

            ' The root is created in the given namespace and appended as the document element. If
            ' the target document already has a root, AppendChild throws and the error is logged
            ' by the Catch block.
            tmoFile = into.CreateElement("TMOFile", "Dravotix:TMO")
            into.AppendChild(tmoFile)

            '  Write a file type string into the document.  This allows the XML file type to be distinguished from the binary file type.
            Common.XML.UtilFuncs.AddAttribute(Of String)(tmoFile, "Type", ftObj.ToString())
            ' Reading requires this attribute, and ReadXML passes its text to the Version
            ' constructor.
            Common.XML.UtilFuncs.AddAttribute(Of String)(tmoFile, "ApplicationVersion", appVersionVal.ToString())

            ' The check above has already limited ftObj to these two values, so exactly one branch
            ' runs. Both writers receive the new root as the parent for their elements.
            If ftObj.Equals("INPUT") Then
                WriteDriverInputData(from, into, tmoFile, errLog)
            ElseIf ftObj.Equals("OUTPUT") Then
                WriteDriverOutputData(from, into, tmoFile, errLog)
            End If

        Catch ex As Exception
            ' The exception type and its full message are logged, the exception is not rethrown,
            ' and execution falls through to return the log.
            errLog.AddEntry(LogCategories.Error,
                            "An exception of type " & ex.GetType().FullName & " was caught while attempting to write to xml file """ & Me.Filename & """ reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex) & """.")
        End Try

        Return errLog
    End Function

    ''' <summary>
    ''' Validates the header in a fixed order: root node, Type attribute, then ApplicationVersion.
    ''' Nothing is added to the archive until all of these pass.
    ''' </summary>
    Protected Overrides Function ReadXML(ByVal xmlDoc As System.Xml.XmlDocument, ByVal into As Archive, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Try
            Dim tmoNode As Xml.XmlNode
            Dim attrib As Xml.XmlAttribute
            Dim fileTypeString = ""
            Dim versionAttrib As Xml.XmlAttribute
            Dim fileVersion As Version
            Dim node As ArchiveNodeImpl

            Dim tmoExpCategory = LogCategories.Error

            Const Input = "INPUT"
            Const Output = "OUTPUT"

            ' Find the TMOFile root node
            tmoNode = Common.XML.UtilFuncs.FindNode(xmlDoc, "TMOFile", errLog, tmoExpCategory)
            ' Each lookup is followed by this check so that a missing node or attribute stops the
            ' read before the result is used.
            If errLog.HasErrors Then Return errLog

            ' Check the type of data being loaded.
            attrib = Common.XML.UtilFuncs.FindAttribute(tmoNode, "Type", errLog, tmoExpCategory)
            If errLog.HasErrors Then Return errLog
            ' Upper-casing makes the type check case-insensitive, so "Output" in a file is
            ' accepted and stored as OUTPUT.
            fileTypeString = attrib.Value.ToUpper

            ' If the file does not hold TMO data, then simply ignore it, as this function cannot load data from it.
            If (fileTypeString <> Input) AndAlso
                (fileTypeString <> Output) Then
                ' An unknown type is logged as an error and the archive is left untouched.
                errLog.AddEntry(tmoExpCategory,
                                "An attempt was made to use the XML input/output data loader to load data from file """ & Me.Filename & """ which holds """ & _
                                fileTypeString.ToString() & """ data.  No information loaded.")
                Return errLog
            End If

            ' Get the version of the TMO file.
            versionAttrib = Common.XML.UtilFuncs.FindAttribute(tmoNode, "ApplicationVersion", errLog, tmoExpCategory)
            If errLog.HasErrors Then Return errLog
            ' A malformed version string makes the Version constructor throw. That happens before
            ' the Driver node is added, and the exception is logged by the Catch block.
            fileVersion = New Version(versionAttrib.Value)

            ' The Driver node is created before its body is read, so partial data from a failed
            ' body read can remain in the archive.
            node = into.AddEmptyNode(GetType(TMODriver), "Driver")

            ' The type was already limited to the two constants above, so one reader always runs.
            If fileTypeString.Equals(Input) Then
                ReadDriverInputData(tmoNode, node, errLog)
            ElseIf fileTypeString.Equals(Output) Then
                ReadDriverOutputData(tmoNode, node, errLog)
            End If

            ' These globals are added only after the body reader returns, so an exception during
            ' the body read leaves them unset. They use the same keys WriteXML reads, which lets a
            ' loaded archive be written back out.
            into.GlobalData.AddObject("ApplicationVersion", fileVersion)
            into.GlobalData.AddObject("FileType", fileTypeString)

            Return errLog
        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error,
                            "An unhandled exception of type " & ex.GetType().FullName & " was caught while attempting to read from xml file """ & Me.Filename & """ reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex) & """.")
            Return errLog
        End Try
    End Function

#End Region

#Region " Driver Ouput Data "

    ''' <summary>
    ''' In output files the Driver element holds the entity data plus one SolverRunInfo element per
    ''' run. Each run becomes its own archive child and is read with its own system-of-systems data.
    ''' </summary>
    Public Overridable Function ReadDriverOutputData(ByVal reader As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tmoExpCategory = LogCategories.Error

        Dim driverNode = Common.XML.UtilFuncs.FindNode(reader, "Driver", errLog, tmoExpCategory)
        ' Without a Driver element nothing is written to the archive node. FindNode is given the
        ' log, so the absence is recorded there.
        If driverNode Is Nothing Then Return errLog

        ' Write the entitiy data for the TMODriver class (This will include the common SystemID)
        ReadEntityData(driverNode, writer, errLog)

        ' Solver Run Info
        Dim sriNodes = Common.XML.UtilFuncs.FindNodes(driverNode, "SolverRunInfo", errLog, FileStructure.TMO)
        ' Having no run records is logged, but the driver entity data read above stays in the
        ' archive and the loop simply does nothing.
        If sriNodes.Count = 0 Then
            errLog.AddEntry(FileStructure.TMO, "No run records were found.  No data will be loaded.")
        End If
        For Each sriNode In sriNodes
            Dim sriRec As IOutputArchiveNode
            sriRec = writer.AddEmptyChildNode(GetType(SolverRunInfo), "SolverRunInfo")
            ReadSolverRunInfoData(sriNode, sriRec, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' A run record must have a GUID attribute. Without one, the method returns before anything is
    ''' written, leaving an empty child node.
    ''' </summary>
    Public Overridable Function ReadSolverRunInfoData(ByVal reader As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tmoExpCategory = LogCategories.Error

        Dim guidAttr = Common.XML.UtilFuncs.FindAttribute(reader, "GUID", errLog, tmoExpCategory)
        If (guidAttr Is Nothing) Then
            Return errLog
        End If
        Dim g = Common.XML.UtilFuncs.ParseGuid(guidAttr.Value, "Solver run info ", errLog, tmoExpCategory)

        ' Specify the node using the item's GUID
        writer.Name = g.ToString()
        writer.AddGuid("GUID", g)

        ' String ID
        Dim strRec = ""
        ' StringID is optional. When absent, an empty string is stored so the key always exists on
        ' the node.
        Dim strIDNode = Common.XML.UtilFuncs.FindNode(reader, "StringID", errLog, FileStructure.TMO, strRec)
        If strIDNode IsNot Nothing Then
            strRec = strIDNode.InnerText
        End If
        writer.AddString("StringID", strRec)

        Dim note = String.Empty
        ' This lookup passes no log, so a missing Notes element is not recorded anywhere, and an
        ' empty string is stored.
        Dim noteNode = Common.XML.UtilFuncs.FindNode(reader, "Notes")
        If noteNode IsNot Nothing Then
            note = noteNode.InnerText
        End If
        writer.AddString("Notes", note)

        ' SOS Structures
        Me.ReadSOSData(reader, writer, errLog)

        ' Solving options
        Me.ReadSolverData(reader, writer, errLog)

        Return errLog
    End Function

#End Region

#Region "Driver - Input"

    ''' <summary>
    ''' For input files the SystemOfSystems and solver elements sit directly under Driver, with no
    ''' per-run records.
    ''' </summary>
    Public Overridable Function ReadDriverInputData(ByVal reader As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim driverNode As Xml.XmlNode

        ' A missing Driver element is logged as an error and the method returns before writing any
        ' data.
        driverNode = Common.XML.UtilFuncs.FindNode(reader, "Driver", errLog, LogCategories.Error)
        If driverNode Is Nothing Then
            Return errLog
        End If

        ' Write the entitiy data for the TMODriver class (This will include the common SystemID)
        ReadEntityData(driverNode, writer, errLog)

        ' SOS Structures
        Me.ReadSOSData(driverNode, writer, errLog)

        ' Solving options
        Me.ReadSolverData(driverNode, writer, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Creates a SystemOfSystems child node and fills it. The shared structure fields come first,
    ''' then scalar settings with defaults, then the model multiplicities, and finally one archive
    ''' child per Model, SOSConstraint, SOSFunction, SOSSuboptionDependency, SOSResource,
    ''' SOSTechnologyVariable and SOSTechnologyOption element, added in that order.
    ''' </summary>
    Public Overridable Function ReadSOSData(ByVal reader As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tmoExpCategory = LogCategories.Error

        Dim sosNode = Common.XML.UtilFuncs.FindNode(reader, "SystemOfSystems", errLog, tmoExpCategory)
        ' Without a SystemOfSystems element no SOS node is created at all.
        If sosNode Is Nothing Then
            Return errLog
        End If

        Dim sosWriter = writer.AddEmptyChildNode(GetType(SystemOfSystems), "SystemOfSystems")
        ' The structure fields come from a nested StructureNode element inside SystemOfSystems,
        ' the same layout ReadEchelonData uses.
        ReadStructureNodeData(sosNode, sosWriter, errLog)

        ' The data below is maintained to allow loading of old files.
        Dim startDate As Date = New Date(DateTime.Now.Year, 1, 1) 'start dates not always specified in output files
        Dim startDateNode = Common.XML.UtilFuncs.FindNode(sosNode, "StartDate", errLog, FileStructure.TMO, startDate)
        If startDateNode IsNot Nothing Then
            startDate = Common.XML.UtilFuncs.ParseDate(startDateNode.InnerText, "StartDate of SystemOfSystems", errLog, FileStructure.TMO, startDate)
        End If
        ' The key is always written, whether the value was parsed or defaulted. The same applies
        ' to each setting below.
        sosWriter.AddDate("StartDate", startDate)

        Dim numTimeIntervals = 10 'old default value
        Dim numTimeIntNode = Common.XML.UtilFuncs.FindNode(sosNode, "NumTimeIntervals", errLog, FileStructure.TMO, numTimeIntervals)
        If numTimeIntNode IsNot Nothing Then
            numTimeIntervals = Common.XML.UtilFuncs.ParseInteger(numTimeIntNode.InnerText, "NumTimeIntervals of SystemOfSystems", errLog, FileStructure.TMO, numTimeIntervals)
        End If
        sosWriter.AddInt32("NumTimeIntervals", numTimeIntervals)

        Dim timeUnits = Common.Time.TimeAccumulation.Units.Days
        Dim timeUnitsNode = Common.XML.UtilFuncs.FindNode(sosNode, "TimeUnits", errLog, FileStructure.TMO, timeUnits)
        If timeUnitsNode IsNot Nothing Then
            timeUnits = Common.XML.UtilFuncs.ParseEnum(Of Common.Time.TimeAccumulation.Units)(timeUnitsNode.InnerText, "TimeUnits of SystemOfSystems", errLog, FileStructure.TMO, timeUnits)
        End If
        ' The enum is stored as a byte, so whatever reads this key must convert it back to Units.
        sosWriter.AddByte("TimeUnits", CByte(timeUnits))

        ' The four Use* flags below each default to True when their element is absent.
        Dim useSDeps = True
        Dim useSDepsNode = Common.XML.UtilFuncs.FindNode(sosNode, "UseSuboptionDependencies", errLog, FileStructure.TMO, useSDeps)
        If useSDepsNode IsNot Nothing Then
            useSDeps = Common.XML.UtilFuncs.ParseBoolean(useSDepsNode.InnerText, "UseSuboptionDependencies of Model", errLog, FileStructure.TMO, useSDeps)
        End If
        sosWriter.AddBoolean("UseSuboptionDependencies", useSDeps)

        Dim useTechOptions = True
        Dim useTechOptionsNode = Common.XML.UtilFuncs.FindNode(sosNode, "UseTechnologyOptions", errLog, FileStructure.TMO, useTechOptions)
        If useTechOptionsNode IsNot Nothing Then
            useTechOptions = Common.XML.UtilFuncs.ParseBoolean(useTechOptionsNode.InnerText, "UseTechnologyOptions of Model", errLog, FileStructure.TMO, useTechOptions)
        End If
        sosWriter.AddBoolean("UseTechnologyOptions", useTechOptions)

        Dim useTechVars = True
        Dim useTechVarsNode = Common.XML.UtilFuncs.FindNode(sosNode, "UseTechnologyVariables", errLog, FileStructure.TMO, useTechVars)
        If useTechVarsNode IsNot Nothing Then
            useTechVars = Common.XML.UtilFuncs.ParseBoolean(useTechVarsNode.InnerText, "UseTechnologyVariables of Model", errLog, FileStructure.TMO, useTechVars)
        End If
        sosWriter.AddBoolean("UseTechnologyVariables", useTechVars)

        Dim useTechAreas = True
        Dim useTechAreasNode = Common.XML.UtilFuncs.FindNode(sosNode, "UseTechnologyAreas", errLog, FileStructure.TMO, useTechAreas)
        If useTechAreasNode IsNot Nothing Then
            useTechAreas = Common.XML.UtilFuncs.ParseBoolean(useTechAreasNode.InnerText, "UseTechnologyAreas of Model", errLog, FileStructure.TMO, useTechAreas)
        End If
        sosWriter.AddBoolean("UseTechnologyAreas", useTechAreas)

        ' Models
        Dim modelNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "Model", errLog, FileStructure.TMO)
        If modelNodes Is Nothing Then
            Return errLog ' No model data found
        End If
        ' Maps a model GUID to its multiplicity. The capacity is only a sizing hint taken from the
        ' number of Model elements.
        Dim multiplicities As Common.Collections.Dictionary(Of Guid, Integer) = New Common.Collections.Dictionary(Of Guid, Integer)(modelNodes.Count)
        ' Search for the ModelMultiplicities node in the SystemOfSystems node, not in the node passed in to this function.
        ' This is done to filter out nodes specified for the ModelResource instances below the SystemOfSystem node.
        Dim modelMult = Common.XML.UtilFuncs.FindNode(sosNode, "ModelMultiplicities")
        Dim multNodeList = Common.XML.UtilFuncs.FindNodes(modelMult, "Multiplicity")
        For Each multNode In multNodeList
            ' A Multiplicity with no ModelID attribute is skipped. FindAttribute is given the log,
            ' so the gap is still recorded as an error.
            Dim attrib = Common.XML.UtilFuncs.FindAttribute(multNode, "ModelID", errLog, tmoExpCategory)
            If (attrib Is Nothing) Then
                ' Just ignore the data with no mathing Model instance ID
            Else
                Dim modelID = Common.XML.UtilFuncs.ParseGuid(attrib.Value, "ModelID of Multiplicity of ModelMultiplicities", errLog, tmoExpCategory)
                ' If the text is missing or cannot be parsed, the multiplicity defaults to 1.
                Dim mult = Common.XML.UtilFuncs.ParseInteger(multNode.InnerText, "Multiplicity of ModelMultiplicities", errLog, FileStructure.TMO, 1)
                multiplicities.Add(modelID, mult)
            End If
        Next
        ' The whole map is stored as one object on the SOS node rather than on each Model child,
        ' and it is keyed by model GUID.
        sosWriter.AddObject("Multiplicities", multiplicities)
        For Each modelNode In modelNodes
            Dim modelWriter As IOutputArchiveNode
            modelWriter = sosWriter.AddEmptyChildNode(GetType(Model), "Model")
            ReadModelData(modelNode, modelWriter, errLog)
        Next

        ' These optional collections are searched without a log, so their absence is not recorded.
        ' The same is true of the later lookups in this method.
        Dim sosConNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSConstraint", Nothing, tmoExpCategory)
        For Each sosConNode In sosConNodes
            Dim sosConWriter As IOutputArchiveNode
            sosConWriter = sosWriter.AddEmptyChildNode(GetType(SOSConstraint), "SOSConstraint")
            Me.ReadSOSConstraintData(sosConNode, sosConWriter, errLog)
        Next

        ' ReadConOrderData is called once per order name, and only the first element of its result
        ' is stored, under the same key. Echelons store only the pre-defined and user-defined
        ' orders.
        sosWriter.AddObject("PreDefConOrder", ReadConOrderData(sosNode, "PreDefConOrder", errLog).First)
        sosWriter.AddObject("UserDefConOrder", ReadConOrderData(sosNode, "UserDefConOrder", errLog).First)
        sosWriter.AddObject("EffConOrder", ReadConOrderData(sosNode, "EffConOrder", errLog).First)
        sosWriter.AddObject("NonEffConOrder", ReadConOrderData(sosNode, "NonEffConOrder", errLog).First)

        'Read the sos variables
        Dim sosFuncNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSFunction", Nothing, tmoExpCategory)
        For Each sosFuncNode In sosFuncNodes
            Dim sosFuncWriter As IOutputArchiveNode
            sosFuncWriter = sosWriter.AddEmptyChildNode(GetType(SOSFunction), "SOSFunction")
            Me.ReadSOSFunctionData(sosFuncNode, sosFuncWriter, errLog)
        Next

        'Read the sos structure data
        Dim structureNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSSuboptionDependency", Nothing, tmoExpCategory)
        For Each structureNode In structureNodes
            Dim structureWriter As IOutputArchiveNode
            structureWriter = sosWriter.AddEmptyChildNode(GetType(SOSSuboptionDependency), "SOSSuboptionDependency")
            Me.ReadSOSSuboptionDependencyData(structureNode, structureWriter, errLog)
        Next

        ' ( Addition for TMOv4 )    Read the resources.
        Dim resourceNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSResource", Nothing, tmoExpCategory)
        For Each resourceNode In resourceNodes
            Dim resourceWriter As IOutputArchiveNode
            resourceWriter = sosWriter.AddEmptyChildNode(GetType(SOSResource), "SOSResource")
            Me.ReadSOSResourceData(resourceNode, resourceWriter, errLog)
        Next

        ' ( Addtion for TMOv4 )    Read the technology variables.

        Dim techVarNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSTechnologyVariable", Nothing, tmoExpCategory)
        For Each techVarNode In techVarNodes
            Dim techVarWriter As IOutputArchiveNode
            techVarWriter = sosWriter.AddEmptyChildNode(GetType(SOSTechnologyVariable), "SOSTechnologyVariable")
            Me.ReadSOSTechVarData(techVarNode, techVarWriter, errLog)
        Next

        ' ( Addition for TMOv4.10 )
        Dim techOptionNodes = Common.XML.UtilFuncs.FindNodes(sosNode, "SOSTechnologyOption", Nothing, tmoExpCategory)
        For Each techOptionNode In techOptionNodes
            Dim techOptionWriter As IOutputArchiveNode
            techOptionWriter = sosWriter.AddEmptyChildNode(GetType(SOSTechnologyOption), "SOSTechnologyOption")
            Me.ReadSOSTechOptData(techOptionNode, techOptionWriter, errLog)
        Next

        Return errLog
    End Function


#End Region

#Region " SOS Data Loading "

    ''' <summary>
    ''' Reads the fields shared by SystemOfSystems and Echelon from their nested StructureNode
    ''' element: entity data, parent ID, three flags, child echelons and the assigned models.
    ''' Through ReadEchelonData the method calls itself again, so echelons can nest to any depth.
    ''' </summary>
    Public Overridable Function ReadStructureNodeData(ByVal reader As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tmoExpCategory = LogCategories.Error

        Dim elNode = Common.XML.UtilFuncs.FindNode(reader, "StructureNode", errLog, tmoExpCategory)
        If elNode Is Nothing Then
            Return errLog
        End If

        ' Write the entitiy data
        ReadEntityData(elNode, writer, errLog)

        Dim parentNodeID = Guid.Empty
        Dim parentNodeIDNode = Common.XML.UtilFuncs.FindNode(elNode, "ParentNodeID", errLog, FileStructure.TMO, parentNodeID)
        ' When the element is absent, Guid.Empty is stored as the parent ID.
        If parentNodeIDNode IsNot Nothing Then ' Parent node ID does not have to specified for SystemOfSystems
            parentNodeID = Common.XML.UtilFuncs.ParseGuid(parentNodeIDNode.InnerText, "ParentNodeID of StructureNode", errLog, FileStructure.TMO, parentNodeID)
        End If
        writer.AddGuid("ParentNodeID", parentNodeID)

        Dim useFunctions As Boolean = True
        Dim useFunctionsNode As Xml.XmlNode = Nothing
        useFunctionsNode = Common.XML.UtilFuncs.FindNode(elNode, "UseFunctions", errLog, FileStructure.TMO, useFunctions)
        If useFunctionsNode IsNot Nothing Then
            useFunctions = Common.XML.UtilFuncs.ParseBoolean(useFunctionsNode.InnerText, "UseFunctions of StructureNode", errLog, FileStructure.TMO, useFunctions)
        End If
        writer.AddBoolean("UseFunctions", useFunctions)

        ' Because this default uses the parsed UseFunctions value, UseFunctions must be read
        ' first. For example, a file with UseFunctions set to false and no UseReliability element
        ' loads with both flags false.
        Dim useReliability As Boolean = useFunctions 'default to useFunctions for already-written files
        Dim useReliabilityNode As Xml.XmlNode = Nothing
        useReliabilityNode = Common.XML.UtilFuncs.FindNode(elNode, "UseReliability", errLog, FileStructure.TMO, useReliability)
        If useReliabilityNode IsNot Nothing Then
            useReliability = Common.XML.UtilFuncs.ParseBoolean(useReliabilityNode.InnerText, "UseReliability of StructureNode", errLog, FileStructure.TMO, useReliability)
        End If
        writer.AddBoolean("UseReliability", useReliability)

        Dim useResources As Boolean = True
        Dim useResourcesNode = Common.XML.UtilFuncs.FindNode(elNode, "UseResources", errLog, FileStructure.TMO, useResources)
        If useResourcesNode IsNot Nothing Then
            useResources = Common.XML.UtilFuncs.ParseBoolean(useResourcesNode.InnerText, "UseResources of StructureNode", errLog, FileStructure.TMO, useResources)
        End If
        writer.AddBoolean("UseResources", useResources)

        ' SOS Hierarchy
        Dim hierarchyNodes = Common.XML.UtilFuncs.FindNodes(elNode, "Echelon", Nothing, tmoExpCategory)
        For Each hierarchyNode In hierarchyNodes
            Dim hierarchyWriter As IOutputArchiveNode
            hierarchyWriter = writer.AddEmptyChildNode(GetType(Echelon), "Echelon")
            Me.ReadEchelonData(hierarchyNode, hierarchyWriter, errLog)
        Next

        ' Models (added for version 1.1.1)
        Dim modelNodes = Common.XML.UtilFuncs.FindNodes(elNode, "AssignedModel", Nothing, tmoExpCategory)
        ' modelIDs keeps the document order of the assigned models, while modelQty maps each
        ' model's GUID to its quantity.
        Dim modelIDs As New Common.Collections.List(Of Guid)(modelNodes.Count)
        Dim modelQty As New Common.Collections.Dictionary(Of Guid, Integer)(modelNodes.Count)
        For Each modelNode As Xml.XmlNode In modelNodes
            Dim idAttr = Common.XML.UtilFuncs.FindAttribute(modelNode, "ID", errLog, tmoExpCategory)
            If idAttr Is Nothing Then
                ' Just ignore the data with no mathing Model instance ID
            Else
                Dim modelID = Common.XML.UtilFuncs.ParseGuid(idAttr.Value, "ID of AssignedModel of StructureNode", errLog, tmoExpCategory)
                ' An empty GUID is skipped entirely, so that model appears in neither collection,
                ' and the only trace is a debug message.
                If modelID = Guid.Empty Then
                    System.Diagnostics.Debug.WriteLine("LoadStructureNodeData has parsed a null GUID.")
                    Continue For
                End If
                modelIDs.Add(modelID)
                ' The quantity defaults to 1 when the Qty attribute is absent or cannot be parsed.
                Dim qty = 1
                Dim qtyAttr = Common.XML.UtilFuncs.FindAttribute(modelNode, "Qty", errLog, FileStructure.TMO, qty)
                If qtyAttr IsNot Nothing Then ' quantity does not have to be listed.  Default value of 1.
                    qty = Common.XML.UtilFuncs.ParseInteger(qtyAttr.Value, "Qty of AssignedModel of StructureNode", errLog, FileStructure.TMO, qty)
                End If
                modelQty.Add(modelID, qty)
            End If
        Next
        ' Both collections are always stored, even when empty, so readers of these keys never find
        ' them missing.
        writer.AddObject("ModelIDs", modelIDs)
        writer.AddObject("ModelQuantities", modelQty)

        Return errLog
    End Function

    Public Overridable Function ReadEchelonData(ByVal echNode As Xml.XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' Unlike the other readers, this one throws instead of logging when its precondition
        ' fails. Callers must pass the Echelon element itself, not its parent.
        If echNode.Name <> "Echelon" Then Throw New Common.Exceptions.ApplicationError("ReadEchelonData was called with a node named " & echNode.Name & ".  ReadEchelonData must only be called with Echelon nodes.")

        If echNode.Name <> "Echelon" Then
            Throw New Common.Exceptions.ApplicationError("ReadEchelonData was called with a node named " & echNode.Name & ".  ReadEchelonData must only be called with Echelon nodes.")
        End If

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim tmoExpCategory = LogCategories.Error

        ' Write the data that is common with other derived classes
        ReadStructureNodeData(echNode, writer, errLog)

        ' The echelon constraints
        Dim echConNodes = Common.XML.UtilFuncs.FindNodes(echNode, "EchelonConstraint", Nothing, tmoExpCategory)
        For Each echConNode In echConNodes
            Dim conWriter As IOutputArchiveNode
            conWriter = writer.AddEmptyChildNode(GetType(EchelonConstraint), "EchelonConstraint")
            Me.ReadEchelonConstraintData(echConNode, conWriter, errLog)
        Next

        ' Only these two constraint orders are read for an echelon. ReadSOSData also reads
        ' EffConOrder and NonEffConOrder.
        writer.AddObject("PreDefConOrder", ReadConOrderData(echNode, "PreDefConOrder", errLog).First)
        writer.AddObject("UserDefConOrder", ReadConOrderData(echNode, "UserDefConOrder", errLog).First)

        'Read the echelon variables
        Dim echFuncNodes = Common.XML.UtilFuncs.FindNodes(echNode, "EchelonFunction", Nothing, tmoExpCategory)
        For Each echFuncNode In echFuncNodes
            Dim echFuncWriter As IOutputArchiveNode
            echFuncWriter = writer.AddEmptyChildNode(GetType(EchelonFunction), "EchelonFunction")
            Me.ReadEchelonFunctionData(echFuncNode, echFuncWriter, errLog)
        Next

        Return errLog
    End Function

#End Region

End Class
