' Defines the fields and constructors of ResultViewManager, plus the color filters that give each
' solution a display color. The manager creates one highlighted, one selected and one metadata
' color filter, and passes itself to each. Those filters ask the manager for highlight state,
' selection state or point metadata each time a color is read. Each color filter returns
' Color.Empty when it has no color for a solution. BasicColorFilter supplies the Updated event and
' a Begin/EndUpdate pair that holds that event back while a caller makes several changes.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Serialization
Imports Common.Time
Imports Common.Util
Partial Public Class ResultViewManager
    Inherits Entity

#Region "Class Data"

#Region "Collections"

    ''' <summary>
    ''' Maps each entity to a set of related entities; the copy constructor copies each set rather
    ''' than sharing it.
    ''' </summary>
    Private ReadOnly _structureMap As New UIDDictionary(Of IEntity, HashSet(Of IEntity))(25)
    Private ReadOnly _allRFGroups As New List(Of ResponseFunctionGroup)(5)

    ''' <summary>
    ''' For each solver run, holds SolutionInfo items keyed by an integer; the copy constructor does
    ''' not copy it, so a copy starts empty.
    ''' </summary>
    Private ReadOnly _comparisonSols As New Dictionary(Of SolverRunInfo, IKeyedCollection(Of Integer, SolutionInfo))(10)

    ''' <summary>
    ''' Both automatic filters use the same ApplyVisibilityFilters delegate and differ only in
    ''' description, so selection and highlighting each get their own filter instance.
    ''' </summary>
    Private ReadOnly _autoVisSelFilter As New DelegateSolutionFilter("Visible Solutions Only", AddressOf ApplyVisibilityFilters, "Automatically filters out any non-visible solutions for selection.")
    Private ReadOnly _autoVisHilFilter As New DelegateSolutionFilter("Visible Solutions Only", AddressOf ApplyVisibilityFilters, "Automatically filters out any non-visible solutions for highlight.")

#End Region

#Region "Filters"

    ''' <summary>
    ''' These initializers pass Me, so each filter keeps a reference back to this manager and reads
    ''' its state whenever a color is requested.
    ''' </summary>
    Private ReadOnly _hilColorFilter As New HighlightedColorFilter("Highlight Color Applicator", Me)
    Private ReadOnly _selColorFilter As New SelectedColorFilter("Selected Color Applicator", Me)
    Private ReadOnly _metaColorFilter As New MetadataColorFilter("Result Set Color Applicator", Me)

#End Region

#Region "Metadata"

    ''' <summary>
    ''' Per-solution and per-run metadata tables start empty in both constructors; the sizes given
    ''' are starting capacities only.
    ''' </summary>
    Private ReadOnly _solMeta As New UIDDictionary(Of SOSUpgradeConfiguration, Metadata)(1000)
    Private ReadOnly _sriMeta As New UIDDictionary(Of SolverRunInfo, Metadata)(10)

    Private _defaultPtMeta As New Metadata
    Private _defaultSRIMeta As New Metadata
    ''' <summary>
    ''' Flag with no shown reader or writer in this part of the class; it only holds state for other
    ''' members of the class.
    ''' </summary>
    Private _inMetaTransact As Boolean = False

#End Region

    Private _inCurrSolChngNotify As Boolean = False

#End Region

