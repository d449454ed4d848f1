Imports System.ComponentModel
Imports System.Numerics
Imports System.Drawing
Imports Common.Entities
Imports Common.Util
Imports Common.Events
Imports Common.Undoing
Imports Common.Collections
Imports Common.Tuples
Imports Common.Logging
Imports Common.Identified
Imports Common.Databinding
Imports Common.Exceptions
Imports DRANONO

Partial Public Class Microgrid
  Inherits Model
  Implements ISiteEntity



  Public Property Site As Site Implements ISiteEntity.Site
    Get
      Return DirectCast(Me.mySOS, Site)
    End Get
    Set(s As Site)
      ' The site comes from the owning container and is fixed. Moving a microgrid goes through
      ' Install, not through this setter.
      Throw New ApplicationError("Cannot reset the site on a microgrid.")
    End Set
  End Property
  Public WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(s As Site)
      Throw New ApplicationError("Cannot reset the site on a microgrid.")
    End Set
  End Property

  Public Function SuspendNameChecking() As Boolean
    ' Returns the previous setting so the caller can tell whether checking was already off.
    ' ResumeNameChecking always turns it back on, even if it was off before the matching suspend.
    Dim result As Boolean = Me._validateNames
    Me._validateNames = False
    Return result
  End Function

  Public Sub ResumeNameChecking()
    Me._validateNames = True
  End Sub

  ''' <summary>
  ''' Test to see if there is any solar or wind generator anywhere on the microgrid.
  ''' </summary>
  Public ReadOnly Property HasRenewableGenerators As Boolean
    Get
      For Each b In Me.Busses
        If b.HasRenewableGenerators Then Return True
      Next
      Return False
    End Get
  End Property
  ''' <summary>
  ''' Does any bus in this microgrid have a diesel or propane generator?
  ''' </summary>
  Public ReadOnly Property HasFossilGenerators As Boolean
    Get
      For Each b As Bus In Me.Busses
        If b.HasFossilGenerators Then Return True
      Next
      Return False
    End Get
  End Property
  ''' <summary>
  ''' The name of the microgrid
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Microgrid)(Me, "Name")
    End Get
  End Property
  ''' <summary>
  ''' If there is any fragility here.
  ''' </summary>
  Public ReadOnly Property HasAnyFragility As Boolean
    Get
      ' Lines, switches and transformers are checked directly. Buses and design options answer for
      ' their own contents. Nodes, thermal loads, tanks and groups are not checked here.
      If UtilFuncs.HasAnyFragility(New IEnumerable(Of IFragile)() {Me.myLines, Me.mySwitches, Me.myTransformers}) Then Return True
      For Each b As Bus In Me.myBusses
        If b.HasAnyFragility Then Return True
      Next
      For Each dOpt As MicrogridDesignOption In Me.myDesOpts
        If dOpt.HasAnyFragility Then Return True
      Next
      Return False
    End Get
  End Property
  ''' <summary>
  ''' Locates all the fragility entries in the site, placing them into the output collection passed in.  If no collection
  ''' is passed in, then a new list is generated.
  ''' </summary>
  ''' <remarks>This method intelligently handles aggregate fragility as well, by returning the parent type instead of the child.
  ''' Therefore, you can not assume that the returned values are *EXACTLY* components of fragility.</remarks>
  Public Function GatherAllFragileElements(Optional into As ICollection(Of IFragile) = Nothing) As IEnumerable(Of IFragile)
    ' The collection passed in is filled and returned as is. Several calls can share one
    ' collection, and duplicates are not removed.
    If into Is Nothing Then into = New List(Of IFragile)(64)
    UtilFuncs.GatherAllFragileElements(into, New IEnumerable(Of IFragile)() {Me.myLines, Me.mySwitches, Me.myTransformers})
    For Each b As Bus In Me.myBusses
      b.GatherAllFragileElements(into)
    Next
    For Each dOpt As MicrogridDesignOption In Me.myDesOpts
      dOpt.GatherAllFragileElements(into)
    Next
    Return into
  End Function

  Public ReadOnly Property HasAnyFailureModes As Boolean
    Get
      If UtilFuncs.HasAnyFailureModes(Of Line)(myLines) Then Return True
      If UtilFuncs.HasAnyFailureModes(Of Switch)(mySwitches) Then Return True
      If UtilFuncs.HasAnyFailureModes(Of Transformer)(myTransformers) Then Return True

      For Each b In Me.myBusses
        If b.HasAnyFailureModes Then Return True
      Next
      For Each dOpt In Me.myDesOpts
        If dOpt.HasAnyFailureModes Then Return True
      Next
      Return False
    End Get
  End Property
  ''' <summary>
  ''' Get all objects which can fail.
  ''' </summary>
  Public Function GatherAllFailureElements(Optional into As ICollection(Of IUnreliable(Of FailureMode)) = Nothing) As IEnumerable(Of IUnreliable(Of FailureMode))
    ' Same contract as GatherAllFragileElements: the caller's collection is appended to and
    ' returned.
    If into Is Nothing Then into = New List(Of IUnreliable(Of FailureMode))(64)
    UtilFuncs.GatherAllFailureElements(Of Line)(into, Me.myLines)
    UtilFuncs.GatherAllFailureElements(Of Switch)(into, Me.mySwitches)
    UtilFuncs.GatherAllFailureElements(Of Transformer)(into, Me.myTransformers)


    For Each b As Bus In Me.myBusses
      b.GatherAllFailureElements(into)
    Next
    For Each dOpt In Me.myDesOpts
      dOpt.GatherAllFailureElements(into)
    Next
    Return into
  End Function

  ''' <summary>
  ''' This gets all of the paths in the cache, associated with all options or not.
  ''' Use this for saving and for various internal operations, such as computing
  ''' the internal path count.
  ''' </summary>
  Public ReadOnly Property PathCacheWithOptions As IEnumerable(Of Path)
    Get
      Return Me._allPthCacheWithOpts
    End Get
  End Property
  ''' <summary>
  ''' This gets all of the paths in the component cache, but only paths that
  ''' have no option associated with them (i.e. paths that do not run
  ''' between one design option and another).  Use this for computing
  ''' internal connectivity of a microgrid (i.e. whether the microgrid is
  ''' dispatchable without design options)
  ''' </summary>
  Public ReadOnly Property DefaultPathCache(Optional buildIfNecessary As Boolean = True) As IEnumerable(Of Path)
    Get
      ' With buildIfNecessary False this returns Nothing when the cache is cleared. Callers must
      ' then handle a null result.
      If Me._defPthCache Is Nothing AndAlso buildIfNecessary Then
        Return Me.ResetDefaultPathCache(True).Second
      Else
        Return Me._defPthCache
      End If
    End Get
  End Property
  ''' <summary>
  ''' Resets the cached path count to only components in the default sub-graph (i.e., an
  ''' unoptimized microgrid.
  ''' </summary>
  ''' <remarks>This method must be called (manually) after components are changed to make sure
  ''' that the internal connectivity stays up to date.</remarks>
  Public Function ResetDefaultPathCache(Optional onlyIfNull As Boolean = False) As Pair(Of Boolean, IEnumerable(Of Path))
    Dim result As Boolean = False
    ' The returned flag is True only when the cache was rebuilt by this call.
    If onlyIfNull Then
      If Me._defPthCache Is Nothing Then
        ' False builds only the non-design-option sub-graph. That is what internal connectivity
        ' without design options is judged on.
        Me._defPthCache = BuildAllPaths(False)
        result = True
      End If
    Else
      Me._defPthCache = BuildAllPaths(False)
      result = True
    End If
    Return MakePair(result, DirectCast(Me._defPthCache, IEnumerable(Of Path)))
  End Function
  ''' <summary>
  ''' Clears the internal path cache -- this should be called at the end of any 
  ''' edit operation over the microgrid which involves components.
  ''' </summary>
  Public Sub ClearDefaultPathCache()
    Me._defPthCache = Nothing
  End Sub

  Public ReadOnly Property DefaultAssetPathCache(Optional buildIfNecessary As Boolean = True) As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path))
    Get
      If Me._assetPthCache Is Nothing AndAlso buildIfNecessary Then
        Return Me.ResetDefaultAssetPathCache(True).Second
      Else
        Return Me._assetPthCache
      End If
    End Get
  End Property
  ''' <summary>
  ''' Rebuilds the look-up from each asset (and path end node) to the paths it lies on.
  ''' </summary>
  ''' <remarks>This method must be called (manually) after components are changed to make sure
  ''' that the internal connectivity stays up to date.</remarks>
  Public Function ResetDefaultAssetPathCache(Optional onlyIfNull As Boolean = False) As Pair(Of Boolean, IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path)))
    ' These paths include design-option components, unlike the default path cache, which builds
    ' with False. The build runs even when onlyIfNull later returns the existing look-up.
    Dim paths As IList(Of Path) = Me.BuildAllPaths(Me.DesignOptions)
    If onlyIfNull AndAlso Me._assetPthCache IsNot Nothing Then
      Return New Pair(Of Boolean, IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path)))(False, Me._assetPthCache)
    Else
      ' The capacity is only a starting size of three entries per path, e.g. 30 for 10 paths.
      Me._assetPthCache = New UIDDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path))(paths.Count * 3)
      For Each pth As Path In paths
        For Each element As IEntity In pth.AllAssets
          Me.AddAssetPathCachEntry(element, pth)
        Next
        ' Path end nodes are keyed as well as the assets, so a node that carries no asset of its
        ' own still maps to the paths ending at it.
        If pth.HasNode1 Then Me.AddAssetPathCachEntry(pth.Node1, pth)
        If pth.HasNode2 Then Me.AddAssetPathCachEntry(pth.Node2, pth)
      Next
      Return New Pair(Of Boolean, IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyList(Of Path)))(True, Me._assetPthCache)
    End If
  End Function
  ''' <summary>
  ''' Clears the internal path cache -- this should be called at the end of any 
  ''' edit operation over the microgrid which involves components.
  ''' </summary>
  Public Sub ClearDefaultAssetPathCache()
    Me._assetPthCache = Nothing
  End Sub
  ''' <summary>
  ''' Resets the cached path count to include components that are part of design options.
  ''' </summary>
  ''' <remarks>This method must be called (manually) after components are changed to make sure
  ''' that the internal connectivity stays up to date.</remarks>
  Public Function ResetPathCacheWithOptions(Optional onlyIfNull As Boolean = False) As Pair(Of Boolean, IEnumerable(Of Path))
    Dim result As Boolean = False
    ' Rebuilds unconditionally unless onlyIfNull is set and a cache already exists.
    If (Not onlyIfNull) OrElse Me._allPthCacheWithOpts Is Nothing Then
      Me._allPthCacheWithOpts = BuildAllPaths(Me.DesignOptions)
      result = True
    End If
    Return MakePair(result, DirectCast(Me._allPthCacheWithOpts, IEnumerable(Of Path)))
  End Function

  ''' <summary>
  ''' Clears the internal path cache -- this should be called at the end of any 
  ''' edit operation over the microgrid which involves components.
  ''' </summary>
  Public Sub ClearPathCacheWithOptions()
    Me._allPthCacheWithOpts = Nothing
  End Sub

  Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
    ' Gives this microgrid a name unique among the target site's microgrids before adding it, so
    ' an existing name there is not duplicated.
    Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of Microgrid)(Me.StringID, 1, into.Microgrids, True, False)
    into.Microgrids.Add(Me, undos)
  End Sub


  Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
    ' The undo pack travels in the event args so handlers can record their own removals in the
    ' same undo step.
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

  Public Overridable Function ComputeBounds() As RectangleF
    ' An empty microgrid has no located parts, so a zero-size rectangle at the origin is returned
    ' instead of combining nothing.
    If Me.IsEmpty Then Return New RectangleF(0, 0, 0, 0)
    Dim bnds As RectangleF = UtilFuncs.ComputeBounds(
      New IEnumerable(Of ILocated)() {Me.myTransformers, Me.mySwitches, Me.myThermLoads, Me.myDieselTanks, Me.myNodes, Me.myBusses, Me.myPropaneTanks})

    ' Groups contribute their stored bounds rather than being recomputed from their members.
    For Each group As MicrogridNodeGroup In Me.myGroups
      bnds = UtilFuncs.ComputeBounds(bnds, group.Bounds)
    Next
    ' Buses are already in the located list above. This loop adds the extent of what each bus
    ' holds, beyond the bus position itself.
    For Each b As Bus In Me.myBusses
      bnds = UtilFuncs.ComputeBounds(bnds, b.ComputeBounds())
    Next
    For Each dOpt As MicrogridDesignOption In Me.myDesOpts
      bnds = UtilFuncs.ComputeBounds(bnds, dOpt.ComputeBounds())
    Next

    If bnds = RectangleF.Empty Then
      Return New RectangleF(0, 0, 0, 0)
    Else
      Return bnds
    End If
  End Function

  Public Overridable Function ComputeSizeOfSearchSpace() As BigInteger
    Dim res As New BigInteger(1)
    For Each b In Me.Busses
      Dim addin As BigInteger = b.ComputeSizeOfSearchSpace
      ' Buses and design options that report zero or less are skipped so they don't zero the
      ' product. For example, buses of 3, 0 and 4 with one option of 2 give 3 × 4 × 2 = 24. A
      ' microgrid with nothing to choose starts and stays at 1 before the lines, transformers,
      ' switches and tanks are counted.
      If addin > 0 Then res *= addin
    Next
    For Each dOpt As MicrogridDesignOption In Me.DesignOptions
      Dim addin As BigInteger = dOpt.EnumeratedSize
      If addin > 0 Then res *= addin
    Next
    UtilFuncs.AccountSolutionSpaceSize(res, New IEnumerable(Of ISpecifiedBase)() {Me.myLines, Me.myTransformers, Me.mySwitches, myDieselTanks, myPropaneTanks})
    Return res
  End Function

  Public ReadOnly Property NeedsPowerflowCalculations As Boolean
    Get
      ' True as soon as any powerflow constraint exists. Zero constraints means powerflow can be
      ' skipped.
      Return Me.CountPowerflowConstraints() > 0
    End Get
  End Property

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    ' The base model's prototypes come first, then this class's own.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Model.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub


