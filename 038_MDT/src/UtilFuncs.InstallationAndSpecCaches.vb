' Holds helpers for the microgrid model. They rebuild suboption dependencies from necessitation
' dependencies and save CSV load data as a binary archive. They install entities into a site,
' microgrid or bus, move items out of design options, and clear or gather specification caches.
' InitializeDB sets the AppDomain's DataDirectory value and then checks that the database file
' named in the connection string setting exists there, using ExtractDBName. The route helpers walk
' a Microgrid.Graph and use each edge's Color as a visited mark, so edges that are already colored
' are skipped.
Imports System.IO
Imports DCxDataSet
Imports System.Runtime.Serialization.Formatters.Binary

Imports Common
Imports Common.DotNetEnhancements
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Drawing
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Numeric
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Time
Imports Common.Exceptions
Imports Common.Extensions.LINQ
Imports Common.Extensions.MathNet
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports Common.ValueTypes
Imports Common.Structures

Partial Public Module UtilFuncs

    ''' <summary>
    ''' Returns Nothing when the target option or suboption cannot be found in the dependency's own
    ''' microgrid. Otherwise every resolvable term's suboption goes into one shared
    ''' SuboptionDependencyTerm. Terms whose option or suboption is missing are skipped, so the
    ''' single term may end up holding no suboptions.
    ''' </summary>
    Function MakeTMONecessitationDependency(dp As MicrogridNecessitationDependency) As DRANONO.NecessitationModelSuboptionDependency
        Dim mdl = dp.Microgrid

        Dim localOpt = FindTechOption(mdl, dp.TargetOption)
        If localOpt Is Nothing Then Return Nothing

        Dim targSO = FindTechSuboption(localOpt, dp.TargetSuboption)
        If targSO Is Nothing Then Return Nothing

        ' The dependency is set to use period responses only, with cumulative and single-value
        ' responses off.
        Dim newDP As New DRANONO.NecessitationModelSuboptionDependency(mdl) With {.UseCumulativeResponses = False,
                                                                              .UsePeriodResponses = True,
                                                                              .UseSingleValueResponse = False}
        newDP.TargetSuboption = targSO
        ' The name is the option's StringID plus " Dependency", generated against the microgrid's
        ' existing suboption dependencies. The new dependency is not added to that list here;
        ' callers decide where it goes.
        newDP.StringID = GenerateTempName(localOpt.StringID + " Dependency", 1, mdl.NecessitationSuboptionDependencies, False, False)
        Dim term = New DRANONO.SuboptionDependencyTerm(newDP)
        For Each t In dp.Terms
            Dim op = FindTechOption(mdl, t.OptionEntity)
            If op Is Nothing Then Continue For
            Dim so = FindTechSuboption(op, t.SuboptionEntity)
            If so IsNot Nothing Then term.Suboptions.Add(so)
        Next
        newDP.SuboptionTerms.Add(term)
        Return newDP
    End Function

    Sub LoadAllDependencies(s As Site)
        ' Like the microgrid overload, this list is cleared first, so rebuilding does not
        ' duplicate entries. Each microgrid's list is then rebuilt separately.
        Dim newDPs = s.NecessitationSuboptionDependencies
        newDPs.Clear()
        ' Site-level dependencies are still resolved against each dependency's own Microgrid, but
        ' the results are kept in the site's list.
        For Each dep In s.NecessitationDependencies
            Dim newDp = MakeTMONecessitationDependency(dep)
            If newDp IsNot Nothing Then newDPs.Add(newDp)
        Next

        Dim mgs = s.Microgrids
        ' Each microgrid's own list is then rebuilt by the overload below.
        For Each m In mgs
            LoadAllDependencies(m)
        Next
    End Sub

    ''' <summary>
    ''' Dependencies that cannot be resolved are dropped, so the rebuilt list can be shorter than
    ''' NecessitationDependencies.
    ''' </summary>
    Sub LoadAllDependencies(mg As Microgrid)
        Dim newDPs = mg.NecessitationSuboptionDependencies
        newDPs.Clear()

        For Each dep In mg.NecessitationDependencies
            Dim newDp = MakeTMONecessitationDependency(dep)
            If newDp IsNot Nothing Then newDPs.Add(newDp)
        Next
    End Sub

    ''' <summary>
    ''' Reads the CSV, keeps the first data series as the load data, and writes the configuration to
    ''' "&lt;storedFileName&gt;.msrd" in the load data directory. It returns the configuration it
    ''' built.
    ''' </summary>
    Public Function CreateStoredLoadConfiguration(fromCSVFile As String, storedFileName As String, tierType As LoadTier, period As Integer,
                                                         periodUnits As TimeAccumulation.Units, int As Integer, intUnits As TimeAccumulation.Units,
                                                         Optional notes As String = "", Optional errLog As Log = Nothing) As StoredTierLoadConfiguration
        ValidateLog(errLog)

        Dim path = Driver.MakeLoadDataDirectory()
        ' Only s.First is used, so if reading leaves the list empty, First throws.
        Dim s As New List(Of IList(Of Double))(1)
        ReadCSVDataFromFile(fromCSVFile, s, errLog)
        Dim stld As New StoredTierLoadConfiguration With {.LoadTier = tierType,
                                                              .Period = period, .PeriodUnits = periodUnits,
                                                              .Interval = int, .IntervalUnits = intUnits,
                                                              .LoadData = s.First}
        stld.Notes = notes
        Dim file = System.IO.Path.Combine(path, storedFileName & ".msrd")
        ' FileMode.Create replaces any existing file of the same name.
        Dim fileStream As New FileStream(file, FileMode.Create)
        Dim formatter As New BinaryFormatter
        formatter.Binder = New Driver.CustomSerializationBinder()
        Dim a As New Archive(My.Application.Info.Version)
        ' The archive node is keyed by the configuration's type and GUID string, and
        ' SaveConfigurationData fills that node before the archive is written.
        Dim ndx = a.AddEmptyNode(stld.GetType, stld.GUID.ToString)
        stld.SaveConfigurationData(ndx, Nothing)
        a.WriteFormatted(formatter, fileStream)
        fileStream.Close()
        Return stld
    End Function

    ''' <summary>
    ''' The weight and volume totals pass a selector to the matching ComputeFixed*Property helper;
    ''' lines and pipes each have their own helper.
    ''' </summary>
    Public Function ComputeFixedWeight(items As IEnumerable(Of ISpecifiedBase)) As Double
        Return ComputeFixedProperty(items, Function(spec) spec.Weight)
    End Function
    Public Function ComputeFixedLineWeight(items As IEnumerable(Of Line)) As Double
        Return ComputeFixedLineProperty(items, Function(spec) spec.Weight)
    End Function
    Public Function ComputeFixedPipeWeight(items As IEnumerable(Of WaterPipe)) As Double
        Return ComputeFixedPipeProperty(items, Function(spec) spec.Weight)
    End Function

    Public Function ComputeFixedVolume(items As IEnumerable(Of ISpecifiedBase)) As Double
        Return ComputeFixedProperty(items, Function(spec) spec.Volume)
    End Function
    Public Function ComputeFixedLineVolume(items As IEnumerable(Of Line)) As Double
        Return ComputeFixedLineProperty(items, Function(spec) spec.Volume)
    End Function
    Public Function ComputeFixedPipeVolume(items As IEnumerable(Of WaterPipe)) As Double
        Return ComputeFixedPipeProperty(items, Function(spec) spec.Volume)
    End Function

    ''' <summary>
    ''' The sole microgrid of the site wins even over the item's own Microgrid; the item's microgrid
    ''' is used only when the site has zero or several. For example, with two microgrids and
    ''' item.Microgrid Nothing, this throws.
    ''' </summary>
    Public Sub InstallMicrogridEntity(item As IMicrogridEntity, into As Site,
                                             itemType As String, Optional undos As IUndoPack = Nothing)
        If into.Microgrids.Count = 1 Then item.Install(into.Microgrids.First, undos) : Exit Sub
        If item.Microgrid IsNot Nothing Then item.Install(item.Microgrid, undos) : Exit Sub
        Throw New ApplicationError("Cannot install " & MakeAorAnPhrase(itemType, False) & " into a site for which a singular microgrid cannot be identified.")
    End Sub
    ''' <summary>
    ''' The priority is the reverse of the microgrid case: the item's own Bus is used first, and the
    ''' microgrid's sole bus only when the item has none.
    ''' </summary>
    Public Sub InstallBusEntity(item As IBusEntity, into As Microgrid,
                                       itemType As String, Optional undos As IUndoPack = Nothing)
        If item.Bus IsNot Nothing Then item.Install(item.Bus, undos) : Exit Sub
        If into.Busses.Count = 1 Then item.Install(into.Busses.First, undos) : Exit Sub
        Throw New ApplicationError("Cannot install " & MakeAorAnPhrase(itemType, False) & " into a microgrid for which a singular bus cannot be identified.")
    End Sub
    ''' <summary>
    ''' Adds <paramref name="item"/> to the collection <paramref name="colOf"/> picks from
    ''' <paramref name="into"/>, first renaming it if its name is already taken there.
    ''' </summary>
    Public Sub InstallBusEntity(Of EntT As IBusEntity)(item As EntT, into As Bus,
                                                       colOf As Func(Of Bus, IKeyedCollectionWithUndo(Of Guid, EntT)),
                                                       Optional undos As IUndoPack = Nothing)
        Dim col As IKeyedCollectionWithUndo(Of Guid, EntT) = colOf(into)
        ' The rename happens before Add, so the item enters the collection under its final
        ' StringID; Add also records the change in undos.
        item.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of EntT)(item.StringID, 1, col, True, False)
        col.Add(item, undos)
    End Sub
    ''' <summary>
    ''' Moves every item of a microgrid design option's collection <paramref name="from"/> back into the
    ''' model's collection <paramref name="into"/>: each is added there, then removed from the option,
    ''' both recorded in <paramref name="undos"/> so one undo puts them all back.
    ''' </summary>
    Public Sub UnloadItemsFromMicrogridOption(Of T As IUniquelyIdentified)(into As IKeyedCollectionWithUndo(Of Guid, T),
                                                                          from As IKeyedCollectionWithUndo(Of Guid, T),
                                                                          undos As IUndoPack)
        ' A copy is walked because the option's collection shrinks as items leave it.
        For Each item As T In New List(Of T)(from)
            into.Add(item, undos)
            from.Remove(item, undos)
        Next
    End Sub

    ''' <summary>
    ''' The water network counterpart of <see cref="UnloadItemsFromMicrogridOption"/>.
    ''' </summary>
    Public Sub UnloadItemsFromWaterNetworkOption(Of T As IUniquelyIdentified)(into As IKeyedCollectionWithUndo(Of Guid, T),
                                                                             from As IKeyedCollectionWithUndo(Of Guid, T),
                                                                             undos As IUndoPack)
        UnloadItemsFromMicrogridOption(into, from, undos)
    End Sub

    ''' <summary>
    ''' Detaches every entity of <paramref name="list"/> (see <see cref="IEntity.Detach"/>) and then
    ''' empties the list. Nothing is recorded for undo; this is for clearing a whole model.
    ''' </summary>
    Public Sub ClearListWithDetach(Of KeyT, T As IEntity)(list As IKeyedCollectionWithUndo(Of KeyT, T))
        If list Is Nothing Then Return
        ' A copy is walked so the loop does not depend on the list staying unchanged while each
        ' entity detaches.
        For Each item As T In New List(Of T)(list)
            item.Detach()
        Next
        list.Clear()
    End Sub

    ''' <summary>
    ''' True when every one of <paramref name="cols"/> is Nothing or holds no item.
    ''' </summary>
    Public Function AllNullOrEmpty(ParamArray cols As IEnumerable()) As Boolean
        ' Nothing entries are skipped, and MoveNext tests for a first item without counting. For
        ' example, (Nothing, empty) gives True, a call with no arguments gives True, and (empty,
        ' {1}) gives False.
        For Each col In cols
            If col Is Nothing Then Continue For
            If col.GetEnumerator().MoveNext() Then Return False
        Next
        Return True
    End Function

    Public Sub InstallWaterNetEntity(item As IWaterEntity, into As Site,
                                            itemType As String, Optional undos As IUndoPack = Nothing)
    End Sub

    ''' <summary>
    ''' Each set is forwarded to the single-set overload, where every specification clears its own
    ''' caches.
    ''' </summary>
    Public Sub ClearStoreSpecificationCaches(ParamArray entSets As IEnumerable(Of ISpecifiedBase)())
        For Each es In entSets : ClearStoreSpecificationCaches(es) : Next
    End Sub
    Public Sub ClearStoreSpecificationCaches(from As IEnumerable(Of ISpecifiedBase))
        For Each spec In from
            spec.ClearStoreSpecificationCaches()
        Next
    End Sub
    ''' <summary>
    ''' Results are appended to specList set by set, in argument order; nothing already in specList
    ''' is removed here.
    ''' </summary>
    Public Sub GatherUnresolvedSpecifications(specList As IList(Of UnresolvedSpecInfo), ParamArray entSets As IEnumerable(Of ISpecifiedBase)())
        For Each es In entSets : GatherUnresolvedSpecifications(es, specList) : Next
    End Sub
    Public Sub GatherUnresolvedSpecifications(from As IEnumerable(Of ISpecifiedBase), specList As IList(Of UnresolvedSpecInfo))
        For Each spec In from
            spec.GatherUnresolvedSpecifications(specList)
        Next
    End Sub

    ''' <summary>
    ''' Lets a StringID lookup be passed where a delegate taking the entity is needed.
    ''' </summary>
    Public Function StringIDExtractor(Of T As IStringIdentified)(arg As T) As String
        Return arg.StringID
    End Function

    Public Sub InitializeDB(Optional pth As String = Nothing)
        Try
            ' The default folder is under Common Documents, and its name ends in the application
            ' version, so each version gets a separate folder.
            If String.IsNullOrEmpty(pth) Then pth = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Microgrid Design Toolkit v" & My.Application.Info.Version.ToString)
            If Not Directory.Exists(pth) Then Directory.CreateDirectory(pth)
            ' ADO.NET substitutes this DataDirectory value for |DataDirectory| in connection
            ' strings.
            AppDomain.CurrentDomain.SetData("DataDirectory", pth)
        Catch ex As Exception
            Throw New ApplicationException(
                New Log(LogCategories.Error, "Unable to find or create the Specification Database path """ & pth & """.  The reported error is " & Environment.NewLine & Environment.NewLine &
                Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & Environment.NewLine & Environment.NewLine &
                "The application cannot proceed and will now exit.").ToString())
        End Try

        Dim dbNm = ExtractDBName()
        ' The database file name comes from the connection string setting, and it is looked for in
        ' the folder just prepared.
        If Not File.Exists(System.IO.Path.Combine(pth, dbNm)) Then
            Throw New ApplicationException(
                New Log(LogCategories.Error, "Unable to find the Specification Database """ & dbNm & """ in path """ & pth & """.  The application cannot proceed and will now exit.").ToString())
        End If
    End Sub

    ''' <summary>
    ''' Returns a (label, value) pair. If either sequence is empty, both are empty strings. If there
    ''' is one allowable spec and one shown, it gives "Allowable Specification" and that spec's
    ''' StringID. If only one is shown, it gives "Chosen Specification" and its StringID. Otherwise
    ''' it gives the plural label and the shown count; for example, 5 allowable and 3 shown gives
    ''' ("Allowable Specifications", "3").
    ''' </summary>
    Friend Function GetSpecsLabel(Of SpecT, T As Entity)(allSpecs As IEnumerable(Of SpecT), dispSpecs As IEnumerable(Of T)) As (String, String)
        If allSpecs.Count() = 0 OrElse dispSpecs.Count = 0 Then Return (String.Empty, String.Empty)

        If allSpecs.Count = 1 AndAlso dispSpecs.Count = 1 Then
            Return ("Allowable Specification", dispSpecs.First.StringID)
        ElseIf dispSpecs.Count = 1 Then
            Return ("Chosen Specification", dispSpecs.First.StringID)
        Else
            Return ("Allowable Specifications", dispSpecs.Count.ToString)
        End If
    End Function

    ''' <summary>
    ''' Lines and Nodes always qualify and buses only when empty; any other entity does not.
    ''' </summary>
    Private Function IsEmptyRouteRelevantItem(item As IMicrogridEntity) As Boolean
        If TypeOf item Is Line Then Return True
        If TypeOf item Is Node Then Return True
        Dim busItem = TryCast(item, Bus)
        If busItem Is Nothing Then Return False
        Return busItem.IsEmpty
    End Function

    ''' <summary>
    ''' Moves the route's two end nodes, each being a node touched by fewer than two of the route's
    ''' own lines, to the front and back. The middle keeps its order. For example, with [N2, L1, N1,
    ''' L2, N3], where L1 joins N1–N2 and L2 joins N2–N3, N1 is found at index 2 and N3 at 4, giving
    ''' [N1, N2, L1, L2, N3].
    ''' </summary>
    Private Sub ArrangeRouteNodes(rte As Route, Optional graph As Microgrid.Graph = Nothing)
        If rte.Items.Count >= 3 Then
            Dim firstNdx As Integer = -1, lastNdx As Integer = -1
            Dim findingFirst = True
            For ndx = 0 To rte.Items.Count - 1
                Dim item = rte.Items(ndx)
                Dim nd = TryCast(item, IMicrogridNode)
                If nd IsNot Nothing Then
                    Dim connCount = 0
                    For Each other In rte.Items
                        If other IsNot item Then
                            Dim ln = TryCast(other, Line)
                            If ln IsNot Nothing AndAlso ln.ConnectsTo(nd) Then connCount += 1
                        End If
                    Next
                    ' The scan stops at the second end found; later nodes are not examined.
                    If connCount < 2 Then
                        If findingFirst Then
                            firstNdx = ndx
                            findingFirst = False
                        Else
                            lastNdx = ndx
                            Exit For
                        End If
                    End If
                End If
            Next
            Dim firstItem = rte.Items(firstNdx)
            Dim lastItem = rte.Items(lastNdx)
            ' The later index is removed first, so firstNdx still points at the same item when it
            ' is removed.
            rte.Items.RemoveAt(lastNdx)
            rte.Items.RemoveAt(firstNdx)
            rte.Items.Insert(0, firstItem)
            rte.Items.Add(lastItem)
        End If
    End Sub

    ''' <summary>
    ''' A graph node counts as removable only with at most two edges and when it is an empty Bus or
    ''' a plain Node. For example, a non-empty bus with two edges is not removable.
    ''' </summary>
    Private Function IsRemovable(n As Microgrid.GNode) As Boolean
        If n.AllEdges.Count() > 2 Then Return False
        Dim busNode = TryCast(n.MGNode, Bus)
        If busNode IsNot Nothing Then Return busNode.IsEmpty
        Return TypeOf n.MGNode Is Node
    End Function

    ''' <summary>
    ''' Performs a depth-first walk that appends each line and then its far node to the route. A
    ''' node that is not removable adds nothing.
    ''' </summary>
    Private Sub TraceToNextSelNodes(from As Microgrid.GNode, stopAt As Microgrid.GNode, g As Microgrid.Graph,
                                           taboo As UIDHashSet(Of IMicrogridNode), r As Route)
        Dim removable = IsRemovable(from)
        For Each edge In from.AllEdges
            ' Color.Empty marks an unwalked edge, and Black marks it as walked. An edge is marked
            ' even when its far node is already in taboo, so it is not tried again from the other
            ' side.
            If removable AndAlso edge.Color = System.Drawing.Color.Empty Then
                edge.Color = System.Drawing.Color.Black
                Dim other = edge.Line.OtherNode(from.MGNode)
                If Not taboo.Contains(other) Then
                    r.Items.Add(edge.Line)
                    taboo.Add(other)
                    r.Items.Add(other)
                    ' The walk continues only through a Node or an empty Bus that has at most two
                    ' edges. stopAt is still added to the route but is never walked from.
                    If IsEmptyRouteRelevantItem(other) Then
                        Dim nextNode = g(other)
                        If nextNode.AllEdges.Count() <= 2 Then
                            If stopAt Is Nothing OrElse nextNode IsNot stopAt Then
                                TraceToNextSelNodes(nextNode, stopAt, g, taboo, r)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the option list from scratch, in this order: lines, switches, transformers, tanks,
    ''' then each bus's generators, batteries, inverters and UPSs, and design options last.
    ''' </summary>
    Private Sub LoadAllTechnologyOptions(mg As Microgrid)
        mg.LocalTechnologyOptions.Clear()
        For Each ln In mg.Lines
            AddOption(mg, ln)
        Next
        For Each sw In mg.Switches
            AddOption(mg, sw)
        Next
        For Each xf In mg.Transformers
            AddOption(mg, xf)
        Next
        For Each dt In mg.DieselTanks
            AddOption(mg, dt)
        Next
        For Each pt In mg.PropaneTanks
            AddOption(mg, pt)
        Next
        For Each bs In mg.Busses
            For Each gen In bs.DieselGenerators
                AddOption(mg, gen)
            Next
            For Each gen In bs.PropaneGenerators
                AddOption(mg, gen)
            Next
            For Each gen In bs.NaturalGasGenerators
                AddOption(mg, gen)
            Next
            For Each gen In bs.SolarGenerators
                AddOption(mg, gen)
            Next
            For Each gen In bs.WindGenerators
                AddOption(mg, gen)
            Next
            For Each gen In bs.HydroGenerators
                AddOption(mg, gen)
            Next
            For Each bat In bs.Batteries
                AddOption(mg, bat)
            Next
            For Each inv In bs.Inverters
                AddOption(mg, inv)
            Next
            For Each ups In bs.UninterruptiblePowerSupplies
                AddOption(mg, ups)
            Next
        Next
        For Each dOpt In mg.DesignOptions
            AddOption(mg, dOpt)
        Next
    End Sub

    ''' <summary>
    ''' This is the water network counterpart: it clears the list and re-adds pipes, valves, pumps,
    ''' tanks, then design options.
    ''' </summary>
    Private Sub LoadAllTechnologyOptions(wn As WaterNetwork)
        wn.LocalTechnologyOptions.Clear()
        For Each pipe In wn.Pipes
            AddOption(wn, pipe)
        Next
        For Each vlv In wn.Valves
            AddOption(wn, vlv)
        Next
        For Each pmp In wn.Pumps
            AddOption(wn, pmp)
        Next
        For Each tnk In wn.Tanks
            AddOption(wn, tnk)
        Next
        For Each dOpt In wn.DesignOptions
            AddOption(wn, dOpt)
        Next
    End Sub

    ''' <summary>
    ''' Returns the single distinct TermT terminal found at the ends of all paths, apart from
    ''' ignore. It returns Nothing if there is none, if one path has TermT at both ends, or if two
    ''' paths name different terminals. For example, paths (T1, x) and (x, T1) give T1, while (T1,
    ''' x) and (T2, x) give Nothing.
    ''' </summary>
    Private Function FindSinglyConnectedTerminal(Of TermT As Node)(byPths As IEnumerable(Of Path), ignore As Object) As TermT
        Dim found As TermT = Nothing
        For Each pth In byPths
            Dim term1 = TryCast(pth.Node1, TermT)
            Dim term2 = TryCast(pth.Node2, TermT)
            If term1 Is ignore Then term1 = Nothing
            If term2 Is ignore Then term2 = Nothing
            If term1 IsNot Nothing AndAlso term2 IsNot Nothing Then Return Nothing
            If found Is Nothing Then
                ' A path with no TermT end leaves found as Nothing, so the search goes on to the
                ' next path.
                found = If(term1, term2)
            Else
                If term1 IsNot Nothing AndAlso term1 IsNot found Then Return Nothing
                If term2 IsNot Nothing AndAlso term2 IsNot found Then Return Nothing
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Finds "AttachDbFilename" in the connection string setting, then the first ';' after it. It
    ''' walks back from just before the ';' over letters, digits and dots. For example,
    ''' "...AttachDbFilename=|DataDirectory|\Specs.mdf;..." stops at '\' and yields "Specs.mdf". A
    ''' name containing any other character keeps only the part after it.
    ''' </summary>
    Private Function ExtractDBName() As String
        Dim conStr = My.Settings.SpecificationDBConnectionString
        Dim start = conStr.IndexOf("AttachDbFilename")
        Dim semi = conStr.IndexOf(";"c, start)
        Dim ndx As Integer
        For ndx = semi - 1 To start Step -1
            If Not Char.IsLetterOrDigit(conStr(ndx)) AndAlso conStr(ndx) <> "."c Then Exit For
        Next
        Return conStr.Substring(ndx + 1, semi - ndx - 1)
    End Function

End Module
