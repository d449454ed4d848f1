Imports System.Collections.ObjectModel
Imports System.Xml
Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports Common.XML
Imports DRANONO.IO
Imports Common.Exceptions
Imports System.Exception
Imports Common.XML.OptionalChild
Imports Common.XML.MessageChild
Imports Common.Serialization

Partial Public Class XMLSerializer
  Inherits Common.Serialization.XMLSerializer

#Region "Write Attributes"
#End Region

#Region "Write Elements"
  '/// <summary>
  '/// A method used to obtain and write the data from the passed reader to the
  '/// XML file represented by the currently open X-Document (<see cref="XDoc"/>).
  '/// </summary>
  '/// <param name="reader">
  '/// The reader used to get the data that must be written to the currently open
  '/// X-Document (<see cref="XDoc"/>).
  '/// </param>
  '/// <param name="into">
  '/// The <see cref="XmlDocument"/> containing <paramref name="under"/> into
  '/// which the data contained by the given <paramref name="reader"/> are written.
  '/// </param>
  '/// <param name="under">The node under which the data is written.</param>
  '/// <param name="errLog">
  '/// The <see cref="Log"/> into which errors that occur during the write will
  '/// be stored.
  '/// </param>
#Region "Models"
  ''' <summary>
  ''' Unlike the SOLLENIX optimizers, this puts SolverInterface directly under
  ''' StackelbergEnumerativeSolver, with no SOLLENIXInterface level between them.
  ''' </summary>
  Public Overridable Function WriteStackelbergEnumerativeSolverData(reader As IInputArchiveNode, into As XmlDocument,
                                                                    under As XmlNode, Optional ByVal errLog As Log =
                            Nothing) As Log

    ' Write the root-level element which declares the stackelberg enumerative solver
    Dim label As XmlNode = under.AddElement("StackelbergEnumerativeSolver")

    ' Write the solver interface data
    errLog = WriteSolverInterfaceData(reader, into, label, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' The model-only optimizer is written under the JEGASOModelOptimizer element name, so the XML
  ''' alone does not tell the two kinds apart.
  ''' </summary>
  Public Overridable Function WriteJEGASOModelOnlyOptimizerData(reader As IInputArchiveNode, into As XmlDocument,
                                                                under As XmlNode, Optional ByVal errLog As Log =
                            Nothing) As Log

    ' JEGASOModelOptimizer only has the model GUID data in addition
    ' to that which is specified for the JEGASOOptimizer. Therefore,
    ' simply write the model-only optimizer as a JEGASOModelOptimizer
    ' with any data that may be contained by the model-only optimizer.
    Return WriteJEGASOModelOptimizerData(reader, into, under, errLog)

  End Function

  ''' <summary>
  ''' The result nests as JEGASOModelOptimizer holding ModelID and then JEGASOOptimizer.
  ''' JEGASOOptimizer holds SOLLENIXInterface, which holds SolverInterface as its first child.
  ''' </summary>
  Public Overridable Function WriteJEGASOModelOptimizerData(reader As IInputArchiveNode, into As XmlDocument,
                                                            under As XmlNode, Optional ByVal errLog As Log =
                            Nothing) As Log

    ' Write the root-level element which declares the JEGASOModelOptimizer
    Dim label As XmlNode = under.AddElement("JEGASOModelOptimizer")

    ' Write the GUID of the model-only for which the optimizer is optimal
    label.AddElement(Of Guid)("ModelID", reader.GetGuid("ModelID"))

    ' Write the single objective data.
    errLog = WriteJEGASOOptimizerData(reader, into, label, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the data for a JEGAMO optimizer model.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteJEGAMOModelOptimizerData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                   ) As Log

    ' Write the root-level element which declares the JEGAMOModelOptimizer
    Dim label As XmlNode = under.AddElement("JEGAMOModelOptimizer")

    ' Write the GUID of the model-only for which the optimizer is optimal
    label.AddElement(Of Guid)("ModelID", reader.GetGuid("ModelID"))

    ' Write the multi objective data.
    errLog = WriteJEGAMOOptimizerData(reader, into, label, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the data for a JEGAMOSOS optimizer model.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteJEGAMOSOSOptimizerData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                   ) As Log

    ' Adds an appropriately named node to the given XmlNode to, and within which, all of the serialization state
    ' will be saved. 
    Dim label As XmlNode = under.AddElement("JEGAMOSOSOptimizer")

    ' Write the multi objective data.
    Return WriteJEGAMOOptimizerData(reader, into, label, errLog)

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the data for a JEGASOSOS optimizer model.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteJEGASOSOSOptimizerData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                   ) As Log

    ' Adds an appropriately named node to the given XmlNode to, and within which, all of the serialization state
    ' will be saved. 
    Dim label As XmlNode = under.AddElement("JEGASOSOSOptimizer")

    ' Write the single objective data.
    Return WriteJEGASOOptimizerData(reader, into, label, errLog)

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the data for a JEGAMO optimizer model.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteJEGAMOOptimizerData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                   ) As Log

    ' Adds an appropriately named node to the given XmlNode to, and within which, all of the serialization state
    ' will be saved. 
    Dim label As XmlNode = under.AddElement("JEGAMOOptimizer")

    ' Write the basic data like memory used, time used, population size, etc.
    errLog = WriteSOLLENIXInterfaceData(reader, into, label, errLog)

    ' Write the nicher, the niche percentage and the percentage to reduce the number of
    ' designs in the niche cache by when it fills.
    label.AddElement(Of String)("Nicher", reader.GetString("Nicher"))
    ' NichePct and ShrinkagePercentage are written exactly as read; nothing here checks their
    ' range.
    label.AddElement("NichePct", reader.GetDouble("NichePct"))
    label.AddElement("ShrinkagePercentage", reader.GetDouble("ShrinkagePercentage"))

    ' Write whether or not the nicher should cache designs that are discarded during niching.
    label.AddElement(Of Boolean)("CacheNiched", reader.GetBoolean("CacheNiched"))

    ' Write the number of generations in the past to increment a design's dominance grade.
    label.AddElement(Of UInt32)("DominationCutoff", reader.GetUInt32("DominationCutoff"))

    ' Write the maximum number of designs in a niche.
    label.AddElement(Of UInt32)("MaxNicheDesigns", reader.GetUInt32("MaxNicheDesigns"))

    ' Write the maximum size of the niche cache.
    label.AddElement(Of UInt32)("MaxNicheCacheSize", reader.GetUInt32("MaxNicheCacheSize"))

    ' Under JEGAMOOptimizer the SOLLENIXInterface element comes first, followed by the niching
    ' settings in the order written above.
    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the data for a JEGASO optimizer model.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteJEGASOOptimizerData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                  ) As Log

    ' Adds an appropriately named node to the given XmlNode to, and within which, all of the serialization state
    ' will be saved. 
    Dim label As XmlNode = under.AddElement("JEGASOOptimizer")

    ' Write the basic data like memory used, time used, population size, etc.
    errLog = WriteSOLLENIXInterfaceData(reader, into, label, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from the given reader representing the date common to all SOLLENIX optimizers.
  ''' </summary>
  ''' <param name="reader">The reader containing the input.</param>
  ''' <param name="into">The document being written.</param>
  ''' <param name="under">The Xml node under which the serialized data is placed.</param>
  ''' <param name="errLog">The log into which errors during serialization are written.</param>
  Public Overridable Function WriteSOLLENIXInterfaceData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                  ) As Log

    ' Adds an appropriately named node to the given XmlNode to, and within which, all of the serialization state
    ' will be saved. 
    Dim label As XmlNode = under.AddElement("SOLLENIXInterface")

    ' Write all the basic elements from the solver interface.
    errLog = WriteSolverInterfaceData(reader, into, label, errLog)

    ' Write the name of the algorithm.
    label.AddElement(Of String)("AlgName", reader.GetString("AlgName"))

    ' Write the name of the population initializer/replacer
    label.AddElement(Of String)("Initializer", reader.GetString("Initializer"))

    ' Write the name of the input initialization file
    label.AddElement(Of String)("InitializationFile", reader.GetString("InitializationFile"))

    ' Write the name of the converger type.
    label.AddElement(Of String)("Converger", reader.GetString("Converger"))

    ' Write the max number of evaluations.
    label.AddElement(Of UInt32)("MaxEvals", reader.GetUInt32("MaxEvals"))

    ' Write the max number of generations.
    label.AddElement(Of UInt32)("MaxGens", reader.GetUInt32("MaxGens"))

    ' Write the max allowed time.
    label.AddElement("MaxTime", reader.GetDouble("MaxTime"))

    ' Write the number of past generations to track.
    label.AddElement(Of UInt32)("TrackedGens", reader.GetUInt32("TrackedGens"))

    ' Write the percent difference to be used to compare histories.
    label.AddElement("TrackedPctChng", reader.GetDouble("TrackedPctChng"))

    ' Write the name of the type of the crosser
    label.AddElement(Of String)("Crosser", reader.GetString("Crosser"))

    ' Write the crossover rate.
    label.AddElement("CrossRate", reader.GetDouble("CrossRate"))

    ' Write the number of crossover points.
    label.AddElement(Of UInt32)("NCrossPts", reader.GetUInt32("NCrossPts"))

    ' Write the name of the type of the mutator
    label.AddElement(Of String)("Mutator", reader.GetString("Mutator"))

    ' Write the mutation rate.
    label.AddElement("MutRate", reader.GetDouble("MutRate"))

    ' Write the Evaluation Concurrency Limit
    label.AddElement(Of UInt32)("EvalConcurr", reader.GetUInt32("EvalConcurr"))

    ' Write the population size.
    label.AddElement(Of UInt32)("PopSize", reader.GetUInt32("PopSize"))

    ' Write the log level.
    label.AddElement(Of String)("LogLevel", reader.GetString("LogLevel"))

    ' Write the LogBehavior.
    label.AddElement(Of String)("LogBehavior", reader.GetString("LogBehavior"))

    ' Write whether or not the SOLLENIX will print the population after each generation.
    label.AddElement(Of Boolean)("PrintEachPop", reader.GetBoolean("PrintEachPop"))

    ' Write whether or not the SOLLENIX will store discarded designs.
    label.AddElement(Of Boolean)("StoreDiscards", reader.GetBoolean("StoreDiscards"))

    ' Write the random seed.
    label.AddElement(Of UInt32)("RandomSeed", reader.GetUInt32("RandomSeed"))

    ' Write the length of the history.
    label.AddElement(Of Integer)("HistoryLength", reader.GetInt32("HistoryLength"))

    ' Write the max number of discarded designs to store at a time.
    label.AddElement(Of UInt32)("MaxStoredDiscards", reader.GetUInt32("MaxStoredDiscards"))

    ' Write whether or not to enumerate at initial design generation.
    label.AddElement(Of Boolean)("EnumerativeInitialization", reader.GetBoolean("EnumerativeInitialization"))

    ' Write the timeout for the enumeration process.
    label.AddElement(Of TimeSpan)("EnumerativeTimeout", reader.GetTimeSpan("EnumerativeTimeout"))

    ' Write the starting iteration of the local manipulator when used like a mutator.
    label.AddElement(Of Integer)("LocalSearchStartIteration", _
                             reader.GetInt32("LocalSearchStartIteration"))

    ' Write the probability of the local manipulator being chosen in lieu of a mutator operator.
    label.AddElement("LocalSearchProbability", reader.GetDouble("LocalSearchProbability"))

    Return errLog

  End Function

  ''' <summary>
  ''' This writes the data shared by every solver inside a SolverInterface element. Both the SOLLENIX
  ''' optimizers and the Stackelberg solver reach it.
  ''' </summary>
  Public Overridable Function WriteSolverInterfaceData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                                  ) As Log

    ' Child order under SolverInterface is entity data, evaluator section, fitness assessor
    ' section, any ResponseFunctionGroup elements, and then Data.
    Dim label As XmlNode = under.AddElement("SolverInterface")

    ' errLog is replaced by the log WriteEntityData returns. That log is the one handed to the
    ' later section writers and returned at the end.
    errLog = WriteEntityData(reader, into, label, errLog)

    WriteEvaluatorSection(reader, into, label, errLog)

    WriteFitnessAssessorSection(reader, into, label, errLog)

    ' If there is response function group data, write it.
    ' For each RFGroup.
    For Each n In reader.ChildrenOfType(GetType(ResponseFunctionGroup), True)
      ' Each group becomes its own ResponseFunctionGroup element directly under SolverInterface,
      ' with no wrapper. None are written when there are no such children.
      WriteResponseFunctionGroupData(n, into, label, errLog)
    Next

    ' Write the element for any other data.
    Dim dataN As XmlNode = label.AddElement("Data")

    ' If there is no data these calls will not occur.
    ' Get the first and only IterationDataSet child and send it to the appropriate write method.
    Dim idsN As IInputArchiveNode = reader.FirstChildOfType(GetType(IterationDataSet), False)
    ' The Data element is added even when no IterationDataSet exists, so the output then holds
    ' an empty Data element. Only the first IterationDataSet child is ever written.
    If idsN IsNot Nothing Then WriteIterationDataSetData(idsN, into, dataN, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from <see cref="IterationDataSet" /> <paramref name="reader" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="reader"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteIterationDataSetData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                               ) As Log

    ' Validate the given log
    ValidateLog(errLog)

    ' Create the new child node that will contain all IterationDataSet data
    Dim dataN As XmlNode = under.AddElement("IterationDataSet")

    ' Write the standard attributes and elements
    dataN.AddAttribute(Of Guid)("GUID", reader.GetGuid("GUID"))
    ' GUID is written as an attribute but StringID as a child element, so a reader must look in
    ' both places.
    dataN.AddElement(Of String)("StringID", reader.GetString("StringID"))

    ' Get the collection of IterationData from reader and iterate over each element
    Dim itercol As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(IterationData), False)
    ' Iterations are written in the order the reader returns them; nothing sorts them by their
    ' Iteration value.
    For Each child As IInputArchiveNode In itercol
      WriteIterationDataData(child, into, dataN, errLog)
    Next

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' This writes one response function group: its entity data, followed by the GUIDs of its
  ''' member response functions.
  ''' </summary>
  Public Overridable Function WriteResponseFunctionGroupData( _
      reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                              ) As Log
    ' Validate the given log.
    ValidateLog(errLog)

    ' Write the RFGroup element to the parent.
    Dim rfgN As XmlNode = under.AddElement("ResponseFunctionGroup")

    ' Write the entity base data.
    errLog = WriteEntityData(reader, into, rfgN, errLog)

    ' Write the RFIDs of the Response Functions.
    For Each rfid As Guid In CType(reader.GetObject("RespFuncIDs"), IEnumerable(Of Guid))
      ' Each response-function GUID gets one RFID element, placed directly under
      ' ResponseFunctionGroup after the entity data. An empty sequence writes none.
      rfgN.AddElement(Of Guid)("RFID", rfid)
    Next

    ' Return the log.
    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from <see cref="IterationData" /> <paramref name="reader" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="reader"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteIterationDataData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Validate the given log
    ValidateLog(errLog)

    ' Create the new child node that will contain all IterationData
    Dim dataN As XmlNode = under.AddElement("IterationData")

    ' Write the standard attributes and elements
    dataN.AddAttribute(Of Guid)("GUID", reader.GetGuid("GUID"))
    ' Iteration is written as a 32-bit signed integer and UserData as a double, each in its own
    ' element.
    dataN.AddElement(Of Integer)("Iteration", reader.GetInt32("Iteration"))
    dataN.AddElement("UserData", reader.GetDouble("UserData"))

    ' Get the collection of SOSUpgradeConfiguration from reader and iterate over each element
    Dim sosupcol As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSUpgradeConfiguration), False)
    ' Each SOSUpgradeConfiguration becomes its own element, following Iteration and UserData.
    For Each child As IInputArchiveNode In sosupcol
      WriteSOSUpgradeConfigData(child, into, dataN, errLog)
    Next

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from <see cref="SOSUpgradeConfiguration" /> <paramref name="reader" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="reader"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteSOSUpgradeConfigData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Create the new child node that will contain all SOSUpgradeConfiguration data
    Dim dataN As XmlNode = under.AddElement("SOSUpgradeConfiguration")

    ' Write the standard response set data
    errLog = WriteResponseSetData(reader, into, dataN, errLog)

    ' Get the FirstChild of ChildType SharedUpgradeConfiguration and write the data
    ' should only be one node
    Dim shupN As IInputArchiveNode = reader.FirstChildOfType(GetType(SharedUpgradeConfiguration), False)
    ' SharedUpgradeConfiguration comes right after the ResponseSet element and before every
    ' ModelUpgradeConfiguration and EchelonResponseSet. Only the first shared configuration
    ' child is written.
    WriteSharedUpgradeData(shupN, into, dataN, errLog)

    ' Get the collection of ModelUpgradeConfiguration from reader and iterate over each element
    Dim mupcol As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelUpgradeConfiguration), False)
    For Each child As IInputArchiveNode In mupcol
      WriteModelUpgradeConfigData(child, into, dataN, errLog)
    Next

    ' Get the collection of EchelonResponseSet from reader and iterate over each element
    Dim erscol As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(EchelonResponseSet), False)
    For Each child As IInputArchiveNode In erscol
      WriteEchelonResponseSetData(child, into, dataN, errLog)
    Next

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' This writes the shared upgrade settings: a GUID attribute, the SOSID element, then option
  ''' upgrade roadmaps and variable roadmaps. Each roadmap list is left out when it is Nothing or
  ''' empty.
  ''' </summary>
  Public Overridable Function WriteSharedUpgradeData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Create the new child node that will contain all SharedUpgradeConfiguration data
    Dim dataN As XmlNode = under.AddElement("SharedUpgradeConfiguration")

    ' Write the GUID and SOS ID
    dataN.AddAttribute(Of Guid)("GUID", reader.GetGuid("GUID"))
    ' The configuration GUID is an attribute, while the SOSID it refers to is a child element.
    dataN.AddElement(Of Guid)("SOSID", reader.GetGuid("SOSID"))

    Dim lo As Object = Nothing

    ' Get the collection of OptionUpgradeData from reader and write it
    reader.TryGetObject("UpgradeData", lo)
    ' TryCast yields Nothing when the key is missing or holds another type.
    ' WriteOptionUpgradeData then writes no UpgradeData element, so a value of the wrong type is
    ' dropped without error.
    Dim updata As IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))) = _
        TryCast(lo, IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))
    WriteOptionUpgradeData(updata, into, dataN, errLog)

    ' Get the collection of VariableUpgradeData from reader and write it
    reader.TryGetObject("VariableData", lo)
    ' CType passes Nothing through, and WriteVariableUpgradeData then writes no VariableData
    ' element. A stored value of another type makes CType throw InvalidCastException, unlike the
    ' TryCast above.
    Dim vardata As IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))) = _
        CType(lo, IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))))
    WriteVariableUpgradeData(vardata, into, dataN, errLog)

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' Each pair becomes one Roadmap with an OptionID attribute. Each date range in its map becomes
  ''' one SuboptID element holding the sub-option GUID, with the range as its DateRange attribute.
  ''' For example, two options whose maps hold 3 and 1 ranges give one UpgradeData, 2 Roadmap and
  ''' 4 SuboptID elements. A Roadmap is still written when its map is empty.
  ''' </summary>
  Public Overridable Function WriteOptionUpgradeData( _
      upgs As Common.Collections.IReadOnlyList(Of Common.Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))), _
      into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                              ) As Log
    ' Validate the given log.
    ValidateLog(errLog)

    ' If upgs is Nothing or has no Elements, we don't need to put that Xml in whatsoever.
    If upgs Is Nothing OrElse upgs.Count <= 0 Then
      ' Nothing and an empty list are written the same way, with no UpgradeData element at all.
      ' A reader has to treat a missing element as an empty roadmap list.
      Return errLog
    End If

    ' The element to which upgrades will be added.
    Dim updataN As XmlNode = under.AddElement("UpgradeData")

    ' Now add each roadmap as a GUID/DR pair.
    For Each roadmap In upgs
      ' Create the roadmap.
      Dim rmapN As XmlNode = updataN.AddElement("Roadmap")

      ' The first is the GUID of the roadmap owner.
      rmapN.AddAttribute(Of Guid)("OptionID", roadmap.First)

      ' The second is the roadmap itself. Here it means adding each pair in the map
      For Each Dr As KeyValuePair(Of DateRange, Guid) In roadmap.Second
        ' The first is the SubOptionID.
        Dim subidN As XmlNode = rmapN.AddElement(Of Guid)("SuboptID", Dr.Value)

        ' The Second is the DateRange and should be added as an Attribute to the SuboptID element.
        AddAttribute(subidN, "DateRange", Dr.Key)
      Next
    Next

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' This uses the same layout as WriteOptionUpgradeData. Each Roadmap carries a VariableID
  ''' attribute and holds one Value element per date range, with the double as text and the range
  ''' as its DateRange attribute.
  ''' </summary>
  Public Overridable Function WriteVariableUpgradeData( _
      vars As Common.Collections.IReadOnlyList(Of Common.Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))), _
      into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing _
                              ) As Log
    ' Validate the given log.
    ValidateLog(errLog)

    ' If vars is Nothing or has no Elements, we don't need to put that Xml in whatsoever.
    If vars Is Nothing OrElse vars.Count <= 0 Then
      ' As with option upgrades, Nothing and an empty list both leave out the VariableData
      ' element entirely.
      Return errLog
    End If

    ' The element to which upgrades will be added.
    Dim updataN As XmlNode = under.AddElement("VariableData")

    ' Now add each roadmap as a GUID/DR pair.
    For Each roadmap In vars
      ' Create the roadmap.
      Dim rmapN As XmlNode = updataN.AddElement("Roadmap")

      ' The first is the GUID of the roadmap owner.
      rmapN.AddAttribute(Of Guid)("VariableID", roadmap.First)

      ' The second is the roadmap itself. Here it means adding each pair in the map
      For Each Dr As KeyValuePair(Of DateRange, Double) In roadmap.Second
        ' The first is the variable's value.
        Dim val As XmlNode = rmapN.AddElement("Value", Dr.Value)

        ' The Second is the DateRange and should be added as an Attribute to the value element.
        AddAttribute(val, "DateRange", Dr.Key)
      Next
    Next

    ' Return the log
    Return errLog

  End Function
  ''' <summary>
  ''' Writes the data from <see cref="ModelUpgradeConfiguration" /> <paramref name="reader" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="reader"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteModelUpgradeConfigData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Create the new child node that will contain all ModelUpgradeConfiguration data
    Dim dataN As XmlNode = under.AddElement("ModelUpgradeConfiguration")

    ' Write the standard response set data
    errLog = WriteResponseSetData(reader, into, dataN, errLog)

    ' Write the ModelID
    dataN.AddElement(Of Guid)("ModelID", reader.GetGuid("ModelID"))

    ' Get the collection of OptionUpgradeData from reader and write it
    Dim updata As IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))) = _
        CType(reader.GetObject("UpgradeData"), Common.Collections.IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))
    ' The value here comes from GetObject rather than TryGetObject. A Nothing result is passed
    ' on, and the writer then omits the UpgradeData element; the variable data below is handled
    ' the same way.
    WriteOptionUpgradeData(updata, into, dataN, errLog)

    ' Get the collection of VariableUpgradeData from reader and write it
    Dim vardata As IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))) = _
        CType(reader.GetObject("VariableData"), Common.Collections.IReadOnlyList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Double))))
    WriteVariableUpgradeData(vardata, into, dataN, errLog)

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' Inside EchelonResponseSet the nested ResponseSet element comes first and EchelonID follows
  ''' it.
  ''' </summary>
  Public Overridable Function WriteEchelonResponseSetData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Create the new child node that will contain all EchelonResponseSet data
    Dim echN As XmlNode = under.AddElement("EchelonResponseSet")

    ' Write the standard response set data
    errLog = WriteResponseSetData(reader, into, echN, errLog)

    ' Write the EchelonID
    echN.AddElement(Of Guid)("EchelonID", reader.GetGuid("EchelonID"))

    ' Return the log
    Return errLog

  End Function

  ''' <summary>
  ''' Writes the data from <see cref="ResponseSet" /> <paramref name="reader" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="reader"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteResponseSetData(reader As IInputArchiveNode, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Validate the given log
    ValidateLog(errLog)

    ' Write the data common to all ResponseSets
    Dim lo As Object
    Dim rsN As XmlNode
    ' Element order under ResponseSet is fixed. Transformed responses come first, then
    ' performance measure, reliability measure, constraint, resource and sub-option dependency
    ' responses, then EvaluationNumber, with Annotations last.
    rsN = under.AddElement("ResponseSet")
    ' Every ResponseSet carries its GUID as an attribute.
    rsN.AddAttribute(Of Guid)("GUID", reader.GetGuid("GUID"))

    ' Write the transformed responses first...
    ' These are doubles bc attributes cannot contain std::double::NegativeInfinity.
    lo = Nothing
    ' A missing key writes no TransformedResponse elements. A value that is not a
    ' string-to-double dictionary makes CType throw InvalidCastException.
    If reader.TryGetObject("TransformedResponses", lo) Then
      Dim tResps As IReadOnlyDictionary(Of String, Double) = CType(lo, IReadOnlyDictionary(Of String, Double))
      ' Each entry is written in dictionary enumeration order. The name goes into an attribute
      ' rather than an element name, so any string can serve as a response name.
      For Each kvp As KeyValuePair(Of String, Double) In tResps
        ' Write the value as the value of the element of appropriate name.
        Dim kvpN As XmlNode = rsN.AddElement("TransformedResponse", kvp.Value)

        ' Write the response name as an attribute of the element.
        kvpN.AddAttribute(Of String)("Name", kvp.Key)
      Next
    End If

    ' Write the PerformanceMeasure Responses...
    lo = Nothing
    ' Each response kind is written only when its key is present; a missing key leaves no
    ' element and raises no error. Pairs are written in collection order and nothing merges
    ' duplicates, so a GUID listed twice yields two elements.
    If reader.TryGetObject("PerformanceMeasureResponses", lo) Then
      Dim PMResps As IReadOnlyCollection(Of Pair(Of Guid, Response)) = CType(lo, IReadOnlyCollection(Of Pair(Of Guid, Response)))
      ' PMID carries the performance measure GUID, and the Response element holding the values
      ' is nested inside PerfMeasResponse. The other four kinds below follow the same pattern
      ' with their own element and attribute names.
      For Each resp As Pair(Of Guid, Response) In PMResps
        ' Add the base Element.
        Dim respN As XmlNode = rsN.AddElement("PerfMeasResponse")

        ' Add the PMID attribute.
        respN.AddAttribute(Of Guid)("PMID", resp.First)

        ' Add the actual response information.
        WriteResponseData(resp.Second, into, respN, errLog)
      Next
    End If

    ' Write the ReliabilityMeasure Responses...
    lo = Nothing
    If reader.TryGetObject("ReliabilityMeasureResponses", lo) Then
      Dim RMResps As IReadOnlyCollection(Of Pair(Of Guid, Response)) = CType(lo, IReadOnlyCollection(Of Pair(Of Guid, Response)))
      For Each resp As Pair(Of Guid, Response) In RMResps
        ' Add the base Element.
        Dim respN As XmlNode = rsN.AddElement("RelMeasResponse")

        ' Add the RMID attribute.
        respN.AddAttribute(Of Guid)("RMID", resp.First)

        ' Add the actual response information.
        WriteResponseData(resp.Second, into, respN, errLog)
      Next
    End If

    ' Write the Constraint Responses...
    lo = Nothing
    If reader.TryGetObject("ConstraintResponses", lo) Then
      Dim ConResps As IReadOnlyCollection(Of Pair(Of Guid, Response)) = CType(lo, IReadOnlyCollection(Of Pair(Of Guid, Response)))
      For Each resp As Pair(Of Guid, Response) In ConResps
        ' Add the base Element.
        Dim respN As XmlNode = rsN.AddElement("ConResponse")

        ' Add the ConID attribute.
        respN.AddAttribute(Of Guid)("ConID", resp.First)

        ' Add the actual response information.
        WriteResponseData(resp.Second, into, respN, errLog)
      Next
    End If

    ' Write the Resource Responses...
    lo = Nothing
    If reader.TryGetObject("ResourceResponses", lo) Then
      Dim ResResponses As IReadOnlyCollection(Of Pair(Of Guid, Response)) = CType(lo, IReadOnlyCollection(Of Pair(Of Guid, Response)))
      For Each resp As Pair(Of Guid, Response) In ResResponses
        ' Add the base Element.
        Dim respN As XmlNode = rsN.AddElement("ResResponse")

        ' Add the ResID attribute.
        respN.AddAttribute(Of Guid)("ResID", resp.First)

        ' Add the actual response information.
        WriteResponseData(resp.Second, into, respN, errLog)
      Next
    End If

    ' Write the SuboptionDependency Responses...
    lo = Nothing
    If reader.TryGetObject("SuboptionDependencyResponses", lo) Then
      Dim SODResponses As IReadOnlyCollection(Of Pair(Of Guid, Response)) = CType(lo, IReadOnlyCollection(Of Pair(Of Guid, Response)))
      For Each resp As Pair(Of Guid, Response) In SODResponses
        ' Add the base Element.
        Dim respN As XmlNode = rsN.AddElement("SODResponse")

        ' Add the SODID attribute.
        respN.AddAttribute(Of Guid)("SODID", resp.First)

        ' Add the actual response information.
        WriteResponseData(resp.Second, into, respN, errLog)
      Next
    End If

    ' Write the EvaluationNumber.
    rsN.AddElement(Of Integer)("EvaluationNumber", reader.GetInt32("EvaluationNumber"))

    ' Write the Annotation information...
    Dim ann As String = Nothing
    ' Annotations is left out when the key is absent. EvaluationNumber, by contrast, is always
    ' read and written.
    If reader.TryGetString("Annotations", ann) Then
      rsN.AddElement(Of String)("Annotations", ann)
    End If

    ' Return the log
    Return errLog
  End Function

  ''' <summary>
  ''' Writes the data from <see cref="Response" /> <paramref name="resp" /> to <see cref="XmlNode" /> <paramref name="under" /> in <see cref="XmlDocument" /> <paramref name="into" />
  ''' </summary>
  ''' <param name="resp"></param>
  ''' <param name="into"></param>
  ''' <param name="under"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function WriteResponseData(resp As Response, into As XmlDocument, under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

    ' Validate the given log
    ValidateLog(errLog)

    ' Write the data common to all Responses
    Dim respN As XmlNode
    ' Under Response the order is SingularValue when present, then every PeriodValue, then every
    ' CumulativeValue. Each value is the element text, and its date range goes in the DateRange
    ' attribute.
    respN = under.AddElement("Response")

    ' Get the SingularValue and whether it is available.
    Dim sing As Double = resp.SingularValue
    ' NegativeInfinity means "no singular value", so such a response gets no SingularValue
    ' element, and a reader must treat its absence as NegativeInfinity. Any other value,
    ' including NaN and PositiveInfinity, passes this test and is written.
    Dim hasSing As Boolean = sing <> Double.NegativeInfinity

    ' Write the SingularValue if it is available
    If hasSing Then respN.AddElement("SingularValue", sing)

    ' Write each of the PeriodicValues.
    For Each kvp As KeyValuePair(Of DateRange, Double) In resp.PeriodValues
      ' Write the value as the value of the element of appropriate name.
      Dim kvpN As XmlNode = respN.AddElement("PeriodValue", kvp.Value)

      ' Write the date range as an attribute of the element.
      AddAttribute(kvpN, "DateRange", kvp.Key)
    Next

    ' Write each of the CumulativeValues.
    For Each kvp As KeyValuePair(Of DateRange, Double) In resp.CumulativeValues
      ' Write the value as the value of the element of appropriate name.
      Dim kvpN As XmlNode = respN.AddElement("CumulativeValue", kvp.Value)

      ' Write the date range as an attribute of the element.
      AddAttribute(kvpN, "DateRange", kvp.Key)
    Next

    ' Return the log
    Return errLog
  End Function

#End Region

#End Region

End Class
