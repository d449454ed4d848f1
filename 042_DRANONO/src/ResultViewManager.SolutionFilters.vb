' Defines the solution filters, which decide for each upgrade configuration whether a solution
' passes (True) or is filtered out (False), and the Metadata property bag. Every filter derives
' from BasicSolutionFilter, which carries the description and an Updated event; mutators raise
' that event unless it is suppressed between BeginUpdate and EndUpdate. The leaf filters test a
' constant, a delegate, a fixed or accumulated set of configurations, limit violations in an
' extracted response set, or whether a suboption appears in the base upgrade map over date ranges.
' SolutionFilterGroup ANDs any of them together. Metadata instances are shared through a static
' cache keyed by a hash of their contents, and equality compares that hash.
Imports Numeric
Imports Common.Collections
Imports Common.Util
Imports Common.Exceptions
Imports Common.Time
Imports Common.Logging
Imports Common.Entities
Imports Common.Events
Imports Common.Serialization
Imports Common.Mathematics
Imports System.ComponentModel
Imports Common
Imports Common.Identified
Imports Common.Undoing
Imports Common.Properties
Imports Common.Util.UnitUtil
Imports Common.Databinding
Imports System.Xml.Serialization
Imports Common.Reflection
Imports Common.Curves
Imports DRANONO.UnitConversion
Imports Common.Tuples

