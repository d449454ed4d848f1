' Turns XML elements that describe technology variables, technology options and technology
' suboptions into named entries on an IOutputArchiveNode, as part of the partial XMLSerializer
' class. Each reader finds its element and writes the shared entity data through ReadEntityData.
' It then reads child elements section by section, keeping a default when a node is absent and
' handing errLog to every helper. The variant and shared wrappers first check the node name, write
' a ParentID and then delegate: the model wrappers go to ReadModelTechSuboptData, and the SOS
' variant goes to ReadSOSTechSuboptData, which writes its Variants list before calling
' ReadTechSuboptData. Every method returns errLog, so calls can be chained on one log.
Imports System.Xml
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.XML

Partial Public Class XMLSerializer
  Inherits Common.Serialization.XMLSerializer


  '''' <summary>
  '''' Reads the data from a TechnologyVariable to the writer
  '''' </summary>
  '''' <param name="reader">Top level node</param>
  '''' <param name="writer">Output Place</param>
  '''' <param name="errLog">logBase or descendant to log errors and waarninngs to</param>
  '''' <returns>errLog for concatination</returns>
  Public Overridable Function ReadTechVarData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    ' ValidateLog runs before any lookup because every helper below is handed errLog.
    Logging.UtilFuncs.ValidateLog(errLog)

    '#TechnologyVariable
    Dim teNode As XmlNode = XML.UtilFuncs.FindNode(reader, "TechnologyVariable", errLog, LogCategories.Error)
    ' When there is no TechnologyVariable child, the method returns at once, so nothing is written
    ' to writer, not even the entity data.
    If teNode Is Nothing Then
      Return errLog  'Nothing to process
    End If

    'We need to read the EntityData
    Me.ReadEntityData(teNode, writer, errLog)

#Region "IsSelected"
    ' IsSelected starts as True. The same default is handed to FindNode and ParseBoolean, and a
    ' missing IsSelected element leaves True in place.
    Dim bSelected As Boolean = True
    Dim bSelectedNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "IsSelected", errLog, LogCategories.Error, bSelected)
    If bSelectedNode IsNot Nothing Then bSelected = XML.UtilFuncs.ParseBoolean(bSelectedNode.InnerText, "IsSelected of TechnologyVariable", errLog, LogCategories.Error, bSelected)
    writer.AddBoolean("IsSelected", bSelected)
#End Region


#Region "UsabilityProbs"
    ' FindNodes gets Nothing rather than errLog, so having no UseProb children is not reported
    ' into errLog. Zero nodes still produce an empty SortedList, which is written.
    Dim usabilityProbsNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "UseProb", Nothing, LogCategories.Error)
    ' A SortedList keyed by Date holds the entries in ascending date order whatever their order in
    ' the XML. Its Add throws on a duplicate key, so two UseProb elements with the same Date make
    ' this method throw.
    Dim _usabilityProbs As New SortedList(Of Date, Double)(usabilityProbsNodes.Count)
    For Each upNode As XmlNode In usabilityProbsNodes
      Dim dateAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(upNode, "Date", errLog, LogCategories.Error)
      If dateAttribute Is Nothing Then Continue For

      ' ParseDate gets no default here, and the next line treats Date's default value (midnight, 1
      ' January of year 1) as unusable. Any entry whose date comes out as that value is skipped.
      Dim upDate As Date = XML.UtilFuncs.ParseDate(dateAttribute.Value, "Date of UseProb of TechnologyVariable", errLog, LogCategories.Error)
      If upDate = Nothing Then Continue For

      'Have a value, now need to Parse it
      Dim upValue As Double = 1.0
      ' When the Value attribute is absent, upValue stays 1.0. For example, a UseProb element with
      ' a Date and no Value stores 1.0 for that date.
      Dim valueAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(upNode, "Value", errLog, LogCategories.Error, upValue)
      If valueAttribute IsNot Nothing Then upValue = XML.UtilFuncs.ParseDouble(valueAttribute.Value, "Value of UseProb of TechnologyVariable", errLog, LogCategories.Error, upValue)

      'Now we can add the date value pair to the collection
      _usabilityProbs.Add(upDate, upValue)
    Next
    ' The whole sorted date-to-value collection is written as one object under UsabilityProbs,
    ' even when it is empty.
    writer.AddObject("UsabilityProbs", _usabilityProbs)
#End Region

#Region "ImplementabilityProbs"
    ' ImplProb children go through the same steps as UseProb (skip on missing or default date, 1.0
    ' when Value is absent) into their own SortedList. A duplicate date throws here too.
    Dim implementabilityProbsNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "ImplProb", Nothing, LogCategories.Error)
    Dim _implementabilityProbs As New SortedList(Of Date, Double)(implementabilityProbsNodes.Count)
    For Each ipNode As XmlNode In implementabilityProbsNodes
      Dim dateAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(ipNode, "Date", errLog, LogCategories.Error)
      If dateAttribute Is Nothing Then Continue For

      Dim ipDate As Date = XML.UtilFuncs.ParseDate(dateAttribute.Value, "Date of ImplProb of TechnologyVariable", errLog, LogCategories.Error)
      If ipDate = Nothing Then Continue For

      'Have a value, now need to Parse it
      Dim ipValue As Double = 1.0
      Dim valueAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(ipNode, "Value", errLog, LogCategories.Error, ipValue)
      If valueAttribute IsNot Nothing Then ipValue = XML.UtilFuncs.ParseDouble(valueAttribute.Value, "Value of ImplProb of TechnologyVariable", errLog, LogCategories.Error, ipValue)

      'Now we can add the date value pair to the collection
      _implementabilityProbs.Add(ipDate, ipValue)
    Next
    writer.AddObject("ImplementabilityProbs", _implementabilityProbs)
#End Region

#Region "ValueType"
    ' ValueType defaults to Real when the element is missing.
    Dim _valueType As TechnologyVariable.ValueTypeEnum = TechnologyVariable.ValueTypeEnum.Real
    Dim valTypeNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "ValueType", errLog, LogCategories.Error, _valueType)
    If valTypeNode IsNot Nothing Then _valueType = XML.UtilFuncs.ParseEnum(Of TechnologyVariable.ValueTypeEnum)(valTypeNode.InnerText, "ValueType of TechnologyVariable", errLog, LogCategories.Error, _valueType)
    ' The enum is stored through CType to Byte, so its underlying value has to fit in 0 to 255, or
    ' the conversion overflows.
    writer.AddByte("ValueType", CType(_valueType, Byte))
#End Region

#Region "Precision"
    ' Assigning Nothing to an Integer gives 0, so a missing Precision element writes 0.
    Dim _precision As Integer = Nothing
    Dim precisionNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "Precision", errLog, LogCategories.Error, _precision)
    If precisionNode IsNot Nothing Then _precision = XML.UtilFuncs.ParseInteger(precisionNode.InnerText, "Precision of TechnologyVariable", errLog, LogCategories.Error, _precision)
    writer.AddInt32("Precision", _precision)
#End Region

#Region "Baseline"
    ' Nothing as a Double is 0.0, so Baseline is written as 0.0 when the element is absent.
    Dim _baseline As Double = Nothing
    Dim baselineNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "Baseline", errLog, LogCategories.Error, _baseline)
    If baselineNode IsNot Nothing Then _baseline = XML.UtilFuncs.ParseDouble(baselineNode.InnerText, "Baseline of TechnologyVariable", errLog, LogCategories.Error, _baseline)
    writer.AddDouble("Baseline", _baseline)
#End Region

#Region "Variable Ranges"
    ' A VariableRange is kept only if it has a DateRange attribute and Lower and Upper child
    ' elements that all parse. Any missing or unusable piece drops just that range and leaves the
    ' others.
    Dim variableRangeNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "VariableRange", Nothing, LogCategories.Error)
    Dim _variableRanges As New DateRangeMap(Of Tuple(Of Double, Double))(variableRangeNodes.Count, True)
    For Each rnNode As XmlNode In variableRangeNodes
      Dim dateAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(rnNode, "DateRange", errLog, LogCategories.Error)
      If dateAttribute Is Nothing Then Continue For

      ' ParseDateRange is this class's own member. A Nothing result skips the range.
      Dim nsvDate As DateRange = Me.ParseDateRange(dateAttribute.Value, "DateRange of VariableRange of TechnologyVariable", errLog, LogCategories.Error)
      If nsvDate Is Nothing Then Continue For

      'Now we need to find the Lower Bound Node
      Dim lowerBoundNode As XmlNode = XML.UtilFuncs.FindNode(rnNode, "Lower", errLog, LogCategories.Error)
      If lowerBoundNode Is Nothing Then Continue For

      ' ParseDouble gets no default here, and the code treats a result of Double.MinValue as
      ' unusable. A bound written as exactly Double.MinValue is therefore dropped as well.
      Dim lowerBound As Double = XML.UtilFuncs.ParseDouble(lowerBoundNode.InnerText, "Lower of VariableRange of TechnologyVariable", errLog, LogCategories.Error)
      If lowerBound = Double.MinValue Then Continue For

      'Now we need to find the Upper Bound Node
      Dim upperBoundNode As XmlNode = XML.UtilFuncs.FindNode(rnNode, "Upper", errLog, LogCategories.Error)
      If upperBoundNode Is Nothing Then Continue For

      Dim upperBound As Double = XML.UtilFuncs.ParseDouble(upperBoundNode.InnerText, "Upper of VariableRange of TechnologyVariable", errLog, LogCategories.Error)
      If upperBound = Double.MinValue Then Continue For

      'Now we can add the date value pair to the collection
      _variableRanges.Add(nsvDate, Tuples.UtilFuncs.MakeTuple(lowerBound, upperBound))
    Next

    ' The map is written even when no range survived, so VariableRanges is always present once the
    ' TechnologyVariable node was found.
    writer.AddObject("VariableRanges", _variableRanges)
#End Region

    Return errLog
  End Function

  '''' <summary>
  '''' Reads the data from a TechnologyOption to the writer
  '''' </summary>
  '''' <param name="reader">Top level node</param>
  '''' <param name="writer">Output Place</param>
  '''' <param name="errLog">logBase or descendant to log errors and waarninngs to</param>
  '''' <returns>errLog for concatination</returns>
  Public Overridable Function ReadTechOptData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' ReadTechOptData follows the same pattern as ReadTechVarData but reads only two flags after
    ' the entity data.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    '#TechnologyOption
    Dim teNode As XmlNode = XML.UtilFuncs.FindNode(reader, "TechnologyOption", errLog, LogCategories.Error)
    ' A missing TechnologyOption child ends the read with nothing written.
    If teNode Is Nothing Then
      Return errLog  'Nothing to process
    End If

    'We need to read the EntityData
    Me.ReadEntityData(teNode, writer, errLog)