#Region "Construction"

    ''' <summary>
    ''' MyBase.New runs before these lines, so the cache dictionaries are sized by the run count
    ''' available at that point.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New(name, True, True)
        _viewSolIndices = New UIDDictionary(Of SolverRunInfo, Integer)(mySRIs.Count)
        _latestSols = New UIDDictionary(Of SolverRunInfo, IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration))(mySRIs.Count)
        _currViewSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)
        _visSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)
        _selSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)
        mySelTimePers = New ObservableBindingListWithUndo(Of DateRange)
    End Sub

    ''' <summary>
    ''' Builds an independent copy: selected runs, time periods, structures and view indices are
    ''' copied, while the solution caches and latest-solution table start empty.
    ''' </summary>
    Public Sub New(ByVal copy As ResultViewManager, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

#Region "Collections"

        ' Copies the elements of the source's selected-run collection into this instance's own
        ' collection, so the two are not the same object.
        Common.Collections.UtilFuncs.CopyTo(mySelSRIs, copy.mySelSRIs)
        ' View indices are copied entry by entry, so changing an index on the copy leaves the
        ' source unchanged.
        _viewSolIndices = New UIDDictionary(Of SolverRunInfo, Integer)(copy._viewSolIndices)
        _currViewSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)
        _visSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)
        _selSolCache = New UIDDictionary(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))(mySRIs.Count)

#Region "Time"

        mySelTimePers = New ObservableBindingListWithUndo(Of DateRange)(copy.mySelTimePers, SortType.Default)

#End Region

#Region "Structures"

        mySelStructures = New UIDObservableKeyedBindingListWithUndo(Of IEntity)(copy.mySelStructures, 0, SortType.Default)
        ' Replaces the map built by the field initializer; ReadOnly fields may still be assigned
        ' inside a constructor.
        _structureMap = New UIDDictionary(Of IEntity, HashSet(Of IEntity))(copy._structureMap.Count)
        For Each kvp In copy._structureMap
            ' Each set is rebuilt as a new HashSet, so adding to a set in one manager does not
            ' change the other manager's set.
            _structureMap.Add(kvp.Key, New HashSet(Of IEntity)(kvp.Value))
        Next

#End Region

#Region "Solutions"

        ' Latest solutions are not copied and must be filled again for the copy.
        _latestSols = New UIDDictionary(Of SolverRunInfo, IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration))(mySRIs.Count)

#End Region

#End Region

    End Sub

#End Region

#Region "Color Filters"

    ''' <summary>
    ''' Base for color filters: holds the description and controls when the Updated event may fire.
    ''' </summary>
    Public MustInherit Class BasicColorFilter
        Inherits BasicStringAndUniquelyIdentified
        Implements IColorFilter

#Region "Class Data"

        ''' <summary>
        ''' When False, RaiseUpdatedEvent does nothing. This is one flag, not a counter, so nested
        ''' BeginUpdate calls are all ended by the first EndUpdate.
        ''' </summary>
        Private _doRaiseUpdate As Boolean = True

        Private _desc As String = ""

#End Region

#Region "IColorFilter Implementation"

        Public Event Updated As EventHandler(Of IColorFilter, EventArgs) Implements IColorFilter.Updated

#Region "Batching"

        ''' <summary>
        ''' Events skipped while this is in effect are not queued; EndUpdate sends at most one.
        ''' </summary>
        Public Sub BeginUpdate()
            _doRaiseUpdate = False
        End Sub

        ''' <summary>
        ''' Raises one Updated event whether or not anything changed during the batch; pass False to
        ''' end the batch silently.
        ''' </summary>
        Public Sub EndUpdate(Optional ByVal doRaise As Boolean = True)
            _doRaiseUpdate = True
            If doRaise Then RaiseUpdatedEvent()
        End Sub

        ''' <summary>
        ''' Subclasses call this after each change so that views repaint; it has no effect between
        ''' BeginUpdate and EndUpdate.
        ''' </summary>
        Protected Sub RaiseUpdatedEvent()
            If _doRaiseUpdate Then RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub

#End Region

        ''' <summary>
        ''' Returns Color.Empty when the filter has no color for the solution.
        ''' </summary>
        Public MustOverride ReadOnly Property Color(ByVal solution As SolutionInfo) As Color Implements IColorFilter.Color

#End Region

#Region "Construction"

        Public Sub New(ByVal name As String, Optional ByVal desc As String = "")
            MyBase.New(name)
            _desc = desc
        End Sub

#End Region

#Region "IHasDescription Implementation"

        Public Overridable ReadOnly Property Description As String Implements IColorFilter.Description
            Get
                Return _desc
            End Get
        End Property

