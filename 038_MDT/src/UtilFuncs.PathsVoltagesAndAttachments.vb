Imports System.Numerics
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.CompilerServices
Imports MDT.ComponentLoad
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Time
Imports Common.Units.Managed
Imports Common.Util
Imports DRANONO


Partial Public Module UtilFuncs

#Region "Item searching"

    ''' <summary>
    ''' Finds all SpecT specifications used in all Microgrids and MicrogridDesignOptions
    ''' </summary>
    ''' <param name="mgListGetter">Function that retrieves the list of assets
    ''' of interest for the given Microgrid</param>
    ''' <param name="mgOptionListGetter">Function that retrieves the list of assets
    ''' of interest for the given MicrogridDesignOption</param>
    Public Function FindAllUsedMicrogridItemSpecifications(Of SpecT As Specification,
                                                                     GenT As ISpecified(Of SpecT))(
                                                                     mgListGetter As Func(Of Microgrid, IEnumerable(Of GenT)),
                                                                     mgOptionListGetter As Func(Of MicrogridDesignOption, IEnumerable(Of GenT))
                                                                 ) As Collections.IReadOnlyCollection(Of SpecT)
        ' Specs are gathered into a single UIDHashSet across all microgrids, their items and
        ' their design options. The capacity of 16 is only the starting size.
        Dim retSet As New UIDHashSet(Of SpecT)(16)

        ' Every microgrid on the site is scanned, not only the current one. Design options are
        ' read through each microgrid's DesignOptions.
        For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
            'Add all specifications used by this Microgrid
            For Each item As GenT In mgListGetter(mg)
                For Each spec As SpecT In item.Specifications
                    retSet.Add(spec)
                Next
            Next
            'Add all specifications used by all MDOs
            For Each opt As MicrogridDesignOption In mg.DesignOptions
                For Each item As GenT In mgOptionListGetter(opt)
                    For Each spec As SpecT In item.Specifications
                        retSet.Add(spec)
                    Next
                Next
            Next
        Next

        Return retSet
    End Function


    ''' <summary>
    ''' Sees if the given water network item specification is used in any of the WaterNetwork objects, or their respective WaterNetworkDesignOptions
    ''' </summary>
    ''' <param name="wnListGetter">Function that retrieves the list of assets
    ''' of interest for the given WaterNetwork</param>
    ''' <param name="wnOptionListGetter">Function that retrieves the list of assets
    ''' of interest for the given WaterNetworkDesignOption</param>
    ''' <remarks>In this case, this returns false because there are no possible orphaned water network</remarks>
    Public Function IsWaterNetworkItemSpecificationUsed(Of SpecT As {Specification},
                                                                      GenT As ISpecified(Of SpecT))(spec As SpecT,
                                                                      wnListGetter As Func(Of WaterNetwork, IEnumerable(Of GenT)),
                                                                      wnOptionListGetter As Func(Of WaterNetworkDesignOption, IEnumerable(Of GenT))
                                                                      ) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Finds all SpecT specifications used in all WaterNetworks and WaterNetworkDesignOptions
    ''' </summary>
    ''' <param name="wnListGetter">Function that retrieves the list of assets
    ''' of interest for the given WaterNetwork</param>
    ''' <param name="wnOptionListGetter">Function that retrieves the list of assets
    ''' of interest for the given WaterNetworkDesignOption</param>
    ''' <remarks>In this case, this will always return an empty set because there are no possible orphaned water networks</remarks>
    Public Function FindAllUsedWaterNetItemSpecifications(Of SpecT As Specification,
                                                                    GenT As ISpecified(Of SpecT))(
                                                                    wnListGetter As Func(Of WaterNetwork, IEnumerable(Of GenT)),
                                                                    wnOptionListGetter As Func(Of WaterNetworkDesignOption, IEnumerable(Of GenT))
                                                                ) As Collections.IReadOnlyCollection(Of SpecT)
        Return New UIDHashSet(Of SpecT)(16)
    End Function

    ''' <summary>
    ''' Filters and/or removes paths from a collection that do not connect any 2 nodes of the specified type.
    ''' </summary>
    ''' <typeparam name="Node1T">Type of node that must be present on the path</typeparam>
    ''' <typeparam name="Node2T">Type of node that must be present on the path</typeparam>
    ''' <param name="fromPths">Collection of paths</param>
    ''' <param name="removeFiltered"><c>True</c> to remove any paths that do not represent this branch type</param>
    ''' <param name="ignoreOrder">When <c>True</c>, does not check the direction of the branch. For example, if asking for Transformers and a 
    ''' path of an Substation, Transformer, then Bus with this parameter being <c>True</c>, the path would be EXCLUDED from
    ''' the returned set. But if <paramref name="ignoreOrder"></paramref> is <c>False</c>, then that same path would be included 
    ''' because it ends with the target branch type.</param>
    ''' <returns>Set containing only paths that have the given types of nodes (if any)</returns>
    Public Function FilterPaths(Of Node1T As {Class}, Node2T As {Class})(
                                 fromPths As IList(Of Path),
                                 Optional removeFiltered As Boolean = True,
                                 Optional ignoreOrder As Boolean = True
                             ) As IList(Of Path)
        ' Strict order matches paths by the direction of their end types. Ignoring order
        ' accepts either direction, as in the Substation, Transformer, Bus example in the
        ' summary.
        If Not ignoreOrder Then
            Return FilterPathsStrictOrder(Of Node1T, Node2T)(fromPths, removeFiltered)
        Else
            Return FilterPathsIgnoreOrder(Of Node1T, Node2T)(fromPths, removeFiltered)
        End If
    End Function

    ''' <summary>
    ''' Filters paths from a collection that do not connect any 2 nodes of the specified type.
    ''' </summary>
    ''' <typeparam name="Node1T">Type of node that must be present on the path</typeparam>
    ''' <typeparam name="Node2T">Type of node that must be present on the path</typeparam>
    ''' <param name="fromPths">Collection of paths</param>
    ''' <param name="ignoreOrder">When <c>True</c>, does not check the direction of the branch.</param>
    ''' <returns>Set containing only paths that have the given types of nodes (if any)</returns>
    Public Function FilterPaths(Of Node1T As {Class}, Node2T As {Class})(
                                fromPths As IEnumerable(Of Path),
                                Optional ignoreOrder As Boolean = True
                            ) As IList(Of Path)
        ' This overload takes no removeFiltered argument and passes only the paths and order
        ' choice on.
        If Not ignoreOrder Then
            Return FilterPathsStrictOrder(Of Node1T, Node2T)(fromPths)
        Else
            Return FilterPathsIgnoreOrder(Of Node1T, Node2T)(fromPths)
        End If
    End Function

    ''' <summary>
    ''' Locates all paths in <paramref name="inPaths"></paramref> that go from <paramref name="fromNode"></paramref> to <paramref name="toNode"></paramref>
    ''' </summary>
    ''' <param name="fromNode"></param>
    ''' <param name="toNode"></param>
    ''' <param name="inPaths">Input collection</param>
    ''' <param name="into">Collection into which matching paths will be appended if not <c>Nothing</c>.</param>
    ''' <returns>List of paths that connect <paramref name="fromNode"></paramref> to <paramref name="toNode"></paramref></returns>
    ''' <remarks>Compensates for <paramref name="fromNode"></paramref> being the same as <paramref name="toNode"></paramref>
    ''' and checks both <paramref name="fromNode"></paramref> and <paramref name="toNode"></paramref> directions in a path</remarks>
    Public Function FindPaths(fromNode As IMicrogridNode, toNode As IMicrogridNode, inPaths As IEnumerable(Of Path), Optional into As List(Of Path) = Nothing) As List(Of Path)
        If into Is Nothing Then
            into = New List(Of Path)(4)
        End If
        ' A node is never treated as connected to itself. When both arguments are the same
        ' object, into is returned unchanged, with no paths added.
        If fromNode Is toNode Then Return into
        For Each pth In inPaths
            ' Connects is left to decide the direction test. This method adds every matching
            ' path to into, which may already hold paths from an earlier call.
            If pth.Connects(fromNode, toNode) Then
                into.Add(pth)
            End If
        Next
        Return into
    End Function

    ''' <summary>
    ''' Filters paths from the given collection that include the indicated asset.
    ''' </summary>
    ''' <param name="withAsset">Asset to filter on</param>
    ''' <param name="inPaths">Paths collection to filter</param>
    ''' <returns>List containing only paths that include the given node</returns>
    Public Function FindPaths(withAsset As Identified.IUniquelyIdentified, inPaths As IEnumerable(Of Path)) As List(Of Path)
        ' The capacity is only a guess at half the input. CInt rounds half to even, so 3 paths
        ' give 2 and 5 paths give 2. Count on a plain IEnumerable may enumerate it an extra
        ' time.
        Dim ret As New List(Of Path)(CInt(inPaths.Count / 2))
        For Each p In inPaths
            If p.Contains(withAsset) Then
                ret.Add(p)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the path between <paramref name="fromNode"></paramref> and <paramref name="toNode"></paramref> 
    ''' from among the set of paths in <paramref name="inPaths"/>. Enforces the direction of the edge as well.
    ''' </summary>
    ''' <param name="fromNode">Must be the first node of the returned path</param>
    ''' <param name="toNode">Must be the last node of the returned path</param>
    ''' <param name="inPaths">Paths to search through</param>
    ''' <returns>The path between the given nodes if it exists. Otherwise, returns <c>Nothing</c></returns>
    Public Function FindPath(fromNode As IMicrogridNode, toNode As IMicrogridNode, inPaths As IEnumerable(Of Path)) As Path
        For Each pth In inPaths
            ' Direction is enforced by object identity. A path stored from toNode to fromNode
            ' is not returned, and the first match in enumeration order wins.
            If pth.Node1 Is fromNode AndAlso pth.Node2 Is toNode Then
                Return pth
            End If
        Next
        Return Nothing
    End Function

#End Region 'Item searching

#Region "Microgrid Node Polymorphic Method Helpers"

    ''' <summary>
    ''' Locates every voltage used by the given collection of paths (including the node voltages included in the paths).
    ''' </summary>
    ''' <param name="ofPths">Set of paths to search</param>
    ''' <param name="unique">If <c>True</c>, only unique voltage levels in the set are returned. For example, if this parameter
    ''' is <c>True</c> and the path set has nodes with 5, 10, and 15V, then only 5/10/15V are returned. If this parameter is set to
    ''' <c>False</c>, the same paths set could result in a collection like: {5V, 5V, 10V,  10V, 15V}</param>
    Public Function FindAllVoltages(ofPths As IEnumerable(Of Path), Optional unique As Boolean = True) As Collections.IReadOnlyCollection(Of Complex)
        Dim ret As Collections.ICollection(Of Complex)
        If unique Then
            ' A set built with VoltageComparer holds each level once, so the Contains check in
            ' FindAllVoltageLevels and the set itself both enforce uniqueness.
            ret = New HashSet(Of Complex)(10, VoltageComparer.INSTANCE)
        Else
            ret = New List(Of Complex)(10)
        End If
        For Each pth In ofPths
            FindAllVoltageLevels(pth, ret, unique)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Locates every voltage used by the given Path (includes the node voltages included in the path).
    ''' </summary>
    ''' <param name="ofPth">Path to search</param>
    ''' <param name="intoCol">Collection into which found levels will be placed</param>
    ''' <param name="unique">If <c>True</c>, only unique voltage levels in the set are returned. For example, if this parameter
    ''' is <c>True</c> and the path has nodes with 5 and 15V, then only 5/15V are returned. If this parameter is set to
    ''' <c>False</c>, the same paths set could result in a collection like: {5V, 15V}</param>
    Public Sub FindAllVoltageLevels(ofPth As Path, intoCol As Collections.ICollection(Of Complex), Optional unique As Boolean = True)
        Dim node1 As IVoltageNode = TryCast(ofPth.Node1, IVoltageNode)
        Dim node2 As IVoltageNode = TryCast(ofPth.Node2, IVoltageNode)
        If node1 IsNot Nothing Then
            ' When unique is True, duplicates are kept out by intoCol's own Contains. A
            ' HashSet made by FindAllVoltages uses VoltageComparer, but any other collection
            ' passed in uses its own equality.
            If (Not unique) OrElse (Not intoCol.Contains(node1.Voltage)) Then
                intoCol.Add(node1.Voltage)
            End If
        End If
        If node2 IsNot Nothing Then
            If (Not unique) OrElse (Not intoCol.Contains(node2.Voltage)) Then
                intoCol.Add(node2.Voltage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Determines the voltage used by the given collection of paths.
    ''' </summary>
    ''' <param name="ofPths">Collection of paths to check</param>
    ''' <returns>The voltage used in the given nodes of all the paths or <see cref="MIXED_VOLTAGE"/> if they differ according to <see cref="VoltageCompare(Complex, Complex)"></see></returns>
    Public Function DetermineVoltageLevel(ofPths As IEnumerable(Of Path)) As Complex
        ' An empty set gives NO_VOLTAGE. A single path gives its own level, since nothing is
        ' left to compare it with.
        If IsNullOrEmpty(ofPths) Then
            Return NO_VOLTAGE
        Else
            ' First() enumerates ofPths once, and the loop below enumerates it again. The
            ' input must therefore give the same sequence each time it is enumerated.
            Dim level As Complex = ofPths.First().DetermineVoltageLevel
            Dim start As Boolean = False
            For Each pth In ofPths
                ' The first path was used to seed level, so it is skipped here. Every later
                ' path is compared with that first level, not with its neighbour.
                If Not start Then
                    start = True
                    Continue For
                End If
                Dim thisVolt As Complex = pth.DetermineVoltageLevel
                If Not UtilFuncs.VoltageCompare(level, thisVolt) Then
                    Return MIXED_VOLTAGE
                End If
            Next
            Return level
        End If
    End Function

    ''' <summary>
    ''' Checks whether the given voltage indicates that multiple voltages are set
    ''' </summary>
    Public Function IsMixedVoltage(v As Complex) As Boolean
        ' Whether a value counts as mixed depends on VoltageCompare, so only the real part is
        ' tested.
        Return VoltageCompare(v, MIXED_VOLTAGE)
    End Function

    ''' <summary>
    ''' Checks whether the given voltage indicates that no voltage have been set
    ''' </summary>
    Public Function IsNoVoltage(v As Complex) As Boolean
        Return VoltageCompare(v, NO_VOLTAGE)
    End Function

    ''' <summary>
    ''' Returns a voltage string that will properly display complex values
    ''' </summary>
    Public Function VoltageString(v As Complex, Optional customMixedStr As String = "No", Optional customNoVoltStr As String = "No", Optional units As String = Nothing) As String
        ' The no-voltage test runs before the mixed test, so a value that matches both gets
        ' the no-voltage text. The default "No" and Nothing both fall back to the built-in
        ' words, so a caller can never get the literal text "No".
        If IsNoVoltage(v) Then
            If customNoVoltStr IsNot Nothing AndAlso customNoVoltStr <> "No" Then Return customNoVoltStr
            Return "Unspecified"
        ElseIf IsMixedVoltage(v) Then
            If customMixedStr IsNot Nothing AndAlso customMixedStr <> "No" Then Return customMixedStr
            Return "Mixed"
        End If
        If units Is Nothing Then units = UnitManager.Volt.ToUnitString
        ' Only the real part is shown, formatted with the current culture's ToString, and the
        ' units follow with no space. For example, 13.8 with units "kV" gives "13.8kV".
        Return v.Real.ToString & units
    End Function

    ''' <summary>
    ''' Returns a Real-Value in a user friendly format
    ''' </summary>
    ''' <param name="v">Complex Number to be converted</param>
    ''' <returns>String with Real-Value and Units</returns>
    Public Function VoltageRealString(v As Complex, Optional customMixedStr As String = "No", Optional customNoVoltStr As String = "No", Optional units As String = Nothing) As String
        If IsNoVoltage(v) Then
            If customNoVoltStr IsNot Nothing AndAlso customNoVoltStr <> "No" Then Return customNoVoltStr
            Return "Unspecified"
        ElseIf IsMixedVoltage(v) Then
            If customMixedStr IsNot Nothing AndAlso customMixedStr <> "No" Then Return customMixedStr
            Return "Mixed"
        End If
        If units Is Nothing Then units = UnitManager.Volt.ToUnitString
        ' The output is the same as VoltageString for every input. Both show the real part, or
        ' the same fallback text.
        Return v.Real.ToString & units
    End Function

    ''' <summary>
    ''' Returns a Imaginary-Value in a user friendly format
    ''' </summary>
    ''' <param name="v">Complex Number to be converted</param>
    ''' <returns>String with Reactive-Value and Units</returns>
    Public Function VoltageReactiveString(v As Complex, Optional customMixedStr As String = "No", Optional customNoVoltStr As String = "No", Optional units As String = Nothing) As String
        If IsNoVoltage(v) Then
            If customNoVoltStr IsNot Nothing AndAlso customNoVoltStr <> "No" Then Return customNoVoltStr
            Return "Unspecified"
        ElseIf IsMixedVoltage(v) Then
            If customMixedStr IsNot Nothing AndAlso customMixedStr <> "No" Then Return customMixedStr
            Return "Mixed"
        End If
        If units Is Nothing Then units = UnitManager.Volt.ToUnitString
        ' The imaginary part is shown here, but IsNoVoltage and IsMixedVoltage look only at
        ' the real part. A value whose real part matches a marker therefore shows the marker
        ' text whatever its imaginary part is.
        Return v.Imaginary.ToString & units
    End Function

    ''' <summary>
    ''' Compares the voltages of the two given nodes according to <see cref="VoltageCompare(Complex, Complex)"></see>.
    ''' </summary>
    ''' <param name="vn1">First node</param>
    ''' <param name="vn2">Second node</param>
    ''' <returns><c>True</c> if both nodes have the same voltage</returns>
    Public Function VoltageCompare(vn1 As IVoltageNode, vn2 As IVoltageNode) As Boolean
        ' Both nodes must be non-Nothing, because their Voltage is read directly.
        Return VoltageCompare(vn1.Voltage, vn2.Voltage)
    End Function

    ''' <summary>
    ''' Only the real parts are compared, with exact floating-point equality and no tolerance.
    ''' For example, 480+0i and 480+25i count as the same level, while 480 and 480.0000001 do
    ''' not. Every voltage check in this class, including the mixed and no-voltage tests, goes
    ''' through this rule.
    ''' </summary>
    Public Function VoltageCompare(v1 As Complex, v2 As Complex) As Boolean
        Return v1.Real = v2.Real
    End Function

    ''' <summary>
    ''' Determines the voltage level used by the given list of items that have voltages
    ''' </summary>
    ''' <typeparam name="AssetT">Type of Voltage node</typeparam>
    ''' <param name="overSet">Set to search</param>
    ''' <param name="includeTest">Function to determine if a specific node should be considered. If this parameter is <c>Nothing</c>, then
    ''' all item in <paramref name="overSet"></paramref> are used</param>
    ''' <returns>The voltage used by all nodes, MIXED_VOLTAGE if the considered nodes differ, or NO_VOLTAGE if no asset in <paramref name="overSet"></paramref> has a voltage or
    ''' no items pass the <paramref name="includeTest"></paramref></returns>
    Public Function DetermineVoltageLevel(Of AssetT As IVoltageNode)(overSet As Collections.IReadOnlyList(Of AssetT), Optional includeTest As Func(Of AssetT, Boolean) = Nothing) As Complex
        ' An empty set and a set where no asset passes includeTest both return NO_VOLTAGE.
        If IsNullOrEmpty(overSet) Then
            Return NO_VOLTAGE
        End If
        If includeTest Is Nothing Then
            ' When no test is given, every asset counts toward the level.
            includeTest = Function(a)
                              Return True
                          End Function
        End If

        ' volts is read only after a matching asset has been found, so its default value is
        ' never returned from here.
        Dim volts As Complex
        Dim ind As Integer = 0
        'Locate first value not null/empty
        For ind = 0 To overSet.Count - 1
            Dim asset As AssetT = overSet(ind)
            If includeTest(asset) Then
                volts = asset.Voltage
                Exit For
            End If
        Next
        'If no assets pass the test
        If ind = overSet.Count Then Return NO_VOLTAGE
        'Look for the first different in voltages
        For ind = ind To overSet.Count - 1
            Dim asset As AssetT = overSet(ind)
            If includeTest(asset) Then
                If Not VoltageCompare(asset.Voltage, volts) Then
                    Return MIXED_VOLTAGE
                End If
            End If
        Next
        Return volts
    End Function

#End Region 'Microgrid Node Polymorphic Method Helpers

#Region "Specification Load Polymorphic Methods"

    ''' <summary>
    ''' Finds the interval times for the given list of LoadSpecificationHolder. or -1 if no consensus
    ''' </summary>
    Public Function DetermineLoadInterval(Of AssetT As ILoadContainer)(overSet As IEnumerable(Of AssetT)) As Integer
        ' An empty set returns -1, the same value as disagreement, so callers cannot tell the
        ' two cases apart. The first item is compared with itself, which is harmless.
        If IsNullOrEmpty(overSet) Then Return -1
        ' Example: intervals 15, 15, 15 give 15, while 15, 15, 30 give -1.
        Dim ret As Integer = overSet.First().Interval
        For Each item In overSet
            If item.Interval <> ret Then Return -1
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Finds the period times for the given list of LoadSpecificationHolder, or -1 if no consensus
    ''' </summary>
    Public Function DetermineLoadPeriod(Of AssetT As ILoadContainer)(overSet As IEnumerable(Of AssetT)) As Integer
        If IsNullOrEmpty(overSet) Then Return -1
        ' Empty input and disagreement both give -1, and a single item gives its own period.
        Dim ret As Integer = overSet.First().Period
        For Each item In overSet
            If item.Period <> ret Then Return -1
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Finds the interval unit for the given list of LoadSpecificationHolder, or Time.Units.UNSPECIFIED if no consensus
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="overSet"></param>
    ''' <returns></returns>
    Public Function DetermineLoadIntervalUnits(Of AssetT As ILoadContainer)(overSet As IEnumerable(Of AssetT)) As TimeAccumulation.Units
        ' Empty input and mixed units both give Undefined.
        If IsNullOrEmpty(overSet) Then Return TimeAccumulation.Units.Undefined
        Dim ret As Time.TimeAccumulation.Units = overSet.First().IntervalUnits
        For Each item In overSet
            If item.IntervalUnits <> ret Then Return TimeAccumulation.Units.Undefined
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Finds the period unit for the given list of LoadSpecificationHolder, or Time.Units.UNSPECIFIED if no consensus
    ''' </summary>
    Public Function DetermineLoadPeriodUnits(Of AssetT As ILoadContainer)(overSet As IEnumerable(Of AssetT)) As TimeAccumulation.Units
        ' Empty input and mixed units both give Undefined.
        If IsNullOrEmpty(overSet) Then Return TimeAccumulation.Units.Undefined
        Dim ret As Time.TimeAccumulation.Units = overSet.First().PeriodUnits
        For Each item In overSet
            If item.PeriodUnits <> ret Then Return TimeAccumulation.Units.Undefined
        Next
        Return ret
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function HasAnyZeroMagImpedances(Of SpecT As IImpedes)(specs As IEnumerable(Of SpecT)) As Boolean
        For Each spec In specs
            ' Only an exact magnitude of 0 counts, so a tiny nonzero impedance does not. An
            ' empty specs set returns False.
            If spec.Impedance.Magnitude = 0 Then Return True
        Next
        Return False
    End Function

#End Region 'Specification Load Polymorphic Methods

#Region "Node line/pipe helpers"

    ''' <summary>
    ''' Finds all lines that connect to the given node in the microgrid model and which lines connect from <paramref name="forNode"></paramref>
    ''' (True), and to <paramref name="forNode"></paramref> (False).
    ''' </summary>
    ''' <param name="forNode"></param>
    ''' <returns></returns>
    Public Function FindAttachedLines(forNode As IMicrogridNode) As List(Of Pair(Of Line, Boolean))
        Dim ret As New List(Of Pair(Of Line, Boolean))(5)
        ' Lines in the base microgrid and in every one of its design options are searched. A
        ' node therefore gets back the lines from all options, not just the active set.
        LoadAttachedLines(forNode.Microgrid.Lines, forNode, ret)
        For Each opt In forNode.Microgrid.DesignOptions
            LoadAttachedLines(opt.Lines, forNode, ret)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Adds to ret all Lines attached to <paramref name="attachedTo"></paramref> in the 
    ''' collection <paramref name="fromLines"></paramref>
    ''' </summary>
    ''' <param name="fromLines">Collection of lines</param>
    ''' <param name="attachedTo">Node to find lines attached to</param>
    ''' <param name="ret">List into which pairs of lines and booleans
    ''' will be placed. For each <see cref="Pair(Of Line, Boolean)"></see> 
    ''' added, the boolean indicates whether the given line
    ''' has <paramref name="attachedTo"></paramref> as <see cref="Line.FirstNode"></see> (True) or <see cref="Line.SecondNode"></see> (False);</param>
    Public Sub LoadAttachedLines(fromLines As IEnumerable(Of Line), attachedTo As IMicrogridNode, ret As List(Of Pair(Of Line, Boolean)))
        For Each l In fromLines
            ' A line whose two ends are both attachedTo is recorded only once, flagged True,
            ' because of the ElseIf. Re-attaching from this list then moves only its first
            ' end.
            If l.FirstNode Is attachedTo Then
                ret.Add(MakePair(l, True))
            ElseIf l.SecondNode Is attachedTo Then
                ret.Add(MakePair(l, False))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reconnects al lines whose true indicates that <paramref name="forNode"></paramref> is the fromNode, and whose false
    ''' indicates that <paramref name="forNode"></paramref> is the toNode.
    ''' </summary>
    ''' <param name="forNode">Node to connect indicated lines to</param>
    ''' <param name="attLines">Lines to connect to <paramref name="forNode"></paramref>. If true, indicates that <paramref name="forNode"></paramref> should be the 
    ''' fromNode of the line and if it is false, the <paramref name="forNode"></paramref> should be the toNode</param>
    ''' <param name="undos">Pack to contain undos. If this parameter is <c>Nothing</c> then a 
    ''' new undo pack with the name "Re-attach all lines to ${NodeID}" is created</param>
    Public Sub ReAttachLines(forNode As IMicrogridNode, attLines As List(Of Pair(Of Line, Boolean)), undos As Undoing.IUndoPack)
        ' A fresh pack named after the node is made, so the setters always receive a pack.
        ' This pack belongs to this call only.
        If undos Is Nothing Then
            undos = New Undoing.UndoPack("Re-attach all lines to " & forNode.StringID)
        End If
        UtilFuncs.ReconnectAllLines(forNode, attLines, undos)
    End Sub

    ''' <summary>
    ''' Disconnects all lines including fromNode (True) and toNode (False) removing the node   
    ''' </summary>
    ''' <param name="lines"></param>
    ''' <param name="undos"></param>
    ''' <remarks></remarks>
    Public Sub DisconnectAllLines(lines As List(Of Pair(Of Line, Boolean)), undos As Undoing.IUndoPack)
        ' Keep this same pair list after detaching. Passing it to ReconnectAllLines restores
        ' each end, because the flags still say which end each line had.
        AssignAllLineNodes(Nothing, lines, undos)
    End Sub

    ''' <summary>
    ''' Reconnects all lines including fromNode (True) and toNode (False)
    ''' </summary>
    ''' <param name="toNode"></param>
    ''' <param name="lines"></param>
    ''' <param name="undos"></param>
    ''' <remarks></remarks>
    Public Sub ReconnectAllLines(toNode As IMicrogridNode, lines As List(Of Pair(Of Line, Boolean)), undos As Undoing.IUndoPack)
        AssignAllLineNodes(toNode, lines, undos)
    End Sub

    ''' <summary>
    ''' Assign all lines to node or nothing
    ''' </summary>
    ''' <param name="newNode"></param>
    ''' <param name="lineInfo"></param>
    ''' <param name="undos"></param>
    ''' <remarks></remarks>
    Public Sub AssignAllLineNodes(newNode As IMicrogridNode, lineInfo As IEnumerable(Of Pair(Of Line, Boolean)), undos As Undoing.IUndoPack)
        For Each info In lineInfo
            ' True writes FirstNode(undos), and False writes
            ' SecondNode, matching the flags set in LoadAttachedLines. Each write is recorded
            ' in undos, and a newNode of Nothing detaches that end.
            If info.Second Then
                info.First.FirstNode(undos) = newNode
            Else
                info.First.SecondNode(undos) = newNode
            End If
        Next
    End Sub

    Public Sub DisconnectAllPipes(pipes As List(Of Pair(Of WaterPipe, Boolean)), undos As Undoing.IUndoPack)
        ' Keep the pair list so that ReconnectAllPipes can restore the same ends later.
        AssignAllPipeNodes(Nothing, pipes, undos)
    End Sub

    Public Sub ReconnectAllPipes(toNode As IWaterNode, pipes As List(Of Pair(Of WaterPipe, Boolean)), undos As Undoing.IUndoPack)
        AssignAllPipeNodes(toNode, pipes, undos)
    End Sub

    Public Sub ReAttachPipes(forNode As IWaterNode, attPipes As List(Of Pair(Of WaterPipe, Boolean)), undos As Undoing.IUndoPack)
        ' A pack named after the node is created when none is given, so every pipe setter call
        ' receives one.
        If undos Is Nothing Then
            undos = New Undoing.UndoPack("Re-attach all pipes to " & forNode.StringID)
        End If
        UtilFuncs.ReconnectAllPipes(forNode, attPipes, undos)
    End Sub

    ''' <summary>
    ''' Finds all pipes that connect to the given node in the model and which lines connect from <paramref name="forNode"></paramref>
    ''' (True), and to <paramref name="forNode"></paramref> (False).
    ''' </summary>
    ''' <param name="forNode"></param>
    ''' <returns></returns>
    Public Function FindAttachedPipes(forNode As IWaterNode) As List(Of Pair(Of WaterPipe, Boolean))
        Dim ret As New List(Of Pair(Of WaterPipe, Boolean))(5)
        ' Searches the base network and then every design option, using the same True/False
        ' flag rule as the line helpers.
        LoadAttachedPipes(forNode.WaterNetwork.Pipes, forNode, ret)
        For Each opt In forNode.WaterNetwork.DesignOptions
            LoadAttachedPipes(opt.Pipes, forNode, ret)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Adds to ret all Pipes attached to <paramref name="attachedTo"></paramref> in the 
    ''' collection <paramref name="fromPipes"></paramref>
    ''' </summary>
    ''' <param name="fromPipes">Collection of lines</param>
    ''' <param name="attachedTo">Node to find lines attached to</param>
    ''' <param name="ret">List into which pairs of lines and booleans
    ''' will be placed. For each <see cref="Pair(Of WaterPipe, Boolean)"></see> 
    ''' added, the boolean indicates whether the given line
    ''' has <paramref name="attachedTo"></paramref> as <see cref="WaterPipe.FirstNode"></see> (True) or <see cref="WaterPipe.SecondNode"></see> (False);</param>
    Public Sub LoadAttachedPipes(fromPipes As IEnumerable(Of WaterPipe), attachedTo As IWaterNode, ret As List(Of Pair(Of WaterPipe, Boolean)))
        ' A pipe with both ends on attachedTo is added once, flagged True.
        For Each l In fromPipes
            If l.FirstNode Is attachedTo Then
                ret.Add(MakePair(l, True))
            ElseIf l.SecondNode Is attachedTo Then
                ret.Add(MakePair(l, False))
            End If
        Next
    End Sub

    ''' <summary>
    ''' sets lines to the specified node.
    ''' </summary>
    ''' <param name="newNode">Node to connect selected lines to</param>
    ''' <param name="pipeInfo">pairs of pipes with their state (connected as first node or second node)</param>
    ''' <param name="undos">undo pack to hold actions taken</param>
    Public Sub AssignAllPipeNodes(newNode As IWaterNode, pipeInfo As IEnumerable(Of Pair(Of WaterPipe, Boolean)), undos As Undoing.IUndoPack)
        ' True sets the pipe's FirstNode(undos), and False sets
        ' SecondNode, each recorded in undos. Nothing detaches.
        For Each info In pipeInfo
            If info.Second Then
                info.First.FirstNode(undos) = newNode
            Else
                info.First.SecondNode(undos) = newNode
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike FindAttachedLines, only the base microgrid's Lines are searched, and design
    ''' option lines are not included. The Boolean has the same meaning: True when forEnt is
    ''' FirstNode.
    ''' </summary>
    Public Function GetLineList(forEnt As IMicrogridNode) As Collections.IReadOnlyList(Of Pair(Of Line, Boolean))
        Dim ret As New List(Of Pair(Of Line, Boolean))(4)
        For Each l In forEnt.Microgrid.Lines
            If l.FirstNode Is forEnt Then
                ret.Add(MakePair(l, True))
            ElseIf l.SecondNode Is forEnt Then
                ret.Add(MakePair(l, False))
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Only the base network's Pipes are searched here, not design option pipes.
    ''' </summary>
    Public Function GetPipeList(forEnt As IWaterNode) As Collections.IReadOnlyList(Of Pair(Of WaterPipe, Boolean))
        Dim ret As New List(Of Pair(Of WaterPipe, Boolean))(4)
        For Each p In forEnt.WaterNetwork.Pipes
            If p.FirstNode Is forEnt Then
                ret.Add(MakePair(p, True))
            ElseIf p.SecondNode Is forEnt Then
                ret.Add(MakePair(p, False))
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Installs the given Line into the model
    ''' </summary>
    Public Function InstallLine(fromNode As IMicrogridNode, toNode As IMicrogridNode, undos As Undoing.IUndoPack) As Line
        ' fromNode.Microgrid is read before the Nothing check, so fromNode must not be
        ' Nothing. The "<unspecified>" text can only ever stand in for toNode.
        Dim mg As Microgrid = fromNode.Microgrid
        Dim fromNodeName As String = If(fromNode Is Nothing, "<unspecified>", fromNode.StringID)
        Dim toNodeName As String = If(toNode Is Nothing, "<unspecified>", toNode.StringID)

        ' Example: nodes "B1" and "B2" give Line "B1" to "B2", with the quotes included.
        ' GenerateTempName checks this name against mg.Lines before it is used.
        Dim name As String = "Line """ & fromNodeName & """ to """ & toNodeName & """"
        Dim newName As String = GenerateTempName(Of Line)(name, 1, mg.Lines)

        Dim ret As New Line(mg, newName)
        ' Both ends are set through undos before the line is added to the model. Undoing the
        ' pack therefore reverses the add and the node assignments together.
        ret.FirstNode(undos) = fromNode
        ret.SecondNode(undos) = toNode
        mg.Lines.Add(ret, undos)
        Return ret
    End Function

    ''' <summary>
    ''' Installs the given water pipe into the model
    ''' </summary>
    ''' <param name="fromNode"></param>
    ''' <param name="toNode"></param>
    ''' <param name="undos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InstallPipe(fromNode As IWaterNode, toNode As IWaterNode, undos As Undoing.IUndoPack) As WaterPipe
        ' fromNode.WaterNetwork is read before the Nothing check, so fromNode must not be
        ' Nothing here either.
        Dim wn As WaterNetwork = fromNode.WaterNetwork
        Dim fromNodeName As String = If(fromNode Is Nothing, "<unspecified>", fromNode.StringID)
        Dim toNodeName As String = If(toNode Is Nothing, "<unspecified>", toNode.StringID)

        Dim name As String = "Pipe """ & fromNodeName & """ to """ & toNodeName & """"
        Dim newName As String = GenerateTempName(Of WaterPipe)(name, 1, wn.Pipes)

        Dim ret As New WaterPipe(wn, newName)
        ' As with lines, both ends are recorded in undos before the pipe joins wn.Pipes.
        ret.FirstNode(undos) = fromNode
        ret.SecondNode(undos) = toNode

        wn.Pipes.Add(ret, undos)
        Return ret
    End Function

#End Region 'Node line/pipe helpers

#Region "Misc. Functions"

    ''' <summary>
    ''' Finds the first Path that contains the given Asset. If multiple paths hold the asset,
    ''' returns the first one.
    ''' </summary>
    ''' <param name="onMG">Model to search</param>
    ''' <param name="containingAsset">Asset to find</param>
    ''' <returns>The path object that contains the given asset or
    ''' Nothing if not found.</returns>
    Public Function FindFirstPath(onMG As Microgrid, containingAsset As Identified.IUniquelyIdentified, Optional includeMDOs As Boolean = False) As Path
        Dim paths As IEnumerable(Of Path)
        If includeMDOs Then
            ' The cache with options is used when present, and all paths including design
            ' options are built otherwise. Without includeMDOs, only the default path set is
            ' searched.
            paths = If(onMG.PathCacheWithOptions, onMG.BuildAllPaths(onMG.DesignOptions))
        Else
            paths = If(onMG.DefaultPathCache, onMG.BuildAllPaths)
        End If
        Return UtilFuncs.FindFirstPath(containingAsset, paths)
    End Function

    ''' <summary>
    ''' Finds the first Path that contains the given Asset. If multiple paths hold the asset,
    ''' returns the first one.
    ''' </summary>
    ''' <param name="containingAsset">Asset to find</param>
    ''' <returns>The path object that contains the given asset or
    ''' Nothing if not found.</returns>
    Public Function FindFirstPath(containingAsset As Identified.IUniquelyIdentified, pthSet As IEnumerable(Of Path)) As Path
        For Each p In pthSet
            ' Returns the first match in enumeration order. Later paths that also hold the
            ' asset are never examined.
            If p.Contains(containingAsset) Then Return p
        Next
        Return Nothing
    End Function

#End Region 'Misc Functions

End Module