#Region "IsSingleUpdate"
    ' IsSingleUpdate defaults to False, unlike IsSelected below, which defaults to True.
    Dim bSingleUpdate As Boolean = False
    Dim bSingleUpdateNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "IsSingleUpdate", errLog, Common.Logging.LogCategories.Error, bSingleUpdate)
    If bSingleUpdateNode IsNot Nothing Then bSingleUpdate = XML.UtilFuncs.ParseBoolean(bSingleUpdateNode.InnerText, "IsSingleUpdate of TechnologyOption", errLog, Common.Logging.LogCategories.Error, bSingleUpdate)
    writer.AddBoolean("IsSingleUpdate", bSingleUpdate)
#End Region

#Region "IsSelected"
    Dim bSelected As Boolean = True
    Dim bSelectedNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "IsSelected", errLog, Common.Logging.LogCategories.Error, bSelected)
    If bSelectedNode IsNot Nothing Then bSelected = XML.UtilFuncs.ParseBoolean(bSelectedNode.InnerText, "IsSelected of TechnologyOption", errLog, Common.Logging.LogCategories.Error, bSelected)
    writer.AddBoolean("IsSelected", bSelected)
#End Region

    ' Both flags are always written once the TechnologyOption node exists, using their defaults
    ' when elements are absent.
    Return errLog
  End Function

