' Builds a Model and its collections, either fresh for a system of systems or as a copy of an
' existing model. The fresh constructor ties the collections together, takes timeframe settings
' from the owning system of systems, and seeds the constraint list with one cost and one
' probability constraint whose GUIDs it keeps. The copy constructor clones the flags and
' duplicates each dependent collection in a fixed order. For most of these collections it detaches
' the adding handler first and reattaches it afterwards. It then reorders the four constraint
' sub-lists to match the source. A nested listener merges the logs of cancelled additions into one
' error log.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Time
Imports Common.Util
Imports Common.Events
Imports Common.Entities
Imports Common.Identified

Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity
    Implements ITimeframeProvider
    Implements IDisposable

    Partial Private Class SerializationListener
        ''' <summary>
        ''' WithEvents is what lets the Handles clauses below receive this model's canceled-add
        ''' events.
        ''' </summary>
        Private WithEvents myModel As Model
        Private _errLog As Common.Logging.Log

        ''' <summary>
        ''' Each of the four handlers merges the cancelled addition's log into _errLog, so failures
        ''' of all four kinds end up in one place.
        ''' </summary>
        Private Sub myModel_AddConstraintCanceled(ByVal who As Model,
                                                  ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint)) _
                                                  Handles myModel.AddConstraintCanceled
            _errLog.Merge({args.Log})
        End Sub

        Private Sub myModel_AddNecessitationSuboptionDependencyCanceled(ByVal who As Model,
                                                                        ByVal args As ModifyListCanceledEventArgs(Of NecessitationModelSuboptionDependency)) _
                                                                        Handles myModel.AddNecessitationSuboptionDependencyCanceled
            _errLog.Merge({args.Log})
        End Sub

        Private Sub myModel_AddObviationSuboptionDependencyCanceled(ByVal who As Model,
                                                                    ByVal args As ModifyListCanceledEventArgs(Of ObviationModelSuboptionDependency)) _
                                                                    Handles myModel.AddObviationSuboptionDependencyCanceled
            _errLog.Merge({args.Log})
        End Sub

        Private Sub myModel_AddTechnologyOptionCanceled(ByVal who As Model,
                                                        ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologyOption)) _
                                                        Handles myModel.AddTechnologyOptionCanceled
            _errLog.Merge({args.Log})
        End Sub

    End Class 'SerializationListener

