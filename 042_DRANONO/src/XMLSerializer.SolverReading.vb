' Turns the solver section of an XML document into entries on an output archive. The Type
' attribute on a SolverInterface element chooses which solver entity is written, and a chain of
' readers then walks that solver's nested elements. Each reader finds its own element under the
' node it is given, reads what belongs to it, and hands that element on to a more general reader,
' ending at ReadSolverInterfaceData. Every reader writes onto the same archive node, so settings
' from all levels sit side by side rather than nested. One Log is passed through every call and
' returned. Missing required elements are logged as errors and end that branch, while each
' optional setting is looked up at Warning level with a default and is written whether or not its
' element exists.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection.Emit
Imports System.Xml
Imports Common.Collections
Imports Common.Logging
Imports Common.Serialization
Imports LogUtils = Common.Logging.UtilFuncs
Imports XMLUtils = Common.XML.UtilFuncs
Imports DRANONO.Reflection.Enumeration.Nested

Partial Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

    ''' <summary>
    ''' Entry point for the solver section: drvNode is the element that holds SolverInterface. The
    ''' Type attribute's text must match one of the Case strings exactly. The matching branch
    ''' retypes the archive node and then calls the reader for that solver's nested element. The
    ''' readers' return values are discarded, because every message is already in errLog.
    ''' </summary>
    Public Overridable Function ReadSolverData(drvNode As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        ' This lookup passes Nothing in place of errLog. A document without a SolverInterface
        ' element therefore returns quietly with nothing written, so a solver section is optional
        ' at this level.
        Dim solverInterfaceNode = XMLUtils.FindNode(drvNode, "SolverInterface", Nothing, LogCategories.Error, Nothing)
        If solverInterfaceNode Is Nothing Then Return errLog

        ' The child archive node is created before Type is checked. A missing or unknown Type
        ' still leaves an empty node typed as SolverInterface in the output.
        Dim solverInterfaceWriter = writer.AddEmptyChildNode(GetType(SolverInterface), "SolverInterface")
        ' Type is required: a missing attribute is logged as an error, and the empty node from
        ' above stays as it is.
        Dim typeAtt = XMLUtils.FindAttribute(solverInterfaceNode, "Type", errLog, LogCategories.Error, Nothing)
        If typeAtt Is Nothing Then Return errLog

        ' Each branch sets EntityType before reading. The Type strings don't always match the
        ' entity type or the element names read further down. For example, "JEGAMOModelOptimizer"
        ' produces a JEGAMOModelOnlyOptimizer entity, and "SteepestDescentModelOptimizer" reads an
        ' element named SteepestDescentModelSolver.
        Select Case typeAtt.Value
            Case "JEGAMOModelOptimizer"
                solverInterfaceWriter.EntityType = GetType(JEGAMOModelOnlyOptimizer)
                ReadJEGAMOModelOnlyOptimizerData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "JEGASOModelOptimizer"
                solverInterfaceWriter.EntityType = GetType(JEGASOModelOnlyOptimizer)
                ReadJEGASOModelOnlyOptimizerData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "SOLLENIXFlatSOSOSOptimizer"
                solverInterfaceWriter.EntityType = GetType(SOLLENIXFlatSOSOSOptimizer)
                ReadSOLLENIXFlatSOSOSOptimizerData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "SOLLENIXFlatMOSOSOptimizer"
                solverInterfaceWriter.EntityType = GetType(SOLLENIXFlatMOSOSOptimizer)
                ReadSOLLENIXFlatMOSOSOptimizerData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "SteepestDescentModelOptimizer"
                solverInterfaceWriter.EntityType = GetType(SteepestDescentModelOptimizer)
                ReadSteepestDescentModelOptimizerData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "StackelbergEnumerativeModelSolver"
                solverInterfaceWriter.EntityType = GetType(StackelbergEnumerativeModelSolver)
                ReadStackelbergEnumerativeModelSolverData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "StackelbergEnumerativeSOSSolver"
                solverInterfaceWriter.EntityType = GetType(StackelbergEnumerativeSOSSolver)
                ReadStackelbergEnumerativeSOSSolverData(solverInterfaceNode, solverInterfaceWriter, errLog)
            Case "ManualModelSolver"
                solverInterfaceWriter.EntityType = GetType(ManualModelSolver)
                ReadManualModelSolverData(solverInterfaceNode, solverInterfaceWriter, errLog)
            ' An unrecognised Type is logged as an error. The node created above keeps its
            ' SolverInterface type and receives no settings.
            Case Else
                errLog.AddEntry(LogCategories.Error, _
                             "Unknown solver type encountered """ & _
                             typeAtt.Value & _
                             """. Acceptable types are ""JEGAMOModelOptimizer"", ""JEGASOModelOptimizer"", ""SteepestDescentModelOptimizer"", ""StackelbergEnumerativeModelSolver"", and ""ManualModelSolver"".", _
                             Nothing _
                            )
        End Select
        Return errLog
    End Function

    ''' <summary>
    ''' Alias with no logic of its own: it gives the JEGAMOModelOptimizer branch of the dispatch its
    ''' own overridable hook and delegates straight to the model optimizer reader.
    ''' </summary>
    Public Overridable Function ReadJEGAMOModelOnlyOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Return ReadJEGAMOModelOptimizerData(reader, writer, errLog)
    End Function

#Region "JEGAMOModelOptimizer Data"

    ''' <summary>
    ''' Expects a nested element named after the optimizer. The full path to the shared settings
    ''' is SolverInterface(Type) &gt; JEGAMOModelOptimizer &gt; ModelID and JEGAMOOptimizer &gt;
    ''' SOLLENIXInterface &gt; SolverInterface. Every level writes into the same writer, so all keys
    ''' land flat on one archive node.
    ''' </summary>
    Public Overridable Function ReadJEGAMOModelOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim sollenixNode = XMLUtils.FindNode(reader, "JEGAMOModelOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixNode Is Nothing Then Return errLog

        ' ModelID is required. A missing element, or a parsed ID that fails the check below, ends
        ' the read before any key is written, so the writer gets neither ModelID nor any nested
        ' optimizer settings.
        Dim modelID = XMLUtils.FindNode(sollenixNode, "ModelID", errLog, LogCategories.Error, Nothing)
        If modelID Is Nothing Then Return errLog
        Dim idGuid = XMLUtils.ParseGuid(modelID.InnerText, "ModelID of JEGAMOModelOptimizer", errLog, LogCategories.Error)
        If idGuid = Guid.Empty Then Return errLog
        writer.AddGuid("ModelID", idGuid)

        ' The optimizer element is searched inside JEGAMOModelOptimizer, not beside it. The result
        ' is ignored, so a failure further down is only recorded in errLog and ModelID stays
        ' written.
        ReadJEGAMOOptimizerData(sollenixNode, writer, errLog)

        Return errLog
    End Function

#End Region

#Region "JEGAMOOptimizer Data"

    ''' <summary>
    ''' Adds the niching settings on top of the shared SOLLENIXInterface settings. It is reached
    ''' both from the model optimizer and from the flat multi-objective optimizer.
    ''' </summary>
    Public Overridable Function ReadJEGAMOOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        ' Unlike the individual settings below, this element is required and logged as an error.
        ' Without it, neither the SOLLENIXInterface keys nor the niching keys are written.
        Dim sollenixSOSOSOptimizerNode = XMLUtils.FindNode(reader, "JEGAMOOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixSOSOSOptimizerNode Is Nothing Then Return errLog

        ' The SOLLENIXInterface keys are written first, and the multi-objective niching keys are
        ' appended after them on the same writer.
        ReadSOLLENIXInterfaceData(sollenixSOSOSOptimizerNode, writer, errLog)

        ' Every setting from here on follows one pattern: start from the default, replace it when
        ' the element exists, then write the key unconditionally. These niching keys are written
        ' even if the SOLLENIXInterface read above stopped early, because its result is not
        ' checked. Nicher is stored as the element's raw text, unchecked here.
        Dim nichersDefault = "Orthogonal Distance"
        Dim nichers = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "Nicher", errLog, LogCategories.Warning, nichersDefault)
        If nichers IsNot Nothing Then nichersDefault = nichers.InnerText
        writer.AddString("Nicher", nichersDefault)

        ' NichePct and ShrinkagePercentage are read as Double and stored with no range check. When
        ' their elements are absent, the written values are 0.8 and 0.9.
        Dim nicherPctDefault As Double = 0.8
        Dim nicherPcts = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "NichePct", errLog, LogCategories.Warning, nicherPctDefault)
        If nicherPcts IsNot Nothing Then nicherPctDefault = XMLUtils.ParseDouble(nicherPcts.InnerText, "NichePct of JEGAMOOptimizer", errLog, LogCategories.Warning, nicherPctDefault)
        writer.AddDouble("NichePct", nicherPctDefault)

        Dim shrinkagePctDefault As Double = 0.9
        Dim shrinkagePcts = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "ShrinkagePercentage", errLog, LogCategories.Warning, shrinkagePctDefault)
        If shrinkagePcts IsNot Nothing Then shrinkagePctDefault = XMLUtils.ParseDouble(shrinkagePcts.InnerText, "ShrinkagePercentage of JEGAMOOptimizer", errLog, LogCategories.Warning, shrinkagePctDefault)
        writer.AddDouble("ShrinkagePercentage", shrinkagePctDefault)

        Dim cacheNichedDefault = True
        Dim cacheNicheds = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "CacheNiched", errLog, LogCategories.Warning, cacheNichedDefault)
        If cacheNicheds IsNot Nothing Then cacheNichedDefault = XMLUtils.ParseBoolean(cacheNicheds.InnerText, "CacheNiched of JEGAMOOptimizer", errLog, LogCategories.Warning, cacheNichedDefault)
        writer.AddBoolean("CacheNiched", cacheNichedDefault)

        ' DominationCutoff, MaxNicheDesigns and MaxNicheCacheSize are stored as UInt32, so their
        ' values lie between 0 and UInt32.MaxValue. Absent elements give 5, 1000 and 1000.
        Dim domCutoffDefault As UInt32 = 5
        Dim domCutoffs = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "DominationCutoff", errLog, LogCategories.Warning, domCutoffDefault)
        If domCutoffs IsNot Nothing Then domCutoffDefault = XMLUtils.ParseUInteger(domCutoffs.InnerText, "DominationCutoff of JEGAMOOptimizer", errLog, LogCategories.Warning, domCutoffDefault)
        writer.AddUInt32("DominationCutoff", domCutoffDefault)

        Dim maxNicheDsgnsDefault As UInt32 = 1000
        Dim maxNicheDsgnss = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "MaxNicheDesigns", errLog, LogCategories.Warning, maxNicheDsgnsDefault)
        If maxNicheDsgnss IsNot Nothing Then maxNicheDsgnsDefault = XMLUtils.ParseUInteger(maxNicheDsgnss.InnerText, "MaxNicheDesigns of JEGAMOOptimizer", errLog, LogCategories.Warning, maxNicheDsgnsDefault)
        writer.AddUInt32("MaxNicheDesigns", maxNicheDsgnsDefault)

        Dim maxNicheCacheSizeDefault As UInt32 = 1000
        Dim maxNicheCacheSizes = XMLUtils.FindNode(sollenixSOSOSOptimizerNode, "MaxNicheCacheSize", errLog, LogCategories.Warning, maxNicheCacheSizeDefault)
        If maxNicheCacheSizes IsNot Nothing Then maxNicheCacheSizeDefault = XMLUtils.ParseUInteger(maxNicheCacheSizes.InnerText, "MaxNicheCacheSize of JEGAMOOptimizer", errLog, LogCategories.Warning, maxNicheCacheSizeDefault)
        writer.AddUInt32("MaxNicheCacheSize", maxNicheCacheSizeDefault)

        Return errLog
    End Function

#End Region

#Region "ManualModelSolver Data"

    ''' <summary>
    ''' Layout: SolverInterface(Type) &gt; ManualModelSolver &gt; ModelID and SolverInterface. This
    ''' solver has no algorithm settings of its own, so after ModelID it goes straight to the shared
    ''' SolverInterface reader and returns that reader's log. The inner SolverInterface is a
    ''' separate element that sits inside ManualModelSolver.
    ''' </summary>
    Public Overridable Function ReadManualModelSolverData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "ManualModelSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Dim modelID = XMLUtils.FindNode(methodNode, "ModelID", errLog, LogCategories.Error, Nothing)
        If modelID Is Nothing Then Return errLog
        Dim idGuid = XMLUtils.ParseGuid(modelID.InnerText, "ModelID of ManualModelSolver", errLog, LogCategories.Error)
        If idGuid = Guid.Empty Then Return errLog
        writer.AddGuid("ModelID", idGuid)
        Return ReadSolverInterfaceData(methodNode, writer, errLog)
    End Function

#End Region

#Region "SteepestDescentModelOptimizer Data"

    ''' <summary>
    ''' Layout: SolverInterface(Type="SteepestDescentModelOptimizer") &gt;
    ''' SteepestDescentModelSolver &gt; ModelID and SteepestDescentSolver &gt; SolverInterface. Only
    ''' ModelID is added at this level.
    ''' </summary>
    Public Overridable Function ReadSteepestDescentModelOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "SteepestDescentModelSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Dim modelID = XMLUtils.FindNode(methodNode, "ModelID", errLog, LogCategories.Error, Nothing)
        If modelID Is Nothing Then Return errLog
        Dim idGuid = XMLUtils.ParseGuid(modelID.InnerText, "ModelID of SteepestDescentModelSolver", errLog, LogCategories.Error)
        If idGuid = Guid.Empty Then Return errLog
        writer.AddGuid("ModelID", idGuid)
        Return ReadSteepestDescentSolverData(methodNode, writer, errLog)
    End Function

    ''' <summary>
    ''' Adds no keys of its own. It steps one element deeper, into SteepestDescentSolver, before
    ''' handing over to the shared SolverInterface reader.
    ''' </summary>
    Public Overridable Function ReadSteepestDescentSolverData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "SteepestDescentSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Return ReadSolverInterfaceData(methodNode, writer, errLog)
    End Function

#End Region

#Region "StackelbergEnumerativeSolver Data"

    ''' <summary>
    ''' Unlike the model variant below, this SOS variant needs no ModelID. It only steps into
    ''' StackelbergEnumerativeSOSSolver before calling the common Stackelberg reader.
    ''' </summary>
    Public Overridable Function ReadStackelbergEnumerativeSOSSolverData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "StackelbergEnumerativeSOSSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Return ReadStackelbergEnumerativeSolverData(methodNode, writer, errLog)
    End Function

    ''' <summary>
    ''' ModelID is required here and written first. The common Stackelberg reader then looks for a
    ''' StackelbergEnumerativeSolver element inside StackelbergEnumerativeModelSolver.
    ''' </summary>
    Public Overridable Function ReadStackelbergEnumerativeModelSolverData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "StackelbergEnumerativeModelSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Dim modelID = XMLUtils.FindNode(methodNode, "ModelID", errLog, LogCategories.Error, Nothing)
        If modelID Is Nothing Then Return errLog
        Dim idGuid = XMLUtils.ParseGuid(modelID.InnerText, "ModelID of StackelbergEnumerativeModelSolver", errLog, LogCategories.Error)
        If idGuid = Guid.Empty Then Return errLog
        writer.AddGuid("ModelID", idGuid)
        Return ReadStackelbergEnumerativeSolverData(methodNode, writer, errLog)
    End Function

    ''' <summary>
    ''' Both Stackelberg variants meet here. This element adds no keys; its SolverInterface child
    ''' supplies everything else.
    ''' </summary>
    Public Overridable Function ReadStackelbergEnumerativeSolverData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim methodNode = XMLUtils.FindNode(reader, "StackelbergEnumerativeSolver", errLog, LogCategories.Error, Nothing)
        If methodNode Is Nothing Then Return errLog

        Return ReadSolverInterfaceData(methodNode, writer, errLog)
    End Function

#End Region

#Region "JEGASOModelOptimizer Data"

    ''' <summary>
    ''' Alias used by the JEGASOModelOptimizer branch of the dispatch. The Type string there and the
    ''' element name read below are the same.
    ''' </summary>
    Public Overridable Function ReadJEGASOModelOnlyOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Return ReadJEGASOModelOptimizerData(reader, writer, errLog)
    End Function

    ''' <summary>
    ''' Layout: SolverInterface(Type) &gt; JEGAMOSOSOptimizer &gt; JEGAMOOptimizer &gt;
    ''' SOLLENIXInterface &gt; SolverInterface. No ModelID is read on this path, so this flat
    ''' optimizer writes the same keys as the model variant apart from ModelID.
    ''' </summary>
    Public Overridable Function ReadSOLLENIXFlatMOSOSOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Return ReadJEGAMOSOSOptimizerData(reader, writer, errLog)
    End Function

    ''' <summary>
    ''' Layout: SolverInterface(Type) &gt; JEGASOSOSOptimizer &gt; JEGASOOptimizer &gt;
    ''' SOLLENIXInterface &gt; SolverInterface. This path also reads no ModelID and no niching keys.
    ''' </summary>
    Public Overridable Function ReadSOLLENIXFlatSOSOSOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Return ReadJEGASOSOSOptimizerData(reader, writer, errLog)
    End Function

    ''' <summary>
    ''' Single-objective counterpart of ReadJEGAMOModelOptimizerData. It applies the same ModelID
    ''' rule but hands on to the JEGASOOptimizer reader, so no niching keys are written.
    ''' </summary>
    Public Overridable Function ReadJEGASOModelOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim sollenixNode = XMLUtils.FindNode(reader, "JEGASOModelOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixNode Is Nothing Then Return errLog

        Dim modelID = XMLUtils.FindNode(sollenixNode, "ModelID", errLog, LogCategories.Error, Nothing)
        If modelID Is Nothing Then Return errLog
        Dim idGuid = XMLUtils.ParseGuid(modelID.InnerText, "ModelID of JEGASOModelOptimizer", errLog, LogCategories.Error)
        If idGuid = Guid.Empty Then Return errLog
        writer.AddGuid("ModelID", idGuid)

        ' The nested reader's result is ignored: its failures live only in errLog, and ModelID
        ' stays written.
        ReadJEGASOOptimizerData(sollenixNode, writer, errLog)

        Return errLog
    End Function

#End Region

#Region "JEGAMOSOSOptimizer Data"

    ''' <summary>
    ''' Adds no keys itself. Its only job is to step into the JEGAMOSOSOptimizer element, which must
    ''' then contain a JEGAMOOptimizer element.
    ''' </summary>
    Public Overridable Function ReadJEGAMOSOSOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim sollenixSOSOSOptimizerNode = XMLUtils.FindNode(reader, "JEGAMOSOSOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixSOSOSOptimizerNode Is Nothing Then Return errLog

        ReadJEGAMOOptimizerData(sollenixSOSOSOptimizerNode, writer, errLog)

        Return errLog
    End Function

#End Region

#Region "JEGASOSOSOptimizer Data"

    ''' <summary>
    ''' Adds no keys itself. It steps into JEGASOSOSOptimizer, which must contain a JEGASOOptimizer
    ''' element.
    ''' </summary>
    Public Overridable Function ReadJEGASOSOSOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim sollenixSOSOSOptimizerNode = XMLUtils.FindNode(reader, "JEGASOSOSOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixSOSOSOptimizerNode Is Nothing Then Return errLog

        ReadJEGASOOptimizerData(sollenixSOSOSOptimizerNode, writer, errLog)

        Return errLog
    End Function

#End Region

#Region "JEGASOOptimizer Data"

    ''' <summary>
    ''' A single-objective optimizer adds no keys of its own beyond the shared SOLLENIXInterface
    ''' settings.
    ''' </summary>
    Public Overridable Function ReadJEGASOOptimizerData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim sollenixSOSOSOptimizerNode = XMLUtils.FindNode(reader, "JEGASOOptimizer", errLog, LogCategories.Error, Nothing)
        If sollenixSOSOSOptimizerNode Is Nothing Then Return errLog

        Return ReadSOLLENIXInterfaceData(sollenixSOSOSOptimizerNode, writer, errLog)
    End Function

#End Region

#Region "SOLLENIXInterface Data"

    ''' <summary>
    ''' Reads the algorithm settings shared by every JEGA path. The element is required. Inside it,
    ''' SolverInterface is read first, so whatever that reader writes lands before the 27 algorithm
    ''' keys below. A missing inner SolverInterface is logged but does not stop these keys, because
    ''' that call's result is not checked.
    ''' </summary>
    Public Overridable Function ReadSOLLENIXInterfaceData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim algNameNode = XMLUtils.FindNode(reader, "SOLLENIXInterface", errLog, LogCategories.Error, Nothing)
        If algNameNode Is Nothing Then Return errLog

        ReadSolverInterfaceData(algNameNode, writer, errLog)

        ' AlgName, Converger, Initializer, InitializationFile, Crosser, Mutator, LogLevel and
        ' LogBehavior are copied as raw element text. Neither their values nor defaults such as
        ' "SOGA" are checked against a list here.
        Dim algNameStr = "SOGA"
        Dim algNames = XMLUtils.FindNode(algNameNode, "AlgName", errLog, LogCategories.Warning, algNameStr)
        If algNames IsNot Nothing Then algNameStr = algNames.InnerText
        writer.AddString("AlgName", algNameStr)

        Dim convergerStr = "Average Fitness Tracking"
        Dim convergers = XMLUtils.FindNode(algNameNode, "Converger", errLog, LogCategories.Warning, convergerStr)
        If convergers IsNot Nothing Then convergerStr = convergers.InnerText
        writer.AddString("Converger", convergerStr)

        Dim initializerStr = "Random"
        Dim initializers = XMLUtils.FindNode(algNameNode, "Initializer", errLog, LogCategories.Warning, initializerStr)
        If initializers IsNot Nothing Then initializerStr = initializers.InnerText
        writer.AddString("Initializer", initializerStr)

        Dim initFileStr = String.Empty
        Dim initFiles = XMLUtils.FindNode(algNameNode, "InitializationFile", errLog, LogCategories.Warning, initFileStr)
        If initFiles IsNot Nothing Then initFileStr = initFiles.InnerText
        writer.AddString("InitializationFile", initFileStr)

        ' When their elements are absent, MaxEvals and MaxGens default to UInt32.MaxValue and
        ' MaxTime to Double.MaxValue, the largest values their types can hold.
        Dim maxEvalsDefault As UInt32 = UInt32.MaxValue
        Dim maxEvalss = XMLUtils.FindNode(algNameNode, "MaxEvals", errLog, LogCategories.Warning, maxEvalsDefault)
        If maxEvalss IsNot Nothing Then maxEvalsDefault = XMLUtils.ParseUInteger(maxEvalss.InnerText, "MaxEvals of SOLLENIXInterface", errLog, LogCategories.Warning, maxEvalsDefault)
        writer.AddUInt32("MaxEvals", maxEvalsDefault)

        Dim maxGensDefault As UInt32 = UInt32.MaxValue
        Dim maxGenss = XMLUtils.FindNode(algNameNode, "MaxGens", errLog, LogCategories.Warning, maxGensDefault)
        If maxGenss IsNot Nothing Then maxGensDefault = XMLUtils.ParseUInteger(maxGenss.InnerText, "MaxGens of SOLLENIXInterface", errLog, LogCategories.Warning, maxGensDefault)
        writer.AddUInt32("MaxGens", maxGensDefault)

        Dim maxTimeDefault As Double = Double.MaxValue
        Dim maxTimes = XMLUtils.FindNode(algNameNode, "MaxTime", errLog, LogCategories.Warning, maxTimeDefault)
        If maxTimes IsNot Nothing Then maxTimeDefault = XMLUtils.ParseDouble(maxTimes.InnerText, "MaxTime of SOLLENIXInterface", errLog, LogCategories.Warning, maxTimeDefault)
        writer.AddDouble("MaxTime", maxTimeDefault)

        Dim trackedGensDefault As UInt32 = 20
        Dim trackedGenss = XMLUtils.FindNode(algNameNode, "TrackedGens", errLog, LogCategories.Warning, trackedGensDefault)
        If trackedGenss IsNot Nothing Then trackedGensDefault = XMLUtils.ParseUInteger(trackedGenss.InnerText, "TrackedGens of SOLLENIXInterface", errLog, LogCategories.Warning, trackedGensDefault)
        writer.AddUInt32("TrackedGens", trackedGensDefault)

        Dim trackedPctChangeDefault As Double = 0
        Dim trackedPctChanges = XMLUtils.FindNode(algNameNode, "TrackedPctChng", errLog, LogCategories.Warning, trackedPctChangeDefault)
        If trackedPctChanges IsNot Nothing Then trackedPctChangeDefault = XMLUtils.ParseDouble(trackedPctChanges.InnerText, "TrackedPctChng of SOLLENIXInterface", errLog, LogCategories.Warning, trackedPctChangeDefault)
        writer.AddDouble("TrackedPctChng", trackedPctChangeDefault)

        Dim crosserDefault = "Multi-Point Variable"
        Dim crossers = XMLUtils.FindNode(algNameNode, "Crosser", errLog, LogCategories.Warning, crosserDefault)
        If crossers IsNot Nothing Then crosserDefault = crossers.InnerText
        writer.AddString("Crosser", crosserDefault)

        Dim crossRateDefault As Double = 0.8
        Dim crossRates = XMLUtils.FindNode(algNameNode, "CrossRate", errLog, LogCategories.Warning, crossRateDefault)
        If crossRates IsNot Nothing Then crossRateDefault = XMLUtils.ParseDouble(crossRates.InnerText, "CrossRate of SOLLENIXInterface", errLog, LogCategories.Warning, crossRateDefault)
        writer.AddDouble("CrossRate", crossRateDefault)

        Dim nCrossPtsDefault As UInt32 = 2
        Dim nCrossPtss = XMLUtils.FindNode(algNameNode, "NCrossPts", errLog, LogCategories.Warning, nCrossPtsDefault)
        If nCrossPtss IsNot Nothing Then nCrossPtsDefault = XMLUtils.ParseUInteger(nCrossPtss.InnerText, "NCrossPts of SOLLENIXInterface", errLog, LogCategories.Warning, nCrossPtsDefault)
        writer.AddUInt32("NCrossPts", nCrossPtsDefault)

        Dim mutatorDefault = "Replace Local"
        Dim mutators = XMLUtils.FindNode(algNameNode, "Mutator", errLog, LogCategories.Warning, mutatorDefault)
        If mutators IsNot Nothing Then mutatorDefault = mutators.InnerText
        writer.AddString("Mutator", mutatorDefault)

        Dim mutRateDefault As Double = 0.1
        Dim mutRates = XMLUtils.FindNode(algNameNode, "MutRate", errLog, LogCategories.Warning, mutRateDefault)
        If mutRates IsNot Nothing Then mutRateDefault = XMLUtils.ParseDouble(mutRates.InnerText, "MutRate of SOLLENIXInterface", errLog, LogCategories.Warning, mutRateDefault)
        writer.AddDouble("MutRate", mutRateDefault)

        Dim evalConcurrDefault As UInt32 = 2
        Dim evalConcurrs = XMLUtils.FindNode(algNameNode, "EvalConcurr", errLog, LogCategories.Warning, evalConcurrDefault)
        If evalConcurrs IsNot Nothing Then evalConcurrDefault = XMLUtils.ParseUInteger(evalConcurrs.InnerText, "EvalConcurr of SOLLENIXInterface", errLog, LogCategories.Warning, evalConcurrDefault)
        writer.AddUInt32("EvalConcurr", evalConcurrDefault)

        Dim popSizeDefault As UInt32 = 100
        Dim popSizes = XMLUtils.FindNode(algNameNode, "PopSize", errLog, LogCategories.Warning, popSizeDefault)
        If popSizes IsNot Nothing Then popSizeDefault = XMLUtils.ParseUInteger(popSizes.InnerText, "PopSize of SOLLENIXInterface", errLog, LogCategories.Warning, popSizeDefault)
        writer.AddUInt32("PopSize", popSizeDefault)

        Dim logLevelDefault = "Normal"
        Dim logLevels = XMLUtils.FindNode(algNameNode, "LogLevel", errLog, LogCategories.Warning, logLevelDefault)
        If logLevels IsNot Nothing Then logLevelDefault = logLevels.InnerText
        writer.AddString("LogLevel", logLevelDefault)

        Dim logBehaviorDefault = "Overwrite"
        Dim logBehaviors = XMLUtils.FindNode(algNameNode, "LogBehavior", errLog, LogCategories.Warning, logBehaviorDefault)
        If logBehaviors IsNot Nothing Then logBehaviorDefault = logBehaviors.InnerText
        writer.AddString("LogBehavior", logBehaviorDefault)

        Dim printEachPopDefault = False
        Dim printEachPops = XMLUtils.FindNode(algNameNode, "PrintEachPop", errLog, LogCategories.Warning, printEachPopDefault)
        If printEachPops IsNot Nothing Then printEachPopDefault = XMLUtils.ParseBoolean(printEachPops.InnerText, "PrintEachPop of SOLLENIXInterface", errLog, LogCategories.Warning, printEachPopDefault)
        writer.AddBoolean("PrintEachPop", printEachPopDefault)

        Dim storeDiscardDefault = False
        Dim storeDiscards = XMLUtils.FindNode(algNameNode, "StoreDiscards", errLog, LogCategories.Warning, storeDiscardDefault)
        If storeDiscards IsNot Nothing Then storeDiscardDefault = XMLUtils.ParseBoolean(storeDiscards.InnerText, "StoreDiscards of SOLLENIXInterface", errLog, LogCategories.Warning, storeDiscardDefault)
        writer.AddBoolean("StoreDiscards", storeDiscardDefault)

        Dim randomSeedDefault As UInt32 = 0
        Dim randomSeeds = XMLUtils.FindNode(algNameNode, "RandomSeed", errLog, LogCategories.Warning, randomSeedDefault)
        If randomSeeds IsNot Nothing Then randomSeedDefault = XMLUtils.ParseUInteger(randomSeeds.InnerText, "RandomSeed of SOLLENIXInterface", errLog, LogCategories.Warning, randomSeedDefault)
        writer.AddUInt32("RandomSeed", randomSeedDefault)

        ' HistoryLength and LocalSearchStartIteration are the only settings in this reader read
        ' with ParseInteger and written with AddInt32, so they alone can store negative numbers.
        ' HistoryLength defaults to -1.
        Dim historyLengthDefault As Integer = -1
        Dim historyLengths = XMLUtils.FindNode(algNameNode, "HistoryLength", errLog, LogCategories.Warning, historyLengthDefault)
        If historyLengths IsNot Nothing Then historyLengthDefault = XMLUtils.ParseInteger(historyLengths.InnerText, "HistoryLength of SOLLENIXInterface", errLog, LogCategories.Warning, historyLengthDefault)
        writer.AddInt32("HistoryLength", historyLengthDefault)

        Dim enumInitDefault = False
        Dim enumInits = XMLUtils.FindNode(algNameNode, "EnumerativeInitialization", errLog, LogCategories.Warning, enumInitDefault)
        If enumInits IsNot Nothing Then enumInitDefault = XMLUtils.ParseBoolean(enumInits.InnerText, "EnumerativeInitialization of SOLLENIXInterface", errLog, LogCategories.Warning, enumInitDefault)
        writer.AddBoolean("EnumerativeInitialization", enumInitDefault)

        ' The default is New TimeSpan(0, 5, 0), which is 0 hours, 5 minutes and 0 seconds. A given
        ' value is passed to ParseTimespan together with that default, and the result is stored as
        ' a TimeSpan.
        Dim enumTimeoutDefault As TimeSpan = New TimeSpan(0, 5, 0)
        Dim enumTimeouts = XMLUtils.FindNode(algNameNode, "EnumerativeTimeout", errLog, LogCategories.Warning, enumTimeoutDefault)
        If enumTimeouts IsNot Nothing Then enumTimeoutDefault = XMLUtils.ParseTimespan(enumTimeouts.InnerText, "EnumerativeTimeout of SOLLENIXInterface", errLog, LogCategories.Warning, enumTimeoutDefault)
        writer.AddTimeSpan("EnumerativeTimeout", enumTimeoutDefault)

        Dim localSearchStartIterationDefault As Integer = 50
        Dim localSearchStartIterations = XMLUtils.FindNode(algNameNode, "LocalSearchStartIteration", errLog, LogCategories.Warning, localSearchStartIterationDefault)
        If localSearchStartIterations IsNot Nothing Then localSearchStartIterationDefault = XMLUtils.ParseInteger(localSearchStartIterations.InnerText, "LocalSearchStartIteration of SOLLENIXInterface", errLog, LogCategories.Warning, localSearchStartIterationDefault)
        writer.AddInt32("LocalSearchStartIteration", localSearchStartIterationDefault)

        ' LocalSearchProbability defaults to 0.15. Like CrossRate (0.8) and MutRate (0.1), it is
        ' stored as a Double with no range check.
        Dim localSearchRateDefault As Double = 0.15
        Dim localSearchRates = XMLUtils.FindNode(algNameNode, "LocalSearchProbability", errLog, LogCategories.Warning, localSearchRateDefault)
        If localSearchRates IsNot Nothing Then localSearchRateDefault = XMLUtils.ParseDouble(localSearchRates.InnerText, "LocalSearchProbability of SOLLENIXInterface", errLog, LogCategories.Warning, localSearchRateDefault)
        writer.AddDouble("LocalSearchProbability", localSearchRateDefault)

        ' MaxStoredDiscards is written last and defaults to UInt32.MaxValue. It is stored whether
        ' or not StoreDiscards is true.
        Dim maxNDiscardsDefault As UInt32 = UInt32.MaxValue
        Dim maxNDiscardss = XMLUtils.FindNode(algNameNode, "MaxStoredDiscards", errLog, LogCategories.Warning, maxNDiscardsDefault)
        If maxNDiscardss IsNot Nothing Then maxNDiscardsDefault = XMLUtils.ParseUInteger(maxNDiscardss.InnerText, "MaxStoredDiscards of JEGAMOOptimizer", errLog, LogCategories.Warning, maxNDiscardsDefault)
        writer.AddUInt32("MaxStoredDiscards", maxNDiscardsDefault)

        Return errLog
    End Function

    ''' <summary>
    ''' Innermost reader, reached by every solver path. It looks for its own SolverInterface element
    ''' under reader, so the document nests a second SolverInterface inside the solver-specific
    ''' element, apart from the one ReadSolverData started from. Entity, evaluator and
    ''' fitness-assessor data are given this same writer, while response function groups and
    ''' iteration data get child nodes.
    ''' </summary>
    Public Overridable Function ReadSolverInterfaceData(reader As XmlNode, writer As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        LogUtils.ValidateLog(errLog)

        Dim solverInterfaceNode = XMLUtils.FindNode(reader, "SolverInterface", errLog, LogCategories.Error, Nothing)
        If solverInterfaceNode Is Nothing Then Return errLog

        ' None of the three section results are checked. A problem in one section is logged, and
        ' the next section is still read.
        ReadEntityData(solverInterfaceNode, writer, errLog)

        ReadEvaluatorSection(solverInterfaceNode, writer, errLog)

        ReadFitnessAssessorSection(solverInterfaceNode, writer, errLog)

        ' FindNodes is given no log, so having no ResponseFunctionGroup elements is silent and
        ' writes nothing. Each group found gets its own child archive node, so three groups
        ' produce three ResponseFunctionGroup children.
        Dim rFnGrpNodes = XMLUtils.FindNodes(solverInterfaceNode, "ResponseFunctionGroup", Nothing, LogCategories.Error)
        For Each rFnGrpNode In rFnGrpNodes
            Dim rFnGrpWriter = writer.AddEmptyChildNode(GetType(ResponseFunctionGroup), "ResponseFunctionGroup")
            ReadResponseFunctionGroupData(rFnGrpNode, rFnGrpWriter, errLog)
        Next

        Dim dataNode = XMLUtils.FindNode(solverInterfaceNode, "Data", Nothing, LogCategories.Error, Nothing)
        ' The Data element is optional and silent when absent. An element with no children is also
        ' skipped, so no empty NewIterationDataSet node is created.
        If dataNode IsNot Nothing AndAlso dataNode.HasChildNodes Then
            Dim dataWriter = writer.AddEmptyChildNode(GetType(NewIterationDataSet), "Data")
            ReadIterationDataSetData(dataNode, dataWriter, errLog)
        End If

        Return errLog
    End Function

#End Region

End Class