#Region "Model Technology Suboptions"

  ''' <summary>
  ''' ReadModelTechSuboptVariantData takes the ModelTechnologySuboptionVariant element itself, not
  ''' its parent, unlike the TechnologyVariable and TechnologyOption readers, which search for their
  ''' element below the node they are given.
  ''' </summary>
  Public Overridable Function ReadModelTechSuboptVariantData(ByVal msoNode As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    ' A wrongly named node throws ApplicationError instead of being logged, and the check runs
    ' before ValidateLog. A Nothing msoNode fails on .Name before this check can report.
    If msoNode.Name <> "ModelTechnologySuboptionVariant" Then Throw New ApplicationError("ReadModelTechSuboptVariantData was called with a node named " & msoNode.Name & ".  ReadModelTechSuboptVariantData must only be called with ModelTechnologySuboptionVariant nodes.")

    Logging.UtilFuncs.ValidateLog(errLog)

    'Find the ParentID
    Dim parentIDNode As XmlNode = XML.UtilFuncs.FindNode(msoNode, "ParentID", errLog, LogCategories.Error)
    If parentIDNode Is Nothing Then Return errLog
    ' Guid's Nothing is Guid.Empty, so an empty or unparsed ParentID stops the read with nothing
    ' written at all.
    Dim parentID As Guid = XML.UtilFuncs.ParseGuid(parentIDNode.InnerText, "ParentID of ModelTechnologySuboptionVariant", errLog, LogCategories.Error)
    If parentID = Nothing Then Return errLog
    ' ParentID is written before the suboption lookup, so a missing ModelTechnologySuboption
    ' leaves writer holding only ParentID.
    writer.AddGuid("ParentID", parentID)

    'Find the Model Technology Suboption
    Dim modSubNode As XmlNode = XML.UtilFuncs.FindNode(msoNode, "ModelTechnologySuboption", errLog, Logging.LogCategories.Error)
    If modSubNode Is Nothing Then Return errLog

    ' ReadModelTechSuboptData writes into the same writer, so its entries sit next to ParentID on
    ' one archive node.
    Me.ReadModelTechSuboptData(modSubNode, writer, errLog)

    Return errLog
  End Function

#End Region

#Region "Shared Model Technology Suboptions"

  ''' <summary>
  ''' ReadSharedModelTechSuboptData differs from the variant reader only in the root name it demands
  ''' and the text of its messages. Both end in ReadModelTechSuboptData.
  ''' </summary>
  Public Overridable Function ReadSharedModelTechSuboptData(ByVal msoNode As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    If msoNode.Name <> "SharedModelTechnologySuboption" Then Throw New ApplicationError("ReadSharedModelTechSuboptData was called with a node named " & msoNode.Name & ".  ReadSharedModelTechSuboptData must only be called with SharedModelTechnologySuboption nodes.")

    Logging.UtilFuncs.ValidateLog(errLog)

    'Find the ParentID
    Dim parentIDNode As XmlNode = XML.UtilFuncs.FindNode(msoNode, "ParentID", errLog, LogCategories.Error)
    If parentIDNode Is Nothing Then Return errLog
    ' The same empty-Guid rule applies: ParentID is required and must not be Guid.Empty.
    Dim parentID As Guid = XML.UtilFuncs.ParseGuid(parentIDNode.InnerText, "ParentID of SharedModelTechnologySuboption", errLog, LogCategories.Error)
    If parentID = Nothing Then Return errLog
    writer.AddGuid("ParentID", parentID)

    'Find the Model Technology Suboption
    Dim modSubNode As XmlNode = XML.UtilFuncs.FindNode(msoNode, "ModelTechnologySuboption", errLog, Logging.LogCategories.Error)
    If modSubNode Is Nothing Then Return errLog

    Me.ReadModelTechSuboptData(modSubNode, writer, errLog)

    Return errLog
  End Function

#End Region

#Region "Shared Option Set Technology Suboption"

  ''' <summary>
  ''' ReadSOSTechSuboptVariantData checks the name, requires a non-empty ParentID, then hands the
  ''' SOSTechnologySuboption child to ReadSOSTechSuboptData on the same writer.
  ''' </summary>
  Public Overridable Function ReadSOSTechSuboptVariantData(ByVal ssoNode As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    If ssoNode.Name <> "SOSTechnologySuboptionVariant" Then Throw New ApplicationError("ReadSOSTechSuboptVariantData was called with a node named " & ssoNode.Name & ".  ReadSOSTechSuboptVariantData must only be called with SOSTechnologySuboptionVariant nodes.")

    Logging.UtilFuncs.ValidateLog(errLog)

    'Find the ParentID
    Dim parentIDNode As XmlNode = XML.UtilFuncs.FindNode(ssoNode, "ParentID", errLog, LogCategories.Error)
    If parentIDNode Is Nothing Then Return errLog
    Dim parentID As Guid = XML.UtilFuncs.ParseGuid(parentIDNode.InnerText, "ParentID of SOSTechnologySuboptionVariant", errLog, LogCategories.Error)
    If parentID = Nothing Then Return errLog
    writer.AddGuid("ParentID", parentID)

    'Find the Shared Option Set Technology Suboption
    Dim sosSubNode As XmlNode = XML.UtilFuncs.FindNode(ssoNode, "SOSTechnologySuboption", errLog, Logging.LogCategories.Error)
    ' Without an SOSTechnologySuboption child, only ParentID ends up on writer.
    If sosSubNode Is Nothing Then Return errLog

    Me.ReadSOSTechSuboptData(sosSubNode, writer, errLog)

    Return errLog
  End Function

  Public Overridable Function ReadSOSTechSuboptData(ByVal ssoNode As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    ' This name check also guards direct callers, not just the variant wrapper.
    If ssoNode.Name <> "SOSTechnologySuboption" Then Throw New ApplicationError("ReadSOSTechSuboptData was called with a node named " & ssoNode.Name & ".  ReadSOSTechSuboptData must only be called with SOSTechnologySuboption nodes.")

    Logging.UtilFuncs.ValidateLog(errLog)

#Region "Variant"

    ' Each Variant element's inner text is read as one Guid. Having no Variant elements gives an
    ' empty list, which is still written.
    Dim variantrNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(ssoNode, "Variant", Nothing, LogCategories.Error)
    Dim _newVariants As New List(Of Guid)(variantrNodes.Count)
    For Each variantNode As XmlNode In variantrNodes
      Dim _value As Guid = XML.UtilFuncs.ParseGuid(variantNode.InnerText, "Variant ID of SOSTechnologySuboption", errLog, LogCategories.Error)
      ' Values that come out as Guid.Empty are skipped. Duplicates are kept, because this is a
      ' plain List.
      If _value = Nothing Then Continue For
      _newVariants.Add(_value)
    Next

    ' Variants is written before ReadTechSuboptData adds the entity data and the remaining
    ' sections.
    writer.AddObject("Variants", _newVariants)
#End Region

    ' ssoNode itself is passed on, so ReadTechSuboptData looks for a TechnologySuboption child
    ' below it. If there is none, only Variants is written.
    Me.ReadTechSuboptData(ssoNode, writer, errLog)

    Return errLog
  End Function

#End Region

#Region "Technology Suboption"

  '''' <summary>
  '''' Reads the data from Technology Suboption  to the writer, in the fashion needed for SharedTSO used and generated as a SharedDevSpec, and in the Child Definitions of Shared ok Models which are OldModelStyle
  '''' </summary>
  '''' <param name="reader">Top level node</param>
  '''' <param name="writer">Output Place</param>
  '''' <param name="errLog">logBase or descendant to log errors and waarninngs to</param>
  '''' <returns>errLog for concatination</returns>
  Public Overridable Function ReadTechSuboptData(ByVal reader As XmlNode, ByVal writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
    ' ReadTechSuboptData reads the shared suboption body: IsSelected, two dated probability lists,
    ' several effect and modifier lists, then one child archive node per equation modification.
    Logging.UtilFuncs.ValidateLog(errLog)

    '#TechnologySuboption
    Dim teNode As XmlNode = XML.UtilFuncs.FindNode(reader, "TechnologySuboption", errLog, LogCategories.Error)
    ' A missing TechnologySuboption child returns before anything is written, including entity
    ' data.
    If teNode Is Nothing Then
      Return errLog  'Nothing to process
    End If

    'We need to read the EntityData
    Me.ReadEntityData(teNode, writer, errLog)

#Region "IsSelected"
    ' As in ReadTechVarData, IsSelected defaults to True.
    Dim bSelected As Boolean = True
    Dim bSelectedNode As XmlNode = XML.UtilFuncs.FindNode(teNode, "IsSelected", errLog, LogCategories.Error, bSelected)
    If bSelectedNode IsNot Nothing Then bSelected = XML.UtilFuncs.ParseBoolean(bSelectedNode.InnerText, "IsSelected of TechnologySuboption", errLog, LogCategories.Error, bSelected)
    writer.AddBoolean("IsSelected", bSelected)
#End Region


#Region "UsabilityProbs"
    Dim usabilityProbsNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "UseProb", Nothing, LogCategories.Error)
    ' The rules are the same as for the TechnologyVariable probabilities: ascending dates,
    ' default-date entries skipped, Value defaulting to 1.0, and an exception on a duplicate date.
    Dim _usabilityProbs As New SortedList(Of Date, Double)(usabilityProbsNodes.Count)
    For Each upNode As XmlNode In usabilityProbsNodes
        Dim dateAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(upNode, "Date", errLog, LogCategories.Error)
        If dateAttribute Is Nothing Then Continue For

        Dim upDate As Date = XML.UtilFuncs.ParseDate(dateAttribute.Value, "Date of UseProb of TechnologySuboption", errLog, LogCategories.Error)
        If upDate = Nothing Then Continue For

        'Have a value, now need to Parse it
        Dim upValue As Double = 1.0
        Dim valueAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(upNode, "Value", errLog, LogCategories.Error, upValue)
        If valueAttribute IsNot Nothing Then upValue = XML.UtilFuncs.ParseDouble(valueAttribute.Value, "Value of UseProb of TechnologySuboption", errLog, LogCategories.Error, upValue)

      'Now we can add the date value pair to the collection
      _usabilityProbs.Add(upDate, upValue)
    Next
    writer.AddObject("UsabilityProbs", _usabilityProbs)