#End Region

    End Class

    Public Class HighlightedColorFilter
        Inherits BasicColorFilter

#Region "Class Data"

        Private WithEvents myViewMgr As ResultViewManager

#End Region

#Region "ColorFilter Members"

        ''' <summary>
        ''' Declared Default so the filter can be indexed directly, as filter(solution). Returns the
        ''' recommended highlight color only when the manager reports the solution as highlighted.
        ''' </summary>
        Default Public Overrides ReadOnly Property Color(ByVal solution As SolutionInfo) As Color
            Get
                Return If(myViewMgr.IsHighlighted(solution.Solution), SolutionDisplayProperties.RecommendedHighlightedSolProps.Color, Drawing.Color.Empty)
            End Get
        End Property

#End Region

#Region "Construction"

        Public Sub New(ByVal name As String, Optional ByVal desc As String = "Applies the highlight color to any solution currenly highlighted.")
            MyBase.New(name, desc)
        End Sub

        ''' <summary>
        ''' This overload is the one the manager uses; the overload without a manager leaves
        ''' myViewMgr unset.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal mgr As ResultViewManager, Optional ByVal desc As String = "Applies the highlight color to any solution currenly highlighted.")
            MyBase.New(name, desc)
            myViewMgr = mgr
        End Sub

#End Region

    End Class

    Public Class SelectedColorFilter
        Inherits BasicColorFilter
#Region "Class Data"

        Private WithEvents myViewMgr As ResultViewManager

#End Region

#Region "ColorFilter Members"

        ''' <summary>
        ''' Works like the highlight filter, but tests the manager's selection and returns the
        ''' recommended selected color.
        ''' </summary>
        Default Public Overrides ReadOnly Property Color(ByVal solution As SolutionInfo) As Color
            Get
                Return If(myViewMgr.IsSelected(solution.Solution), SolutionDisplayProperties.RecommendedSelectedSolProps.Color, Drawing.Color.Empty)
            End Get
        End Property

#End Region

#Region "Construction"

        Public Sub New(ByVal name As String, Optional ByVal desc As String = "Applies the selected color to any solution currenly selected.")
            MyBase.New(name, desc)
        End Sub

        Public Sub New(ByVal name As String, ByVal mgr As ResultViewManager, Optional ByVal desc As String = "Applies the selected color to any solution currenly selected.")
            MyBase.New(name, desc)
            myViewMgr = mgr
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Colors a solution by whether its response set breaks limits, using the extractor to get that
    ''' response set.
    ''' </summary>
    Public Class FeasibilityColorFilter
        Inherits BasicColorFilter

#Region "Class Data"

        Private _rsExtract As IResponseSetExtractor
        Private ReadOnly _feasColor As Color
        Private ReadOnly _infeasColor As Color
        ''' <summary>
        ''' Together with _includeSubsets, passed unchanged to HasAnyLimitViolations to choose which
        ''' violations count.
        ''' </summary>
        Private ReadOnly _hardOnly As Boolean
        Private ReadOnly _includeSubsets As Boolean

#End Region

#Region "Properties"

        Public Property ResponseSetExtractor As IResponseSetExtractor
            Get
                Return _rsExtract
            End Get
            Protected Set(value As IResponseSetExtractor)
                _rsExtract = value
            End Set
        End Property

#End Region

#Region "Color Filter Members"

        Default Public Overrides ReadOnly Property Color(ByVal solution As SolutionInfo) As Color
            Get
                '#While Developing Reponse Set Extractor
                If _rsExtract Is Nothing Then Return Drawing.Color.Empty

                '#Get Response Set
                Dim sol = solution.Solution
                ' Invokes the extractor's default member to get the response set for this
                ' solution.
                Dim rs = _rsExtract(sol)
                ' No response set means feasibility cannot be judged, so no color is applied
                ' rather than guessing feasible.
                If rs Is Nothing Then Return Drawing.Color.Empty

                '#Determine Feasibility
                Return If(rs.HasAnyLimitViolations(_hardOnly, _includeSubsets), _infeasColor, _feasColor)
            End Get
        End Property

#End Region

#Region "Construction"

        ''' <summary>
        ''' Routes to the full overload with green for feasible and red for infeasible; the other
        ''' options pass through unchanged.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal rsExtractor As IResponseSetExtractor, Optional hardLimitsOnly As Boolean = False, Optional includeSubsets As Boolean = True, Optional ByVal desc As String = "Applies the color green to any solution without relevant limit violations and red to any others.")
            Me.New(name, rsExtractor, Drawing.Color.Green, Drawing.Color.Red, hardLimitsOnly, includeSubsets, desc)
        End Sub

        Public Sub New(ByVal name As String, ByVal rsExtractor As IResponseSetExtractor, ByVal feasColor As Color, ByVal infeasColor As Color, Optional hardLimitsOnly As Boolean = False, Optional includeSubsets As Boolean = True, Optional ByVal desc As String = "Applies the feasible color to any solution without relevant limit violations and the infeasible color to any others.")
            MyBase.New(name, desc)
            _rsExtract = rsExtractor
            _hardOnly = hardLimitsOnly
            _infeasColor = infeasColor
            _feasColor = feasColor
            _includeSubsets = includeSubsets
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Private, because only the manager's own _metaColorFilter uses it; it reads colors from each
    ''' point's stored display metadata.
    ''' </summary>
    Private Class MetadataColorFilter
        Inherits BasicColorFilter