#Region "Collections of Modifiers"
  Public ReadOnly Property Inverters As IReadOnlyKeyedCollection(Of Guid, Inverter)
    Get
      ' Only bus-level items are included. Design options are not searched for inverters or UPSs.
      Return Me.GetBusItems(Function(b) b.Inverters)
    End Get
  End Property

  Public ReadOnly Property UPSs As IReadOnlyKeyedCollection(Of Guid, UninterruptiblePowerSupply)
    Get
      Return Me.GetBusItems(Function(b) b.UninterruptiblePowerSupplies)
    End Get
  End Property
#End Region

#Region "Collections of Generators"

  ''' <summary>
  ''' By default only bus-level items are returned. Passing True also includes items held by design
  ''' options.
  ''' </summary>
  Public ReadOnly Property DieselGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, DieselGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.DieselGenerators, Function(mdo) mdo.DieselGenerators)
    End Get
  End Property
  Public ReadOnly Property PropaneGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, PropaneGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.PropaneGenerators, Function(mdo) mdo.PropaneGenerators)
    End Get
  End Property

  Public ReadOnly Property SolarGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, SolarGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.SolarGenerators, Function(mdo) mdo.SolarGenerators)
    End Get
  End Property

  Public ReadOnly Property WindGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, WindGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.WindGenerators, Function(mdo) mdo.WindGenerators)
    End Get
  End Property

  Public ReadOnly Property HydroGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, HydroGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.HydroGenerators, Function(mdo) mdo.HydroGenerators)
    End Get
  End Property

  Public ReadOnly Property NaturalGasGenerators(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, NaturalGasGenerator)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.NaturalGasGenerators, Function(mdo) mdo.NaturalGasGenerators)
    End Get
  End Property

  Public ReadOnly Property Batteries(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, Battery)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.Batteries, Function(mdo) mdo.Batteries)
    End Get
  End Property