#End Region

#Region "ImplementabilityProbs"
    Dim implementabilityProbsNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "ImplProb", Nothing, LogCategories.Error)
    ' ImplProb entries follow the same rules as UseProb, collected in a separate sorted list.
    Dim _implementabilityProbs As New SortedList(Of Date, Double)(implementabilityProbsNodes.Count)
    For Each ipNode As XmlNode In implementabilityProbsNodes
        Dim dateAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(ipNode, "Date", errLog, LogCategories.Error)
        If dateAttribute Is Nothing Then Continue For

        Dim ipDate As Date = XML.UtilFuncs.ParseDate(dateAttribute.Value, "Date of ImplProb of TechnologySuboption", errLog, LogCategories.Error)
        If ipDate = Nothing Then Continue For

        'Have a value, now need to Parse it
        Dim ipValue As Double = 1.0
        Dim valueAttribute As XmlAttribute = XML.UtilFuncs.FindAttribute(ipNode, "Value", errLog, LogCategories.Error, ipValue)
        If valueAttribute IsNot Nothing Then ipValue = XML.UtilFuncs.ParseDouble(valueAttribute.Value, "Value of ImplProb of TechnologySuboption", errLog, LogCategories.Error, ipValue)

      'Now we can add the date value pair to the collection
      _implementabilityProbs.Add(ipDate, ipValue)
    Next
    writer.AddObject("ImplementabilityProbs", _implementabilityProbs)