#Region " FIELDS "

    ''' <summary>
    ''' Holds the start date, interval count and time units; both constructors fill it before
    ''' anything else reads it.
    ''' </summary>
    Private ReadOnly _timeframeHelper As New TimeframeProviderHelper
    ''' <summary>
    ''' A new model starts at 1, and the copy constructor carries over the source's value.
    ''' </summary>
    Private _utilization As Double = 1

#End Region 'FIELDS

#Region " CONSTRUCTORS "

    Public Sub New(ByVal sos As SystemOfSystems,
                   ByVal name As String)
        MyBase.New(name)

        TieAllCollections()
        mySOS = sos

        ' The timeframe is taken from the system of systems, so a Nothing sos throws here.
        _timeframeHelper.StartDate = mySOS.StartDate
        _timeframeHelper.NumTimeIntervals = mySOS.NumTimeIntervals
        _timeframeHelper.TimeUnits = mySOS.TimeUnits

        ' The GUID of each seeded constraint is kept so that the predefined cost and probability
        ' constraints stay identifiable among myCons.
        Dim cc As New ModelCostConstraint(Me)
        _costConID = cc.GUID
        myCons.Add(cc)

        Dim pc As New ModelProbabilityConstraint(Me)
        _probConID = pc.GUID
        myCons.Add(pc)

        ' Runs only after both seeded constraints are in myCons.
        AdoptUseSettings(mySOS)
    End Sub

    ''' <summary>The constructor deserialization calls with the owning system of systems; the name is read after.</summary>
    Public Sub New(ByVal sos As SystemOfSystems)
        ' The name starts empty and is filled in later by deserialization.
        Me.New(sos, String.Empty)
    End Sub

    Public Sub New(ByVal copy As Model,
                   ByVal forSOS As SystemOfSystems,
                   Optional ByVal copyUID As Boolean = True)
        ' copyUID is passed to the base, so the copy either keeps the source's identity or gets a
        ' new one.
        MyBase.New(copy, copyUID)

        TieAllCollections()
        mySOS = forSOS
        _timeframeHelper.NumTimeIntervals = copy.NumTimeIntervals
        _timeframeHelper.TimeUnits = copy.TimeUnits
        _timeframeHelper.StartDate = copy.StartDate
        _utilization = copy._utilization

        _costConID = copy._costConID
        _probConID = copy._probConID

        ' The array is cloned so that changing a flag on the copy leaves the source's flags
        ' untouched.
        _bools = CType(copy._bools.Clone(), BitArray)

        'now dupe all the stuff in the "dependent" collections in the same order:
        RemoveHandler AddingNecessitationSuboptionDependency, AddressOf me_AddingNecessitationSuboptionDependency
        ' The adding handler is detached so duplicating the source's items skips
        ' me_AddingNecessitationSuboptionDependency for each one. Reattaching it afterwards
        ' restores that logic for later additions. The same pattern repeats for the collections
        ' below.
        DuplicateAll(copy.myNecSuboptDeps, myNecSuboptDeps, copyUID)
        AddHandler AddingNecessitationSuboptionDependency, AddressOf me_AddingNecessitationSuboptionDependency

        RemoveHandler AddingObviationSuboptionDependency, AddressOf me_AddingObviationSuboptionDependency
        DuplicateAll(copy.myObvSuboptDeps, myObvSuboptDeps, copyUID)
        AddHandler AddingObviationSuboptionDependency, AddressOf me_AddingObviationSuboptionDependency

        RemoveHandler AddingTechnologyOption, AddressOf me_AddingTechnologyOption
        DuplicateAll(copy.myLocalTecOpts, myLocalTecOpts, copyUID) 'these are the local-only options
        AddHandler AddingTechnologyOption, AddressOf me_AddingTechnologyOption

        ' The shared options are duplicated without detaching any handler, so their adding events
        ' fire normally.
        DuplicateAll(copy.mySharedTecOpts, mySharedTecOpts, copyUID) 'these are *links* to SOS options

        RemoveHandler AddingTechnologyArea, AddressOf me_AddingTechnologyArea
        DuplicateAll(copy.myTecAreas, myTecAreas, copyUID)
        AddHandler AddingTechnologyArea, AddressOf me_AddingTechnologyArea

        RemoveHandler AddingCompoundOption, AddressOf me_AddingCompoundOption
        DuplicateAll(copy.myCompOpts, myCompOpts, copyUID)
        AddHandler AddingCompoundOption, AddressOf me_AddingCompoundOption

        RemoveHandler AddingConstraint, AddressOf me_AddingConstraint
        DuplicateAll(copy.myCons, myCons, copyUID)
        AddHandler AddingConstraint, AddressOf me_AddingConstraint

        'Match orders of the constraint collections:
        Dim comp As IEqualityComparer(Of ModelConstraint) =
                Common.Util.UtilFuncs.IIf(Of IEqualityComparer(Of ModelConstraint))(copyUID,
                          UniquelyIdentifiedComparer(Of ModelConstraint).INSTANCE,
                          StringIdentifiedComparer(Of ModelConstraint).INSTANCE)
        ' With copyUID True the copies keep their UIDs and are matched by unique ID. Otherwise
        ' they are matched by string identifier. MatchOrder makes each sub-list follow the
        ' source's order and is given that list's removing handler.
        MatchOrder(copy.myUserDefCons, myUserDefCons, AddressOf myUserDefCons_RemovingItem, comp)
        MatchOrder(copy.myPreDefCons, myPreDefCons, AddressOf myPreDefCons_RemovingItem, comp)
        MatchOrder(copy.myNonEffCons, myNonEffCons, AddressOf myNonEffCons_RemovingItem, comp)
        MatchOrder(copy.myEffCons, myEffCons, AddressOf myEffCons_RemovingItem, comp)
    End Sub

    Public Sub New(ByVal copy As Model, Optional ByVal copyUID As Boolean = True)
        ' The copy joins the source's own system of systems.
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region 'CONSTRUCTORS

#Region " COLLECTIONS "

    ''' <summary>
    ''' Options that belong to this model alone, as opposed to links to options of the system of
    ''' systems.
    ''' </summary>
    Private WithEvents myLocalTecOpts As New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyOption)

    Private ReadOnly _localSelOpts As New UIDKeyedCollection(Of ModelTechnologyOption) 'just for the Add(<TechnologyOption>) method; ignore

    Private WithEvents mySharedTecOpts As New UIDObservableKeyedBindingListWithUndo(Of SharedModelTechnologyOption)

    Private ReadOnly _sharedSelOpts As New UIDKeyedCollection(Of ModelTechnologyOption) 'just for the Add(<TechnologyOption) method; ignore


    ''' <summary>
    ''' Maps each option of the system of systems to the shared model option that links to it.
    ''' </summary>
    Private ReadOnly _sos2Shared As New UIDDictionary(Of SOSTechnologyOption, SharedModelTechnologyOption)

    Private WithEvents myCons As New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

    Private WithEvents myEffCons As New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

    Private WithEvents myNonEffCons As New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

    Private WithEvents myUserDefCons As New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

    Private WithEvents myPreDefCons As New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

    Private WithEvents myNecSuboptDeps As New _
        UIDObservableKeyedBindingListWithUndo(Of NecessitationModelSuboptionDependency)

    Private WithEvents myObvSuboptDeps As New _
        UIDObservableKeyedBindingListWithUndo(Of ObviationModelSuboptionDependency)

    Private WithEvents myTecAreas As New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyArea)

    Private WithEvents myCompOpts As New UIDObservableKeyedBindingListWithUndo(Of ModelCompoundOption)


#End Region 'COLLECTIONS

#Region " PROPERTIES - PROTECTED "

#End Region 'PROPERTIES - PROTECTED

#Region " FIELDS "

    ''' <summary>
    ''' Holds one bit per member of the Bools enum, all True at first; the copy constructor replaces
    ''' it with a clone of the source's array.
    ''' </summary>
    Private ReadOnly _bools As New BitArray([Enum].GetValues(GetType(Bools)).Length, True)

#End Region 'FIELDS
End Class 'Model
