' Reads XML nodes for equation modifications, numeric modification effects, model technology
' suboptions and suboption dependencies. There are two kinds of reader. Some write parsed values
' into an IOutputArchiveNode and return the error log. Others return a tuple of parsed values, or
' Nothing when the entity ID cannot be read. Lookup and parse helpers receive errLog and usually a
' fallback value, so a missing or malformed element leaves its default in place instead of
' stopping the read. The dependency readers first set the writer's concrete entity type, then call
' ReadSuboptDepData, which writes the target suboption, adds one child node per term and finally
' reads the Dependency response function.
Imports Common
Imports Common.Collections
Imports Common.Tuples
Imports Common.Logging
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.XML
Imports Common.XML.UtilFuncs

Partial Public Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

#Region "Modification Readers"

    ''' <summary>
    ''' Writes the shared entity fields and then the five equation modification fields into writer.
    ''' Every key is written even when its element is absent, using the defaults set below.
    ''' </summary>
    Public Overridable Function ReadEqModData(eqmNode As System.Xml.XmlNode, writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log

        ' The node name is checked before anything is read. A wrong node is a caller error, so it
        ' throws instead of being logged.
        If eqmNode.Name <> "EquationModification" Then Throw New ApplicationError(
            "ReadEqModData was called with a node named " & eqmNode.Name & ".  ReadEqModData must only be " &
            "called with EquationModification nodes.")

        ' Runs before errLog is handed to any helper, since errLog defaults to Nothing.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' The shared entity fields go into the same writer ahead of the modification-specific
        ' keys.
        ReadEntityData(eqmNode, writer, errLog)

        'ModelEquationModification specifies the modification to be performed on a ModelFunction, Cutset,
        'or term of a Cutset.
        'Load Operation
        Dim operation As EquationModification.OperationType = EquationModification.OperationType.Add
        ' Operation starts as Add. If the Operation element is absent, Add is what gets written.
        Dim opNode As System.Xml.XmlNode = FindNode(eqmNode, "Operation", errLog, LogCategories.Error,
                                                    operation)
        If opNode IsNot Nothing Then operation = ParseEnum(Of EquationModification.OperationType)(
            opNode.InnerText, "Operation of EquationModification", errLog, LogCategories.Error, operation)
        ' The operation is stored as an SByte, so its enum value has to fit in the range -128 to
        ' 127.
        writer.AddSByte("Operation", operation)

        'Load Quantity
        Dim quantity As Integer = 1
        ' Quantity starts at 1 and stays at 1 when no Quantity element exists.
        Dim quanNode As System.Xml.XmlNode = FindNode(eqmNode, "Quantity", errLog, LogCategories.Error, quantity)
        If quanNode IsNot Nothing _
            Then quantity = ParseInteger(quanNode.InnerText, "Quantity of EquationModification", errLog,
                                         LogCategories.Error, quantity)
        writer.AddInt32("Quantity", quantity)

        'FunctionID
        Dim funcID As Guid = Guid.Empty
        ' The three target IDs below all start as Guid.Empty. Any of them whose element is absent
        ' is written as Guid.Empty.
        Dim funcNode As System.Xml.XmlNode = FindNode(eqmNode, "FunctionID", errLog, LogCategories.Error, funcID)
        If funcNode IsNot Nothing _
            Then funcID = ParseGuid(funcNode.InnerText, "FunctionID of EquationModification", errLog,
                                    LogCategories.Error, funcID)
        writer.AddGuid("FunctionID", funcID)

        'CutsetID
        Dim cutID As Guid = Guid.Empty
        ' Same pattern as FunctionID, for the cutset targeted by the modification.
        Dim cutNode As System.Xml.XmlNode = FindNode(eqmNode, "CutsetID", errLog, LogCategories.Error, cutID)
        If cutNode IsNot Nothing _
            Then cutID = ParseGuid(cutNode.InnerText, "CutsetID of EquationModification", errLog,
                                   LogCategories.Error, cutID)
        writer.AddGuid("CutsetID", cutID)

        'TermID
        Dim termID As Guid = Guid.Empty
        ' Same pattern again, for the term within the cutset.
        Dim termNode As System.Xml.XmlNode = FindNode(eqmNode, "TermID", errLog, LogCategories.Error, termID)
        If termNode IsNot Nothing _
            Then termID = ParseGuid(termNode.InnerText, "TermID of EquationModification", errLog,
                                    LogCategories.Error, termID)
        writer.AddGuid("TermID", termID)

        Return errLog

    End Function

    ''' <summary>
    ''' Returns a tuple: First is the entity ID, Second is the default effect, and Third maps each
    ''' implementation date to a DateRangeMap of effect values. Under the Effects element, each
    ''' ImplDate child carries a Value attribute holding the date, and each of its Value children
    ''' carries a DateRange attribute with the number as inner text. Returns Nothing when no usable
    ''' entity ID exists.
    ''' </summary>
    Public Overridable Function ReadDblMapData(modNode As System.Xml.XmlNode, elemTag As String,
                                               Optional ByVal errLog As Log = Nothing
        ) As Tuple(Of System.Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double)))

        Dim entIDAttr As System.Xml.XmlAttribute = FindAttribute(modNode, "EntityID", errLog, LogCategories.Error)
        ' Without an EntityID attribute there is nothing to key the data on, so no tuple is built.
        If entIDAttr Is Nothing Then Return Nothing

        Dim entID As System.Guid = ParseGuid(entIDAttr.Value, "EntityID of " & elemTag, errLog, LogCategories.Error)
        ' A parsed ID equal to Guid.Empty is treated as unusable, and the whole node is dropped.
        If entID = Guid.Empty Then Return Nothing

        ' This is the tuple type from Common.Tuples, whose items are set one by one through First,
        ' Second and Third.
        Dim modData As New Tuple(Of System.Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double)))
        modData.First = entID

        'Load the default effect
        modData.Second = 0.0
        ' DefaultEffect falls back to 0.0 when the element is missing.
        Dim defEffectNode As System.Xml.XmlNode = FindNode(modNode, "DefaultEffect", errLog, LogCategories.Error,
                                                           modData.Second)
        If defEffectNode IsNot Nothing Then modData.Second = ParseDouble(defEffectNode.InnerText,
                                                                         "DefaultEffect of " & elemTag, errLog,
                                                                         LogCategories.Error, modData.Second)

        'load the effects
        'First get the date nodes
        Dim effectsNode As System.Xml.XmlNode = FindNode(modNode, "Effects", , LogCategories.Error)
        ' These ImplDate nodes are looked up under the Effects element, not directly under
        ' modNode.
        Dim dateNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(effectsNode, "ImplDate", ,
                                                                                LogCategories.Error)
        ' The dictionary is sized to the number of ImplDate nodes. Skipped dates leave that
        ' capacity unused.
        Dim effects As New Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double))(dateNodes.Count)
        ' The dictionary is attached to the tuple before it is filled, so the tuple sees every
        ' entry added in the loop.
        modData.Third = effects

        ' An implementation date is skipped if its Value attribute is missing or its date is
        ' Date.MinValue, which is taken to mean the parse failed.
        For Each dateNode As System.Xml.XmlNode In dateNodes

            'first get the date
            Dim daValue As System.Xml.XmlAttribute = FindAttribute(dateNode, "Value", errLog, LogCategories.Error)
            If daValue Is Nothing Then Continue For 'go to the next effect

            Dim day As Date = ParseDate(daValue.Value, "Implementation Date of " & elemTag, errLog,
                                        LogCategories.Error)
            ' Date.MinValue is the failure marker checked here, so a file that really holds that
            ' date also loses the entry.
            If day = Date.MinValue Then Continue For

            'then get the value nodes at that date and load them
            Dim valueNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(dateNode, "Value", errLog,
                                                                                     LogCategories.Error)
            ' A date with no Value children is left out entirely rather than stored with an empty
            ' map.
            If valueNodes.Count = 0 Then Continue For

            ' The map is built per implementation date and sized to its count of value nodes.
            Dim valMap As New DateRangeMap(Of Double)(valueNodes.Count, True)
            For Each valNode As System.Xml.XmlNode In valueNodes

                'First load the date range
                Dim rangeAttr As System.Xml.XmlAttribute = FindAttribute(valNode, "DateRange", errLog,
                                                                         LogCategories.Error)
                ' A value without a DateRange attribute cannot be placed in the map, so only that
                ' value is skipped.
                If rangeAttr Is Nothing Then Continue For

                ' ParseDateRange returning Nothing marks an unreadable range, and that value is
                ' skipped.
                Dim dr As DateRange = ParseDateRange(rangeAttr.Value, "DateRange of Effect of " & elemTag, errLog,
                                                     LogCategories.Error)
                If dr Is Nothing Then Continue For

                'next load the value
                Dim effect As Double = ParseDouble(valNode.InnerText,
                                                   "Value of Effect of " & elemTag & " in range " & ToString(dr),
                                                   errLog, LogCategories.Error, 0.0)

                'add the data to the mapping
                valMap.Add(dr, effect)

            Next
            ' The map is added even if every value inside it was skipped, in which case it is
            ' empty.
            effects.Add(day, valMap)

        Next

        ' On success First is always a non-empty ID and Third is never Nothing, though it may hold
        ' no entries.
        Return modData

    End Function

    ''' <summary>
    ''' Returns a seven-item tuple. First is the entity ID. Second, Third and Fourth are the default
    ''' implementation, sustainment and salvage effects. Fifth, Sixth and Seventh are matrix maps
    ''' read by ReadMatrixMap from the ImplementationEffects, SustainmentEffects and SalvageEffects
    ''' elements. Returns Nothing when the EntityID attribute is missing or parses to Guid.Empty.
    ''' </summary>
    Public Overridable Function ReadDblMatrixData(
        modNode As System.Xml.XmlNode, elemTag As String, Optional ByVal errLog As Log = Nothing
        ) As Tuple(Of Guid, Double, Double, Double,
                         IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                         IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                         IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)))

        'Guid of the model entity being modified
        Dim entIDAttr As System.Xml.XmlAttribute = FindAttribute(modNode, "EntityID", errLog, LogCategories.Error)
        ' No entity ID attribute means no tuple at all, not a tuple with empty data.
        If entIDAttr Is Nothing Then Return Nothing

        Dim entID As Guid = ParseGuid(entIDAttr.Value, "EntityID of " & elemTag, errLog, LogCategories.Error)
        ' Guid.Empty is rejected in the same way as in ReadDblMapData.
        If entID = Guid.Empty Then Return Nothing

        ' The generic arguments here must match the declared return type exactly, item for item.
        Dim modData As New Tuple(Of Guid, Double, Double, Double,
                                        IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                        IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                        IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)))()
        modData.First = entID

        'Get the default implementation effect
        modData.Second = 0.0
        ' Each of the three default effects falls back to 0.0 when its element is absent.
        Dim defEffectNode As System.Xml.XmlNode = FindNode(modNode, "DefaultImplEffect", errLog, LogCategories.Error,
                                                           modData.Second)
        If defEffectNode IsNot Nothing Then modData.Second = ParseDouble(defEffectNode.InnerText,
                                                                         "DefaultImplEffect of " & elemTag, errLog,
                                                                         LogCategories.Error, modData.Second)

        'Get the default sustainment effect
        modData.Third = 0.0
        ' The sustainment default is read the same way as the implementation default, into Third.
        Dim defEffectNode2 As System.Xml.XmlNode = FindNode(modNode, "DefaultSustEffect",
                                                            errLog, LogCategories.Error,
                                                            modData.Third)
        If defEffectNode2 IsNot Nothing Then modData.Third = ParseDouble(defEffectNode2.InnerText,
                                                                         "DefaultSustEffect of " & elemTag,
                                                                         errLog,
                                                                         LogCategories.Error, modData.Third)

        'Get the default salvage effect
        modData.Fourth = 0.0
        ' The salvage default goes into Fourth.
        Dim defEffectNode3 As System.Xml.XmlNode = FindNode(modNode, "DefaultSalvEffect",
                                                            errLog, LogCategories.Error,
                                                            modData.Fourth)
        If defEffectNode3 IsNot Nothing Then modData.Fourth = ParseDouble(defEffectNode3.InnerText,
                                                                          "DefaultSalvEffect of " & elemTag,
                                                                          errLog,
                                                                          LogCategories.Error, modData.Fourth)

        'Get the implementation effects
        modData.Fifth = ReadMatrixMap(modNode, "ImplementationEffects", errLog)

        'Get the sustainment effects
        modData.Sixth = ReadMatrixMap(modNode, "SustainmentEffects", errLog)

        'Get the salvage effects
        modData.Seventh = ReadMatrixMap(modNode, "SalvageEffects", errLog)

        'Return
        Return modData

    End Function

    ''' <summary>
    ''' Builds a two-level map from the child element named elemTag: each implementation date maps
    ''' to a dictionary of use dates and values. elemTag is used both as the element name to find
    ''' and as the label in log messages. Returns Nothing when the element is absent, so the
    ''' matching items in ReadDblMatrixData can be Nothing as well as empty.
    ''' </summary>
    Public Overridable Function ReadMatrixMap(
        modNode As System.Xml.XmlNode, elemTag As String, Optional ByVal errLog As Log = Nothing
        ) As IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))

        'get the element node
        Dim effectsNode As System.Xml.XmlNode = FindNode(modNode, elemTag, , LogCategories.Error)
        ' Missing element gives Nothing instead of an empty dictionary; callers need to handle
        ' both.
        If effectsNode Is Nothing Then Return Nothing

        'get the implementation date nodes
        Dim implDateNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(effectsNode, "ImplDate", ,
                                                                                    LogCategories.Error)
        ' The outer dictionary is sized to the number of ImplDate nodes.
        Dim effectors As New Dictionary(Of Date, IReadOnlyDictionary(Of Date, Double))(implDateNodes.Count)
        ' Each ImplDate node needs a Value attribute holding a parseable date. Otherwise it is
        ' skipped.
        For Each implDateNode As System.Xml.XmlNode In implDateNodes

            'parse the implementation date
            Dim implAttr As System.Xml.XmlAttribute = FindAttribute(implDateNode, "Value", errLog,
                                                                    LogCategories.Error)
            ' A missing attribute skips only this implementation date, not the whole map.
            If implAttr Is Nothing Then Continue For
            Dim implDate As Date = ParseDate(implAttr.Value, "ImplDate Value of " & elemTag, errLog,
                                             LogCategories.Error)
            ' Date.MinValue is treated as a failed parse, as in the other readers.
            If implDate = Date.MinValue Then Continue For

            'get the use date nodes
            Dim useDateNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(implDateNode, "Value", errLog,
                                                                                       LogCategories.Error)
            ' An implementation date with no Value children is omitted instead of being stored
            ' empty.
            If useDateNodes.Count = 0 Then Continue For

            'get the data
            Dim effectData As New Dictionary(Of Date, Double)(useDateNodes.Count)
            ' Each Value child supplies a UseDate attribute and a numeric inner text.
            For Each useDateNode As System.Xml.XmlNode In useDateNodes

                'parse the use date
                Dim useAttr As System.Xml.XmlAttribute = FindAttribute(useDateNode, "UseDate", errLog,
                                                                       LogCategories.Error)
                ' A use entry without a UseDate attribute is dropped.
                If useAttr Is Nothing Then Continue For
                Dim useDate As Date = ParseDate(useAttr.Value, "UseDate of " & elemTag, errLog, LogCategories.Error)
                ' An unparseable use date also drops only this entry.
                If useDate = Date.MinValue Then Continue For

                'parse the value
                Dim val As Double = ParseDouble(useDateNode.InnerText, "Value of " & elemTag & " at " & GetFormat(useDate),
                                                errLog,
                                                LogCategories.Error, 0.0)
                ' Stores the value under its use date. The value falls back to 0.0 when its inner
                ' text fails to parse.
                effectData.Add(useDate, val)

            Next

            'add the data
            effectors.Add(implDate, effectData)

        Next

        ' The result can be an empty dictionary when every implementation date was skipped.
        Return effectors

    End Function


    ''' <summary>
    ''' Returns a tuple: First is the entity ID, Second is the static effect, Third is the default
    ''' dynamic effect, and Fourth maps dates to dynamic effect values. DynamicEffect nodes are read
    ''' directly under modNode, with no wrapper element. Returns Nothing when the EntityID attribute
    ''' is missing or parses to Guid.Empty.
    ''' </summary>
    Public Overridable Function ReadDblModData(modNode As System.Xml.XmlNode, elemTag As String,
                                               Optional ByVal errLog As Log = Nothing
        ) As Tuple(Of System.Guid, Double, Double, IReadOnlyDictionary(Of Date, Double))

        'Guid of the fails entity being modified
        Dim entIDAttr As System.Xml.XmlAttribute = FindAttribute(modNode, "EntityID", errLog, LogCategories.Error)
        ' No entity ID attribute means the caller gets Nothing.
        If entIDAttr Is Nothing Then Return Nothing

        Dim entID As System.Guid = ParseGuid(entIDAttr.Value, "EntityID of " & elemTag, errLog, LogCategories.Error)
        ' An empty GUID is rejected in the same way as in the other tuple readers.
        If entID = Guid.Empty Then Return Nothing

        ' The tuple's items are filled in one at a time below.
        Dim modData As New Tuple(Of System.Guid, Double, Double, IReadOnlyDictionary(Of Date, Double))()
        modData.First = entID

        'Load the static effect
        modData.Second = 0.0
        ' StaticEffect falls back to 0.0 when the element is absent.
        Dim effectNode As System.Xml.XmlNode = FindNode(modNode, "StaticEffect", errLog, LogCategories.Error,
                                                        modData.Second)
        If effectNode IsNot Nothing Then modData.Second = ParseDouble(effectNode.InnerText, "StaticEffect of " & elemTag,
                                                                      errLog,
                                                                      LogCategories.Error, modData.Second)

        'load the default dynamic effect
        modData.Third = 0.0
        ' DefaultDynamicEffect also falls back to 0.0.
        Dim defEffectNode As System.Xml.XmlNode = FindNode(modNode, "DefaultDynamicEffect", errLog,
                                                           LogCategories.Error,
                                                           modData.Third)
        If defEffectNode IsNot Nothing Then modData.Third = ParseDouble(defEffectNode.InnerText,
                                                                        "DefaultDynamicEffect of " & elemTag,
                                                                        errLog,
                                                                        LogCategories.Error, modData.Third)

        'load the dynamic effects
        Dim dateNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(modNode, "DynamicEffect", ,
                                                                                LogCategories.Error)
        ' The dictionary is sized to the number of DynamicEffect nodes and attached to the tuple
        ' before it is filled.
        Dim effects As New Dictionary(Of Date, Double)(dateNodes.Count)
        modData.Fourth = effects
        ' Each DynamicEffect node needs a Date attribute. Its inner text is the value, which falls
        ' back to 0.0 when it fails to parse.
        For Each dateNode As System.Xml.XmlNode In dateNodes

            'parse the date
            Dim datAttr As System.Xml.XmlAttribute = FindAttribute(dateNode, "Date", errLog, LogCategories.Error)
            ' A missing Date attribute skips only this dynamic effect.
            If datAttr Is Nothing Then Continue For

            Dim dynDate As Date = ParseDate(datAttr.Value, "Date of DynamicEffect of " & elemTag, errLog,
                                            LogCategories.Error)
            ' Date.MinValue is treated as a failed date parse, and the entry is skipped.
            If dynDate = Date.MinValue Then Continue For

            'parse the value
            Dim effect As Double = ParseDouble(dateNode.InnerText, "Value of DynamicEffect of " & elemTag & " at " &
                                                                   GetFormat(dynDate), errLog, LogCategories.Error,
                                               0.0)

            'add the dynamic effect
            effects.Add(dynDate, effect)

        Next

        ' On success Fourth is never Nothing, though it can be empty.
        Return modData

    End Function

#End Region

#Region "ModelTechnologySuboption Readers"

    ''' <summary>
    ''' Writes the Variants list of GUIDs first and then the shared technology suboption fields
    ''' through ReadTechSuboptData, all into the same writer.
    ''' </summary>
    Public Overridable Function ReadModelTechSuboptData(msoNode As System.Xml.XmlNode, writer As IOutputArchiveNode,
                                                        Optional ByVal errLog As Common.Logging.Log = Nothing) As Log

        ' A wrong node name is a caller error and throws before anything is written.
        If msoNode.Name <> "ModelTechnologySuboption" Then Throw New ApplicationError(
            "ReadModelTechSuboptData was called with a node named " & msoNode.Name & ".  ReadModelTechSuboptData " &
            "must only be called with ModelTechnologySuboption nodes.")

        ' The log is validated before it is passed to ParseGuid below.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each Variant child holds one GUID as its inner text.
        Dim variNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(msoNode, "Variant", , LogCategories.Error)
        Dim cores As New List(Of Guid)(variNodes.Count)
        For Each coreNode As System.Xml.XmlNode In variNodes

            Dim coreID As Guid = ParseGuid(coreNode.InnerText, "Variant ID of ModelTechnologySuboption", errLog,
                                           LogCategories.Error)
            ' Empty GUIDs are left out of the list rather than stored.
            If coreID = Guid.Empty Then Continue For

            cores.Add(coreID)

        Next

        ' The Variants key is written even when the list is empty.
        writer.AddObject("Variants", cores)

        ' The shared suboption fields are read after Variants, from the same msoNode.
        ReadTechSuboptData(msoNode, writer, errLog)

        Return errLog

    End Function

#End Region

#Region "Suboption Dependency Readers"

    ''' <summary>
    ''' The Type attribute picks the concrete entity type: Necessitation or Obviation SOS suboption
    ''' dependency. The shared dependency data is read only after that type is set. A missing or
    ''' unrecognised Type returns early, leaving the writer with no dependency data.
    ''' </summary>
    Public Overridable Function ReadSOSSuboptionDependencyData(
        sodNode As System.Xml.XmlNode, writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing
        ) As Log

        ' A wrong node name throws. Every other problem in this method is logged instead.
        If sodNode.Name <> "SOSSuboptionDependency" Then Throw New ApplicationError(
            "ReadSOSSuboptionDependencyData was called with a node named " & sodNode.Name & ".  " &
            "ReadSOSSuboptionDependencyData must only be called with SOSSuboptionDependency nodes.")

        ' The log must be ready before it is passed to FindAttribute below.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'load the entity type
        'start with the type
        Dim typeAttr As System.Xml.XmlAttribute = FindAttribute(sodNode, "Type", errLog, LogCategories.Error)
        ' A missing Type attribute ends the read.
        If typeAttr Is Nothing Then Return errLog
        ' The writer's entity type is set before any data is written, so the data belongs to the
        ' chosen concrete type.
        If typeAttr.Value = "Necessitation" Then
            writer.EntityType = GetType(NecessitationSOSSuboptionDependency)
        ElseIf typeAttr.Value = "Obviation" Then
            writer.EntityType = GetType(ObviationSOSSuboptionDependency)
        Else
            ' An unrecognised Type value is logged as an error, and nothing more is read from the
            ' node.
            errLog.AddEntry(LogCategories.Error,
                            "Unknown suboption dependency type (""" & typeAttr.Value & """ encountered in SOS " &
                            "Suboption Dependency node.  ""Acceptable values are ""Necessitation"" " &
                            "and ""Obviation""."
            )
            Return errLog
        End If
        ' ReadSuboptDepData is shared with the model dependency reader below. Only the entity type
        ' set above differs between the two.
        ReadSuboptDepData(sodNode, writer, errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Same flow as ReadSOSSuboptionDependencyData, but Type selects the Necessitation or Obviation
    ''' model suboption dependency types.
    ''' </summary>
    Public Overridable Function ReadModelSuboptionDependencyData(
        sodNode As System.Xml.XmlNode, writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing
        ) As Log

        ' A wrong node name throws before anything is logged or written.
        If sodNode.Name <> "ModelSuboptionDependency" Then Throw New ApplicationError(
            "ReadModelSuboptionDependencyData was called with a node named " & sodNode.Name & ".  " &
            "ReadModelSuboptionDependencyData must only be called with ModelSuboptionDependency nodes.")

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Load the specific entity type
        'start with the type
        Dim typeAttr As System.Xml.XmlAttribute = FindAttribute(sodNode, "Type", errLog, LogCategories.Error)
        ' Without a Type attribute no entity type is set and nothing is read.
        If typeAttr Is Nothing Then Return errLog
        If typeAttr.Value = "Necessitation" Then
            writer.EntityType = GetType(NecessitationModelSuboptionDependency)
        ElseIf typeAttr.Value = "Obviation" Then
            writer.EntityType = GetType(ObviationModelSuboptionDependency)
        Else
            ' Unknown Type values are logged, and the method returns without reading the
            ' dependency.
            errLog.AddEntry(LogCategories.Error,
                            "Unknown suboption dependency type (""" & typeAttr.Value & """ encountered in Model " &
                            "Suboption Dependency node.  ""Acceptable values are ""Necessitation"" " &
                            "and ""Obviation""."
            )
            Return errLog
        End If
        ' Runs only after an entity type has been assigned above.
        ReadSuboptDepData(sodNode, writer, errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Steps into the SuboptionDependency child and writes, in order: the target suboption ID, one
    ''' child node per term, then the dependency function. If the child is missing, nothing is
    ''' written.
    ''' </summary>
    Public Overridable Function ReadSuboptDepData(
        sodNode As System.Xml.XmlNode, writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'reduce to the suboption dependency node
        sodNode = FindNode(sodNode, "SuboptionDependency", errLog, LogCategories.Error)
        If sodNode Is Nothing Then Return errLog

        'load the suboption id
        Dim suboptID As Guid = Guid.Empty
        ' TargetSuboptID starts as Guid.Empty and is written even when its element is absent.
        Dim optNode As System.Xml.XmlNode = FindNode(sodNode, "TargetSuboptID", errLog, LogCategories.Error,
                                                     suboptID)
        If optNode IsNot Nothing Then suboptID = ParseGuid(optNode.InnerText,
                                                           "TargetSuboptID of SuboptionDependency", errLog,
                                                           LogCategories.Error, suboptID)
        writer.AddGuid("TargetSuboptID", suboptID)

        'load the terms
        Dim termNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(sodNode, "SuboptionDependencyTerm", ,
                                                                                LogCategories.Error)
        ' Each term gets its own child writer of type SuboptionDependencyTerm, keeping term fields
        ' apart from the parent's keys.
        For Each termNode As System.Xml.XmlNode In termNodes
            Dim termWriter As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SuboptionDependencyTerm),
                                                                            "SuboptionDependencyTerm")
            ' The term reader checks the node name and throws on a mismatch. Only
            ' SuboptionDependencyTerm nodes reach it here, because FindNodes is called with that
            ' name.
            ReadSuboptDepTermData(termNode, termWriter, errLog)
        Next

        'Load in the dependency function
        ReadDependencyData(sodNode, writer, errLog)

        'Return
        Return errLog

    End Function

    ''' <summary>
    ''' Finds the Dependency child of the given node and reads it as a response function into the
    ''' same writer. Called from ReadSuboptDepData, the given node is the SuboptionDependency child.
    ''' </summary>
    Public Overridable Function ReadDependencyData(
        reader As System.Xml.XmlNode, writer As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Reduce the node to that of the dependency function
        Dim depNode As System.Xml.XmlNode = FindNode(reader, "Dependency", errLog, LogCategories.Error)
        ' A missing Dependency element leaves the writer without response function data.
        If depNode Is Nothing Then Return errLog

        'Load the dependency function
        Return ReadResponseFunctionData(depNode, writer, errLog)

    End Function

    ''' <summary>
    ''' Writes the shared entity fields and then the SuboptionIDs list for a single dependency term.
    ''' </summary>
    Public Overridable Function ReadSuboptDepTermData(
        reader As System.Xml.XmlNode, writer As IOutputArchiveNode,
        Optional ByVal errLog As Log = Nothing
        ) As Log

        ' The name check throws before any data is written.
        If reader.Name <> "SuboptionDependencyTerm" Then Throw New ApplicationError(
            "ReadSuboptDepTermData was called with a node named " & reader.Name & ".  " &
            "ReadSuboptDepTermData must only be called with SuboptionDependencyTerm nodes.")

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Entity fields come before the SuboptionIDs key in the writer.
        ReadEntityData(reader, writer, errLog)

        'Load the suboptionIDs
        Dim subOptNodes As IReadOnlyCollection(Of System.Xml.XmlNode) = FindNodes(reader, "SuboptionID", ,
                                                                                  LogCategories.Error)
        Dim subOptIDs As New List(Of Guid)(subOptNodes.Count)
        For Each subOptNode As System.Xml.XmlNode In subOptNodes

            ' Each SuboptionID child holds one GUID as its inner text.
            Dim subID As Guid = ParseGuid(subOptNode.InnerText, "SuboptionID of SuboptionDependencyTerm", errLog,
                                          LogCategories.Error)
            ' Empty GUIDs are dropped from the list.
            If subID = Guid.Empty Then Continue For

            subOptIDs.Add(subID)

        Next
        ' The SuboptionIDs key is written even when no IDs survived.
        writer.AddObject("SuboptionIDs", subOptIDs)

        'Return
        Return errLog

    End Function

#End Region

End Class