#End Region


#Region "Constraint Effect"

    ' Each ConstraintEffect node goes whole to ReadDblMatrixData, which builds one tuple of a
    ' Guid, three Doubles and three nested date-keyed dictionaries. A Nothing result drops that
    ' node only.
    Dim constraintNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "ConstraintEffect", Nothing, LogCategories.Error)
    Dim _newConstraintEffects As New List(Of Tuple(Of Guid, Double, Double, Double _
                                                 , IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)) _
                                                 , IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)) _
                                                 , IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))))(constraintNodes.Count)
    For Each ctNode As XmlNode In constraintNodes
      Dim newCtValues = Me.ReadDblMatrixData(ctNode, "ConstraintEffect", errLog)
      If newCtValues IsNot Nothing Then _newConstraintEffects.Add(newCtValues)
    Next

    writer.AddObject("ConstraintEffects", _newConstraintEffects)
#End Region

#Region "Complexity Downtime Mod"

    Dim downtimeModNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "CompDowntimeMod", Nothing, LogCategories.Error)
    ' The CompDowntimeMod, CompFailRateMod and FuncMOPMod sections all share the ReadDblModData
    ' tuple shape: a Guid, two Doubles and a date-to-value dictionary.
    Dim _newDowntimeMods As New List(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double)))(downtimeModNodes.Count)
    For Each dtNode As XmlNode In downtimeModNodes
      ' The element name goes along with the node so that ReadDblModData can label its messages.
      ' Nodes it returns Nothing for are left out.
      Dim newDTValues = Me.ReadDblModData(dtNode, "CompDowntimeMod", errLog)
      If newDTValues IsNot Nothing Then _newDowntimeMods.Add(newDTValues)
    Next

    writer.AddObject("CompDowntimeMods", _newDowntimeMods)
