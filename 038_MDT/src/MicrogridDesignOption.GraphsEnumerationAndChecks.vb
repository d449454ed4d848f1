' Builds a graph of this microgrid design option's nodes and lines, walks it for paths, and
' enumerates every realization of the option. Realizations come from an odometer over a flat list
' of per-component maximum choice indices, in which each bus option owns a slice. Results are
' cached per taboo mode under a lock, and the cached counts also answer the size properties. The
' remaining members gather to-do notes and verification entries from each child collection into
' one shared log, and handle cloning and deep equality.
Imports <xmlns:ns="MDT.xsd">
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Logging
Imports Common.Random
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Exceptions

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption


#Region "Fields"
#End Region 'Fields

#Region "Generation Limits"
    ''' <summary>
    ''' Passes MaxPossibleGeneration a selector that reads each realization's total hydro
    ''' generation; the minimum below does the same with MinPossibleGeneration.
    ''' </summary>
    Public ReadOnly Property MaxPossibleHydroGeneration As Double
        Get
            Return MaxPossibleGeneration(Function(real As MicrogridDesignOptionRealization) real.TotalHydroGeneration)
        End Get
    End Property

    Public ReadOnly Property MinPossibleHydroGeneration As Double
        Get
            Return MinPossibleGeneration(Function(real As MicrogridDesignOptionRealization) real.TotalHydroGeneration)
        End Get
    End Property
#End Region