#Region "Class Data"

        Private WithEvents myViewMgr As ResultViewManager

#End Region

#Region "ColorFilter Members"

        Default Public Overrides ReadOnly Property Color(ByVal solution As SolutionInfo) As Color
            Get
                Dim meta = myViewMgr.PointMeta(solution)
                ' TryCast gives Nothing when the "Display" entry is not a
                ' SolutionDisplayProperties, which leads to an empty color.
                Dim disp = TryCast(meta("Display"), SolutionDisplayProperties)
                Return If(disp Is Nothing, Drawing.Color.Empty, disp.Color)
            End Get
        End Property

#End Region

#Region "Event Handling"

        ''' <summary>
        ''' Any bulk change to point or run metadata may change colors, so one handler covers both
        ''' events and tells listeners to recolor.
        ''' </summary>
        Private Sub myViewMgr_BulkPointMetadataChange(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.BulkPointMetadataChange, myViewMgr.BulkRunInfoMetadataChange
            RaiseUpdatedEvent()
        End Sub

#End Region

#Region "Construction"

        Public Sub New(ByVal name As String, ByVal mgr As ResultViewManager, Optional ByVal desc As String = "Extracts the metadata for each point and applies the color specified Integer the display properties to each.")
            MyBase.New(name, desc)
            myViewMgr = mgr
        End Sub

#End Region

    End Class

    Public Class SpecificSolutionColorFilter
        Inherits BasicColorFilter

        ''' <summary>
        ''' Holds an explicit color for each mapped solution; unmapped solutions get Color.Empty.
        ''' </summary>
        Private _sols As New UIDDictionary(Of SOSUpgradeConfiguration, System.Drawing.Color)(100)


#Region "Collection Members"

        ''' <summary>
        ''' Always raises Updated, even when already empty. It returns True only if there were
        ''' entries: with 3 entries sz is 3 and the count becomes 0, giving True; with 0 entries it
        ''' gives False.
        ''' </summary>
        Public Function Clear() As Boolean
            Dim sz As Integer = _sols.Count
            _sols.Clear()
            RaiseUpdatedEvent()
            Return _sols.Count <> sz
        End Function

        Public Function Remove(sol As SOSUpgradeConfiguration) As Boolean
            Dim removed = _sols.Remove(sol)
            If removed Then RaiseUpdatedEvent()
            Return removed
        End Function

        Public Function Remove(ParamArray sol() As SOSUpgradeConfiguration) As Boolean
            ' The cast makes overload resolution pick the IEnumerable overload; passing the array
            ' as it is would call this same method again.
            Return Remove(CType(sol, IEnumerable(Of SOSUpgradeConfiguration)))
        End Function

        Public Function Remove(sols As IEnumerable(Of SOSUpgradeConfiguration)) As Boolean
            Dim retVal As Boolean = False
            For Each k In sols
                ' Remove is the left operand, so it runs for every key even after retVal is True;
                ' one event is raised at the end, not one per key.
                retVal = _sols.Remove(k) Or retVal
            Next
            If retVal Then RaiseUpdatedEvent()
            Return retVal
        End Function

        ''' <summary>
        ''' Adds a new mapping or changes the color of an existing one. Re-adding a solution with
        ''' the color it already has returns False and raises no event.
        ''' </summary>
        Public Function Add(sol As SOSUpgradeConfiguration, c As System.Drawing.Color) As Boolean
            Dim retVal As Boolean = False
            Dim curr As Color = Drawing.Color.Empty
            If Not _sols.TryGetValue(sol, curr) Then
                _sols.Add(sol, c)
                retVal = True
            ElseIf curr <> c Then
                _sols(sol) = c
                retVal = True
            End If
            If retVal Then RaiseUpdatedEvent()
            Return retVal
        End Function

        ''' <summary>
        ''' Same rules as the single Add, applied to every pair, with one Updated event if any pair
        ''' added or changed an entry.
        ''' </summary>
        Public Function Add(sols As IEnumerable(Of KeyValuePair(Of SOSUpgradeConfiguration, Color))) As Boolean
            Dim retVal As Boolean = False
            For Each k In sols
                Dim sol = k.Key
                Dim col = k.Value
                Dim curr As Color = Drawing.Color.Empty
                If Not _sols.TryGetValue(sol, curr) Then
                    _sols.Add(sol, col)
                    retVal = True
                ElseIf curr <> col Then
                    _sols(sol) = col
                    retVal = True
                End If
            Next
            If retVal Then RaiseUpdatedEvent()
            Return retVal
        End Function

        ''' <summary>
        ''' Returns the backing dictionary itself, so it shows later Add and Remove calls.
        ''' </summary>
        Public ReadOnly Property Colors As IReadOnlyDictionary(Of SOSUpgradeConfiguration, System.Drawing.Color)
            Get
                Return _sols
            End Get
        End Property

#End Region

#Region "ColorFilter Members"

        Default Overloads Overrides ReadOnly Property Color(solInfo As SolutionInfo) As Color
            Get
                Dim c As Color = Drawing.Color.Empty
                ' A solution not in the map returns Color.Empty directly, matching the other
                ' filters' "no color" result.
                If Not _sols.TryGetValue(solInfo.Solution, c) Then Return Drawing.Color.Empty
                Return c
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Creates a New default instance of <see cref="SpecificSolutionColorFilter"/>.
        ''' </summary>
        ''' <param name="name">A <see cref="System.String"/> specifying the name of the new instance. May be <see langword="null"/> or empty.</param>
        ''' <param name="desc">A <see cref="System.String"/> specifying the description of the new instance. May be <see langword="null"/> or empty.</param>
        Public Sub New(ByVal name As String, Optional ByVal desc As String = "Applies the color mapped to each point in the contained mapping.  For any solution not mapped, the return is an empty color.")
            MyBase.New(name, desc)
        End Sub

    End Class

#End Region

#Region "Solution Filters"

    Partial Public MustInherit Class BasicSolutionFilter
        Inherits BasicStringAndUniquelyIdentified
        Implements ISolutionFilter

#Region "Class Data"

#End Region

#Region "ISolutionFilter Implementation"


        ''' <summary>
        ''' Returns a Boolean for each configuration; subclasses decide what a True result means for
        ''' that configuration.
        ''' </summary>
        Public MustOverride ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean Implements ISolutionFilter.Filter


#End Region

    End Class

#End Region

End Class