#End Region

#Region "Complexity Fail Rate Mod"

    Dim failRateModNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "CompFailRateMod", Nothing, LogCategories.Error)
    Dim _newFailRateMods As New List(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double)))(failRateModNodes.Count)
    For Each frNode As XmlNode In failRateModNodes
      ' The same per-node rule applies to CompFailRateMod: a Nothing result from ReadDblModData
      ' skips that node, and the list is written even when empty.
      Dim newFRValues = Me.ReadDblModData(frNode, "CompFailRateMod", errLog)
      If newFRValues IsNot Nothing Then _newFailRateMods.Add(newFRValues)
    Next

    writer.AddObject("CompFailRateMods", _newFailRateMods)
#End Region

#Region "Function-Based MOP Mod"

    Dim funcMOPModNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "FuncMOPMod", Nothing, LogCategories.Error)
    Dim _newFuncMOPMods As New List(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double)))(funcMOPModNodes.Count)
    For Each fmNode As XmlNode In funcMOPModNodes
      ' FuncMOPMod nodes are read the same way into their own list under FuncMOPMods.
      Dim newFMValues = Me.ReadDblModData(fmNode, "FuncMOPMod", errLog)
      If newFMValues IsNot Nothing Then _newFuncMOPMods.Add(newFMValues)
    Next

    writer.AddObject("FuncMOPMods", _newFuncMOPMods)
