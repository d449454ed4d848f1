' Reads a SoSAT Access database through ADO and rebuilds it as an archive tree, which is then
' hydrated into the TMO object model. Import calls Deserialize, which opens the file with the Jet
' provider and reads the four-part version from DatabaseVersionInfo. It then asks the shared
' converter manager for a converter for that version and runs its ConvertFrom while the connection
' is still open. The nested converter writes a Driver node holding one system of systems, then
' echelons, then models with their constraints, components, measures and function cutsets, and
' finally the model-to-echelon assignments. Integer-to-GUID maps carry database IDs from step to
' step, so the steps must run in that order.
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Time
Imports Common.Util

'''
''' Provides the capability to convert from a SoSAT MDB file to 
''' a TMO object model.
'''
Public Class SoSATMDBImporter : Inherits BasicImporterImpl

   '''
   ''' The file format group for SoSAT MDB Databases.
   '''
   Public Shared ReadOnly FILE_FORMAT_GROUP As New FileFormatGroup("SoSAT Databases", _
                                                                   New FileFormat("SoSAT Database", "mdb"))


#Region " Current To Original converter "

   ''' <summary>
   ''' Converts only from database to archive. ConvertFrom fills the maps below during one
   ''' conversion, and each step reads maps written by the steps before it.
   ''' </summary>
   Private Class vCurrentConverter
      Implements IFormatConverter(Of ADODB.Connection, ADODB.Connection)
      ''' <summary>
      ''' Maps a database system type ID to the GUID of its Model node. ReadAllModelData fills it,
      ''' and ReadModelToStNodeAssignments reads it to resolve iSystems rows.
      ''' </summary>
      Dim _modIDMap As Dictionary(Of Integer, Guid)
      ''' <summary>
      ''' Maps an element ID to a component GUID for the system type being read.
      ''' ReadAllComponentData rebuilds it for each type, and ReadAllModFuncData reads it to resolve
      ''' cutset terms.
      ''' </summary>
      Dim _compIDMap As Dictionary(Of Integer, Guid)
      ''' <summary>
      ''' Maps an iSoSNodes ID to the archive node that represents it. Key 0 and every top-level ID
      ''' point to the system of systems node itself.
      ''' </summary>
      Dim _stNodeMap As Dictionary(Of Integer, IOutputArchiveNode)
      ''' <summary>
      ''' Uses the same keys as the node map and gives the GUID written for each node, which its
      ''' children record as ParentNodeID.
      ''' </summary>
      Dim _stNodeIDMap As Dictionary(Of Integer, Guid)

      ''' <summary>
      ''' Builds a new archive whose only root is the driver node, so all other content hangs below
      ''' it. One log collects the messages from every nested read.
      ''' </summary>
      Public Function ConvertFrom(reader As ADODB.Connection) As Pair(Of Archive, Log) Implements _
         IFormatConverter(Of ADODB.Connection, ADODB.Connection).ConvertFrom

         Dim retArchive As New Archive()
         Dim errLog As New Log()
         Dim driverOutputNode As ArchiveNodeImpl = retArchive.AddEmptyNode(TMODriver.INSTANCE.GetType(), "Driver")
         ReadDriverData(reader, driverOutputNode, errLog)
         Return Common.Util.UtilFuncs.MakePair(retArchive, errLog)
      End Function

      Public Function ConvertTo(fromArchive As Archive) As Pair(Of ADODB.Connection, Log) Implements _
         IFormatConverter(Of ADODB.Connection, ADODB.Connection).ConvertTo

         ' Always throws, because this converter only reads; any attempt to save through this
         ' format fails with this message.
         Throw New ApplicationError("The SoSAT Database Importer cannot save information.  It can only import information from an existing SoSAT database.")
      End Function

      ''' <summary>
      ''' Writes the driver's own fields, then hands the whole database content to ReadSOSData under
      ''' a single child named PrimarySOS.
      ''' </summary>
      Protected Overridable Function ReadDriverData(reader As ADODB.Connection, writer As IOutputArchiveNode, 
                                                    Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  add driver data to the node
         writer.AddObject("GUID", Guid.NewGuid())
         writer.AddString("StringID", "Driver")
         writer.AddString("Notes", String.Empty)

         '  write SystemOfSystems data
         Dim sosNode As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SystemOfSystems), "PrimarySOS")
         ReadSOSData(reader, sosNode, errLog)

         Return errLog
      End Function

      ''' <summary>
      ''' Creates the single system of systems and then reads in a fixed order: constraints,
      ''' echelons, models, and last the assignments. The assignments need both echelon maps and the
      ''' model map to be filled already.
      ''' </summary>
      Protected Overridable Function ReadSOSData(reader As ADODB.Connection, writer As IOutputArchiveNode,
                                                 Optional errLog As Log = Nothing) As Log
         '  create default date and duration
         Dim defStartDate As DateTime = New DateTime(DateTime.Now.Year + 1, 1, 1)
         ' The default timeframe starts on January 1 of the year after the current one and runs
         ' ten years. ReadAllModelData gives this same start and duration to every model.
         Dim defEndDate As DateTime = TimeframeProviderHelper.IncrementDate(defStartDate, TimeAccumulation.Units.Years, 10, False)
         ' The duration holds the span between the two dates, tagged with years as its unit.
         Dim defDuration As TimeAccumulation = New TimeAccumulation(defEndDate - defStartDate, TimeAccumulation.Units.Years)

         '  generate guid for sos node
         Dim sosGUID As Guid = Guid.NewGuid()

         '  add sos data to the node
         writer.AddString("StringID", writer.Name)
         writer.AddString("Notes", String.Empty)
         writer.AddObject("GUID", sosGUID)
         writer.AddDate("StartDate", defStartDate)
         writer.AddObject("Duration", defDuration)
         writer.AddObject("ParentNodeID", Guid.Empty)   '::sos cannot have a parent::

         '  add sos cost constraint
         Common.Logging.UtilFuncs.ValidateLog(errLog)
         ' Adds the suggested cost and probability constraints as children of the system of
         ' systems, each built from the matching SystemOfSystems prototype.
         AddSuggestedSOSCostConstraint(writer, errLog)
         AddSuggestedSOSProbConstraint(writer, errLog)
         errLog.AddEntry(LogCategories.Information, "The recommended predefined cost " + _
                                                "and total probability constraints have been added to the system of systems.", Nothing)

         '  begin populating the stNode map
         _stNodeMap = New Dictionary(Of Integer, IOutputArchiveNode)(100)
         ' Top-level rows in iSoSNodes have ParentID 0, so key 0 makes them resolve to this node.
         ' The capacity of 100 is only a sizing hint.
         _stNodeMap.Add(0, writer)
         _stNodeIDMap = New Dictionary(Of Integer, Guid)(100)
         ' Key 0 maps to the system of systems GUID, so nodes under the root record it as their
         ' ParentNodeID.
         _stNodeIDMap.Add(0, sosGUID)

         '  read all echelon data
         ReadAllEchelonData(reader, writer, sosGUID, errLog)

         '  read all model data
         ReadAllModelData(reader, writer, defStartDate, defDuration, errLog)

         '  read model to echelon assignments.  note that this can't be done
         '  when the models are added because the assignments are written to
         '  the database at export time
         ReadModelToStNodeAssignments(reader, errLog)

         Return errLog
      End Function

      ''' <summary>
      ''' Walks iSoSNodes to build the echelon tree. Rows that have a parent become Echelon child
      ''' nodes, while top-level rows are folded into the system of systems node.
      ''' </summary>
      Protected Overridable Function ReadAllEchelonData(reader As ADODB.Connection, sosNode As IOutputArchiveNode, 
                                                        sosGUID As Guid, Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  retrieve all system node data from the database, sorted by parent and sequence
         Dim query As String = "SELECT ID,Name,ParentID FROM iSoSNodes " & _
                               "ORDER BY ParentID,Sequence"
         ' Sorting by ParentID puts every top-level row (ParentID 0) first and groups siblings in
         ' Sequence order. A child can attach only after its parent's row has been read, because
         ' the map lookups below throw KeyNotFoundException otherwise.
         Dim recSet As New ADODB.Recordset()
         ' A static cursor reports a real RecordCount, which the empty check below depends on.
         recSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

         ' An empty table leaves only the system of systems, with no echelons.
         If recSet.RecordCount <= 0 Then
            recSet.Close()
            Return errLog
         End If

         While Not recSet.EOF
            Dim fields As ADODB.Fields = recSet.Fields
            Dim id As Integer = CInt(fields.Item("ID").Value)
            Dim parentID As Integer = CInt(fields.Item("ParentID").Value)
            Dim [sID] As String = fields.Item("Name").Value.ToString()

            ' Example: a row with ID 9 and ParentID 5, where 5 is top-level, gets a new GUID. It
            ' becomes an Echelon child of the node mapped for 5, which is the system of systems,
            ' and it records sosGUID as its ParentNodeID.
            If parentID <> 0 Then
               '  generate guid for next node
               Dim echGuid As Guid = Guid.NewGuid()
               ' A duplicate ID in the table makes Dictionary.Add throw ArgumentException here.
               _stNodeIDMap.Add(id, echGuid)

               '  acquire the parent node
               Dim pNode As IOutputArchiveNode = _stNodeMap(parentID)
               Dim pNodeID As Guid = _stNodeIDMap(parentID)

               '  create a node for the system type
               Dim node As IOutputArchiveNode = pNode.AddEmptyChildNode(GetType(Echelon), echGuid.ToString())
               ' Registering the new node lets later rows that name this ID as parent attach
               ' beneath it.
               _stNodeMap.Add(id, node)

               '  populate node with data
               node.AddString("StringID", [sID])
               node.AddString("Notes", String.Empty)
               node.AddObject("GUID", echGuid)
               node.AddObject("ParentNodeID", pNodeID)
            Else
               '  add node to the system of systems
               Dim pNode As IOutputArchiveNode = _stNodeMap(parentID)
               ' A top-level row gets no node of its own. Its ID maps to the system of systems
               ' node and GUID, so its children and systems land directly on that node, and the
               ' row's Name is written there as StringID.
               _stNodeMap.Add(id, pNode)
               _stNodeIDMap.Add(id, sosGUID)

               '  assign the given stringid to the parent node (override
               '  the default stringid - may not be a good idea)
               pNode.AddString("StringID", [sID])
            End If

            ' Advances to the next row so the loop can end at EOF.
            recSet.MoveNext()
         End While

         recSet.Close()

         Return errLog
      End Function

      ''' <summary>
      ''' Creates a cost constraint child of the system of systems with empty contributor lists and
      ''' fills its base fields from the prototype. It returns the new constraint GUID together with
      ''' the log it was given.
      ''' </summary>
      Protected Overridable Function AddSuggestedSOSCostConstraint(sosNode As IOutputArchiveNode,
                                                             Optional errLog As Log = Nothing) As Pair(Of Guid, Log)
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         ' The child node is named with a fresh GUID. ContribModConIDs and ContribEchConIDs start
         ' as empty lists of GUID pairs.
         Dim costConNode As IOutputArchiveNode = sosNode.AddEmptyChildNode(GetType(SOSCostConstraint), Guid.NewGuid().ToString())
         costConNode.AddObject("ContribModConIDs", New LinkedList(Of Pair(Of Guid, Guid)))
         costConNode.AddObject("ContribEchConIDs", New LinkedList(Of Pair(Of Guid, Guid)))

         Dim result As Pair(Of Guid, Log) = ReadConstraintBaseData(costConNode,
                                              SystemOfSystems.CostConstraintPrototype, errLog)
         Return Common.Util.UtilFuncs.MakePair(result.First, errLog)
      End Function

      ''' <summary>
      ''' Works the same as the cost version, but the node is typed as a probability constraint and
      ''' filled from the probability prototype.
      ''' </summary>
      Protected Overridable Function AddSuggestedSOSProbConstraint(sosNode As IOutputArchiveNode,
                                                             Optional errLog As Log = Nothing) As Pair(Of Guid, Log)
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         Dim probConNode As IOutputArchiveNode = sosNode.AddEmptyChildNode(GetType(SOSProbabilityConstraint), Guid.NewGuid().ToString())
         probConNode.AddObject("ContribModConIDs", New LinkedList(Of Pair(Of Guid, Guid)))
         probConNode.AddObject("ContribEchConIDs", New LinkedList(Of Pair(Of Guid, Guid)))

         Dim result As Pair(Of Guid, Log) = ReadConstraintBaseData(probConNode,
                                              SystemOfSystems.ProbabilityConstraintPrototype, errLog)
         Return Common.Util.UtilFuncs.MakePair(result.First, errLog)
      End Function

      ''' <summary>
      ''' Creates one Model node per iSystemTypes row. Each gets the default timeframe, full
      ''' utilization, a multiplicity, cost and probability constraints, components, measures and
      ''' functions, and the method fills _modIDMap for the later assignment step.
      ''' </summary>
      Protected Overridable Function ReadAllModelData(reader As ADODB.Connection, sosNode As IOutputArchiveNode, 
        startDate As Date, duration As TimeAccumulation, Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  retrieve all system type data from the database
         Dim query As String = "SELECT ID,Name FROM iSystemTypes"
         Dim sysTypeSet As New ADODB.Recordset()
         sysTypeSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

         '  if no sys types, skip this node
         If sysTypeSet.RecordCount <= 0 Then
            ' With no system types the method returns before it creates _modIDMap or the
            ' Multiplicities entry.
            errLog.AddEntry(LogCategories.Error, "No systems types found in the supplied SoSAT database.", Nothing)
            Return errLog
         End If

         ' These notes describe defaults applied to every imported model, so they are logged once
         ' rather than per model.
         errLog.AddEntry(LogCategories.Information, "The default start date of " & startDate.ToShortDateString() & _
                         " has been assigned to the system of systems as well as all imported SoSAT systems.", Nothing)
         errLog.AddEntry(LogCategories.Information, "The default duration of " & duration.ToPrimaryUnitsString("#0") & _
                         " has been assigned to the system of systems as well as all imported SoSAT systems.", Nothing)
         errLog.AddEntry(LogCategories.Information, "The default utilization of 100% has been assigned to all imported " & _
                         "SoSAT systems.", Nothing)
         errLog.AddEntry(LogCategories.Information, "The MOP Name ""Undefined"" has been used for all " & _
                         "imported model functions.", Nothing)
         errLog.AddEntry(LogCategories.Information, "The MOP units ""N/A"" have been used for all " & _
                         "imported model functions.", Nothing)
         errLog.AddEntry(LogCategories.Information, "The recommended predefined cost and total probability " & _
                         "constraints have been added to each model.", Nothing)

         '  create map for the MDB ID of every system type
         _modIDMap = New Dictionary(Of Integer, Guid)(CInt(sysTypeSet.RecordCount))

         '  create the multiplicities dictionary
         Dim dMultiplicities As New Dictionary(Of Guid, Integer)
         ' Keyed by model GUID; the loop below sets one entry for each system type.
         sosNode.AddObject("Multiplicities", dMultiplicities)

         '  iterate through all sys types
         While Not sysTypeSet.EOF
            Dim fields As ADODB.Fields = sysTypeSet.Fields
            Dim id As Integer = CInt(fields.Item("ID").Value)
            Dim modelGUID As Guid = Guid.NewGuid()
            ' Lets ReadModelToStNodeAssignments resolve an iSystems SystemTypeID to this model. A
            ' duplicate type ID throws here.
            _modIDMap.Add(id, modelGUID)
            Dim [sID] As String = fields.Item("Name").Value.ToString()

            '  create a node for the system type
            Dim modelNode As IOutputArchiveNode = sosNode.AddEmptyChildNode(GetType(Model), modelGUID.ToString())

            '  populate node with data
            modelNode.AddString("StringID", [sID])
            modelNode.AddString("Notes", String.Empty)
            modelNode.AddObject("GUID", modelGUID)
            modelNode.AddObject("Duration", duration)
            ' The value 1.0 is the 100% utilization announced in the log above.
            modelNode.AddDouble("Utilization", 1.0)
            modelNode.AddDate("StartDate", startDate)

            '  acquire multiplicity data for system type
            Dim query2 As String = "SELECT ID FROM iSystems WHERE SystemTypeID=" & id.ToString()
            ' The multiplicity is the number of iSystems rows that carry this type's ID.
            Dim sysSet As New ADODB.Recordset()
            sysSet.Open(query2, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            If sysSet.RecordCount < 1 Then
               errLog.AddEntry(LogCategories.Warning, "No instances of system type """ & 
                               [sID] & """ were found in the supplied database.  " & 
                               "The default multiplicity of 1 will be used.", Nothing)
            End If
            ' A count of zero still becomes one: no rows give 1 after the warning above, and three
            ' rows give 3.
            dMultiplicities(modelGUID) = Math.Max(1, CInt(sysSet.RecordCount))
            sysSet.Close()

            '  add cost constraint
            Dim costConNode As IOutputArchiveNode = modelNode.AddEmptyChildNode(GetType(ModelCostConstraint),
                                                                 Guid.NewGuid().ToString())
            ' The constraint GUID returned by the shared helper becomes the model's CostConID
            ' reference.
            Dim result As Pair(Of Guid, Log) = ReadConstraintBaseData(costConNode,
                                               Model.CostConstraintPrototype, errLog)
            modelNode.AddObject("CostConID", result.First)
            modelNode.AddObject("ComponentQuantities", New Dictionary(Of Guid, Integer))

            '  add probability constraint
            Dim probConNode As IOutputArchiveNode = modelNode.AddEmptyChildNode(GetType(ModelProbabilityConstraint),
                                                                 Guid.NewGuid().ToString())
            ' The probability constraint gets its own GUID, which is stored as ProbConID.
            result = ReadConstraintBaseData(probConNode, Model.ProbabilityConstraintPrototype, errLog)
            modelNode.AddObject("ProbConID", result.First)
            modelNode.AddObject("ComponentQuantities", New Dictionary(Of Guid, Integer))

            '  read all components
            ReadAllComponentData(reader, id, modelNode, errLog)

            '  read all perf measures. i have to make this up
            ReadProtoPerfMeasureData(reader, modelNode, errLog)

            '  read model function data
            Dim result2 As Pair(Of Guid, Log) = ReadAllModFuncData(reader, id, [sID], modelNode, errLog)
            ' Components are read before functions because cutset terms are looked up in the
            ' component map built for this type. ReadAllModFuncData returns the GUID of the
            ' function named Operability, or Guid.Empty when there is none.
            If result2.First = Guid.Empty Then
               errLog.AddEntry(LogCategories.Error, "No operability function was found in " & 
                               "the supplied SoSAT database for system with id " & id.ToString(), Nothing)
            Else
               ' OperabilityFuncID is written only when an Operability function was found.
               modelNode.AddObject("OperabilityFuncID", result2.First)
            End If

            sysTypeSet.MoveNext()
         End While

         '  close recordset and return
         sysTypeSet.Close()
         Return errLog
      End Function

      ''' <summary>
      ''' Gives every echelon node, and the system of systems, a ModelIDs set and a ModelQuantities
      ''' count per model, built from each iSystems row's ParentNodeID. _stNodeMap, _stNodeIDMap and
      ''' _modIDMap must already be filled.
      ''' </summary>
      Protected Overridable Function ReadModelToStNodeAssignments(reader As ADODB.Connection,
                                                              Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         ' Several keys can share one node, because 0 and all top-level IDs map to the system of
         ' systems. These dictionaries make such keys reuse one set and one count table, so the
         ' node gets ModelIDs and ModelQuantities only once.
         Dim nodeIDSets As New Dictionary(Of IOutputArchiveNode, HashSet(Of Guid))
         Dim nodeQtySets As New Dictionary(Of IOutputArchiveNode, Dictionary(Of Guid, Integer))
         ' Visits every registered node ID, including 0 and the top-level IDs, and runs one query
         ' for each.
         For Each kvp As KeyValuePair(Of Integer, Guid) In _stNodeIDMap
            Dim sysIDs As New HashSet(Of Guid)
            Dim sysQtys As New Dictionary(Of Guid, Integer)
            Dim node As IOutputArchiveNode = _stNodeMap(kvp.Key)

            ' Example: keys 0 and 5 both resolve to the system of systems. The pass for 0 creates
            ' and attaches the collections, and the pass for 5 adds into the same ones.
            If nodeIDSets.ContainsKey(node) Then
               sysIDs = nodeIDSets(node)
               sysQtys = nodeQtySets(node)
            Else
               nodeIDSets.Add(node, sysIDs)
               nodeQtySets.Add(node, sysQtys)

               '  add system IDs collection to node
               node.AddObject("ModelIDs", sysIDs)
               node.AddObject("ModelQuantities", sysQtys)
            End If

            '  retrieve all systems in the node from the database
            Dim query As String = "SELECT SystemTypeID,ParentNodeID FROM iSystems " & 
                                  "WHERE ParentNodeID = " & kvp.Key
            Dim recSet As New ADODB.Recordset()
            recSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            '  skip the rest of this pass if no systems in the node
            If recSet.RecordCount <= 0 Then
               recSet.Close()
               ' A node with no systems keeps the empty ModelIDs and ModelQuantities already
               ' attached above.
               Continue For
            End If

            '  iterate through all systems
            While Not recSet.EOF
               Dim fields As ADODB.Fields = recSet.Fields

               ' The row's SystemTypeID must be a key of _modIDMap; a type missing from
               ' iSystemTypes makes the lookup below throw KeyNotFoundException.
               Dim smdbSysTypeID As Integer = CInt(fields.Item("SystemTypeID").Value)
               '  assuming AmosTmoID equals sys type
               Dim sysGuid As Guid = _modIDMap(smdbSysTypeID)

               '  add system to the multiplicities collection
               If Not sysQtys.ContainsKey(sysGuid) Then
                  ' Counts instances of each model within this node. Two rows of the same type
                  ' give a quantity of 2, while the GUID appears only once in ModelIDs.
                  sysQtys.Add(sysGuid, 1)
               Else
                  sysQtys(sysGuid) += 1
               End If

               '  add sysid to the systems collection
               If sysIDs.Contains(sysGuid) = False Then
                  sysIDs.Add(sysGuid)
               End If

               recSet.MoveNext()
            End While
            recSet.Close()
         Next

         Return errLog
      End Function

      ''' <summary>
      ''' Copies StringID, Notes, Units and ImprovementType from the prototype and gives the
      ''' constraint a new GUID. Callers keep that GUID as a reference.
      ''' </summary>
      Protected Overridable Function ReadConstraintBaseData(writer As IOutputArchiveNode, proto As Constraint,
                                                            Optional errLog As Log = Nothing) As Pair(Of Guid, Log)
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  add basic constraint data to the node
         writer.AddString("StringID", proto.StringID)
         writer.AddString("Notes", proto.Notes)
         Dim cGUID As Guid = Guid.NewGuid()
         writer.AddObject("GUID", cGUID)
         writer.AddString("Units", proto.Units)
         ' ImprovementType is stored as a byte.
         writer.AddByte("ImprovementType", proto.ImprovementType)

         Return Common.Util.UtilFuncs.MakePair(cGUID, errLog)
      End Function

      ''' <summary>
      ''' Adds the same five measures to every model and reads nothing from the database. Each has
      ''' weight 1, limit and objective 0, stiffness 1 and empty units.
      ''' </summary>
      Protected Overridable Function ReadProtoPerfMeasureData(reader As ADODB.Connection,
                                                      parentNode As IOutputArchiveNode,
                                                      Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  get proto data for mop value
         Dim cNode As IOutputArchiveNode = parentNode.AddEmptyChildNode(GetType(MOPValueModelPerformanceMeasure), "MOP Value")

         cNode.AddString("StringID", "MOP Value")
         cNode.AddObject("GUID", Guid.NewGuid())
         cNode.AddDouble("Weight", 1.0)
         cNode.AddString("Notes", String.Empty)
         cNode.AddDouble("Limit", 0.0)
         cNode.AddDouble("Objective", 0.0)
         cNode.AddByte("Stiffness", 1)
         cNode.AddString("Units", "")
         ' The MOP value uses Maximize, as do availability and MTBF below; the two downtime
         ' measures use Minimize.
         cNode.AddByte("ImprovementType", ImprovementType.Maximize)

         'get proto data for availability
         cNode = parentNode.AddEmptyChildNode(GetType(AvailabilityModelReliabilityMeasure), "Availability")

         cNode.AddString("StringID", "Availability")
         cNode.AddObject("GUID", Guid.NewGuid())
         cNode.AddDouble("Weight", 1.0)
         cNode.AddString("Notes", String.Empty)
         cNode.AddDouble("Limit", 0.0)
         cNode.AddDouble("Objective", 0.0)
         cNode.AddByte("Stiffness", 1)
         cNode.AddString("Units", "")
         cNode.AddByte("ImprovementType", ImprovementType.Maximize)

         'get proto data for downtime
         cNode = parentNode.AddEmptyChildNode(GetType(MeanDowntimeModelReliabilityMeasure), "Mean Downtime")

         cNode.AddString("StringID", "Mean Downtime")
         cNode.AddObject("GUID", Guid.NewGuid())
         cNode.AddDouble("Weight", 1.0)
         cNode.AddString("Notes", String.Empty)
         cNode.AddDouble("Limit", 0.0)
         cNode.AddDouble("Objective", 0.0)
         cNode.AddByte("Stiffness", 1)
         cNode.AddString("Units", "")
         cNode.AddByte("ImprovementType", ImprovementType.Minimize)

         'get proto data for annual downtime
         cNode = parentNode.AddEmptyChildNode(GetType(MeanAnnualDowntimeModelReliabilityMeasure), "Annual Downtime")

         cNode.AddString("StringID", "Annual Downtime")
         cNode.AddObject("GUID", Guid.NewGuid())
         cNode.AddDouble("Weight", 1.0)
         cNode.AddString("Notes", String.Empty)
         cNode.AddDouble("Limit", 0.0)
         cNode.AddDouble("Objective", 0.0)
         cNode.AddByte("Stiffness", 1)
         cNode.AddString("Units", "")
         cNode.AddByte("ImprovementType", ImprovementType.Minimize)

         'get proto data for MTBF
         cNode = parentNode.AddEmptyChildNode(GetType(MTBFModelReliabilityMeasure), "Mean Time Between Failures (MTBF)")

         cNode.AddString("StringID", "Mean Time Between Failures (MTBF)")
         cNode.AddObject("GUID", Guid.NewGuid())
         cNode.AddDouble("Weight", 1.0)
         cNode.AddString("Notes", String.Empty)
         cNode.AddDouble("Limit", 0.0)
         cNode.AddDouble("Objective", 0.0)
         cNode.AddByte("Stiffness", 1)
         cNode.AddString("Units", "")
         cNode.AddByte("ImprovementType", ImprovementType.Maximize)

         Return errLog
      End Function

      ''' <summary>
      ''' For one system type, joins its element rows to iElements and creates a ModelComponent per
      ''' row, with a failure rate and a downtime derived from the stored distributions. It also
      ''' rebuilds _compIDMap for that type.
      ''' </summary>
      Protected Overridable Function ReadAllComponentData(reader As ADODB.Connection, sysID As Integer,
                                                          parentNode As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  retrieve all component data from the database
         Dim query As String = "SELECT * FROM iSystemTypeElements " & _
                               "LEFT JOIN iElements ON iSystemTypeElements.ElementID = iElements.ID " & _
                               "WHERE SystemID = " & sysID.ToString()
         Dim recSet As New ADODB.Recordset()
         recSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

         ' A type with no components logs an error and returns without writing any component.
         If recSet.RecordCount <= 0 Then
            errLog.AddEntry(LogCategories.Error, "No components found in the supplied SoSAT database for system " & _
                                                   "with ID = " + sysID.ToString(), Nothing)
            recSet.Close()
            Return errLog
         End If

         '  create map for the MDB ID of every model component
         _compIDMap = New Dictionary(Of Integer, Guid)(CInt(recSet.RecordCount))

         '  iterate through all model components
         While Not recSet.EOF
            Dim fields As ADODB.Fields = recSet.Fields
            Dim sID As String = fields.Item("Name").Value.ToString()
            Dim eID As Integer = CInt(fields.Item("ElementID").Value)
            Dim compGuid As Guid = Guid.NewGuid()
            ' Keyed by ElementID so cutset rows, which name elements, can find the component GUID.
            ' A duplicate element within the type throws here.
            _compIDMap.Add(eID, compGuid)

            '  create a node for the component
            Dim node As IOutputArchiveNode = parentNode.AddEmptyChildNode(GetType(ModelComponent),
                                                                          "Model Component " & sID)

            '  populate node with data
            node.AddObject("GUID", compGuid)
            node.AddString("StringID", sID)
            node.AddString("Notes", String.Empty)

            '  calculate failure rate for the component based on the distribution parameters
            Dim distType As Integer = CInt(fields.Item("TTFDistribution").Value)
            ' Indexes 1 to 5 hold the TTF parameters and index 0 stays unused, so positions match
            ' the column numbers. Null columns become 0.0.
            Dim distPars(5) As Double
            distPars(1) = ResolveDoubleParam(fields.Item("TTFParam1").Value, 0.0)
            distPars(2) = ResolveDoubleParam(fields.Item("TTFParam2").Value, 0.0)
            distPars(3) = ResolveDoubleParam(fields.Item("TTFParam3").Value, 0.0)
            distPars(4) = ResolveDoubleParam(fields.Item("TTFParam4").Value, 0.0)
            distPars(5) = ResolveDoubleParam(fields.Item("TTFParam5").Value, 0.0)
            ' The rate is per unit of the mean time; for example, a direct mean of 200 gives
            ' 0.005.
            Dim failRate As Double = GetFailureRateFromTTFDist(distType, distPars)
            node.AddObject("FailureRate", New FailureRate(failRate))

            '  calculate repair time (downtime) based on the distribution parameters
            distType = CInt(fields.Item("TTRDistribution").Value)
            ' ReDim replaces the array with four new elements, and again only indexes 1 to 3 are
            ' used.
            ReDim distPars(3)
            distPars(1) = ResolveDoubleParam(fields.Item("TTRParam1").Value, 0.0)
            distPars(2) = ResolveDoubleParam(fields.Item("TTRParam2").Value, 0.0)
            distPars(3) = ResolveDoubleParam(fields.Item("TTRParam3").Value, 0.0)
            Dim MTTR As Double = GetRepairTimeFromTTRDist(distType, distPars)
            ' The mean repair time is stored as days.
            node.AddObject("Downtime", New TimeAccumulation(MTTR, TimeAccumulation.Units.Days))

            recSet.MoveNext()
         End While

         '  return
         recSet.Close()
         Return errLog
      End Function

      ''' <summary>
      ''' Converts a database value to Double and substitutes the default for DBNull. Any other
      ''' value goes through CDbl, which throws if the value is not numeric.
      ''' </summary>
      Protected Overridable Function ResolveDoubleParam(param As Object, Optional [default] As Double = 0.0) As Double
         If param Is DBNull.Value Then Return [default]
         Return CDbl(param)
      End Function

      ''' <summary>
      ''' Creates a ModelFunction per iSystemTypeFunctionalAreas row for the type, with placeholder
      ''' MOP name and units and the baseline from the database, then adds its simple and parallel
      ''' cutsets. Returns the GUID of the function named Operability.
      ''' </summary>
      Protected Overridable Function ReadAllModFuncData(reader As ADODB.Connection, sysID As Integer,
                                                        sysSID As String, parentNode As IOutputArchiveNode,
                                                        Optional errLog As Log = Nothing) As Pair(Of Guid, Log)
         Common.Logging.UtilFuncs.ValidateLog(errLog)

         '  retrieve all model function data from the database
         Dim query As String = "SELECT ID,Name,MOPBaseLine FROM iSystemTypeFunctionalAreas WHERE SystemID = " & sysID.ToString()
         Dim recSet As New ADODB.Recordset()
         ' Stays Guid.Empty unless a function named exactly "Operability" is found; if several
         ' share that name, the last one wins.
         Dim outGuid As Guid = Guid.Empty
         recSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

         If recSet.RecordCount <= 0 Then
            errLog.AddEntry(LogCategories.Error, _
                            "No model functions found in supplied SoSAT database for system with ID = " & sysID.ToString(), Nothing)
            recSet.Close()
            Return Common.Util.UtilFuncs.MakePair(outGuid, errLog)
         End If

         '  iterate through model functions
         While Not recSet.EOF
            Dim fields As ADODB.Fields = recSet.Fields
            Dim hasSimpleCutsets As Boolean = False
            Dim sID As String = fields.Item("Name").Value.ToString()
            Dim eID As Integer = CInt(fields.Item("ID").Value)
            Dim modFuncGuid As Guid = Guid.NewGuid()

            '  create a node for the model function
            Dim funcNode As IOutputArchiveNode = parentNode.AddEmptyChildNode(GetType(ModelFunction), modFuncGuid.ToString())

            '  populate node with data
            funcNode.AddObject("GUID", modFuncGuid)
            funcNode.AddString("StringID", sID)
            funcNode.AddString("Notes", String.Empty)
            funcNode.AddString("MOPName", "Undefined")
            funcNode.AddString("MOPUnits", "N/A")
            ' A null baseline becomes 0.0.
            funcNode.AddDouble("Baseline", ResolveDoubleParam(fields.Item("MOPBaseline").Value, 0.0))
            If sID = "Operability" Then
               outGuid = modFuncGuid
            End If

            '  define query for simple cutset data
            query = "SELECT ElementID FROM iSystemTypeFunctionCutSets WHERE Type = 1 AND ElementType = 0 AND " & _
                    "FunctionalAreaID = " & eID.ToString()

            ' Type 1 rows are simple cutsets. Each row becomes one cutset whose single term is the
            ' component with that ElementID at quantity 1, named Simple 1, Simple 2 and so on.
            Dim recSet2 As New ADODB.Recordset()
            recSet2.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim ind As Integer = 1
            While Not recSet2.EOF
               hasSimpleCutsets = True
               Dim cutsetGuid As Guid = Guid.NewGuid
               ' Terms are resolved through _compIDMap, so each ElementID must be among the
               ' components just read for this type, or the lookup throws.
               Dim node As IOutputArchiveNode = funcNode.AddEmptyChildNode(GetType(SimpleCutset), "Current " & cutsetGuid.ToString())

               '  make up the cause SID
               Dim causeID As Guid = _compIDMap(CInt(recSet2.Fields.Item("ElementID").Value))

               '  populate node with data
               node.AddObject("GUID", cutsetGuid)
               node.AddString("StringID", "Simple " & ind.ToString())
               node.AddString("Notes", String.Empty)
               node.AddObject("TermID", causeID)
               node.AddInt32("TermQty", 1)
               recSet2.MoveNext()
               ind += 1
            End While

            '  define query for parallel cutset data
            query = "SELECT ElementID,CutsetLevel FROM iSystemTypeFunctionCutSets WHERE Type = 2 AND ElementType = 0 AND " & _
                    "FunctionalAreaID = " & eID.ToString()

            ' Closes the simple-cutset recordset and opens a new one for the Type 2 rows.
            recSet2.Close()
            recSet2 = New ADODB.Recordset()
            recSet2.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            '  here is where the fun begins.  we have to use a dictionary to pick
            '  out all of the unique level values in the recordset, and then create
            '  a dictionary of sets (sorry) for each level
            Dim cutsets As New Dictionary(Of Integer, LinkedList(Of Guid))
            ' Groups Type 2 rows by CutsetLevel. Rows (level 1, A), (level 1, B) and (level 2, C)
            ' give two parallel cutsets, {A, B} and {C}.
            While Not recSet2.EOF
               Dim plevel As Integer = CInt(recSet2.Fields.Item("CutsetLevel").Value)
               '  make up the cause SID
               Dim causeID As Guid = _compIDMap(CInt(recSet2.Fields.Item("ElementID").Value))
               Dim termIDs As LinkedList(Of Guid) = Nothing

               '  add cause to parallel list
               If Not cutsets.TryGetValue(plevel, termIDs) Then
                  termIDs = New LinkedList(Of Guid)()
                  cutsets.Add(plevel, termIDs)
               End If
               termIDs.AddLast(causeID)

               recSet2.MoveNext()
            End While
            recSet2.Close()

            '  for each pcutset associated with the model function, create a pcutset node
            '  and write in all of the data
            ind = 1
            ' Each level's term list becomes one ParallelCutset, numbered Parallel 1, Parallel 2
            ' in the order the dictionary enumerates its values. TermQtys starts empty.
            For Each causes As LinkedList(Of Guid) In cutsets.Values
               ' The flag is also set here, so the warning below fires only when a function has
               ' neither simple nor parallel cutsets.
               hasSimpleCutsets = True
               Dim cutsetGuid As Guid = Guid.NewGuid
               Dim node As IOutputArchiveNode = funcNode.AddEmptyChildNode(GetType(ParallelCutset), "Current " & cutsetGuid.ToString())

               '  populate node with data
               node.AddObject("GUID", cutsetGuid)
               node.AddString("StringID", "Parallel " & ind.ToString())
               node.AddString("Notes", String.Empty)
               node.AddObject("TermIDs", causes)
               node.AddObject("TermQtys", New Dictionary(Of Guid, Integer))
               ind += 1
            Next

            If hasSimpleCutsets = False Then
               errLog.AddEntry(LogCategories.Warning, "Model function """ & sID & """ (index = " & eID.ToString() & _
                               ") for system """ & sysSID & """ was not found to have any importable cutsets.  It " & _
                               "has been added to the model regardless.", Nothing)
            End If
            ' Moves to the next function; the cutset recordset for this one is already closed.
            recSet.MoveNext()
         End While

         '  return
         recSet.Close()
         Return Common.Util.UtilFuncs.MakePair(outGuid, errLog)
      End Function

      ''' <summary>
      ''' Turns a time-to-failure distribution code and its parameters into a constant failure rate,
      ''' mostly as the inverse of a mean time. Code -1, unrecognised codes and non-positive means
      ''' all give 0.
      ''' </summary>
      Private Function GetFailureRateFromTTFDist(DistType As Integer, Pars As Double()) As Double
         '  If this is -1 the component is always up
         Select Case DistType
            Case -1
               Return 0
            ' Codes 0 and 5 take the first parameter as the mean time; for example, 250 gives a
            ' rate of 0.004.
            Case 0
               Dim result As Double = Pars(1)
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            ' For code 1 the distribution is evaluated first. A positive value at index 7 is
            ' returned as the rate; otherwise the inverse of its first parameter is used.
            Case 1
               Dim oWearoutDist As New Distribution()
               oWearoutDist.DistType = Distribution.eDistType.seWearout
               oWearoutDist(1) = CSng(Pars(1))
               oWearoutDist(2) = CSng(Pars(2))
               oWearoutDist(3) = CSng(Pars(3))
               oWearoutDist(4) = CSng(Pars(4))
               oWearoutDist(5) = CSng(Pars(5))
               Dim errmsg As String = ""
               Dim result As Double = oWearoutDist.DistVal(errmsg, 0.5, 0)
               If oWearoutDist(7) > 0 Then Return oWearoutDist(7)
               result = oWearoutDist(1)
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            ' Code 2 takes the first parameter as the rate itself, with no inversion.
            Case 2
               Return Pars(1)
            ' Codes 3, 6 and 9 build uniform, Weibull and gamma distributions and invert their
            ' mean. Parameters are narrowed to Single on the way in.
            Case 3
               Dim oUniformDist As New Distribution()
               oUniformDist.DistType = Distribution.eDistType.seUniform
               oUniformDist(1) = CSng(Pars(1))
               oUniformDist(2) = CSng(Pars(2))
               Dim result As Double = oUniformDist.MeanValue
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            Case 5
               Dim result As Double = Pars(1)
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            Case 6
               Dim oWeibullDist As New Distribution()
               oWeibullDist.DistType = Distribution.eDistType.seWeibull
               oWeibullDist(1) = CSng(Pars(1))
               oWeibullDist(2) = CSng(Pars(2))
               oWeibullDist(3) = CSng(Pars(3))
               Dim result As Double = oWeibullDist.MeanValue
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            Case 9
               Dim oGammaDist As New Distribution()
               oGammaDist.DistType = Distribution.eDistType.seGamma
               oGammaDist(1) = CSng(Pars(1))
               oGammaDist(2) = CSng(Pars(2))
               Dim result As Double = oGammaDist.MeanValue
               If result > 0 Then
                  Return 1 / result
               Else
                  Return 0
               End If
            Case Else
         End Select
         Return 0
         'bad distribution
      End Function

      ''' <summary>
      ''' Turns a time-to-repair distribution code and its parameters into a mean repair time. Codes
      ''' 0, 5 and 8 return the first parameter directly; codes 2, 3 and 4 return the mean of an
      ''' exponential, uniform or triangular distribution; -1 and any other code give 0.
      ''' </summary>
      Private Function GetRepairTimeFromTTRDist(DistType As Integer, Pars As Double()) As Double
         '  If this is -1 the component is always operational
         Select Case DistType
            Case -1

               Return 0
            Case 0
               Return Pars(1)
            Case 2
               Dim oExpoDist As New Distribution()
               oExpoDist.DistType = Distribution.eDistType.seExponential
               oExpoDist(1) = CSng(Pars(1))
               Return oExpoDist.MeanValue
            Case 3
               Dim oUniformDist As New Distribution()
               oUniformDist.DistType = Distribution.eDistType.seUniform
               oUniformDist(1) = CSng(Pars(1))
               oUniformDist(2) = CSng(Pars(2))
               Return oUniformDist.MeanValue
            Case 4
               Dim oTriangDist As New Distribution()
               oTriangDist.DistType = Distribution.eDistType.seTriangular
               oTriangDist(1) = CSng(Pars(1))
               oTriangDist(2) = CSng(Pars(2))
               oTriangDist(3) = CSng(Pars(3))
               Return oTriangDist.MeanValue
            Case 5
               Return Pars(1)
            Case 8
               Return Pars(1)
            Case Else
         End Select
         Return 0
         'bad distribution
      End Function

   End Class

#End Region

   ''' <summary>
   ''' One converter manager, registered under this importer's type, is shared by all importer
   ''' instances. Deserialize asks it for the converter that matches the database version.
   ''' </summary>
   Private Shared ReadOnly CONVERTER_MANAGER As New FormatConverterManager(Of ADODB.Connection, ADODB.Connection) _
      (GetType(SoSATMDBImporter))

   '''
   ''' Import a particular file into a TMO object model
   '''
   Public Overrides Function Import(fromFile As String) As Log
      ' Hydrates the archive built from the database into the driver's object model and passes the
      ' conversion log along.
      Dim result As Pair(Of Archive, Log) = Deserialize(fromFile)
      Return ImporterUtils.HydrateObjectModel("OPEN INPUT", fromFile, result.First, TMODriver.INSTANCE, result.Second)
   End Function

   ''' <summary>
   ''' Opens the file, reads its version, converts it, and tags the archive with the version and
   ''' file type. The connection is closed in Finally even when reading or conversion throws.
   ''' </summary>
   Protected Overridable Function Deserialize(fromFile As String) As Pair(Of Archive, Log)
      Dim errLog As New Log()
      '  open db connection
      Dim reader As New ADODB.Connection()
      Try
         ' The Jet 4.0 OLE DB provider opens Access .mdb files; the file path is passed as the
         ' connection string.
         reader.Provider = "Microsoft.Jet.OLEDB.4.0"
         reader.Open(fromFile)

         '  read db version
         Dim query As String = "SELECT * FROM DatabaseVersionInfo"
         Dim recSet As New ADODB.Recordset()
         recSet.Open(query, reader, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

         '  assign version
         Dim major As Object = recSet.Fields(1).Value
         ' Fields 1 to 4 of the first row give major, minor, fix and build; field 0 is skipped.
         Dim minor As Object = recSet.Fields(2).Value
         Dim fix As Object = recSet.Fields(3).Value
         Dim build As Object = recSet.Fields(4).Value
         Dim version As New Version(CInt(major), CInt(minor), CInt(fix), CInt(build))
         recSet.Close()

         '  acquire converter and convert database to archive
         Dim converter As IFormatConverter(Of ADODB.Connection, ADODB.Connection) =
            CONVERTER_MANAGER.GetConverterInstance(version)
         ' Conversion runs while the connection is still open, because the converter queries it
         ' directly.
         Dim result As Pair(Of Archive, Log) = converter.ConvertFrom(reader)

         '  finish initializing archive
         result.First.GlobalData.AddObject("ApplicationVersion", version)
         ' These globals tell hydration which version produced the data and that it is an input
         ' file.
         result.First.GlobalData.AddObject("FileType", "INPUT")
         Return result
      Finally
         '  close connection
         If reader.State <> CInt(ADODB.ObjectStateEnum.adStateClosed) Then
            ' Closes only a connection that is not already closed, since ADO raises an error when
            ' closing one that never opened.
            reader.Close()
         End If
      End Try
   End Function

   Public Sub New(app As TMODriver)
      MyBase.New(Nothing)
   End Sub

End Class