#End Region

#Region "Collections of Loads"
  Public ReadOnly Property LoadSections(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
    Get
      Return Me.GetAllBusItems(includeComplexOpts, Function(b) b.LoadSections, Function(mdo) mdo.LoadSections)
    End Get
  End Property
  Public ReadOnly Property AggregatedFixedLoadProfile As Dictionary(Of Double, Double)
    Get
      ' LoadSections() uses its default, so loads inside design options are left out of this
      ' profile.
      Return UtilFuncs.ComputeAggregatedLoadProfile(LoadSections())
    End Get
  End Property
  Public ReadOnly Property AggregatedFixedLoadProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
    Get
      Return UtilFuncs.ComputeAggregatedLoadProfile(LoadSections(), ofTier)
    End Get
  End Property
  <Description("The statistics (min, max, average) of all fixed loads on this microgrid aggregated over all tiers.")>
  Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
    Get
      ' Computed on the first read and then reused, so later load edits are not reflected until
      ' this field is reset. The per-tier overload below always recomputes.
      If Me._lStatCache Is Nothing Then
        Me._lStatCache = UtilFuncs.ComputeLoadStats(Me.LoadSections())
      End If
      Return Me._lStatCache
    End Get
  End Property
  Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
    Get
      Return UtilFuncs.ComputeLoadStats(Me.LoadSections(), ofTier)
    End Get
  End Property
  Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean
    Get
      For Each b As Bus In Me.Busses
        If b.HasLoadOfType(tier) Then Return True
      Next
      Return False
    End Get
  End Property
#End Region

  <EventAffiliatedValue()>
  <Description("The requested amount of online dispatchable generation above current load conditions.")>
  Public Property SpinningReserve As Double
    Get
      Return Me._spinReserve
    End Get
    Set(value As Double)
      ' A plain assignment goes through the undo-aware overload with a fresh, unnamed pack, so it
      ' still records an undo step rather than bypassing undo.
      Me.SpinningReserve(New UndoPack("")) = value
    End Set
  End Property
End Class
