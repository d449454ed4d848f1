' Turns technology suboptions, their variants, options, variables and resources from an input
' archive node into XML elements added beneath a given parent node. Most writers add one wrapper
' element and then hand it to a more general writer, so the output nests in layers: a model
' variant holds a ModelTechnologySuboption, which holds a TechnologySuboption, which holds the
' entity data. The error log goes from each writer to the next and is returned, so callers should
' keep the returned log. Effect and modification tuples are written by three shared helpers, and
' each helper puts the tuple's Guid on an EntityID attribute.
Imports System.Xml
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Tuples
Imports Common.Serialization
Imports Common.XML

Partial Public Class XMLSerializer
  Inherits Common.Serialization.XMLSerializer

#Region "Technology-Related"

  ''' <summary>
  ''' Builds ModelTechnologySuboptionVariant, which holds the whole model suboption subtree and then
  ''' ParentID. The variant therefore has the same Variants list and probability data as a plain
  ''' model suboption, plus a link to its parent.
  ''' </summary>
  Public Overridable Function WriteModelSuboptVariantData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                   Optional ByVal errLog As Log = Nothing) As Log
    Dim mElem As XmlNode = under.AddElement("ModelTechnologySuboptionVariant")
    errLog = WriteModelSuboptionData(reader, into, mElem, errLog)
    ' ParentID is written after the nested suboption, so it is the last child of the variant
    ' element. Anything that reads by position must expect this order.
    mElem.AddElement("ParentID", reader.GetGuid("ParentID"))
    Return errLog
  End Function

  ''' <summary>
  ''' Same layout as the model variant, but under SOSTechnologySuboptionVariant and built from the
  ''' SOS suboption writer.
  ''' </summary>
  Public Overridable Function WriteSOSSuboptVariantData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                              Optional ByVal errLog As Log = Nothing) As Log
    Dim sosElem As XmlNode = under.AddElement("SOSTechnologySuboptionVariant")
    errLog = WriteSOSSuboptionData(reader, into, sosElem, errLog)
    sosElem.AddElement("ParentID", reader.GetGuid("ParentID"))
    Return errLog
  End Function

  ''' <summary>
  ''' The TechnologySuboption subtree is written first and the Variant elements come after it, as
  ''' siblings inside ModelTechnologySuboption.
  ''' </summary>
  Public Overridable Function WriteModelSuboptionData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                              Optional ByVal errLog As Log = Nothing) As Log
    Dim suboptElem As System.Xml.XmlNode = under.AddElement("ModelTechnologySuboption")
    errLog = WriteTechSuboptData(reader, into, suboptElem, errLog)
    ' GetObject returns Object, so the stored value must convert to a Guid collection. If it does
    ' not, the assignment fails at run time. The For Each below also needs the value to be
    ' present.
    Dim variants As IReadOnlyCollection(Of Guid) = reader.GetObject("Variants")
    ' Writes one Variant element per Guid, in the collection's own enumeration order. An empty
    ' collection writes no Variant elements at all.
    For Each vari As Guid In variants
      suboptElem.AddElement("Variant", vari)
    Next
    Return errLog
  End Function

  ''' <summary>
  ''' Matches the model suboption writer except for the wrapper tag SOSTechnologySuboption. Changes
  ''' made to one of them usually belong in the other too.
  ''' </summary>
  Public Overridable Function WriteSOSSuboptionData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                              Optional ByVal errLog As Log = Nothing) As Log
    Dim suboptElem As System.Xml.XmlNode = under.AddElement("SOSTechnologySuboption")
    errLog = WriteTechSuboptData(reader, into, suboptElem, errLog)
    Dim variants As IReadOnlyCollection(Of Guid) = reader.GetObject("Variants")
    For Each vari As Guid In variants
      suboptElem.AddElement("Variant", vari)
    Next
    Return errLog
  End Function

  Public Overridable Function WriteTechSuboptData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                              Optional ByVal errLog As Log = Nothing) As Log
    ' The children always follow a fixed order: entity data, IsSelected, UseProb list, ImplProb
    ' list, constraint effects, the three modification lists, resource effects, then equation
    ' modifications.
    Dim suboptElem As XmlNode = under.AddElement("TechnologySuboption")
    errLog = WriteEntityData(reader, into, suboptElem, errLog)

    suboptElem.AddElement("IsSelected", reader.GetBoolean("IsSelected"))

    '--Usability Probabilities--
    Dim bUsable As SortedList(Of DateTime, Double) = reader.GetObject("UsabilityProbs")
    Dim useProbElem As XmlNode
    ' SortedList enumerates by ascending key, so UseProb elements come out in date order. Two
    ' entries give two UseProb elements, earlier date first, each with Date and Value attributes
    ' and no text.
    For Each kvp As KeyValuePair(Of DateTime, Double) In bUsable
      useProbElem = suboptElem.AddElement("UseProb")
      useProbElem.AddAttribute("Date", kvp.Key)
      useProbElem.AddAttribute("Value", kvp.Value)
    Next

    '--Occurence Probabilities--
    Dim implProb As SortedList(Of DateTime, Double) = reader.GetObject("ImplementabilityProbs")
    Dim implProbElem As XmlNode
    ' Same pattern as the usability list, under the tag ImplProb. The data comes from the
    ' ImplementabilityProbs entry and also comes out in ascending date order.
    For Each kvp As KeyValuePair(Of DateTime, Double) In implProb
      implProbElem = suboptElem.AddElement("ImplProb")
      implProbElem.AddAttribute("Date", kvp.Key)
      implProbElem.AddAttribute("Value", kvp.Value)
    Next

    '--Constraint Effects--
    Dim conEffect As IReadOnlyCollection(Of Tuple(Of Guid, Double, Double, Double, IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)))) = reader.GetObject("ConstraintEffects")
    ' Each seven-part tuple becomes one ConstraintEffect child. It holds the entity Guid, three
    ' default effects and three date-by-date maps, which WriteDblMatrixData writes out.
    For Each tup As Tuple(Of Guid, Double, Double, Double, IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double))) In conEffect
      WriteDblMatrixData(tup, into, suboptElem, "ConstraintEffect", errLog)
    Next

    '--Component Downtime Mods--
    Dim compDownMods As IReadOnlyCollection(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double))) = reader.GetObject("CompDowntimeMods")
    ' The downtime, failure-rate and MOP modification lists share one tuple shape and one writer.
    ' They differ only in their archive key and element tag.
    For Each tup As Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double)) In compDownMods
      WriteDblModData(tup, into, suboptElem, "CompDowntimeMod", errLog)
    Next

    '--Component Failure Rate Mods--
    Dim compFailRateMods As IReadOnlyCollection(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double))) = reader.GetObject("CompFailRateMods")
    For Each tup As Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double)) In compFailRateMods
      WriteDblModData(tup, into, suboptElem, "CompFailRateMod", errLog)
    Next

    '--Func MOP Mods--
    Dim funcMOPMods As IReadOnlyCollection(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double))) = reader.GetObject("FuncMOPMods")
    For Each tup As Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double)) In funcMOPMods
      WriteDblModData(tup, into, suboptElem, "FuncMOPMod", errLog)
    Next

    '--Resource Effects--
    Dim resEffs As IReadOnlyCollection(Of Tuple(Of Guid, Double, Dictionary(Of DateTime, IReadOnlyDateRangeMap(Of Double)))) = reader.GetObject("ResourceEffects")
    ' Each resource effect becomes a ResourceEffect child, written by WriteDblMapData. Its third
    ' item maps an implementation date to a date-range map of values.
    For Each tup As Tuple(Of Guid, Double, Dictionary(Of DateTime, IReadOnlyDateRangeMap(Of Double))) In resEffs
      WriteDblMapData(tup, into, suboptElem, "ResourceEffect", errLog)
    Next

    ' Equation modifications are read as child archive nodes, not as a stored object. Each one is
    ' written after all the tuple-based data, as an EquationModification element.
    For Each eq In reader.ChildrenOfType(GetType(EquationModification), True)
      WriteEqModData(eq, into, suboptElem, errLog)
    Next

    Return errLog
  End Function


  ''' <summary>
  ''' Writes the entity data and then Operation, Quantity and the three Guid references that say
  ''' which function, cutset and term the modification targets.
  ''' </summary>
  Public Overridable Function WriteEqModData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode, Optional ByVal errLog As Log = Nothing) As Log
    Dim eqModElem As System.Xml.XmlNode = under.AddElement("EquationModification")
    errLog = Me.WriteEntityData(reader, into, eqModElem, errLog)
    ' The operation is stored as a signed byte and cast to the enum before it is written. CType
    ' does not check enum values, so a byte with no matching member passes through as its number.
    Dim opType As EquationModification.OperationType = CType(reader.GetSByte("Operation"), EquationModification.OperationType)
    eqModElem.AddElement("Operation", opType)
    eqModElem.AddElement("Quantity", reader.GetInt32("Quantity"))
    eqModElem.AddElement("FunctionID", reader.GetGuid("FunctionID"))
    eqModElem.AddElement("CutsetID", reader.GetGuid("CutsetID"))
    eqModElem.AddElement("TermID", reader.GetGuid("TermID"))

    Return errLog
  End Function

  Public Overridable Function WriteDblMapData(ByVal data As Tuple(Of Guid, Double, Dictionary(Of DateTime, IReadOnlyDateRangeMap(Of Double))), ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode, ByVal elemTag As String,
                                            Optional ByVal errLog As Log = Nothing) As Log

    Logging.UtilFuncs.ValidateLog(errLog)

    Dim xElem As XmlNode = under.AddElement(elemTag)
    ' The entity Guid goes on an attribute, while the default effect becomes a child element. This
    ' keeps the identifier apart from the numeric content.
    xElem.AddAttribute("EntityID", data.First)
    xElem.AddElement("DefaultEffect", data.Second)

    Dim dicts As Dictionary(Of DateTime, IReadOnlyDateRangeMap(Of Double)) = data.Third
    Dim effectsElem As XmlNode = xElem.AddElement("Effects")
    ' Dictionary enumeration order is not defined, so ImplDate elements here are not promised to
    ' be in date order, unlike the SortedList-based probability lists.
    For Each kvp As KeyValuePair(Of DateTime, IReadOnlyDateRangeMap(Of Double)) In dicts
      Dim consElem As XmlNode = effectsElem.AddElement("ImplDate")
      consElem.AddAttribute("Value", kvp.Key)
      ' Each date range in the inner map gives a Value element whose text is the number. The range
      ' itself goes through the serializer's own AddAttribute overload, not the node extension
      ' used for plain attributes.
      For Each kvp2 As KeyValuePair(Of DateRange, Double) In kvp.Value
        Dim valElem As XmlNode = consElem.AddElement("Value", kvp2.Value)
        Me.AddAttribute(valElem, "DateRange", kvp2.Key)
      Next
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Writes three default effects and then three maps of the form implementation date to use date
  ''' to value. For example, Fifth = {D1: {U1: 0.2, U2: 0.4}} gives ImplementationEffects/ImplDate
  ''' Value=D1 holding Value UseDate=U1 (0.2) and Value UseDate=U2 (0.4).
  ''' </summary>
  Public Overridable Function WriteDblMatrixData(ByVal data As Tuple(Of Guid, Double, Double, Double, IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)), IReadOnlyDictionary(Of DateTime, IReadOnlyDictionary(Of DateTime, Double))), ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode, ByVal elemTag As String,
                                            Optional ByVal errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)
    Dim xElem As XmlNode = under.AddElement(elemTag)
    xElem.AddAttribute("EntityID", data.First)
    xElem.AddElement("DefaultImplEffect", data.Second)
    xElem.AddElement("DefaultSustEffect", data.Third)
    xElem.AddElement("DefaultSalvEffect", data.Fourth)
    ' The wrapper element is created even when the map is empty, so ImplementationEffects,
    ' SustainmentEffects and SalvageEffects are always present.
    Dim implElem As XmlNode = xElem.AddElement("ImplementationEffects")
    For Each kvp1 As KeyValuePair(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)) In data.Fifth
      Dim consElem As XmlNode = implElem.AddElement("ImplDate")
      consElem.AddAttribute("Value", kvp1.Key)
      For Each kvp2 As KeyValuePair(Of DateTime, Double) In kvp1.Value
        Dim valElem As XmlNode = consElem.AddElement("Value", kvp2.Value)
        valElem.AddAttribute("UseDate", kvp2.Key)
      Next
    Next
    ' Same two-level layout as the implementation effects, filled from the tuple's sixth item.
    Dim sustElem As XmlNode = xElem.AddElement("SustainmentEffects")
    For Each kvp1 As KeyValuePair(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)) In data.Sixth
      Dim consElem As XmlNode = sustElem.AddElement("ImplDate")
      consElem.AddAttribute("Value", kvp1.Key)
      For Each kvp2 As KeyValuePair(Of DateTime, Double) In kvp1.Value
        Dim valElem As XmlNode = consElem.AddElement("Value", kvp2.Value)
        valElem.AddAttribute("UseDate", kvp2.Key)
      Next
    Next
    ' Same two-level layout again, filled from the tuple's seventh item.
    Dim salvElem As XmlNode = xElem.AddElement("SalvageEffects")
    For Each kvp1 As KeyValuePair(Of DateTime, IReadOnlyDictionary(Of DateTime, Double)) In data.Seventh
      Dim consElem As XmlNode = salvElem.AddElement("ImplDate")
      consElem.AddAttribute("Value", kvp1.Key)
      For Each kvp2 As KeyValuePair(Of DateTime, Double) In kvp1.Value
        Dim valElem As XmlNode = consElem.AddElement("Value", kvp2.Value)
        valElem.AddAttribute("UseDate", kvp2.Key)
      Next
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Writes StaticEffect and DefaultDynamicEffect, then one ImplDate per dated value directly under
  ''' the tag element, with no wrapper. For example, Fourth = {D1: 1.5} gives an ImplDate with
  ''' Date=D1 and text 1.5.
  ''' </summary>
  Public Overridable Function WriteDblModData(ByVal data As Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of DateTime, Double)), ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode, ByVal elemTag As String,
                                            Optional ByVal errLog As Log = Nothing) As Log
    Logging.UtilFuncs.ValidateLog(errLog)
    Dim xElem As XmlNode = under.AddElement(elemTag)
    xElem.AddAttribute("EntityID", data.First)
    xElem.AddElement("StaticEffect", data.Second)
    xElem.AddElement("DefaultDynamicEffect", data.Third)
    For Each kvp As KeyValuePair(Of DateTime, Double) In data.Fourth
      Dim implElem As XmlNode = xElem.AddElement("ImplDate", kvp.Value)
      implElem.AddAttribute("Date", kvp.Key)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Unlike the other writers, the two flags are written before the entity data. So IsSingleUpdate
  ''' and IsSelected come first inside TechnologyOption.
  ''' </summary>
  Public Overridable Function WriteTechOptionData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                  Optional ByVal errLog As Log = Nothing) As Log
    Dim optionElem As System.Xml.XmlNode = under.AddElement("TechnologyOption")
    optionElem.AddElement("IsSingleUpdate", reader.GetBoolean("IsSingleUpdate"))
    optionElem.AddElement("IsSelected", reader.GetBoolean("IsSelected"))
    errLog = WriteEntityData(reader, into, optionElem, errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Wraps the shared TechnologyVariable subtree in SOSTechnologyVariable. Nothing SOS-specific is
  ''' added here.
  ''' </summary>
  Public Overridable Function WriteSOSTechVarData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                  Optional ByVal errLog As Log = Nothing) As Log
    Dim sosTechElem As System.Xml.XmlNode = under.AddElement("SOSTechnologyVariable")
    errLog = WriteTechVarData(reader, into, sosTechElem, errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Wraps the shared TechnologyVariable subtree in ModelTechnologyVariable. Nothing model-specific
  ''' is added here.
  ''' </summary>
  Public Overridable Function WriteModelTechVarData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                    Optional ByVal errLog As Log = Nothing) As Log

    Dim modelvarElem As System.Xml.XmlNode = under.AddElement("ModelTechnologyVariable")
    errLog = WriteTechVarData(reader, into, modelvarElem, errLog)
    Return errLog
  End Function

  Public Overridable Function WriteTechVarData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                               Optional ByVal errLog As Log = Nothing) As Log
    Dim variableElem As XmlNode = under.AddElement("TechnologyVariable")
    errLog = WriteEntityData(reader, into, variableElem, errLog)

    ' The part from IsSelected through the ImplProb list has the same layout as in
    ' WriteTechSuboptData.
    variableElem.AddElement("IsSelected", reader.GetBoolean("IsSelected"))

    '--Usability Probabilities--
    Dim bUsable As SortedList(Of DateTime, Double) = reader.GetObject("UsabilityProbs")
    Dim useProbElem As XmlNode
    For Each kvp As KeyValuePair(Of DateTime, Double) In bUsable
      useProbElem = variableElem.AddElement("UseProb")
      useProbElem.AddAttribute("Date", kvp.Key)
      useProbElem.AddAttribute("Value", kvp.Value)
    Next

    '--Occurence Probabilities--
    Dim implProb As SortedList(Of DateTime, Double) = reader.GetObject("ImplementabilityProbs")
    Dim implProbElem As XmlNode
    For Each kvp As KeyValuePair(Of DateTime, Double) In implProb
      implProbElem = variableElem.AddElement("ImplProb")
      implProbElem.AddAttribute("Date", kvp.Key)
      implProbElem.AddAttribute("Value", kvp.Value)
    Next

    '--Value Type--
    Dim valueType As TechnologyVariable.ValueTypeEnum = CType(reader.GetByte("ValueType"), TechnologyVariable.ValueTypeEnum)
    variableElem.AddElement("ValueType", valueType)

    '--Precision--
    variableElem.AddElement("Precision", reader.GetInt32("Precision"))

    '--Baseline--
    variableElem.AddElement("Baseline", reader.GetDouble("Baseline"))

    '--Variable Ranges--
    Dim ranges As DateRangeMap(Of Tuple(Of Double, Double)) = reader.GetObject("VariableRanges")
    Dim rangeElem As XmlNode
    For Each kvp As KeyValuePair(Of DateRange, Tuple(Of Double, Double)) In ranges
      rangeElem = variableElem.AddElement("VariableRange")
      Me.AddAttribute(rangeElem, "DateRange", kvp.Key)
      rangeElem.AddElement("Lower", kvp.Value.First)
      rangeElem.AddElement("Upper", kvp.Value.Second)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' SOSResource and ModelResource differ only by their wrapper tag. Both put the shared Resource
  ''' element inside it.
  ''' </summary>
  Public Overridable Function WriteSOSResourceData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                   Optional ByVal errLog As Log = Nothing) As Log

    Dim resourceElem As XmlNode = under.AddElement("SOSResource")
    errLog = WriteResourceData(reader, into, resourceElem, errLog)
    Return errLog
  End Function

  Public Overridable Function WriteModelResourceData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                   Optional ByVal errLog As Log = Nothing) As Log

    Dim resourceElem As XmlNode = under.AddElement("ModelResource")
    errLog = WriteResourceData(reader, into, resourceElem, errLog)
    Return errLog
  End Function

  Public Overridable Function WriteResourceData(ByVal reader As IInputArchiveNode, ByVal into As System.Xml.XmlDocument, ByVal under As System.Xml.XmlNode,
                                                Optional ByVal errLog As Log = Nothing) As Log


    ' All of a resource's content comes from WriteResponseFunctionData. No resource-specific
    ' fields are added inside the Resource element.
    Dim resourceElem As XmlNode = under.AddElement("Resource")
    errLog = WriteResponseFunctionData(reader, into, resourceElem, errLog)
    Return errLog
  End Function

#End Region

End Class
