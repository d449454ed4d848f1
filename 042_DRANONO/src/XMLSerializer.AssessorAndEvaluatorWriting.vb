' Writes fitness assessor, normalizer and evaluator settings from an input archive node into an
' XML document. Each Section method takes the first child of the wanted kind, adds a wrapper
' element with a Type attribute, and passes that child to a type-specific Data writer. The Data
' writers call each other in a chain. Each one adds its own element, hands that element to the
' next more general writer, and then adds its own fields, so the most general data is nested
' deepest. Every chain ends in WriteEntityData, and the Log passed in is carried through each call
' and returned.
Imports System.IO
Imports System.Xml
Imports Common.Collections
Imports Common.DataStructures
Imports Common.Data.SLV
Imports Common.Data
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Time
Imports Common.XML
Imports DRANONO.ObjectiveEnumeration
Imports Common.Util
Imports DRANONO.SolverManager
Imports System.Linq
Imports Common.Numerics

Partial Public Class XMLSerializer
  Inherits Common.Serialization.XMLSerializer

#Region "Fitness Assessor"
  ''' <summary>
  ''' Writes the solver's single fitness assessor, or nothing if the reader has none. The caller's
  ''' log is validated first, so later entries have somewhere to go.
  ''' </summary>
  Public Overridable Function WriteFitnessAssessorSection(
    ByVal reader As Common.Serialization.IInputArchiveNode,
    ByVal into As XmlDocument,
    ByVal under As XmlNode,
    Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim reqEvaluator As IInputArchiveNode = Nothing

    ''## Need to find the requested Evaluator first
    Dim reqEvaluatorNodes As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(FitnessAssessor))
    ' A second assessor is logged as an error but does not stop the write. Only the first listed
    ' one is saved, and the rest are dropped from the XML.
    If Not reqEvaluatorNodes.Count <= 1 Then
      errLog.AddEntry(LogCategories.Error, "There must be at most one fitness assessor in a solver node.  Saving only the first listed fitness assessor.")
    End If

    reqEvaluator = Common.Collections.UtilFuncs.First(reqEvaluatorNodes)

    ' With no assessor child, the XML is left untouched and the log is returned as it is.
    If reqEvaluator Is Nothing Then Return errLog

    Dim evaluatorType As Type = reqEvaluator.EntityType
    Dim XEvaluator As XmlNode

    ' The wrapper is added before the type is tested. An assessor of neither handled type
    ' therefore leaves an empty FitnessAssessor element with no Type attribute.
    XEvaluator = Common.XML.UtilFuncs.AddElement(under, "FitnessAssessor")

    ' Only the first matching branch runs, so the order of the tests decides the writer for a type
    ' that matches both. For example, a SummingModelFitnessAssessor produces FitnessAssessor[Type]
    ' > SummingModelFitnessAssessor > ModelFitnessAssessor > FitnessAssessor > Entity.
    If Common.Reflection.UtilFuncs.IsA(evaluatorType, GetType(SummingModelFitnessAssessor)) Then
      Common.XML.UtilFuncs.AddAttribute(XEvaluator, "Type", "SummingModelFitnessAssessor")
      WriteSummingModelFitnessAssessorData(reqEvaluator, into, XEvaluator, errLog)
    ElseIf Common.Reflection.UtilFuncs.IsA(evaluatorType, GetType(SummingFlatSOSFitnessAssessor)) Then
      Common.XML.UtilFuncs.AddAttribute(XEvaluator, "Type", "SummingFlatSOSFitnessAssessor")
      WriteSummingFlatSOSFitnessAssessorData(reqEvaluator, into, XEvaluator, errLog)
    End If

    Return errLog

  End Function
  ''' <summary>
  ''' This is the innermost step shared by every assessor chain. It writes the Entity block, the
  ''' InstallIndividualRFFits flag, and the normalizer section, in that order.
  ''' </summary>
  Public Overridable Function WriteFitnessAssessorData(ByVal reader As Common.Serialization.IInputArchiveNode,
                                  ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "FitnessAssessor")

    errLog = WriteEntityData(reader, Into, element, errLog)

    Common.XML.UtilFuncs.AddElement(element, "InstallIndividualRFFits", reader.GetBoolean("InstallIndividualRFFits"))
    ' The normalizer is looked up among this same reader's children. Its element therefore lands
    ' inside the deepest FitnessAssessor element, not beside the outer wrapper.
    WriteNormalizerSection(reader, Into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the SummingFlatSOSFitnessAssessor level and then defers to the summing SOS writer. The
  ''' full nesting is SummingFlatSOSFitnessAssessor &gt; SummingSOSFitnessAssessor &gt;
  ''' SOSFitnessAssessor &gt; FitnessAssessor.
  ''' </summary>
  Public Overridable Function WriteSummingFlatSOSFitnessAssessorData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                      ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "SummingFlatSOSFitnessAssessor")
    errLog = WriteSummingSOSFitnessAssessorData(Reader, Into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the SummingSOSFitnessAssessor level around the SOS assessor data. It adds no fields of
  ''' its own.
  ''' </summary>
  Public Overridable Function WriteSummingSOSFitnessAssessorData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                      ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "SummingSOSFitnessAssessor")
    errLog = WriteSOSFitnessAssessorData(Reader, Into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the SOSFitnessAssessor level and then writes the common assessor data inside it.
  ''' </summary>
  Public Overridable Function WriteSOSFitnessAssessorData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                  ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "SOSFitnessAssessor")
    errLog = WriteFitnessAssessorData(Reader, Into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the SummingModelFitnessAssessor level around the model assessor data. It adds no fields
  ''' of its own.
  ''' </summary>
  Public Overridable Function WriteSummingModelFitnessAssessorData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                        ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "SummingModelFitnessAssessor")
    errLog = WriteModelFitnessAssessorData(Reader, Into, element, errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Adds the ModelFitnessAssessor level and then writes the common assessor data inside it.
  ''' </summary>
  Public Overridable Function WriteModelFitnessAssessorData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                  ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "ModelFitnessAssessor")
    errLog = WriteFitnessAssessorData(Reader, Into, element, errLog)

    Return errLog
  End Function
#End Region

#Region "Normalizer"
  ''' <summary>
  ''' Writes the assessor's single normalizer using the same first-child rule as the assessor
  ''' section. A reader with no normalizer child adds nothing.
  ''' </summary>
  Public Overridable Function WriteNormalizerSection( _
         ByVal reader As Common.Serialization.IInputArchiveNode, _
         ByVal into As XmlDocument, _
         ByVal under As XmlNode, _
         Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim reqNormalizer As IInputArchiveNode = Nothing

    Dim reqEvaluatorNodes As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(Normalizer))
    ' Extra normalizers are only logged. Writing continues with the first one.
    If Not reqEvaluatorNodes.Count <= 1 Then
      errLog.AddEntry(LogCategories.Error, "There must be at most one normalizer in a fitness assessor node. Saving only the first listed normalizer.")
    End If

    reqNormalizer = Common.Collections.UtilFuncs.First(reqEvaluatorNodes)

    If reqNormalizer Is Nothing Then Return errLog

    Dim normalizerType As Type = reqNormalizer.EntityType
    Dim XNormalizer As XmlNode

    XNormalizer = Common.XML.UtilFuncs.AddElement(under, "Normalizer")

    ' QuadQuadQuadNormalizer is the only handled type. Any other normalizer type leaves an empty
    ' Normalizer element with no Type attribute.
    If Common.Reflection.UtilFuncs.IsA(normalizerType, GetType(QuadQuadQuadNormalizer)) Then
      Common.XML.UtilFuncs.AddAttribute(XNormalizer, "Type", "QuadQuadQuadNormalizer")
      WriteQuadQuadQuadNormalizerData(reqNormalizer, into, XNormalizer, errLog)
    End If
    Return errLog

  End Function

  ''' <summary>
  ''' Writes the base normalizer data first, then two groups of parameter packs. One group is keyed
  ''' by .NET type and the other by response-function Guid.
  ''' </summary>
  Public Overridable Function WriteQuadQuadQuadNormalizerData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                      ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim XQuadQuadQuadNormalizer As XmlNode

    XQuadQuadQuadNormalizer = Common.XML.UtilFuncs.AddElement(Under, "QuadQuadQuadNormalizer")

    errLog = WriteNormalizerData(Reader, Into, XQuadQuadQuadNormalizer, errLog)

    ''## 30180: Save the type packs and rf packs separately
    Dim typePacks As Dictionary(Of Type, Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack))) =
      DirectCast(Reader.GetObject("TypePacks"), Dictionary(Of Type, Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack))))
    Dim rfPacks As Dictionary(Of Guid, Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack))) =
      DirectCast(Reader.GetObject("RespFuncPacks"), Dictionary(Of Guid, Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack))))

    ' Type packs are identified by the key type's FullName, and response-function packs by their
    ' Guid in an ID attribute. If GetObject returns Nothing, DirectCast passes Nothing through and
    ' the For Each throws NullReferenceException. An object of another type throws
    ' InvalidCastException at the cast. Packs are written in the dictionaries' enumeration order.
    For Each tp In typePacks
      Dim qqqpack As XmlNode = Common.XML.UtilFuncs.AddElement(XQuadQuadQuadNormalizer, "TypePack")
      Common.XML.UtilFuncs.AddAttribute(qqqpack, "Type", tp.Key.FullName)
      WriteQuadQuadQuadPackData(tp.Value, Into, qqqpack, errLog)
    Next

    For Each rfp In rfPacks
      Dim qqqpack As XmlNode = Common.XML.UtilFuncs.AddElement(XQuadQuadQuadNormalizer, "ResponseFunctionPack")
      Common.XML.UtilFuncs.AddAttribute(qqqpack, "ID", rfp.Key)
      WriteQuadQuadQuadPackData(rfp.Value, Into, qqqpack, errLog)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Flattens a two-level dictionary into nested elements. One LimitStiffness element is written
  ''' per stiffness level, with one ParameterPack per ValueBeyondObjective under it. For example,
  ''' one level holding two entries gives one LimitStiffness element with two ParameterPack
  ''' children, each carrying A, B, C and G.
  ''' </summary>
  Public Overridable Sub WriteQuadQuadQuadPackData(ByVal packs As Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack)),
                                           ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing)
    For Each stiffnessPair In packs
      Dim XLevel As XmlNode

      XLevel = Common.XML.UtilFuncs.AddElement(under, "LimitStiffness")
      ' The stiffness key goes into the Value attribute, so each level appears once under a pack,
      ' because dictionary keys are unique.
      Common.XML.UtilFuncs.AddAttribute(XLevel, "Value", stiffnessPair.Key)

      For Each vboPair In stiffnessPair.Value
        Dim XLimit As XmlNode
        Dim pack As QuadQuadQuadNormalizer.ParameterPack

        XLimit = Common.XML.UtilFuncs.AddElement(XLevel, "ParameterPack")
        ' The inner key is kept as an attribute, and the pack's four coefficients become child
        ' elements.
        Common.XML.UtilFuncs.AddAttribute(XLimit, "ValueBeyondObjective", vboPair.Key)
        pack = vboPair.Value

        Common.XML.UtilFuncs.AddElement(XLimit, "A", pack.A)
        Common.XML.UtilFuncs.AddElement(XLimit, "B", pack.B)
        Common.XML.UtilFuncs.AddElement(XLimit, "C", pack.C)
        Common.XML.UtilFuncs.AddElement(XLimit, "G", pack.G)
      Next

    Next
  End Sub

  ''' <summary>
  ''' Base normalizer writer. It wraps only the Entity block in a Normalizer element, below
  ''' whichever concrete normalizer element called it.
  ''' </summary>
  Public Overridable Function WriteNormalizerData(ByVal Reader As Common.Serialization.IInputArchiveNode, _
                                    ByVal Into As XmlDocument, ByVal Under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(Under, "Normalizer")

    errLog = WriteEntityData(Reader, Into, element, errLog)

    Return errLog
  End Function
#End Region

#Region "Evaluators"
  ''' <summary>
  ''' Writes the solver's single evaluator using the same first-child, log-and-continue rule as the
  ''' fitness assessor section.
  ''' </summary>
  Public Overridable Function WriteEvaluatorSection(ByVal reader As Common.Serialization.IInputArchiveNode,
                                               into As XmlDocument,
                                               under As XmlNode,
                                               Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim reqEvaluator As IInputArchiveNode = Nothing

    ''## Need to find the requested Evaluator first
    Dim reqEvaluatorNodes As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(Evaluator))
    ' More than one evaluator is logged as an error. Only the first is written.
    If Not reqEvaluatorNodes.Count <= 1 Then
      errLog.AddEntry(LogCategories.Error, "There must be at most one evaluator in a solver node. Saving only the first listed evaluator.")
    End If

    reqEvaluator = Common.Collections.UtilFuncs.First(reqEvaluatorNodes)

    ' With no evaluator child, the method returns without adding any element.
    If reqEvaluator Is Nothing Then Return errLog

    Dim XEvaluator As XmlNode
    ' The wrapper exists before the type test, so an unhandled evaluator type leaves an empty
    ' Evaluator element.
    XEvaluator = Common.XML.UtilFuncs.AddElement(under, "Evaluator")

    Dim evaluatorType As Type = reqEvaluator.EntityType

    ' Tests run in order and the first match wins, so the LSCModelEvaluator check decides the
    ' writer before the more general BasicModelEvaluator check is reached. A BasicSOSEvaluator
    ' produces Evaluator[Type] > BasicSOSEvaluator > SOSEvaluator > Evaluator > Entity.
    If Common.Reflection.UtilFuncs.IsA(evaluatorType, GetType(LSCModelEvaluator)) Then
      Common.XML.UtilFuncs.AddAttribute(XEvaluator, "Type", "LSCModelEvaluator")
      WriteLSCModelEvaluatorData(reqEvaluator, into, XEvaluator, errLog)
    ElseIf Common.Reflection.UtilFuncs.IsA(evaluatorType, GetType(BasicModelEvaluator)) Then
      Common.XML.UtilFuncs.AddAttribute(XEvaluator, "Type", "BasicModelEvaluator")
      WriteBasicModelEvaluatorData(reqEvaluator, into, XEvaluator, errLog)
    ElseIf Common.Reflection.UtilFuncs.IsA(evaluatorType, GetType(BasicSOSEvaluator)) Then
      Common.XML.UtilFuncs.AddAttribute(XEvaluator, "Type", "BasicSOSEvaluator")
      WriteBasicSOSEvaluatorData(reqEvaluator, into, XEvaluator, errLog)
    End If

    Return errLog

  End Function
  ''' <summary>
  ''' Writes the full basic model evaluator chain inside the LSCModelEvaluator element, then adds
  ''' its own settings as siblings after that nested block.
  ''' </summary>
  Public Overridable Function WriteLSCModelEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                      ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "LSCModelEvaluator")

    ' The base data comes first. The resulting order is LSCModelEvaluator > BasicModelEvaluator >
    ' ModelEvaluator > Evaluator, followed by the file and connection fields below.
    errLog = WriteBasicModelEvaluatorData(reader, into, element, errLog)

    ' Each string setting becomes one child element whose text is the value read from the archive.
    Common.XML.UtilFuncs.AddElement(element, "DesignFileName", reader.GetString("DesignFileName"))
    Common.XML.UtilFuncs.AddElement(element, "LSCConnectionString", reader.GetString("LSCConnectionString"))
    Common.XML.UtilFuncs.AddElement(element, "AlternateFileName", reader.GetString("AlternateFileName"))
    Common.XML.UtilFuncs.AddElement(element, "JobFolder", reader.GetString("JobFolder"))
    Common.XML.UtilFuncs.AddElement(element, "CopyBackFolder", reader.GetString("CopyBackFolder"))
    Common.XML.UtilFuncs.AddElement(element, "AutoDetectDependencies", reader.GetBoolean("AutoDetectDependencies"))

    ' Each listed file becomes its own FileToCopy element, in list order. If the object is
    ' Nothing, the loop throws NullReferenceException.
    Dim copyFiles As IEnumerable(Of String) = DirectCast(reader.GetObject("CopyFiles"), IEnumerable(Of String))
    For Each file In copyFiles
      Common.XML.UtilFuncs.AddElement(element, "FileToCopy", file)
    Next

    ' Copy-back files are written the same way, as FileToCopyBack elements after all FileToCopy
    ' elements.
    Dim copyBackFiles As IEnumerable(Of String) = DirectCast(reader.GetObject("CopyBackFiles"), IEnumerable(Of String))
    For Each file In copyBackFiles
      Common.XML.UtilFuncs.AddElement(element, "FileToCopyBack", file)
    Next
    Return errLog
  End Function
  ''' <summary>
  ''' Adds the BasicModelEvaluator level and then defers to the model evaluator writer.
  ''' </summary>
  Public Overridable Function WriteBasicModelEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                        ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "BasicModelEvaluator")

    errLog = WriteModelEvaluatorData(reader, into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the BasicSOSEvaluator level and then defers to the SOS evaluator writer.
  ''' </summary>
  Public Overridable Function WriteBasicSOSEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                       ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "BasicSOSEvaluator")
    errLog = WriteSOSEvaluatorData(reader, into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the ModelEvaluator level around the common evaluator data.
  ''' </summary>
  Public Overridable Function WriteModelEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                       ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "ModelEvaluator")
    errLog = WriteEvaluatorData(reader, into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' Adds the SOSEvaluator level around the common evaluator data.
  ''' </summary>
  Public Overridable Function WriteSOSEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                          ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "SOSEvaluator")
    errLog = WriteEvaluatorData(reader, into, element, errLog)

    Return errLog
  End Function
  ''' <summary>
  ''' This is the innermost step of every evaluator chain. It writes the Entity block, two flags,
  ''' and then whichever helper children the reader holds.
  ''' </summary>
  Public Overridable Function WriteEvaluatorData(ByVal reader As Common.Serialization.IInputArchiveNode,
                                ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim element As XmlNode
    Dim node As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "Evaluator")
    errLog = WriteEntityData(reader, into, element, errLog)
    Common.XML.UtilFuncs.AddElement(element, "IsBatchEvaluator", reader.GetBoolean("IsBatchEvaluator"))
    Common.XML.UtilFuncs.AddElement(element, "TrackVisitationStats", reader.GetBoolean("TrackVisitationStats"))

    ' Each helper is optional and looked up by its child name. Both, one or neither may be
    ' written, and the indirect helper always comes before the direct one.
    node = reader.Child("IndirectHelper")
    If node IsNot Nothing Then
      WriteIndirectEvalHelperData(node, into, element, errLog)
    End If

    ' The direct helper is checked independently, so having an indirect helper does not stop it
    ' from being written.
    node = reader.Child("DirectHelper")
    If node IsNot Nothing Then
      WriteDirectEvalHelperData(node, into, element, errLog)
    End If

    Return errLog
  End Function
  ''' <summary>
  ''' Writes the indirect helper settings under an ExternalEvaluator element, one child element per
  ''' setting.
  ''' </summary>
  Public Overridable Function WriteIndirectEvalHelperData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                    ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim element As XmlNode

    element = Common.XML.UtilFuncs.AddElement(under, "ExternalEvaluator")

    Common.XML.UtilFuncs.AddElement(element, "ParamFilePattern", reader.GetString("ParamFilePattern"))
    Common.XML.UtilFuncs.AddElement(element, "ResultFilePattern", reader.GetString("ResultFilePattern"))
    Common.XML.UtilFuncs.AddElement(element, "EvaluationDriver", reader.GetString("EvaluationDriver"))
    Common.XML.UtilFuncs.AddElement(element, "FileDirectory", reader.GetString("FileDirectory"))
    ' PergeFiles is read and written as a boolean under the same name.
    Common.XML.UtilFuncs.AddElement(element, "PergeFiles", reader.GetBoolean("PergeFiles"))
    Common.XML.UtilFuncs.AddElement(element, "WindowStyle", reader.GetString("WindowStyle"))

    Return errLog

  End Function
  ''' <summary>
  ''' Writes the direct helper under a DirectEvaluator element. It adds assemblies, two Guid-to-name
  ''' mapping lists, and per-evaluator parameter sets.
  ''' </summary>
  Public Overridable Function WriteDirectEvalHelperData(ByVal reader As Common.Serialization.IInputArchiveNode, _
                                  ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim element As XmlNode
    element = Common.XML.UtilFuncs.AddElement(under, "DirectEvaluator")

    ' Each assembly name becomes a DLL element. A Nothing collection makes the loop throw
    ' NullReferenceException.
    Dim assemblyNames As ICollection(Of String) = DirectCast(reader.GetObject("AssemblyNames"), ICollection(Of String))
    For Each name In assemblyNames
      Common.XML.UtilFuncs.AddElement(element, "DLL", name)
    Next

    ' For each pair, the name (Second) becomes the element text and the Guid (First) goes into the
    ' RFID attribute.
    Dim fitMappings As ICollection(Of Pair(Of Guid, String)) = DirectCast(reader.GetObject("AssemblyMappings"), ICollection(Of Pair(Of Guid, String)))
    For Each mapping In fitMappings
      Dim node As XmlNode = Common.XML.UtilFuncs.AddElement(element, "DLLMapping", mapping.Second)
      Common.XML.UtilFuncs.AddAttribute(node, "RFID", mapping.First)
    Next

    ' Evaluator type mappings use the same layout as the DLL mappings, under EvaluatorMapping
    ' elements.
    Dim evalMappings As ICollection(Of Pair(Of Guid, String)) = DirectCast(reader.GetObject("EvaluatorTypeMappings"), ICollection(Of Pair(Of Guid, String)))
    For Each mapping In evalMappings
      Dim node As XmlNode = Common.XML.UtilFuncs.AddElement(element, "EvaluatorMapping", mapping.Second)
      Common.XML.UtilFuncs.AddAttribute(node, "RFID", mapping.First)
    Next

    ' Each tuple becomes one Parameters element. First and Second become the DLL and Evaluator
    ' attributes, and Third supplies its key/value entries.
    Dim evalParams As ICollection(Of Common.Tuples.Tuple(Of String, String, IDictionary(Of String, String))) = DirectCast(reader.GetObject("EvaluatorParams"), ICollection(Of Common.Tuples.Tuple(Of String, String, IDictionary(Of String, String))))
    For Each param In evalParams
      Dim node As XmlNode = Common.XML.UtilFuncs.AddElement(element, "Parameters")
      Common.XML.UtilFuncs.AddAttribute(node, "DLL", param.First)
      Common.XML.UtilFuncs.AddAttribute(node, "Evaluator", param.Second)
      ' Each dictionary entry becomes a Param element, with the value as text and the key in a Key
      ' attribute. An empty dictionary leaves a Parameters element with only its two attributes.
      For Each pair In param.Third
        Dim item As XmlNode = Common.XML.UtilFuncs.AddElement(node, "Param", pair.Value)
        Common.XML.UtilFuncs.AddAttribute(item, "Key", pair.Key)
      Next
    Next

    Return errLog

  End Function

#End Region

  ''' <summary>
  ''' Writes the identity block that every chain ends in: an Entity element with a GUID attribute, a
  ''' StringID, and optional notes.
  ''' </summary>
  Public Overridable Function WriteEntityData(ByVal reader As Common.Serialization.IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim element As Xml.XmlNode
    element = Common.XML.UtilFuncs.AddElement(under, "Entity")

    Common.XML.UtilFuncs.AddAttribute(element, "GUID", reader.GetGuid("GUID"))
    Common.XML.UtilFuncs.AddElement(element, "StringID", reader.GetString("StringID"))

    ' Notes are read with TryGetString first to test whether they are present. An absent or empty
    ' note adds no Notes element, while GUID and StringID are always written.
    Dim notesTemp As String = Nothing
    reader.TryGetString("Notes", notesTemp)
    If Not String.IsNullOrEmpty(notesTemp) Then
      Common.XML.UtilFuncs.AddElement(element, "Notes", reader.GetString("Notes"))
    End If

    Return errLog
  End Function

End Class
