Imports System.Linq.Enumerable

Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Extensions
Imports Common.Extensions.Numbers.IntegerExt
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Entities
Imports Common.Measurement
Imports Common.Numeric.MathExt
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports System.Numerics

Partial Public Module UtilFuncs

    ''' <summary>
    ''' Locates the set of all Paths that contain a particular asset.
    ''' </summary>
    ''' <param name="onMG">The Microgrid on which to search.</param>
    ''' <param name="containingAsset">The asset to match.</param>
    ''' <param name="includeMDOs">Whether to include Paths defined in any Design Options.</param>
    ''' <returns>FindAllPaths</returns>
    Public Function FindAllPaths(ByVal onMG As Microgrid,
                                        ByVal containingAsset As IUniquelyIdentified,
                                        Optional ByVal includeMDOs As Boolean = False) _
                                        As IReadOnlyList(Of Path)
        Dim lstPaths As IEnumerable(Of Path)
        If includeMDOs Then
            ' Cached paths are used when present; otherwise all paths are built for this call.
            ' With includeMDOs the build covers the Design Options.
            lstPaths = onMG.PathCacheWithOptions
            If lstPaths Is Nothing Then lstPaths = onMG.BuildAllPaths(onMG.DesignOptions)
        Else
            lstPaths = onMG.DefaultPathCache
            If lstPaths Is Nothing Then lstPaths = onMG.BuildAllPaths(False)
        End If

        Return FindAllPaths(containingAsset, lstPaths)
    End Function

    ''' <summary>
    ''' Locates the set of all Paths that contain both of two assets.
    ''' </summary>
    ''' <param name="containingAsset1">The first asset to match.</param>
    ''' <param name="containingAsset2">The second asset to match.</param>
    ''' <param name="pthSet">The Paths to check.</param>
    ''' <returns></returns>
    Public Function FindAllPaths(Of Asset1T As IUniquelyIdentified, Asset2T As IUniquelyIdentified) _
                                       (ByVal containingAsset1 As Asset1T,
                                        ByVal containingAsset2 As Asset2T,
                                        ByVal pthSet As IEnumerable(Of Path)) As IEnumerable(Of Path)
        Dim pths As New UIDHashSet(Of Path)(16)
        For Each pth In FindAllPaths(containingAsset1, pthSet)
            ' Only paths that already hold the first asset are tested for the second.
            If pth.Contains(containingAsset2) Then
                pths.Add(pth)
            End If
        Next

        Return pths
    End Function

    ''' <summary>
    ''' Locates the set of all Paths that contain any of a set of assets.
    ''' </summary>
    ''' <param name="containingAssets">The assets to match.</param>
    ''' <param name="pthSet">The Paths to check.</param>
    ''' <returns></returns>
    Public Function FindAllPaths(Of assetT As IUniquelyIdentified) _
                                       (ByVal containingAssets As IEnumerable(Of assetT),
                                        ByVal pthSet As IEnumerable(Of Path)) As IEnumerable(Of Path)
        ' Capacity assumes about 8 paths per asset. Count enumerates containingAssets before the
        ' loop does.
        Dim pths As New UIDHashSet(Of Path)(containingAssets.Count * 8)
        For Each asset In containingAssets
            For Each pth In FindAllPaths(asset, pthSet)
                ' One path can hold several of the assets; this check keeps each path once.
                If Not pths.Contains(pth) Then pths.Add(pth)
            Next
        Next

        Return pths
    End Function

    ''' <summary>
    ''' Locates the set of all Paths that contain a particular asset.
    ''' </summary>
    ''' <param name="containingAsset">The asset to match.</param>
    ''' <param name="pthSet">The Paths to check.</param>
    ''' <returns></returns>
    Public Function FindAllPaths(ByVal containingAsset As IUniquelyIdentified,
                                        ByVal pthSet As IEnumerable(Of Path)) _
                                        As IReadOnlyList(Of Path)
        Const ReserveDim As Integer = 8
        Dim rtnList As New List(Of Path)(ReserveDim)
        For Each pth In pthSet
            ' Keeps pthSet order. An asset on no path gives an empty list, never Nothing.
            If pth.Contains(containingAsset) Then rtnList.Add(pth)
        Next

        Return rtnList
    End Function

    ''' <summary>
    ''' Locates the Bus to which an asset connects (either directly or via other equipment-only Nodes).  Will NOT recognize
    ''' an asset that is a member of multiple buses, but will return NULL in that case.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <param name="includeMDOs"></param>
    ''' <returns></returns>
    Public Function FindAnyConnectedBus(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                              Optional ByVal includeMDOs As Boolean = False) As Bus
        If forAsset Is Nothing Then Return Nothing
        ' Returns the first Bus met in path order, even when the asset reaches more than one Bus.
        Return FindAnyConnectedBus(FindAllPaths(forAsset.Microgrid, forAsset, includeMDOs))
    End Function

    ''' <summary>
    ''' Locates the Bus to which an asset connects (either directly or via other equipment-only Node).  Will NOT recognize
    ''' an asset that is a member of multiple buses, but will return NULL in that case.
    ''' </summary>
    ''' <param name="forAsset"></param>
    ''' <param name="includeMDOs"></param>
    ''' <returns></returns>
    Public Function FindSinglyConnectedBus(ByVal forAsset As Bus,
                                                  Optional ByVal includeMDOs As Boolean = False) As Bus
        ' Overload resolution picks this when the argument is typed as Bus; a Bus is its own
        ' connected bus.
        Return forAsset
    End Function

    ''' <summary>
    ''' Locates the Bus to which an asset connects (either directly or via other equipment-only Nodes).  Will NOT recognize
    ''' an asset that is a member of multiple buses, but will return NULL in that case.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <param name="includeMDOs"></param>
    ''' <returns></returns>
    Public Function FindSinglyConnectedBus(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                                 Optional ByVal includeMDOs As Boolean = False) As Bus
        If forAsset Is Nothing Then Return Nothing
        ' The same short-circuit applies to a Bus passed through the generic type, so its paths
        ' are never searched.
        Dim asBus = TryCast(forAsset, Bus)
        If asBus IsNot Nothing Then Return asBus
        Return FindSinglyConnectedBus(FindAllPaths(forAsset.Microgrid, forAsset, includeMDOs))
    End Function

    ''' <summary>
    ''' Locates the Bus to which an asset connects (either directly or via other equipment-only Nodes).  Will NOT recognize
    ''' an asset that is a member of multiple buses, but will return NULL in that case.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <param name="mgPths"></param>
    ''' <returns></returns>
    Public Function FindSinglyConnectedBus(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                                 ByVal mgPths As IEnumerable(Of Path)) As Bus
        If forAsset Is Nothing Then Return Nothing
        Dim asBus = TryCast(forAsset, Bus)
        If asBus IsNot Nothing Then Return asBus
        Return FindSinglyConnectedBus(FindAllPaths(forAsset, mgPths))
    End Function

    ''' <summary>
    ''' Returns the collection of Bus(ses) that the asset connects directly to (either directly or via other equipment-only
    ''' Node(s)) or, if not strict and the asset has an included branch connection, the Bus that branch asset connects to.  Note that on a Load Section path, this
    ''' collection would include ONLY the two end Busses.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <param name="includeMDOs"></param>
    ''' <param name="strict"></param>
    ''' <returns></returns>
    Public Function FindAllConnectedBusses(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                                 Optional ByVal includeMDOs As Boolean = False,
                                                                                 Optional ByVal strict As Boolean = False) As IReadOnlyCollection(Of Bus)
        ' A null asset gives Nothing, while an asset with no Microgrid gives an empty list;
        ' callers must handle both.
        If forAsset Is Nothing Then Return Nothing
        Dim onMG As Microgrid = forAsset.Microgrid
        If onMG Is Nothing Then Return New List(Of Bus)

        Dim pthsForAsset As IReadOnlyList(Of Path) = Nothing
        ' When the per-asset cache exists it is used whatever includeMDOs says, since it is built
        ' with the Design Options (ResetDefaultAssetPathCache). An asset with no entry gets an empty list.
        Dim cache As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path)) = onMG.DefaultAssetPathCache
        If cache Is Nothing Then
            pthsForAsset = FindAllPaths(onMG, forAsset, includeMDOs)
        Else
            cache.TryGetValue(forAsset, pthsForAsset)
        End If

        Return If(pthsForAsset Is Nothing, New List(Of Bus), FindAllConnectedBusses(pthsForAsset, strict))
    End Function

    ''' <summary>
    ''' Returns the collection of Bus(ses) that the asset connects directly to (either directly or via other equipment-only
    ''' Node(s)).  Note that on a Load Section path, this collection would include ONLY the two end Busses.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <param name="mgPths"></param>
    ''' <returns></returns>
    Public Function FindAllConnectedBusses(Of AssetT As IUniquelyIdentified)(ByVal forAsset As AssetT,
                                                                                    ByVal mgPths As IEnumerable(Of Path)) As IReadOnlyCollection(Of Bus)
        If forAsset Is Nothing Then Return Nothing
        Return FindAllConnectedBusses(FindAllPaths(forAsset, mgPths))
    End Function

    ''' <summary>
    ''' Returns the bus connected by the paths that is not 'ignore'.
    ''' </summary>
    ''' <param name="byPths"></param>
    ''' <returns></returns>
    Public Function FindSinglyConnectedBus(ByVal byPths As IEnumerable(Of Path),
                                                  Optional ByVal ignore As Object = Nothing) As Bus
        Return FindSinglyConnectedTerminal(Of Bus)(byPths, ignore)
    End Function

    ''' <summary>
    ''' Returns the node connected by the paths that is not 'ignore'.
    ''' </summary>
    ''' <param name="byPths"></param>
    ''' <returns></returns>
    Public Function FindSinglyConnectedNode(ByVal byPths As IEnumerable(Of Path),
                                                   Optional ByVal ignore As Object = Nothing) As Node
        Return FindSinglyConnectedTerminal(Of Node)(byPths, ignore)
    End Function

    ''' <summary>
    ''' Returns some bus connected in 'byPths'.
    ''' </summary>
    ''' <param name="byPths"></param>
    ''' <param name="ignore"></param>
    ''' <returns></returns>
    Public Function FindAnyConnectedBus(ByVal byPths As IEnumerable(Of Path),
                                               Optional ByVal ignore As Object = Nothing) As Bus
        Dim rtn As Bus = Nothing
        For Each pth In byPths
            ' Node1 is checked before Node2 and the first Bus that is not ignored wins, so the
            ' result depends on path order. The result is Nothing when no path ends at a Bus.
            Dim b1 = TryCast(pth.Node1, Bus)
            If b1 Is ignore Then b1 = Nothing

            If b1 IsNot Nothing Then Return b1

            Dim b2 = TryCast(pth.Node2, Bus)
            If b2 Is ignore Then b2 = Nothing

            If b2 IsNot Nothing Then Return b2
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Returns a set of all busses connected in 'byPths'.
    ''' </summary>
    ''' <param name="byPths"></param>
    ''' <returns></returns>
    Public Function FindAllConnectedBusses(ByVal byPths As IEnumerable(Of Path),
                                                  Optional ByVal strict As Boolean = False,
                                                  Optional ByVal ignore As Object = Nothing) As ICollection(Of Bus)
        ' Capacity assumes about two busses per path. byPths.Count enumerates the sequence once
        ' before the loop enumerates it again.
        Dim rtnSet As New UIDHashSet(Of Bus)(byPths.Count * 2)

        For Each pth In byPths
            Dim n1 = pth.Node1
            Dim b1 = TryCast(n1, Bus)
            If b1 Is ignore Then b1 = Nothing
            If b1 IsNot Nothing AndAlso Not rtnSet.Contains(b1) Then rtnSet.Add(b1)

            ' Non-strict mode also adds the Bus that an IBusEntity node points to. ignore is
            ' compared with the node itself, not with that Bus.
            If Not strict Then
                Dim b1Entity = TryCast(n1, IBusEntity)
                If b1Entity Is ignore Then b1Entity = Nothing
                If b1Entity IsNot Nothing AndAlso Not rtnSet.Contains(b1Entity.Bus) Then rtnSet.Add(b1Entity.Bus)
            End If

            Dim n2 = pth.Node2
            Dim b2 = TryCast(n2, Bus)
            If b2 Is ignore Then b2 = Nothing
            If b2 IsNot Nothing AndAlso Not rtnSet.Contains(b2) Then rtnSet.Add(b2)

            If Not strict Then
                Dim b2Entity = TryCast(n2, IBusEntity)
                If b2Entity Is ignore Then b2Entity = Nothing
                If b2Entity IsNot Nothing AndAlso Not rtnSet.Contains(b2Entity.Bus) Then rtnSet.Add(b2Entity.Bus)
            End If
        Next

        Return rtnSet
    End Function

    ''' <summary>
    ''' Returns the collection of IMicrogridNode(s) that, together, satisfy this asset's Path requirements.  Since a
    ''' cable could connect in any direction, terminal assets should be checked in both the FirstNode and the SecondNode
    ''' positions (e.g. if cable C connects N1 and N2, the collection of terminals should include C in both its first AND
    ''' second node definitions).
    ''' </summary>
    ''' <param name="forAsset"></param>
    ''' <returns></returns>
    Public Function FindConnectedTerminalAssets(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                                      Optional ByVal includeMDOs As Boolean = False,
                                                                                      Optional ByVal ignore As Object = Nothing) _
                                                        As IEnumerable(Of IMicrogridNode)
        If forAsset Is Nothing Then Return Nothing
        Return FindConnectedTerminalAssets(FindAllPaths(forAsset.Microgrid, forAsset, includeMDOs), ignore)
    End Function

    ''' <summary>
    ''' Returns the collection of IMicrogridNode(s) that, together, satisfy this asset's Path requirements.  Since a
    ''' cable could connect in any direction, terminal assets should be checked in both the FirstNode and the SecondNode
    ''' positions (e.g. if cable C connects N1 and N2, the collection of terminals should include C in both its first AND
    ''' second node definitions).
    ''' </summary>
    ''' <param name="forAsset"></param>
    ''' <returns></returns>
    Public Function FindConnectedTerminalAssets(Of AssetT As IUniquelyIdentified)(ByVal forAsset As AssetT,
                                                                                         ByVal mgPths As IEnumerable(Of Path),
                                                                                         Optional ByVal ignore As Object = Nothing) _
                                                        As IEnumerable(Of IMicrogridNode)
        If forAsset Is Nothing Then Return Nothing
        Return FindConnectedTerminalAssets(FindAllPaths(forAsset, mgPths), ignore)
    End Function

    ''' <summary>
    ''' Returns the collection of IMicrogridNode(s) that, together, satisfy this set of asset's Path requirements.  Since a
    ''' cable could connect in any direction, terminal assets should be checked in both the FirstNode and the SecondNode
    ''' positions (e.g. if cable C connects N1 and N2, the collection of terminals should include C in both its first AND
    ''' second node definitions).
    ''' </summary>
    ''' <param name="byPths"></param>
    ''' <returns></returns>
    Public Function FindConnectedTerminalAssets(ByVal byPths As IEnumerable(Of Path),
                                                       Optional ByVal ignore As Object = Nothing) _
                                                       As IEnumerable(Of IMicrogridNode)
        Dim rtnSet As New UIDHashSet(Of IMicrogridNode)(byPths.Count)

        For Each pth In byPths
            ' Any Node, including subclasses, is skipped, so only equipment terminals are
            ' returned. The HasNode checks cover paths with an open end.
            If pth.HasNode1 AndAlso pth.Node1 IsNot ignore AndAlso TypeOf pth.Node1 IsNot Node Then rtnSet.Add(pth.Node1)
            If pth.HasNode2 AndAlso pth.Node2 IsNot ignore AndAlso TypeOf pth.Node2 IsNot Node Then rtnSet.Add(pth.Node2)
        Next
        Return rtnSet
    End Function


    Public Function FindConnectedTerminalBusAssets(ByVal byPths As IEnumerable(Of Path),
                                                          Optional ByVal ignore As Object = Nothing) _
                                                          As IEnumerable(Of IMicrogridNode)
        Dim rtnSet As New UIDHashSet(Of IMicrogridNode)(byPths.Count)

        For Each pth In byPths
            If pth.HasNode1 Then
                ' Unlike FindConnectedTerminalAssets, only IBusEntity terminals qualify, and the
                ' terminal itself is added rather than its Bus.
                Dim ent = TryCast(pth.Node1, IBusEntity)
                If ent Is ignore Then ent = Nothing
                If ent IsNot Nothing Then rtnSet.Add(pth.Node1)
            End If

            If pth.HasNode2 Then
                Dim ent = TryCast(pth.Node2, IBusEntity)
                If ent Is ignore Then ent = Nothing
                If ent IsNot Nothing Then rtnSet.Add(pth.Node2)
            End If
        Next
        Return rtnSet
    End Function

    ''' <summary>
    ''' Finds the set of all terminal assets that are either (a) involved with forAsset, or (b) related to an asset involved
    ''' with forAsset.  For example, given asset A connecting L1 to N, and asset L2 connecting to N, then for this function
    ''' called with forAsset = A, the result would include assets L1, L2 AND N.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <returns></returns>
    Public Function FindConnectedOrRelatedTerminalAssets(Of AssetT As IMicrogridEntity)(ByVal forAsset As AssetT,
                                                                                               Optional ByVal includeMDOs As Boolean = False) _
                                                               As IEnumerable(Of IMicrogridNode)

        If forAsset Is Nothing Then Return Nothing
        'Get all paths in the solution...
        Dim mgPths As IEnumerable(Of Path)
        If includeMDOs Then
            mgPths = forAsset.Microgrid.BuildAllPaths(forAsset.Microgrid.DesignOptions)
        Else
            mgPths = forAsset.Microgrid.BuildAllPaths(False)
        End If

        Return FindConnectedOrRelatedTerminalAssets(forAsset, mgPths)
    End Function

    ''' <summary>
    ''' Finds the set of all terminal assets that are either (a) involved with forAsset, or (b) related to an asset involved
    ''' with forAsset.  For example, given asset A connecting L1 to N, and asset L2 connecting to N, then for this function
    ''' called with forAsset = A, the result would include assets L1, L2 AND N.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="forAsset"></param>
    ''' <returns></returns>
    Public Function FindConnectedOrRelatedTerminalAssets(Of AssetT As IUniquelyIdentified)(ByVal forAsset As AssetT,
                                                                                                  ByVal mgPths As IEnumerable(Of Path)) _
                                                               As IEnumerable(Of IMicrogridNode)
        If forAsset Is Nothing Then Return Nothing

        'Get all paths in the solution that have forAsset as one of their assets.
        Dim relPths = FindAllPaths(forAsset, mgPths)

        ' Expands to every related path first, so terminals of neighbouring paths are included
        ' too, as in the L1, L2, N example.
        Return FindConnectedTerminalAssets(FindAllRelatedPaths(relPths, mgPths))
    End Function

    ''' <summary>
    ''' Finds the set of all paths in the solution for which at most 2 nodes are defined, and the set of
    ''' assets that the paths contain is the same as the set of assets for any one path in the Microgrid
    ''' containing one of these assets, but NOT necessarily equal to the set of assets in the Microgrid itself.
    ''' </summary>
    ''' <param name="onMG">The Microgrid on which to search.</param>
    ''' <param name="forAsset">The asset seed.</param>
    ''' <returns></returns>
    Public Function FindAllRelatedPaths(Of AssetT As IUniquelyIdentified) _
                                              (ByVal onMG As Microgrid,
                                               ByVal forAsset As AssetT) _
                                               As IEnumerable(Of Path)

        Return FindAllRelatedPaths(forAsset, onMG.BuildAllPaths(False))
    End Function

    ''' <summary>
    ''' Finds the set of all paths in the solution for which at most 2 nodes are defined, and the set of
    ''' assets that the paths contain is the same as the set of assets for any one path in the Microgrid
    ''' containing one of these assets, but NOT necessarily equal to the set of assets in the Microgrid itself.
    ''' </summary>
    ''' <param name="forAsset">The asset seed.</param>
    ''' <param name="mgPths">The collection of paths on which to search.</param>
    ''' <returns></returns>
    Public Function FindAllRelatedPaths(Of AssetT As IUniquelyIdentified) _
                                              (ByVal forAsset As AssetT,
                                               ByVal mgPths As IEnumerable(Of Path)) _
                                               As IEnumerable(Of Path)
        'The initial set of paths
        Return FindAllRelatedPaths(FindAllPaths(forAsset, mgPths), mgPths)
    End Function

    ''' <summary>
    ''' Finds the set of all paths in the solution for which at most 2 nodes are defined, and the set of
    ''' assets that the paths contain is the same as the set of assets for any one path in the Microgrid
    ''' containing one of these assets, but NOT necessarily equal to the set of assets in the Microgrid itself.
    ''' </summary>
    ''' <param name="assetPths">The collection of paths of the seed asset.</param>
    ''' <param name="mgPths">The collection of all paths to consider (should not change throughout the iterations).</param>
    ''' <returns></returns>
    Public Function FindAllRelatedPaths(ByVal assetPths As IEnumerable(Of Path),
                                               ByVal mgPths As IEnumerable(Of Path)) _
                                               As IEnumerable(Of Path)
        'The initial set of paths
        Dim includedPths As New UIDHashSet(Of Path)(assetPths)

        Const growAtMost As Integer = 5
        ' This is only an initial capacity; the set grows past 5 as needed.
        Dim growthSet As New UIDHashSet(Of Path)(growAtMost)
        'Continue to loop until no more paths are identified.
        Dim change As Boolean = True
        ' Repeats until a full pass finds no new path. The result is the transitive closure: every
        ' path that shares an asset with an included path, directly or through a chain of paths.
        While change
            change = False
            ' New paths are gathered in growthSet instead of being added here, because
            ' includedPths is being enumerated and adding to it inside the loop would break the
            ' For Each.
            For Each pth In includedPths
                For Each a In pth.AllAssets
                    For Each gPth In mgPths
                        ' Paths already included or already queued are skipped, so change turns
                        ' True only for new paths. This is what lets the loop end.
                        If includedPths.Contains(gPth) OrElse growthSet.Contains(gPth) Then Continue For

                        'Check whether the path in included somewhere... that is, another path contains an asset contained in the path...
                        If gPth.AllAssets.Contains(a) Then
                            growthSet.Add(gPth)
                            change = True
                        End If
                    Next
                Next
            Next

            ' New paths are merged only after the pass, and the next pass rescans every included
            ' path, old and new. Cost grows with passes times included paths times assets times
            ' mgPths. mgPths is enumerated many times, so pass a materialized collection.
            Common.Collections.UtilFuncs.CopyTo(growthSet, includedPths)
            growthSet.Clear()
        End While

        Return includedPths
    End Function

    ''' <summary>
    ''' Finds the set of all paths in the solution for which at most 2 nodes are defined, and the set of
    ''' assets that the paths contain is the same as the set of assets for any one path in the Microgrid
    ''' containing one of these assets, but NOT necessarily equal to the set of assets in the Microgrid itself.
    ''' </summary>
    ''' <typeparam name="AssetT"></typeparam>
    ''' <param name="beforeAsset">The asset seed.</param>
    ''' <param name="n">The node of a path leading to the beforeAsset's paths</param>
    ''' <param name="notContaining">The asset not contained in paths to search.</param>
    ''' <param name="assetPths">The collection of paths of the seed asset.</param>
    ''' <param name="mgPths">The collection of all paths to consider (should not change throughout the iterations).</param>
    ''' <returns></returns>
    Public Function FindAllPriorRelatedPaths(Of AssetT As IUniquelyIdentified) _
                                                   (ByVal beforeAsset As AssetT, ByVal n As IMicrogridNode,
                                                    ByVal notContaining As IEntity,
                                                    ByVal assetPths As IEnumerable(Of Path),
                                                    ByVal mgPths As IEnumerable(Of Path)) _
                                                   As IEnumerable(Of Path)
        'The initial set of assets
        Dim includedAssets As ICollection(Of IUniquelyIdentified) = FindAllAssetsBetween(beforeAsset, n, assetPths)
        Dim growthSet As New UIDHashSet(Of Path)(2)

        ' Unlike FindAllRelatedPaths this is a single pass: only paths that share an asset with
        ' the segment between beforeAsset and n are returned.
        For Each pth In mgPths
            'Do not extend into NOT_CONTAINING...
            ' ReSharper disable once PossibleMultipleEnumeration
            If pth.AllAssets.Contains(notContaining) Then Continue For
            For Each a In pth.AllAssets
                If includedAssets.Contains(a) Then
                    growthSet.Add(pth)
                    ' One shared asset is enough; stopping here adds the path once.
                    Exit For
                End If
            Next
        Next

        Return growthSet
    End Function

    ''' <summary>
    ''' Examines whether there is at least one path in this set that terminates in a LoadSection object at
    ''' either of its pole terminals.
    ''' </summary>
    ''' <param name="assetPths">The set of paths to be checked.</param>
    ''' <returns></returns>
    Public Function IsOnLoadSectionPath(ByVal assetPths As IEnumerable(Of Path)) As Boolean
        For Each lOrS In FindConnectedTerminalAssets(assetPths)
            If TypeOf lOrS Is LoadSection Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Finds the set of all Entity(ies) that might be on the path(s) defined by n on the set of Paths onPths between some
    ''' element n and the object defined by container.  I.e., between Bus B1 and Transformer T1, the collection of Entities
    ''' might include Load Contactor L1, Pipe Connection P1, etc.
    ''' </summary>
    ''' <param name="n1"></param>
    ''' <param name="n2"></param>
    ''' <param name="onPths"></param>
    ''' <returns></returns>
    Public Function FindAllAssetsBetween(ByVal n1 As IUniquelyIdentified,
                                                ByVal n2 As IUniquelyIdentified,
                                                ByVal onPths As IEnumerable(Of Path)) _
                                                As ICollection(Of IUniquelyIdentified)
        Const pairDims As Integer = 8
        'Begin with all Paths containing both n1 AND n2.
        Dim rtnSet As New UIDHashSet(Of IUniquelyIdentified)(pairDims)
        ' Null ends give an empty set rather than Nothing, so callers can enumerate the result
        ' without a check.
        If n1 Is Nothing OrElse n2 Is Nothing Then Return rtnSet

        For Each pth In onPths
            If pth.Contains(n1) AndAlso pth.Contains(n2) Then
                Dim examinedLines As New UIDHashSet(Of Line)(pth.Lines.Count)

                Dim foundN As IUniquelyIdentified = n1
                Dim nextGrouping As UIDHashSet(Of IUniquelyIdentified) = New UIDHashSet(Of IUniquelyIdentified)(pth.Lines.Count * 2) From {foundN}
                Dim candidateFoundAssets As UIDHashSet(Of IUniquelyIdentified) = New UIDHashSet(Of IUniquelyIdentified)(pth.AllAssets.Count)
                Dim found As Boolean = False
                ' Walks from n1 across this path's lines, one hop per matching line, until n2 is
                ' reached, every line has been used once, or a pass finds no further line. foundN changes inside the For Each, so
                ' one pass can move several hops when the lines happen to be listed in walk order.
                While foundN IsNot n2 AndAlso (examinedLines.Count < pth.Lines.Count)
                    Dim examinedBefore As Integer = examinedLines.Count
                    For Each ln In pth.Lines
                        If examinedLines.Contains(ln) Then Continue For

                        If ln.FirstNode Is foundN OrElse ln.SecondNode Is foundN Then
                            ' Steps to the far end of the line. On a line whose two ends are both
                            ' foundN, foundN stays the same.
                            foundN = If(ln.FirstNode IsNot foundN, ln.FirstNode, ln.SecondNode)
                            candidateFoundAssets.Add(ln)
                            ' The last line into n2 is kept, but n2 and n1 are never added, so the
                            ' result holds only what lies strictly between them. For example, B1
                            ' -L1- N1 -L2- T1 gives {L1, N1, L2}.
                            If foundN Is n2 Then
                                found = True
                                ' Leaves both the For Each and the While at once. Otherwise the
                                ' While would test foundN against n2 only after the whole pass had
                                ' finished.
                                GoTo END_ITERATION
                            Else
                                examinedLines.Add(ln)
                                nextGrouping.Add(foundN)
                                candidateFoundAssets.Add(foundN)
                            End If
                        End If
                    Next
                    If examinedLines.Count = examinedBefore Then Exit While
                End While
END_ITERATION:
                ' A walk that used up its lines without reaching n2 adds nothing, so dead-end
                ' branches never reach the result.
                If found Then
                    For Each a In candidateFoundAssets
                        rtnSet.Add(a)
                    Next
                End If
            End If
        Next

        Return rtnSet
    End Function

    ''' <summary>
    ''' Computes the total state space based ONLY on the specifications explicitly in the list.  Does not factor various
    ''' Design Option combinations.
    ''' </summary>
    ''' <param name="sets">A collection of collections of Specifications relating to ISpecifiedBase object.</param>
    ''' <returns>The size of the state space.</returns>
    Public Function AccountSolutionSpaceSize(ParamArray ByVal sets() As IEnumerable(Of ISpecifiedBase)) As BigInteger
        ' Starts at 1, so passing no sets, or only empty ones, yields 1.
        Dim rtnSize As New BigInteger(1)
        AccountSolutionSpaceSize(rtnSize, sets)
        Return rtnSize
    End Function

    ''' <summary>
    ''' Computes the total state space based ONLY on the specifications explicitly in the list.  Does not factor various
    ''' Design Option combinations.
    ''' </summary>
    ''' <param name="sSize">The solution space size to update.</param>
    ''' <param name="sets">A collection of collections of Specifications relating to ISpecifiedBase object.</param>
    Public Sub AccountSolutionSpaceSize(ByRef sSize As BigInteger, ParamArray ByVal sets() As IEnumerable(Of ISpecifiedBase))
        ' sSize is ByRef, so successive calls multiply onto the same running size.
        For Each specList In sets
            For Each sb In specList
                ' Multiplies the specification counts of every item. BigInteger is used because
                ' the product quickly overflows fixed-width types. For example, three items with
                ' 3, 4 and 2 specifications give 24. Any item with no specifications makes the
                ' total 0.
                sSize = sSize * sb.BaseSpecifications.Count
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the least common multiple of the load intervals in seconds, the shortest span on
    ''' which all selected intervals line up. For example, 600 s and 900 s give 1800 s.
    ''' </summary>
    Public Function FindLeastCommonDuration(ByVal fromLoads As IEnumerable(Of ILoadContainer),
                                                   Optional ByVal forTier As LoadTier = Nothing) As Long
        ' No loads gives 0. Loads that exist but none of which match forTier give 1, from the seed
        ' below.
        If fromLoads Is Nothing OrElse fromLoads.Count = 0 Then Return 0

        Dim rtn As Long = 1
        For Each load In fromLoads
            If forTier Is Nothing OrElse load.HasLoadOfType(forTier) Then
                ' CLng rounds a fractional interval to the nearest whole second before the LCM is
                ' taken.
                Dim curr As Long = CLng(load.IntervalInUnits(Time.TimeAccumulation.Units.Seconds))
                rtn = LCM(rtn, curr)
            End If
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Returns all Entities on any Path in fromPaths that connect to toNode only through the Paths in fromPaths.
    ''' </summary>
    ''' <param name="fromPaths">Contains all elements the identified set can connect to via toNodes.</param>
    ''' <param name="toNode">Is the node that assets cannot connect to in the identified set.</param>
    ''' <returns></returns>
    Public Function GetUniqueAssets(ByVal fromPaths As IEnumerable(Of Path),
                                           ByVal toNode As IMicrogridNode) _
                                           As HashSet(Of IEntity)
        ' An asset counts as unique when no other path in fromPaths carries it. Paths that end at
        ' toNode are not counted.
        Dim rtnSet As New UIDHashSet(Of IEntity)(8)
        'Only those paths which touch the node from which set PATHS may lie may be part of a unique asset
        Dim setPths As List(Of Path) = FindPaths(toNode, fromPaths)
        If IsNullOrEmpty(setPths) Then Return rtnSet

        For Each nPth In setPths
            For Each assetIn In nPth.AllAssets
                ' An asset already accepted is not examined again when it shows up on another
                ' toNode path.
                If rtnSet.Contains(assetIn) Then Continue For
                Dim foundCoAsset As Boolean = False
                'Hunt for this asset's presence on other paths NOT containing the set node
                For Each oPth In fromPaths
                    ' The path being examined and any path ending at toNode are not treated as
                    ' sharing the asset.
                    If oPth Is nPth OrElse oPth.Node1 Is toNode OrElse oPth.Node2 Is toNode OrElse Not oPth.AllAssets.Contains(assetIn) Then Continue For
                    foundCoAsset = True
                    Exit For
                Next
                If Not foundCoAsset Then rtnSet.Add(assetIn)
            Next
        Next

        Return rtnSet
    End Function

    Public Function ComputeSpecifiedReliability(Of EntT As Unreliable(Of FailureMode), SpecT As Unreliable(Of FailureMode)) _
                                                      (ByVal ent As EntT,
                                                       ByVal specList As IEnumerable(Of SpecT)) As Pair(Of Double, Double)
        ' More than one specification gives NaN for both figures. No specification falls back to
        ' the entity's own failure modes.
        If specList.Count > 1 Then
            Return MakePair(Double.NaN, Double.NaN)
        ElseIf specList.Count = 0 Then
            Return ComputeReliability(ent.FailureModes)
        Else
            Return ComputeReliability(ent.FailureModes, specList.First.FailureModes)
        End If
    End Function

    Public Function ComputeReliability(ByVal fmList As IEnumerable(Of FailureMode)) As Pair(Of Double, Double)
        ' With no failure modes the pair is infinite MTBF and zero MTTR. The pair is ordered
        ' (MTBF, MTTR).
        If IsNullOrEmpty(fmList) Then Return MakePair(Double.PositiveInfinity, 0.0#)

        If fmList.Count = 1 Then
            Dim fm = fmList.First
            ' A missing MTBF or MTTR distribution counts as 0.
            Return MakePair(If(fm.MTBF Is Nothing, 0, fm.MTBF.Mean), If(fm.MTTR Is Nothing, 0, fm.MTTR.Mean))
        End If

        Dim totalNumerator As Double = 0
        Dim totalDenominator As Double = 0
        ' Several modes are combined through these running sums, and the sums are inverted
        ' afterwards.
        AppendReliabilityValues(fmList, totalNumerator, totalDenominator)

        Return InvertReliabilitySums(totalNumerator, totalDenominator)
    End Function

End Module