Partial Public Class ResultViewManager
    Inherits Entity

    Partial Public MustInherit Class BasicSolutionFilter
        Inherits BasicStringAndUniquelyIdentified
        Implements ISolutionFilter

        ''' <summary>
        ''' Raised after a state change that alters which configurations pass.
        ''' SolutionGroupSolutionFilter and SpecificSuboptionFilter raise it from their mutators,
        ''' while SolutionFilterGroup's AddFilter, RemoveFilter and Clear do not.
        ''' </summary>
        Public Event Updated As Common.Events.UtilFuncs.EventHandler(Of ISolutionFilter, EventArgs) Implements ISolutionFilter.Updated

        ''' <summary>
        ''' A single flag rather than a counter: after two BeginUpdate calls, the first EndUpdate
        ''' already re-enables events.
        ''' </summary>
        Private _doRaiseUpdate As Boolean = True

        Public Sub BeginUpdate()
            Me._doRaiseUpdate = False
        End Sub


        ''' <summary>
        ''' Re-enables events and by default raises one Updated to cover every change made since
        ''' BeginUpdate; pass False when the batch should stay silent.
        ''' </summary>
        Public Sub EndUpdate(Optional ByVal doRaise As Boolean = True)
            Me._doRaiseUpdate = True
            If (doRaise) Then Me.RaiseUpdatedEvent()
        End Sub

        ''' <summary>
        ''' Subclasses call this after each mutation; while updates are suspended the notification
        ''' is dropped, not queued.
        ''' </summary>
        Protected Sub RaiseUpdatedEvent()
            If (Me._doRaiseUpdate) Then
                RaiseEvent Updated(Me, EventArgs.Empty)
            End If
        End Sub

        Private _desc As String = ""

        Public Overridable ReadOnly Property Description As String Implements ISolutionFilter.Description
            Get
                Return Me._desc
            End Get
        End Property

        ''' <summary>
        ''' Lets subclass constructors replace an empty caller description with text that matches
        ''' their chosen mode, after the base constructor has stored it.
        ''' </summary>
        Protected Sub ResetDescription(ByVal desc As String)
            Me._desc = desc
        End Sub


        Public Sub New(ByVal name As String, Optional ByVal desc As String = "")
            MyBase.New(name)
            Me._desc = desc
        End Sub 'New

    End Class 'BasicSolutionFilter


    Public Class DelegateSolutionFilter
        Inherits BasicSolutionFilter

        Public ReadOnly Property [Delegate] As UnaryFunction(Of Boolean, SOSUpgradeConfiguration)

        ''' <summary>
        ''' Returns whatever the stored delegate returns for the configuration, so the pass or
        ''' reject decision belongs entirely to the delegate.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Return Me.[Delegate](config)
            End Get
        End Property

        Public Sub New(ByVal name As String, ByRef [delegate] As UnaryFunction(Of Boolean, SOSUpgradeConfiguration), Optional ByVal desc As String = "")
            MyBase.New(name, desc)
            Me.Delegate = [delegate]
        End Sub

    End Class


    Public Class FalseSolutionFilter
        Inherits BasicSolutionFilter

        ''' <summary>
        ''' Shared reject-everything instance; separate instances with other names can still be
        ''' constructed.
        ''' </summary>
        Public Shared ReadOnly INSTANCE As FalseSolutionFilter =
            New FalseSolutionFilter("All Points Filtered", "All points are filtered out by this filter regardless of their properties.")

        ''' <summary>
        ''' False means the configuration is filtered out, so every configuration is rejected.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(Optional ByVal name As String = "All Points Filtered", Optional ByVal desc As String = "All points are filtered out by this filter regardless of their properties.")
            MyBase.New(name, desc)
        End Sub

    End Class


    Public Class TrueSolutionFilter
        Inherits BasicSolutionFilter

        ''' <summary>
        ''' Shared pass-everything instance; a True result from Filter means the configuration is
        ''' kept.
        ''' </summary>
        Public Shared ReadOnly INSTANCE As TrueSolutionFilter =
            New TrueSolutionFilter("No Points Filtered", "No points are filtered out by this filter regardless of their properties.")

        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(Optional ByVal name As String = "No Points Filtered", Optional ByVal desc As String = "No points are filtered out by this filter regardless of their properties.")
            MyBase.New(name, desc)
        End Sub

    End Class


    Public MustInherit Class ResponseSetSolutionFilter
        Inherits BasicSolutionFilter

        Default Public MustOverride Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean

        Public Property ResponseSetExtractor As IResponseSetExtractor

        ''' <summary>
        ''' Delegates to the extractor, optionally narrowed to one response function; the
        ''' null-conditional call yields Nothing when no extractor is set, so callers must handle
        ''' Nothing.
        ''' </summary>
        Protected ReadOnly Property ResponseSet(ByVal fromConfig As SOSUpgradeConfiguration,
                                                Optional ByVal forRespFunc As ResponseFunction = Nothing) As ResponseSet
            Get
                Return Me.ResponseSetExtractor?(fromConfig, forRespFunc)
            End Get
        End Property

        Public Sub New(ByVal name As String, ByVal extractor As IResponseSetExtractor, Optional ByVal desc As String = "")
            MyBase.New(name, desc)
            Me.ResponseSetExtractor = extractor
        End Sub 'New

    End Class 'ResponseSetSolutionFilter


    Public Class ViolationsSolutionFilter
        Inherits ResponseSetSolutionFilter

        ''' <summary>
        ''' True rejects solutions that have violations; False rejects those that have none.
        ''' </summary>
        Public ReadOnly Property FilterIfHas As Boolean

        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim resSet As ResponseSet = Me.ResponseSet(config)

                ' A configuration whose response set cannot be extracted is rejected in either
                ' mode.
                If (resSet Is Nothing) Then Return False
                ' A configuration passes when the violation test differs from FilterIfHas. With
                ' FilterIfHas True, a set with violations gives True <> True = False (rejected),
                ' and a clean set gives False <> True = True (kept).
                Return (resSet.HasAnyLimitViolations(Me._hardOnly, Me._includeSubsets) <> Me.FilterIfHas)
            End Get
        End Property


        Private _hardOnly As Boolean
        Private _includeSubsets As Boolean
        Public Sub New(ByVal name As String, ByVal extractor As IResponseSetExtractor, Optional ByVal hasOrNot As Boolean = True,
                       Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True, Optional ByVal desc As String = "Filters out any solutions that have limit violations.")
            MyBase.New(name, extractor, desc)
            Me.FilterIfHas = hasOrNot
            Me._hardOnly = hardOnly
            Me._includeSubsets = includeSubsets
            ' The default description only fits FilterIfHas True. The mode-specific replacement
            ' applies only when the caller passes an empty or Nothing description, so a non-empty
            ' desc is kept as given.
            If (String.IsNullOrEmpty(desc)) Then Me.ResetDescription(If(Me.FilterIfHas, "Filters out any solutions that have limit violations.",
                                                                                        "Filters out any solutions that do not have limit violations."))
        End Sub

    End Class 'ViolationsSolutionFilter


    Public Class SpecificSolutionsSolutionFilter
        Inherits BasicSolutionFilter

        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                ' Kept only when the configuration is in the supplied collection; the collection
                ' reference is stored without copying, so changes its owner makes later alter the
                ' result.
                Return Me._sols.Contains(config)
            End Get
        End Property

        Private _sols As IReadOnlyCollection(Of SOSUpgradeConfiguration)
        Public Sub New(ByVal name As String, ByVal sols As IReadOnlyCollection(Of SOSUpgradeConfiguration), Optional ByVal desc As String = "Filters out any solution not in the provided set of specific solutions.")
            MyBase.New(name, desc)
            Me._sols = sols
        End Sub

    End Class 'SpecificSolutionsSolutionFilter


    Public Class SolutionGroupSolutionFilter
        Inherits BasicSolutionFilter

        ''' <summary>
        ''' Accumulated membership set, pre-sized for 100 entries; all Add, Remove and Filter
        ''' lookups go through it.
        ''' </summary>
        Private ReadOnly _sols As New UIDHashSet(Of SOSUpgradeConfiguration)(100)

        ''' <summary>
        ''' Raises Updated even when the set was already empty, but returns True only if something
        ''' was removed.
        ''' </summary>
        Public Function Clear() As Boolean
            Dim ct As Integer = Me._sols.Count
            Me._sols.Clear()
            Me.RaiseUpdatedEvent()
            Return (Me._sols.Count <> ct)
        End Function

        Public Function Remove(ByVal sol As SOSUpgradeConfiguration) As Boolean
            Dim res As Boolean = Me._sols.Remove(sol)
            If (res) Then Me.RaiseUpdatedEvent()
            Return res
        End Function

        Public Function Remove(ParamArray sol() As SOSUpgradeConfiguration) As Boolean
            ' The cast makes overload resolution pick the enumerable overload, so the batch raises
            ' one Updated rather than one per item, and the call does not resolve back to this
            ' ParamArray overload.
            Return Me.Remove(DirectCast(sol, IEnumerable(Of SOSUpgradeConfiguration)))
        End Function

        Public Function Remove(ByVal sols As IEnumerable(Of SOSUpgradeConfiguration)) As Boolean
            Dim res As Boolean = False
            For Each sol As SOSUpgradeConfiguration In sols
                ' Remove sits on the left of OrElse, so it runs for every item even after res is
                ' True; with the operands swapped, items after the first successful removal would
                ' be skipped.
                res = (Me._sols.Remove(sol) OrElse res)
            Next
            If (res) Then Me.RaiseUpdatedEvent()
            Return res
        End Function

        Public Function Add(ByVal sol As SOSUpgradeConfiguration) As Boolean
            ' Checking first means a duplicate neither changes the set nor raises Updated, and the
            ' result reports whether the item was new.
            Dim res As Boolean = (Not Me._sols.Contains(sol))
            If (res) Then
                Me._sols.Add(sol)
                Me.RaiseUpdatedEvent()
            End If
            Return res
        End Function

        Public Function Add(ParamArray sol() As SOSUpgradeConfiguration) As Boolean
            Return Me.Add(DirectCast(sol, IEnumerable(Of SOSUpgradeConfiguration)))
        End Function

        ''' <summary>
        ''' Adds only absent items and raises a single Updated at the end if at least one was new;
        ''' an empty sequence returns False without notifying.
        ''' </summary>
        Public Function Add(ByVal sols As IEnumerable(Of SOSUpgradeConfiguration)) As Boolean
            Dim res As Boolean = False
            For Each sol As SOSUpgradeConfiguration In sols
                If (Not Me._sols.Contains(sol)) Then
                    Me._sols.Add(sol)
                    res = True
                End If
            Next
            If (res) Then Me.RaiseUpdatedEvent()
            Return res
        End Function


        Public ReadOnly Property Configurations As IReadOnlyCollection(Of SOSUpgradeConfiguration)
            Get
                ' Exposes the live set, so readers see later Add and Remove calls.
                Return Me._sols
            End Get
        End Property

        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Return Me._sols.Contains(config)
            End Get
        End Property

        Public Sub New(ByVal name As String, Optional ByVal desc As String = "Filters out any solution not in the accumulated set of specific solutions.")
            MyBase.New(name, desc)
        End Sub

    End Class 'SolutionGroupSolutionFilter


    Public Class SolutionFilterGroup
        Inherits BasicSolutionFilter


        ''' <summary>
        ''' Sub-filters live in a hash set, so duplicates collapse and the evaluation order is not
        ''' guaranteed to follow insertion order.
        ''' </summary>
        Private ReadOnly _filters As New HashSet(Of ISolutionFilter)(3)

        ''' <summary>
        ''' Logical AND with short-circuit: the first sub-filter that rejects ends the loop. An
        ''' empty group passes every configuration.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                For Each subFilter As ISolutionFilter In Me._filters
                    If (Not subFilter(config)) Then Return False
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Empties the group, after which every configuration passes; no Updated event is raised.
        ''' </summary>
        Public Shadows Sub Clear()
            Me._filters.Clear()
        End Sub

        Public Sub AddFilter(ByVal filter As ISolutionFilter)
            ' Nothing and already-present filters are ignored, so Filter never has to invoke a
            ' null entry.
            If (filter Is Nothing OrElse Me._filters.Contains(filter)) Then Return
            Me._filters.Add(filter)
        End Sub

        Public Function RemoveFilter(ByVal filter As ISolutionFilter) As Boolean
            If (filter Is Nothing) Then Return False
            Return Me._filters.Remove(filter)
        End Function

        Public ReadOnly Property Filters As IReadOnlyCollection(Of ISolutionFilter)
            Get
                Return Me._filters
            End Get
        End Property


        Public Sub New(ByVal name As String, ParamArray initFilters() As ISolutionFilter)
            ' Supplies the default description; the other overload registers each filter through
            ' AddFilter, so Nothing entries in initFilters are skipped.
            Me.New(name, "Filters out any solution that does not pass all sub-filters.", initFilters)
        End Sub

        Public Sub New(ByVal name As String, ByVal desc As String, ParamArray initFilters() As ISolutionFilter)
            MyBase.New(name, desc)
            For Each filter As ISolutionFilter In initFilters
                Me.AddFilter(filter)
            Next
        End Sub 'New


    End Class


    Public MustInherit Class UpgradeMapFeatureSolutionFilter
        Inherits BasicSolutionFilter

        ''' <summary>
        ''' WithEvents lets subclasses attach Handles clauses to the view manager's events;
        ''' assigning a new manager to the field moves those handlers to it.
        ''' </summary>
        Protected WithEvents myViewMgr As ResultViewManager

        Public ReadOnly Property ViewManager As ResultViewManager
            Get
                Return Me.myViewMgr
            End Get
        End Property

        Private _rmExtract As IUpgradeMapProviderExtractor

        ''' <summary>
        ''' The setter is protected, so only subclasses, for example during construction, can
        ''' substitute an extractor.
        ''' </summary>
        Public Property UpgradeMapProviderExtractor As IUpgradeMapProviderExtractor
            Get
                Return Me._rmExtract
            End Get
            Protected Set(ByVal extractor As IUpgradeMapProviderExtractor)
                Me._rmExtract = extractor
            End Set
        End Property

        Public Sub New(ByVal name As String, ByVal viewMgr As ResultViewManager, ByVal extractor As IUpgradeMapProviderExtractor, Optional ByVal desc As String = "")
            MyBase.New(name, desc)
            Me.myViewMgr = viewMgr
            Me._rmExtract = extractor
        End Sub


    End Class 'UpgradeMapFeatureSolutionFilter


    Public Class SpecificSuboptionFilter
        Inherits UpgradeMapFeatureSolutionFilter

        ''' <summary>
        ''' The value Filter returns when the suboption is found in any range; the opposite value is
        ''' returned when it is not.
        ''' </summary>
        Private ReadOnly _trueIfHas As Boolean

        Public ReadOnly Property ReturnIfHasSuboption As Boolean
            Get
                Return Me._trueIfHas
            End Get
        End Property

        ''' <summary>
        ''' Looked up by FindOption, keyed by system of systems, before it scans the upgrade map's
        ''' base options.
        ''' </summary>
        Private ReadOnly _optCache As New UIDDictionary(Of SystemOfSystems, TechnologyOption)(5)
        Private ReadOnly _subOpt As TechnologySuboption

        ''' <summary>
        ''' Date ranges are kept ordered by the range comparer; Filter visits them in that order and
        ''' stops at the first match.
        ''' </summary>
        Private ReadOnly _ranges As New SortedIndexSet(Of DateRange)(25, RangeComparer(Of DateTime, DateRange).INSTANCE)

        Public ReadOnly Property DateRanges As IReadOnlySortedIndexSet(Of DateRange)
            Get
                Return Me._ranges
            End Get
        End Property


        ''' <summary>
        ''' Each single add or remove raises Updated; AddDateRanges notifies only once for a whole
        ''' batch.
        ''' </summary>
        Public Sub AddDateRange(ByVal rng As DateRange)
            Me._ranges.Add(rng)
            Me.RaiseUpdatedEvent()
        End Sub

        Public Sub AddDateRanges(ByVal rngs As IEnumerable(Of DateRange))
            ' Copies every range into the sorted set, then notifies once for the batch, even when
            ' the sequence was empty.
            Common.Collections.UtilFuncs.CopyTo(rngs, Me._ranges)
            Me.RaiseUpdatedEvent()
        End Sub

        Public Function RemoveDateRange(ByVal rng As DateRange) As Boolean
            Dim res As Boolean = Me._ranges.Remove(rng)
            If (res) Then Me.RaiseUpdatedEvent()
            Return res
        End Function

        Public Sub ClearDateRanges()
            Me._ranges.Clear()
            Me.RaiseUpdatedEvent()
        End Sub


        Public ReadOnly Property Suboption As TechnologySuboption
            Get
                Return Me._subOpt
            End Get
        End Property

        ''' <summary>
        ''' Resolves the configuration's upgrade map provider, finds the base option matching the
        ''' suboption's option, then reads the suboption the base upgrade map assigns to each stored
        ''' range. An extractor must be set, because it is invoked directly. Example: with
        ''' _trueIfHas True and ranges A and B, a match in B returns True, no match in either
        ''' returns False, and with no ranges every configuration returns False.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim ump As IUpgradeMapProvider = Me.UpgradeMapProviderExtractor(config)
                Dim opt As TechnologyOption = Me.FindOption(config.SystemOfSystems, ump)
                Dim bump As IReadOnlyDateRangeMap(Of TechnologySuboption) = ump.GetBaseUpgradeMap(opt)

                For Each rng As DateRange In Me._ranges
                    ' bump(rng) gives the suboption the base map holds over that range, compared
                    ' to the filter's suboption with NonGUIDEquals.
                    If (bump(rng).NonGUIDEquals(Me._subOpt)) Then
                        Return Me._trueIfHas
                    End If
                Next
                ' Reached when no range matched, including when the range set is empty.
                Return (Not Me._trueIfHas)
            End Get
        End Property


        ''' <summary>
        ''' Returns a cached option for the system of systems if one is present. Otherwise it scans
        ''' the provider's base options for the first that NonGUIDEquals the suboption's own option,
        ''' and returns Nothing when none matches.
        ''' </summary>
        Protected Function FindOption(ByVal fromSOS As SystemOfSystems, ByVal fromUMP As IUpgradeMapProvider) As TechnologyOption
            Dim opt As TechnologyOption = Nothing
            If (Me._optCache.TryGetValue(fromSOS, opt)) Then Return opt
            Dim sourceMatchOpt As TechnologyOption = Me._subOpt.Option
            For Each opt In fromUMP.GetAllBaseOptions()
                If (sourceMatchOpt.NonGUIDEquals(opt)) Then Return opt
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Chooses an extractor from the suboption's runtime type: an SOS suboption binds to its
        ''' system of systems, a model suboption binds to its model, and any other type yields
        ''' Nothing.
        ''' </summary>
        Protected Function FindExtractor() As IUpgradeMapProviderExtractor
            If (TypeOf Me._subOpt Is SOSTechnologySuboption) Then
                Return New MultiSameSOSUpgradeMapProviderExtractor(DirectCast(Me._subOpt, SOSTechnologySuboption).SystemOfSystems)
            ElseIf (TypeOf Me._subOpt Is ModelTechnologySuboption) Then
                Return New MultiSameModelUpgradeMapProviderExtractor(DirectCast(Me._subOpt, ModelTechnologySuboption).Model)
            End If
            Return Nothing
        End Function

        Public Sub New(ByVal name As String, ByVal subOpt As TechnologySuboption, ByVal viewMgr As ResultViewManager,
                       ByVal upgMapExt As IUpgradeMapProviderExtractor, Optional ByVal desc As String = "", Optional ByVal trueIfPresent As Boolean = True)
            MyBase.New(name, viewMgr, upgMapExt, desc)
            Me._subOpt = subOpt
            Me._trueIfHas = trueIfPresent
            ' An extractor is derived from the suboption only when none was supplied; this line
            ' must follow the _subOpt assignment because FindExtractor reads that field.
            If (upgMapExt Is Nothing) Then Me.UpgradeMapProviderExtractor = Me.FindExtractor()
            ' As in ViolationsSolutionFilter, the mode-specific text replaces only an empty
            ' description.
            If (String.IsNullOrEmpty(desc)) Then Me.ResetDescription(If(Me._trueIfHas, "Filters out any solution that does not have a particular suboption in any of the supplied date ranges.",
                                                                                       "Filters out any solution that has a particular suboption in any of the supplied date ranges."))
        End Sub 'New


    End Class 'SpecificSuboptionFilter


    Public Class SpecificSuboptionSelRangeFilter
        Inherits SpecificSuboptionFilter

        Public Sub New(ByVal name As String, ByVal subOpt As TechnologySuboption, ByVal viewMgr As ResultViewManager,
                       ByVal upgMapExt As IUpgradeMapProviderExtractor, Optional ByVal desc As String = "", Optional ByVal trueIfPresent As Boolean = True)
            MyBase.New(name, subOpt, viewMgr, upgMapExt, desc, trueIfPresent)
            ' Seeds the ranges from the view manager's current selection. The handlers below then
            ' keep the ranges in step, since the base constructor has already assigned myViewMgr
            ' and wired its events.
            Me.AddDateRanges(viewMgr.SelectedTimePeriods)
        End Sub

        ''' <summary>
        ''' Each selection change on the view manager adds or removes the matching range, and the
        ''' base methods raise Updated.
        ''' </summary>
        Private Sub myViewMgr_AddedSelectedTimePeriod(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod
            Me.AddDateRange(args.Item)
        End Sub

        Private Sub myViewMgr_RemovedSelectedTimePeriod(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.RemovedSelectedTimePeriod
            Me.RemoveDateRange(args.Item)
        End Sub

    End Class 'SpecificSuboptionSelRangeFilter


    Partial Public Class Metadata
        Implements IEquatable(Of Metadata)

        Public Event PropertyChanged As Metadata.PropertyChangedEventHandler
        Public Event PropertyAdded As Metadata.PropertyAddedEventHandler

        Private ReadOnly _metaData As Dictionary(Of String, Object)
        Private _key As Integer

        ''' <summary>
        ''' Shared cache mapping a content hash to the Metadata created for it, so GetMeta hands out
        ''' one instance per hash value.
        ''' </summary>
        Private Shared ReadOnly KNOWN_META As New Dictionary(Of Integer, Metadata)(1000)

        Public ReadOnly Property Contains(ByVal propKey As String) As Boolean
            Get
                Return Me._metaData.ContainsKey(propKey)
            End Get
        End Property

        ''' <summary>
        ''' Nothing equals only Nothing; otherwise equality follows Equals, which compares content
        ''' keys.
        ''' </summary>
        Public Shared Operator =(ByVal m1 As Metadata, ByVal m2 As Metadata) As Boolean
            Return If(m1 Is Nothing, m2 Is Nothing, m1.Equals(m2))
        End Operator

        Public Shared Operator <>(ByVal m1 As Metadata, ByVal m2 As Metadata) As Boolean
            Return Not (m1 = m2)
        End Operator

        ''' <summary>
        ''' Returns the cached instance for the hash of the properties, creating and registering one
        ''' on first request; any two property sets with the same hash receive the same instance.
        ''' </summary>
        Protected Friend Shared Function GetMeta(ByVal forProps As IReadOnlyDictionary(Of String, Object)) As Metadata
            Dim hash As Integer = HashDictionary(forProps)
            Dim meta As Metadata = Nothing
            If (Not KNOWN_META.TryGetValue(hash, meta)) Then
                meta = New Metadata(forProps)
                KNOWN_META.Add(hash, meta)
            End If
            Return meta
        End Function

        ''' <summary>
        ''' Single-pair variant that hashes with HashKeyValue instead of HashDictionary, so its
        ''' cache entry is stored and looked up under that hash.
        ''' </summary>
        Protected Friend Shared Function GetMeta(ByVal forPropKey As String, ByVal forPropVal As Object) As Metadata
            Dim hash As Integer = HashKeyValue(forPropKey, forPropVal)
            Dim meta As Metadata = Nothing
            If (Not KNOWN_META.TryGetValue(hash, meta)) Then
                meta = New Metadata(forPropKey, forPropVal)
                KNOWN_META.Add(hash, meta)
            End If
            Return meta
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A non-Metadata argument becomes Nothing through TryCast and compares unequal.
            Return (obj Is Me OrElse Me.Equals(TryCast(obj, Metadata)))
        End Function

        ''' <summary>
        ''' Equality compares only _key, the content hash, so any two instances whose contents hash
        ''' alike are equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As Metadata) As Boolean Implements IEquatable(Of Metadata).Equals
            If (other Is Me) Then Return True
            Return (other IsNot Nothing AndAlso Me._key = other._key)
        End Function

        ''' <summary>
        ''' The hash code changes whenever AddData or AddOrChangeData recompute _key, so do not
        ''' mutate an instance while it serves as a key in a hashed collection.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me._key
        End Function

        ''' <summary>
        ''' A missing key yields Nothing instead of throwing, the same result as a stored Nothing;
        ''' use Contains to tell the two apart.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal propKey As String) As Object
            Get
                Dim val As Object = Nothing
                If (Me._metaData.TryGetValue(propKey, val)) Then Return val
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Exposes the live dictionary read-only; later additions show through.
        ''' </summary>
        Public ReadOnly Property Data As IReadOnlyDictionary(Of String, Object)
            Get
                Return Me._metaData
            End Get
        End Property

        Public ReadOnly Property Key As Integer
            Get
                Return Me._key
            End Get
        End Property

        ''' <summary>
        ''' Dictionary.Add throws on an existing key, so use AddOrChangeData to overwrite. The key
        ''' is rehashed before PropertyAdded fires, so handlers already see the new identity.
        ''' </summary>
        Public Sub AddData(ByVal propKey As String, ByVal propVal As Object)
            Me._metaData.Add(propKey, propVal)
            Me._key = HashDictionary(Me._metaData)
            RaiseEvent PropertyAdded(Me, New SingleValueEventArgs(Of String)(propKey))
        End Sub

        ''' <summary>
        ''' oldVal stays Nothing when the key was absent. PropertyChanged is raised even for a new
        ''' key or an unchanged value, and PropertyAdded is not raised here.
        ''' </summary>
        Public Sub AddOrChangeData(ByVal propKey As String, ByVal propVal As Object)
            Dim oldVal As Object = Nothing
            Me._metaData.TryGetValue(propKey, oldVal)
            Me._metaData(propKey) = propVal
            Me._key = HashDictionary(Me._metaData)
            RaiseEvent PropertyChanged(Me, New ModifiedDependentValueEventArgs(Of String, Object)(oldVal, propVal, propKey))
        End Sub

        ''' <summary>
        ''' Folds each pair into the running hash, passing the previous result into each step, so
        ''' the value depends on enumeration order as well as contents. An empty sequence gives 0,
        ''' which matches the parameterless constructor's key.
        ''' </summary>
        Protected Friend Shared Function HashDictionary(ByVal dict As IEnumerable(Of KeyValuePair(Of String, Object))) As Integer
            Dim hash As Integer = 0
            For Each kvp As KeyValuePair(Of String, Object) In dict
                hash = Common.Util.UtilFuncs.HashCombine(kvp.Key, kvp.Value, hash)
            Next
            Return hash
        End Function

        Protected Friend Shared Function HashKeyValue(ByVal key As String, ByVal value As Object) As Integer
            Return Common.Util.UtilFuncs.HashCombine(key, value)
        End Function

        ''' <summary>
        ''' Empty bag; key 0 equals what HashDictionary returns for no pairs.
        ''' </summary>
        Protected Friend Sub New()
            Me._metaData = New Dictionary(Of String, Object)(0)
            Me._key = 0
        End Sub

        ''' <summary>
        ''' Copies the pairs into a new dictionary, so later additions to either instance do not
        ''' affect the other; the values themselves are shared, and event handlers are not carried
        ''' over.
        ''' </summary>
        Protected Friend Sub New(ByVal copy As Metadata)
            Me._metaData = New Dictionary(Of String, Object)(copy._metaData)
            Me._key = copy._key
        End Sub

        ''' <summary>
        ''' Builds a fresh Dictionary with LINQ ToDictionary and derives the key from its contents.
        ''' </summary>
        Protected Friend Sub New(ByVal initProps As IReadOnlyDictionary(Of String, Object))
            Me._metaData = initProps.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
            Me._key = HashDictionary(Me._metaData)
        End Sub

    End Class 'Metadata

End Class 'ResultViewManager