#End Region

#Region "Resource Effect"
    Dim resEffNodes As IReadOnlyCollection(Of XmlNode) _
      = XML.UtilFuncs.FindNodes(teNode, "ResourceEffect", Nothing, LogCategories.Error)
    ' ReadDblMapData returns a Guid, a Double and a dictionary from Date to date-range maps of
    ' Doubles. Nothing results are skipped.
    Dim _newResourceEffects As New List(Of Tuple(Of Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double))))(resEffNodes.Count)
    For Each reNode As XmlNode In resEffNodes
      Dim newREValues = Me.ReadDblMapData(reNode, "ResourceEffect", errLog)
      If newREValues IsNot Nothing Then _newResourceEffects.Add(newREValues)
    Next

    writer.AddObject("ResourceEffects", _newResourceEffects)
#End Region

#Region "Equation Modifications"
    ' Unlike the sections above, equation modifications are not gathered into one object. When
    ' there are no EquationModification elements, no entry is written for them at all.
    Dim eqModNodes As IReadOnlyCollection(Of XmlNode) = XML.UtilFuncs.FindNodes(teNode, "EquationModification", Nothing, LogCategories.Error)
    'Add a Place Holder for each node and supply that to the Child Element's Read
    For Each eqModNode As XmlNode In eqModNodes
      ' A child archive node is created for each element before ReadEqModData runs, so the child
      ' exists whatever ReadEqModData then writes into it.
      Dim eqModElement As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(EquationModification), "EquationModification")
      'Now we can make the call to the child read
      Me.ReadEqModData(eqModNode, eqModElement, errLog)
    Next
#End Region


    ' errLog comes back to the caller after all sections, however many entries were skipped along
    ' the way.
    Return errLog
  End Function

#End Region

End Class
