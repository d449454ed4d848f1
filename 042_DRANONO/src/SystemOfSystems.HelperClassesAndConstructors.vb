' Holds the nested helper types and the two constructors of SystemOfSystems. The name constructor
' sets a default timeframe and seeds the constraint list with a cost constraint and a probability
' constraint, keeping their GUIDs. It then ties the collections together and sets the flags. The
' copy constructor ties the collections first and copies the timeframe, IDs and flags. It then
' duplicates each keyed list with that list's Adding handler detached, and reorders the four
' constraint category lists to follow the source. SerializationListener gathers the logs of
' canceled additions into one log.
Imports TMO.UnitTesting

Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports TMO.File.JSON

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider
    Implements IDisposable

#Region "Subclasses"

    ''' <summary>
    ''' Listens to one SystemOfSystems through WithEvents. It merges the Log carried by each
    ''' canceled model, technology option or technology area addition into the log it was given. The
    ''' sender argument is ignored.
    ''' </summary>
    Private Class SerializationListener

#Region "Properties"

        Private WithEvents mySOS As SystemOfSystems
        Private _errLog As Log

#End Region

#Region "Event Handlers"

        Private Sub mySOS_AddTechnologyOptionCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSTechnologyOption)) Handles mySOS.AddTechnologyOptionCanceled

            _errLog.Merge(args.Log)

        End Sub

        Private Sub mySOS_AddModelCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of Model)) Handles mySOS.AddModelCanceled

            _errLog.Merge(args.Log)

        End Sub

        Private Sub mySOS_AddTechnologyAreaCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSTechnologyArea)) Handles mySOS.AddTechnologyAreaCanceled

            _errLog.Merge(args.Log)

        End Sub

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Setting mySOS is what activates the Handles clauses. l must not be Nothing by the time
        ''' any of the three events fires, because each handler calls Merge on it.
        ''' </summary>
        Public Sub New(sos As SystemOfSystems, l As Log)

            mySOS = sos
            _errLog = l

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' This and the next two prototypes only bind the generic base to SOS types and forward every
    ''' argument unchanged. The defaults are units "", MAXIMIZE and Internal evaluation.
    ''' </summary>
    Public Class PerformanceMeasurePrototype
        Inherits PerformanceMeasurePrototype(Of SOSPerformanceMeasure, SOSFunction)

#Region "Constructors"

        Public Sub New(implType As Type,
                       implName As String,
                       Optional units As String = "",
                       Optional impType As ImprovementType = ImprovementType.MAXIMIZE,
                       Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

            MyBase.New(implType, implName, units, impType, evalMode)

        End Sub

#End Region

    End Class

    Public Class ReliabilityMeasurePrototype
        Inherits ReliabilityMeasurePrototype(Of SOSReliabilityMeasure, SOSFunction)

#Region "Constructors"

        Public Sub New(implType As Type,
                       implName As String,
                       Optional units As String = "",
                       Optional impType As ImprovementType = ImprovementType.MAXIMIZE,
                       Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

            MyBase.New(implType, implName, units, impType, evalMode)

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Unlike the two measure prototypes, the owner type argument here is SystemOfSystems rather
    ''' than SOSFunction.
    ''' </summary>
    Public Class ConstraintPrototype
        Inherits ConstraintPrototype(Of SOSConstraint, SystemOfSystems)

#Region "Constructors"

        Public Sub New(implType As Type,
                       implName As String,
                       Optional units As String = "",
                       Optional impType As ImprovementType = ImprovementType.MAXIMIZE,
                       Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

            MyBase.New(implType, implName, units, impType, evalMode)

        End Sub

#End Region

    End Class

    Partial Private Class ConReAddUndo
        Inherits CheckedUndoableListRemove(Of SOSConstraint)

#Region "Private Properties"

        Private _sos As SystemOfSystems
        Public _effLoc As Integer
        Public _nonEffLoc As Integer
        Public _preDefLoc As Integer
        Public _userDefLoc As Integer
        Public _contribLoc As Integer
        Public _nonContribLoc As Integer

#End Region

    End Class

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Backs the timeframe values. Both constructors write StartDate, NumTimeIntervals and
    ''' TimeUnits into it.
    ''' </summary>
    Private ReadOnly _timeframeHelper As New TimeframeProviderHelper

    ''' <summary>
    ''' The WithEvents lists let this class's Handles clauses react to list changes. The two
    ''' selection collections are not WithEvents, so no Handles clause can bind to them.
    ''' </summary>
    Private WithEvents myModels As New UIDObservableKeyedBindingListWithUndo(Of Model)
    Private ReadOnly _selMods As New UIDKeyedCollection(Of Model)
    Private WithEvents myTecOpts As New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologyOption)
    Private ReadOnly _selOpts As New UIDKeyedCollection(Of SOSTechnologyOption)
    Private WithEvents myTecAreas As New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologyArea)
    Private WithEvents myCompOpts As New UIDObservableKeyedBindingListWithUndo(Of SOSCompoundOption)
    Private WithEvents myCons As New UIDObservableKeyedBindingListWithUndo(Of SOSConstraint)
    ''' <summary>
    ''' The copy constructor never duplicates these four lists directly. It only reorders them with
    ''' MatchOrder after myCons has been duplicated.
    ''' </summary>
    Private WithEvents myEffCons As New UIDObservableKeyedBindingListWithUndo(Of SOSConstraint)
    Private WithEvents myNonEffCons As New UIDObservableKeyedBindingListWithUndo(Of SOSConstraint)
    Private WithEvents myUserDefCons As New UIDObservableKeyedBindingListWithUndo(Of SOSConstraint)
    Private WithEvents myPreDefCons As New UIDObservableKeyedBindingListWithUndo(Of SOSConstraint)
    Private WithEvents myNecSuboptDeps As New UIDObservableKeyedBindingListWithUndo(Of NecessitationSOSSuboptionDependency)
    Private WithEvents myObvSuboptDeps As New UIDObservableKeyedBindingListWithUndo(Of ObviationSOSSuboptionDependency)

    ''' <summary>
    ''' Maps a model Guid to an integer. The copy constructor builds a new Dictionary, so the two
    ''' systems do not share this map.
    ''' </summary>
    Private _modelMults As IDictionary(Of Guid, Integer) = New Dictionary(Of Guid, Integer)

    ''' <summary>
    ''' Four flags that all start True. The name constructor then calls InitializeAllBools, while
    ''' the copy constructor replaces the array with a clone of the source's array.
    ''' </summary>
    Private ReadOnly _bools As New BitArray(4, True)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Passing Nothing gives the system no parent, and mySOS is set to this instance itself.
    ''' </summary>
    Protected Sub New(ByVal name As String)

        MyBase.New(Nothing, name)
        mySOS = Me

        ' The default timeframe starts on January 1 of the current year and has 10 intervals
        ' measured in years, so it covers ten years.
        _timeframeHelper.StartDate = New Date(Date.Now.Year, 1, 1)
        _timeframeHelper.NumTimeIntervals = 10
        _timeframeHelper.TimeUnits = TimeAccumulation.Units.Years

        ' A new system always starts with these two constraints. Their GUIDs are stored before
        ' TieAllCollections and InitializeAllBools run.
        Dim costCon As New SOSCostConstraint(Me)
        _costConID = costCon.GUID
        myCons.Add(costCon)

        Dim probCon As New SOSProbabilityConstraint(Me)
        _probConID = probCon.GUID
        myCons.Add(probCon)

        ResetSharedSharedUpgrades()
        TieAllCollections()

        InitializeAllBools()

    End Sub

    ''' <summary>
    ''' copyUID decides whether identifiers are kept. It also decides whether constraints are later
    ''' matched by unique ID or by string ID.
    ''' </summary>
    Protected Sub New(ByVal copy As SystemOfSystems, Optional ByVal copyUID As Boolean = True)

        MyBase.New(copy, Nothing, copyUID)
        ' The collections are tied before any list is filled, whereas the name constructor adds
        ' its constraints before tying.
        TieAllCollections()

        _timeframeHelper.NumTimeIntervals = copy.NumTimeIntervals
        _timeframeHelper.TimeUnits = copy.TimeUnits
        _timeframeHelper.StartDate = copy.StartDate
        _costConID = copy._costConID
        _probConID = copy._probConID
        _bools = CType(copy._bools.Clone, BitArray)

        ' ReSharper disable once PossibleNullReferenceException
        _modelMults = New Dictionary(Of Guid, Integer)(copy._modelMults.AsReadOnlyDictionary())

        ' Models are duplicated without detaching any handler, unlike every list that follows.
        DuplicateAll(copy.myModels, myModels, copyUID)

        ' Each Adding handler is removed before its list is duplicated and re-added afterwards, so
        ' it does not run for copied items. There is no Try/Finally, so an exception inside
        ' DuplicateAll leaves that handler detached.
        RemoveHandler AddingTechnologyArea, AddressOf me_AddingTechnologyArea
        DuplicateAll(copy.myTecAreas, myTecAreas, copyUID)
        AddHandler AddingTechnologyArea, AddressOf me_AddingTechnologyArea

        RemoveHandler AddingCompoundOption, AddressOf me_AddingCompoundOption
        DuplicateAll(copy.myCompOpts, myCompOpts, copyUID)
        AddHandler AddingCompoundOption, AddressOf me_AddingCompoundOption

        RemoveHandler AddingTechnologyOption, AddressOf me_AddingTechnologyOption
        DuplicateAll(copy.myTecOpts, myTecOpts, copyUID)
        AddHandler AddingTechnologyOption, AddressOf me_AddingTechnologyOption

        RemoveHandler AddingConstraint, AddressOf me_AddingConstraint
        DuplicateAll(copy.myCons, myCons, copyUID)
        AddHandler AddingConstraint, AddressOf me_AddingConstraint

        RemoveHandler AddingNecessitationSuboptionDependency, AddressOf me_AddingNecessitationSuboptionDependency
        DuplicateAll(copy.myNecSuboptDeps, myNecSuboptDeps, copyUID)
        AddHandler AddingNecessitationSuboptionDependency, AddressOf me_AddingNecessitationSuboptionDependency

        RemoveHandler AddingObviationSuboptionDependency, AddressOf me_AddingObviationSuboptionDependency
        DuplicateAll(copy.myObvSuboptDeps, myObvSuboptDeps, copyUID)
        AddHandler AddingObviationSuboptionDependency, AddressOf me_AddingObviationSuboptionDependency

        ' With copyUID False the new items get fresh UIDs that cannot equal the source's, so
        ' constraints are compared by their string identifier instead. For example, a constraint
        ' copied with copyUID False still matches its source by string identifier, even though its
        ' UID differs.
        Dim e = IIf(Of IEqualityComparer(Of SOSConstraint))(copyUID, UniquelyIdentifiedComparer(Of SOSConstraint).INSTANCE, StringIdentifiedComparer(Of SOSConstraint).INSTANCE)
        ' Each category list is brought into the source's order. Each call gets that list's own
        ' RemovingItem handler and the comparer chosen above.
        MatchOrder(copy.myUserDefCons, myUserDefCons, AddressOf myUserDefCons_RemovingItem, e)
        MatchOrder(copy.myPreDefCons, myPreDefCons, AddressOf myPreDefCons_RemovingItem, e)
        MatchOrder(copy.myNonEffCons, myNonEffCons, AddressOf myNonEffCons_RemovingItem, e)
        MatchOrder(copy.myEffCons, myEffCons, AddressOf myEffCons_RemovingItem, e)

        ' Runs again only after every list has been filled from the copy.
        ResetSharedSharedUpgrades()

    End Sub

#End Region

End Class