#Region "Solving Support"
    ''' <summary>
    ''' Starts from an empty graph, so the result holds only this option's own nodes and lines.
    ''' </summary>
    Public Function BuildGraph() As Microgrid.Graph
        Return AppendIntoGraph(New Microgrid.Graph)
    End Function

    ''' <summary>
    ''' Nodes go in before edges because each edge finds its end nodes by indexing g with the line's
    ''' FirstNode and SecondNode.
    ''' </summary>
    Public Function AppendIntoGraph(g As Microgrid.Graph) As Microgrid.Graph
        AppendNodesIntoGraph(g)
        AppendEdgesIntoGraph(g)
        Return g
    End Function

    ''' <summary>
    ''' g may already hold nodes, as when a caller appends several options into one graph. Passing
    ''' False for includeTransformers leaves transformer nodes out.
    ''' </summary>
    Public Sub AppendNodesIntoGraph(g As Microgrid.Graph, _
                                    Optional ByVal includeTransformers As Boolean = True)
        Const nullable As INullable.NullStatusEnum = INullable.NullStatusEnum.CannotBeNull

        ' Plain nodes and load sections are added with CannotBeNull; switches, transformers,
        ' generators, storage and inverters go through addSpecifiedGraphNodes instead.
        addGraphNodes(myNodes, g, nullable)
        addSpecifiedGraphNodes(mySwitches, g)
        If includeTransformers Then
            addSpecifiedGraphNodes(myTransformers, g)
        End If
        For Each opt In myBusOpts
            Dim b = opt.Bus
            ' The ContainsKey guard adds a bus only once, even when several bus options share it
            ' or g already has it. A bus option with no bus still contributes its generators,
            ' storage and load sections.
            If b IsNot Nothing AndAlso Not g.ContainsKey(b) Then
                g.Add(New Microgrid.GNode(b, nullable, Nothing))
            End If

            addSpecifiedGraphNodes(opt.DieselGenerators, g)
            addSpecifiedGraphNodes(opt.NaturalGasGenerators, g)
            addSpecifiedGraphNodes(opt.PropaneGenerators, g)
            addSpecifiedGraphNodes(opt.SolarGenerators, g)
            addSpecifiedGraphNodes(opt.WindGenerators, g)
            addSpecifiedGraphNodes(opt.HydroGenerators, g)
            addSpecifiedGraphNodes(opt.Batteries, g)
            addSpecifiedGraphNodes(opt.UninterruptiblePowerSupplies, g)
            addSpecifiedGraphNodes(opt.Inverters, g)
            addGraphNodes(opt.LoadSections, g, nullable)
        Next
    End Sub

    Public Sub AppendEdgesIntoGraph(g As Microgrid.Graph)
        ' Without insertions the option's own line list is walked directly; it is copied only when
        ' lines must be split.
        Dim lns As IEnumerable(Of Line) = myLines
        If myInsertions.Count > 0 Then
            ' Works on a copy so that removing and replacing split lines leaves myLines untouched.
            Dim lnSet As New UIDHashSet(Of Line)(lns)

            ' Each insertion with a line swaps that line for two clones meeting at the inserted
            ' node. For a line of length 100 with BreakPoint 30, piece "-A" runs from the original
            ' first node to the inserted node with length 30, and piece "-B" runs on to the
            ' original second node with length 70. Two insertions on one line each split the
            ' original line, not each other's pieces.
            For Each i As MicrogridDesignOptionNodeInsertion In myInsertions
                If i.Line IsNot Nothing Then
                    lnSet.Remove(i.Line)
                    Dim lnA As Line = i.Line.Clone(False)
                    lnA.ParentNodeInsertion = i
                    lnA.StringID &= "-A"
                    lnA.Length = i.BreakPoint
                    lnA.SecondNode = i.Node
                    lnSet.Add(lnA)

                    Dim lnB As Line = i.Line.Clone(False)
                    lnB.ParentNodeInsertion = i
                    lnB.StringID &= "-B"
                    lnB.Length = i.Line.Length - i.BreakPoint
                    lnB.FirstNode = i.Node
                    lnSet.Add(lnB)
                End If
            Next

            lns = lnSet
        End If

        ' Null lines get no edge. A fixed line carries its first specification on the edge. Each
        ' edge is directed from FirstNode, whose out-edges list it, to SecondNode, whose in-edges
        ' list it.
        For Each ln In lns
            If Not ln.IsNull Then
                Dim e As New Microgrid.GEdge(ln, If(ln.IsFixed, ln.Specifications(0), Nothing), Nothing)
                e.Node1 = g(ln.FirstNode)
                e.Node2 = g(ln.SecondNode)
                e.Node1.OutEdges.Add(e)
                e.Node2.InEdges.Add(e)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds a fresh graph on every call; pass a graph to the overload below to reuse one.
    ''' </summary>
    Public Function BuildAllPaths() As System.Collections.Generic.IList(Of Path)
        Return BuildAllPaths(BuildGraph())
    End Function

    ''' <summary>
    ''' One result list and one visited set are shared by every FindPaths call, so whatever is
    ''' recorded from one start carries into the next. Bus nodes are tried first, then plain nodes,
    ''' and only nodes with outgoing edges start a search. Bus options without a bus are skipped.
    ''' </summary>
    Public Function BuildAllPaths(g As Microgrid.Graph) As System.Collections.Generic.IList(Of Path)
        Dim lst As New List(Of Path)(150)
        Dim vis As New HashSet(Of Integer)(150)
        If g Is Nothing Then g = BuildGraph()

        For Each bnode In myBusOpts
            Dim b As Bus = bnode.Bus
            If b IsNot Nothing Then
                Dim n As Microgrid.GNode = g(b)
                If n.OutEdges.Count <> 0 Then
                    FindPaths(n, lst, vis)
                End If
            End If
        Next

        For Each uNode In myNodes
            Dim n As Microgrid.GNode = g(uNode)
            If n.OutEdges.Count <> 0 Then
                FindPaths(n, lst, vis)
            End If
        Next

        Return lst
    End Function


#End Region

#Region "Intermediate Checks"
    ''' <summary>
    ''' Checks only this entity's own notes; the per-collection checks below handle the children.
    ''' </summary>
    Public Overridable Function CheckDesignOptionNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                               Optional ByVal ignoreCase As Boolean = True) As Log Implements IComplexOption.CheckDesignOptionNotesForToDos
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckNodeInsertionNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                                Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myInsertions, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckLineNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                       Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myLines, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckBusDesignOptionNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                                  Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myBusOpts, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckNodeNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                       Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myNodes, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckSwitchNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                         Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(mySwitches, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckDieselTankNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                             Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDieselTanks, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckPropaneTankNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myPropaneTanks, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckThermalLoadNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myThermalLoads, toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckTransformerNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTransformers, toDoLog, ignoreCase)
    End Function
    ''' <summary>
    ''' The first call's returned log becomes the shared log. Every later check writes into that
    ''' same instance and ignores its return value, and the base class adds this entity's own notes
    ''' last.
    ''' </summary>
    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                 Optional ByVal ignoreCase As Boolean = True) As Log
        toDoLog = CheckLineNotesForToDos(toDoLog, ignoreCase)
        CheckNodeNotesForToDos(toDoLog, ignoreCase)
        CheckBusDesignOptionNotesForToDos(toDoLog, ignoreCase)
        CheckSwitchNotesForToDos(toDoLog, ignoreCase)
        CheckTransformerNotesForToDos(toDoLog, ignoreCase)
        CheckNodeInsertionNotesForToDos(toDoLog, ignoreCase)
        CheckDieselTankNotesForToDos(toDoLog, ignoreCase)
        CheckPropaneTankNotesForToDos(toDoLog, ignoreCase)
        Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    End Function
#End Region

#Region "Install"
    ''' <summary>
    ''' Always throws; a design option is never installed directly into a microgrid.
    ''' </summary>
    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a microgrid design option directly into a microgrid.")
    End Sub

    ''' <summary>
    ''' Always throws, as for a microgrid.
    ''' </summary>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a microgrid design option directly into a site.")
    End Sub
#End Region

#Region "Cloneable Support"
    ''' <summary>
    ''' Both overloads hand copying to constructors, the second also retargeting the copy to forMG.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New MicrogridDesignOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forMG As Microgrid, _
                                    Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
        Return New MicrogridDesignOption(Me, forMG, copyUID)
    End Function
#End Region

#Region "Enumerable"

    ''' <summary>
    ''' Counts the taboo-filtered cache when one exists. The cache is read without taking _enumLock,
    ''' and ComputeEnumeratedSize is used only when nothing has been cached yet.
    ''' </summary>
    Public ReadOnly Property EnumeratedSize As Numerics.BigInteger Implements IComplexOption.EnumeratedSize
        Get
            ' Avoid locking here...
            If _cachedNonTabooReals IsNot Nothing Then
                Return _cachedNonTabooReals.Count
            Else
                Return ComputeEnumeratedSize(True)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives the display text declared for the EnumeratedSize property, not a count.
    ''' </summary>
    Public Shared ReadOnly Property EnumeratedSizeDescription As String
        Get
            Return GetDisplayValue(GetType(MicrogridDesignOption),
                                            NameOf(EnumeratedSize))
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as EnumeratedSize, but counts the full cache, which keeps taboo realizations.
    ''' </summary>
    Public ReadOnly Property FullEnumeratedSize As Numerics.BigInteger Implements IComplexOption.FullEnumeratedSize
        Get
            ' Avoid locking here...
            If _cachedReals IsNot Nothing Then
                Return _cachedReals.Count
            Else
                Return ComputeEnumeratedSize(False)
            End If
        End Get
    End Property

    ''' <summary>
    ''' A count of 0 logs NO_REALIZATIONS and a count of exactly 1 logs ONLY_1_REALIZATION. Any
    ''' larger count logs nothing.
    ''' </summary>
    Public Overridable Function CheckHasRealizations(Optional ByVal errLog As Log = Nothing) As Log Implements IComplexOption.CheckHasRealizations
        ValidateLog(errLog)

        Dim size As Numerics.BigInteger = EnumeratedSize
        If size = 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NO_REALIZATIONS,
                                 errLog,
                                 Me,
                                 Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        End If
        If size = 1 Then
            LOGENTMGR.AddEntryIf(ERRS.ONLY_1_REALIZATION,
                                 errLog,
                                 Me,
                                 Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Flattens every choice maximum into one list: shared lines, transformers, switches and tanks
    ''' come first, then each bus option's own list. The dictionary records each bus option's slice
    ''' as (start offset, length). With 3 shared entries and a first bus option returning 2 values,
    ''' that option maps to (3, 2) and the next one starts at 5.
    ''' </summary>
    Public Function GetMaxValueList() As Pair(Of IList(Of Int32), IDictionary(Of BusDesignOption, Pair(Of Int32, Int32)))
        Dim lst As New List(Of Int32)(100)
        AppendToMaxsList(lst, myLines, myTransformers, mySwitches, myDieselTanks, myPropaneTanks)
        Dim dict As New UIDDictionary(Of BusDesignOption, Pair(Of Int32, Int32))(myBusOpts.Count)
        For Each bo In myBusOpts
            Dim vList As IList(Of Int32) = bo.GetMaxValueList
            dict.Add(bo, New Pair(Of Int32, Int32)(lst.Count, vList.Count))
            lst.AddRange(vList)
        Next

        Return New Pair(Of IList(Of Int32), IDictionary(Of BusDesignOption, Pair(Of Int32, Int32)))(lst, dict)
    End Function

    ''' <summary>
    ''' Holds _enumLock for the whole call, and the Finally block releases it only if Enter reported
    ''' it was taken. A cached list for the requested mode is returned at once: ignoreTaboo True
    ''' uses the full cache, False the taboo-filtered one.
    ''' </summary>
    Public Function EnumerateFull(Optional ByVal ignoreTaboo As Boolean = True) As IReadOnlyList(Of MicrogridDesignOptionRealization)
        Dim lck As Boolean = False
        Try
            _enumLock.Enter(lck)

            If ignoreTaboo Then
                If _cachedReals IsNot Nothing Then
                    Return _cachedReals
                End If
            Else
                If _cachedNonTabooReals IsNot Nothing Then
                    Return _cachedNonTabooReals
                End If
            End If

            ' Don't compute values here if things have already been cached...
            Dim p As Pair(Of IList(Of Int32), IDictionary(Of BusDesignOption, Pair(Of Int32, Int32))) = GetMaxValueList()
            Dim maxs As IList(Of Int32) = p.First
            Dim bmap As IDictionary(Of BusDesignOption, Pair(Of Int32, Int32)) = p.Second
            Dim hasTaboo As Boolean = False

            ' With no maxima there is nothing to count through, so LoadRealizationsNoMaxs builds
            ' the result instead.
            If maxs.IsNullOrEmpty Then
                Return LoadRealizationsNoMaxs(ignoreTaboo, maxs, bmap, hasTaboo)
            End If

            ' The size is used only as the list's starting capacity, and CInt throws
            ' OverflowException if it exceeds Int32.MaxValue.
            Dim size As Int32 = CInt(EnumeratedSize)
            Dim values As New List(Of MicrogridDesignOptionRealization)(size)
            ' matrix acts as an odometer: one digit per max entry, each running from 0 to its
            ' maximum inclusive, all starting at 0.
            Dim matrix As New List(Of Int32)(maxs.Count)
            For m = 0 To maxs.Count - 1 Step 1
                matrix.Add(0)
            Next

            Dim j As Int32 = 0
            ' The last digit sweeps its whole range on each pass, then a carry resets maxed digits
            ' to 0 and bumps the next one to the left. For maxs [1, 2] the combinations are [0,0],
            ' [0,1], [0,2], [1,0], [1,1], [1,2], and the loop ends when the carry runs past digit
            ' 0. That gives (1+1)·(2+1) = 6 in all.
            While matrix(0) <= maxs(0)
                Dim i As Int32 = matrix.Count - 1
                For k As Int32 = 0 To maxs(i)
                    matrix(i) = k
                    Dim rName As String = StringID & " Realization " & j
                    ' j counts every combination, skipped ones too, so a realization's name stays
                    ' the same whether or not taboo ones are filtered. Taboo membership is looked
                    ' up by the hash code of that name.
                    If ignoreTaboo OrElse Not myTabooReals.ContainsKey(rName.GetHashCode()) Then
                        Dim real As MicrogridDesignOptionRealization = MakeRealization(matrix, bmap, rName)
                        values.Add(real)
                        ' hasTaboo becomes True once any realization kept in the list is empty.
                        If real.IsEmpty Then
                            hasTaboo = True
                        End If
                    End If
                    j += 1
                Next
                While matrix(i) >= maxs(i)
                    matrix(i) = 0
                    i -= 1
                    If i < 0 Then
                        Exit While
                    End If
                End While

                If i < 0 Then
                    Exit While
                End If

                matrix(i) += 1
            End While

            Dim emptyName As String = Me.EmptyRealizationName
            ' When no empty realization was produced, one named EmptyRealizationName is put first
            ' in the list, unless it is filtered as taboo.
            If Not hasTaboo Then
                If ignoreTaboo OrElse Not myTabooReals.ContainsKey(emptyName.GetHashCode()) Then
                    values.Insert(0, New MicrogridDesignOptionRealization(Me, emptyName))
                End If
            End If

            ' Bus option realization caches are cleared only after all realizations have been
            ' built.
            For Each bd In Me.BusOptions
                bd.ClearRealizationCache()
            Next

            ' The result goes into the cache for the mode just computed, so the other mode's cache
            ' is left as it was.
            Common.Util.UtilFuncs.AssignIf(ignoreTaboo,
                                _cachedReals,
                                _cachedNonTabooReals,
                                values)
            Return values
        Finally
            If lck Then
                _enumLock.Exit()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Wraps the cached list so it can be returned typed as the interface realization.
    ''' </summary>
    Public Function Enumerate(Optional ByVal ignoreTaboo As Boolean = True) As IReadOnlyList(Of IComplexOptionRealization) Implements IComplexOption.Enumerate
        Return New ListBaseView(Of MicrogridDesignOptionRealization, IComplexOptionRealization)(EnumerateFull(ignoreTaboo))
    End Function

    ''' <summary>
    ''' All taboo changes go into one sequential undo pack. With keepCurrentTaboo True, only
    ''' realizations not already taboo are re-tested, so existing taboo marks remain. With False,
    ''' every realization is re-tested and may be cleared.
    ''' </summary>
    Public Sub ApplyTabooFilter(tester As IRealizationTabooFilter, _
                                Optional ByVal keepCurrentTaboo As Boolean = True)
        Dim up As New TabooFilterUndoPack(Me, _
                                          "Apply """ & tester.Description & """ filter to all realizations of " & GetTypeAndIDString(),
                                          ICompoundUndoable.BehaviorType.Sequential)
        ' The enumeration is copied into a list before any taboo flag is set.
        For Each realization In Enumerate(Not keepCurrentTaboo).ToList()
            IsTaboo(realization, up) = tester(realization)
        Next
    End Sub

#End Region

#Region "Verification (IVerifiable)"

    ''' <summary>
    ''' Each Check method below verifies one child collection with no extra context. VerifyUsability
    ''' runs them all together.
    ''' </summary>
    Public Overridable Function CheckLines(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myLines, errLog, Nothing)
    End Function

    Public Overridable Function CheckNodes(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myNodes, errLog, Nothing)
    End Function

    Public Overridable Function CheckBusDesignOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myBusOpts, errLog, Nothing)
    End Function

    Public Overridable Function CheckSwitches(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(mySwitches, errLog, Nothing)
    End Function

    Public Overridable Function CheckTransformers(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myTransformers, errLog, Nothing)
    End Function

    Public Overridable Function CheckDieselTanks(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myDieselTanks, errLog, Nothing)
    End Function

    Public Overridable Function CheckPropaneTanks(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPropaneTanks, errLog, Nothing)
    End Function

    Public Overridable Function CheckThermalLoads(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myThermalLoads, errLog, Nothing)
    End Function

    Public Overridable Function CheckNodeInsertions(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myInsertions, errLog, Nothing)
    End Function

    ''' <summary>
    ''' Logs EMPTY_OPTION when IsEmpty holds; nothing is logged otherwise.
    ''' </summary>
    Public Overridable Function CheckForEmptyOption(Optional ByVal errLog As Log = Nothing) As Log Implements IComplexOption.CheckForEmptyOption
        ValidateLog(errLog)
        If IsEmpty Then
            LOGENTMGR.AddEntryIf(ERRS.EMPTY_OPTION,
                                 errLog,
                                 Me,
                                 Driver.LogEntryRegistry,
                                 FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' The option counts as owned only if its microgrid's DesignOptions collection contains it;
    ''' otherwise UNOWNED is logged.
    ''' </summary>
    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Microgrid.DesignOptions.Contains(Me) Then
            Return errLog
        Else
            LOGENTMGR.AddEntryIf(ERRS.UNOWNED,
                             errLog,
                             Me,
                             Driver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString))
            Return errLog
        End If
    End Function

    ''' <summary>
    ''' Reuses the log returned by the base check for every later check, so all entries end up in
    ''' one log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckLines(errLog)
        CheckNodes(errLog)
        CheckBusDesignOptions(errLog)
        CheckSwitches(errLog)
        CheckTransformers(errLog)
        CheckNodeInsertions(errLog)
        CheckDieselTanks(errLog)
        CheckPropaneTanks(errLog)
        CheckHasRealizations(errLog)
        CheckForEmptyOption(errLog)
        CheckIsOwned(errLog)
        Return errLog
    End Function
#End Region

#Region "Bus Option Splitting"
    ''' <summary>
    ''' Built on first read and then reused; nothing here ever clears _fixedPieces.
    ''' </summary>
    Public ReadOnly Property FixedParts As FixedPieces
        Get
            If _fixedPieces Is Nothing Then
                _fixedPieces = GenerateFixedPieces()
            End If
            Return _fixedPieces
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Gives the empty realization its name, which is also the key whose hash decides whether that
    ''' realization is taboo.
    ''' </summary>
    Public ReadOnly Property EmptyRealizationName As String Implements IComplexOption.EmptyRealizationName
        Get
            Return StringID & " Empty Realization"
        End Get
    End Property

#Region "ToString and Equality"

    ''' <summary>
    ''' Anything other than the same reference or another MicrogridDesignOption is decided by the =
    ''' operator.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim mdo = TryCast(obj, MicrogridDesignOption)
        Return mdo IsNot Nothing AndAlso Me = mdo
    End Function

    ''' <summary>
    ''' Compares base fields first, then color, then each child list under idMap. The AndAlso chain
    ''' stops at the first mismatch. Taboo dictionaries are compared by their keys and name strings
    ''' without an id map.
    ''' </summary>
    Public Overrides Overloads Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        Dim mdo As MicrogridDesignOption

        If other Is Me Then
            Return True
        Else
            mdo = TryCast(other, MicrogridDesignOption)
            If mdo Is Nothing Then
                Return False
            ElseIf Not MyBase.Equals(mdo, idMap) Then
                Return False
            Else
                Return _color = mdo._color AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myLines, myLines, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myNodes, myNodes, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myBusOpts, myBusOpts, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.mySwitches, mySwitches, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myTransformers, myTransformers, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myThermalLoads, myThermalLoads, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myDieselTanks, myDieselTanks, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myPropaneTanks, myPropaneTanks, idMap, True) AndAlso
                       Common.Entities.UtilFuncs.ItemListEquality(mdo.myInsertions, myInsertions, idMap, True) AndAlso
                       Common.Collections.UtilFuncs.ItemListEquality(Of String, String)(myTabooReals, mdo.myTabooReals, Nothing)
            End If
        End If
    End Function
#End Region

End Class
