' Builds a microgrid sizing capability, either fresh with default contents or as a copy of another
' one, and relays events from its DER and wind generator lists to its own listeners. A fresh build
' creates a microgrid with one bus, one load section and one tiered load data set, plus a market,
' a battery, a solar generator and an internal system of systems. That system holds one MSCModel
' whose stock cost and probability constraints are replaced by baseline and investments cost
' constraints. The copy constructor clones each part, then finds the two cost constraints inside
' the cloned model and relinks them to the new owner. The list handlers forward each stage of an
' add, remove or move, wrap finished changes in undo packs, and attach or detach the per-item
' name-change handler.
#Region "Imports"

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Reflection
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Time
Imports DRANONO

#End Region

Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

#Region "Private Fields"

    ''' <summary>
    ''' Reflection handles on the validated properties, looked up by the tag constants below.
    ''' Type.EmptyTypes selects the non-indexed property of that name, and a tag that does not match
    ''' a property name leaves the field Nothing.
    ''' </summary>
    Private Shared ReadOnly MAXPAYBACKPERIOD_PROP As PropertyInfo = GetType(MicrogridSizingCapability).GetProperty(MAX_PAY_PER_TAG,
                                                                                                          Type.EmptyTypes)
    Private Shared ReadOnly INTERESTRATE_PROP As PropertyInfo = GetType(MicrogridSizingCapability).GetProperty(INT_RATE_TAG,
                                                                                                    Type.EmptyTypes)
    Private Shared ReadOnly SOLVER_PROP As PropertyInfo = GetType(MicrogridSizingCapability).GetProperty(SOLVER_TAG,
                                                                                                    Type.EmptyTypes)
    ''' <summary>
    ''' Shared log manager keyed by ERRS values cast to Integer; the shared constructor registers
    ''' its message prototypes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) =
        New LogEntryManager(Of Integer)(GetType(MicrogridSizingCapability),
                                                False)

    ''' <summary>
    ''' Condition codes for log entries. The shared constructor registers prototypes for only three
    ''' of them: SOLVER_CPLEX, SOLVER_GUROBI and NO_LOADS.
    ''' </summary>
    Private Enum ERRS

        NO_LOADS

        MAXPAYBACK_LT_0

        INTERESTRATE_LT_0

        INTERESTRATE_GT_1

        SOLVER_CPLEX

        SOLVER_GUROBI

    End Enum

    ''' <summary>
    ''' These strings must spell the property names exactly, because the PropertyInfo fields above
    ''' are resolved from them by name.
    ''' </summary>
    Const MAX_PAY_PER_TAG As String = "MaxPaybackPeriod"
    Const INT_RATE_TAG As String = "InterestRate"
    Const SOLVER_TAG As String = "Solver"

    ''' <summary>
    ''' Defaults are a 15-period payback limit, an interest rate of 0.075 (7.5% as a fraction) and
    ''' the GLPK solver. The fresh constructor assigns the first two again.
    ''' </summary>
    Private _maxPaybackPeriod As Double = 15
    Private _interestRate As Double = 0.075
    Private _solver As Solvers = Solvers.GLPK

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once per type before first use. It attaches warning text to the two solver codes whose
    ''' solvers are marked "not included" in Solvers, and verbose text to the no-loads code, then
    ''' checks that the manager was built for this entity type.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.SOLVER_CPLEX) = MakePrototype(LogCategories.Warning,
            "The selected MILP solver is CPLEX.  This will only work if you have a licensed installation of CPLEX.  It is not included in the MDT.",
            "CPLEX is a commercial solver and is not distributed with the MDT. If you have it installed and licensed, then the MDT can call it to solve the sizing input MILP.")
        LOGENTMGR.Prototype(ERRS.SOLVER_GUROBI) = MakePrototype(LogCategories.Warning,
            "The selected MILP solver is Gurobi.  This will only work if you have a licensed installation of Gurobi.  It is not included in the MDT.",
            "Gurobi is a commercial solver and is not distributed with the MDT. If you have it installed and licensed, then the MDT can call it to solve the sizing input MILP.")
        LOGENTMGR.Prototype(ERRS.NO_LOADS) = MakePrototype(LogCategories.Verbose,
            "The Microgrid sizing input does Not contain any loads.",
            "Sizing optimization cannot be done without load profiles.")
        LOGENTMGR.AssertEntityType(GetType(MicrogridSizingCapability))
    End Sub

    ''' <summary>
    ''' Delegates to the named constructor with a default display name.
    ''' </summary>
    Public Sub New(s As Site)
        Me.New(s, "Microgrid Sizing Capability")
    End Sub

    Public Sub New(s As Site, name As String)
        MyBase.New(s, name, True, True)

        ' Both item lists start empty and sorted ascending; their events are handled further down
        ' in this class part.
        myDERs = New UIDObservableKeyedBindingListWithUndo(Of DER)(8, SortType.ASC)

        myWindGenerators = New UIDObservableKeyedBindingListWithUndo(Of MSCWindGenerator)(8, SortType.ASC)

        SystemOfSystems = New DRANONO.SystemOfSystems

        ' Seeds the default load layout: a microgrid holding one bus, which holds one load
        ' section, which holds one load data set.
        myMicrogrid = New Microgrid(s, "MSC Microgrid")
        Dim mschist As New Bus(myMicrogrid, "MSC Loads")

        Dim newload As New LoadSection(mschist, "Load Section 1")
        ' The section's intervals are in minutes and its period in days.
        newload.IntervalUnits = TimeAccumulation.Units.MINUTES
        newload.PeriodUnits = TimeAccumulation.Units.DAYS
        mschist.LoadSections.Add(newload)
        ' The data set is bound to the section just added, so it must be created after the Add on
        ' the previous line.
        Dim newloaddata As New LoadDataWithTier("Tier Load Configuration 1", mschist.LoadSections(0), 0.0)
        ' A tier is assigned only when the driver exists and has at least one tier; otherwise the
        ' data set keeps whatever tier it was constructed with.
        If (Driver.INSTANCE IsNot Nothing) AndAlso (Driver.INSTANCE.LoadTiers.Count > 0) Then
            newloaddata.LoadTier = Driver.INSTANCE.LoadTiers(0)   'set the first Tier
        End If
        newload.LoadDataSets.Add(newloaddata)

        myMicrogrid.Busses.Add(mschist)

        myMarket = New Market(Me, "Market")

        myBattery = New MSCBattery(Me, "Battery")

        mySolarGenerator = New MSCSolarGenerator(Me, "Solar Technology")

        ' Repeats the field initializer values, so a fresh object always starts at 15 and 0.075.
        _maxPaybackPeriod = 15
        _interestRate = 0.075

        ' Removes the system-level cost and probability constraints if present, so the only cost
        ' constraints left are the MSC ones added below. The null checks cover a system that lacks
        ' either one.
        If SystemOfSystems.CostConstraint IsNot Nothing Then
            SystemOfSystems.Constraints.Remove(SystemOfSystems.CostConstraint)
        End If
        If SystemOfSystems.ProbabilityConstraint IsNot Nothing Then
            SystemOfSystems.Constraints.Remove(SystemOfSystems.ProbabilityConstraint)
        End If
        SystemOfSystems.StringID = "Internal SOS"
        ' The internal system uses a single time interval.
        SystemOfSystems.NumTimeIntervals = 1

        ' The model gets the same stripping as the system before it is added, so neither carries
        ' the stock constraints.
        Dim newmodel As New MSCModel(Me, "Internal Model")
        If newmodel.CostConstraint IsNot Nothing Then
            newmodel.Constraints.Remove(newmodel.CostConstraint)
        End If
        If newmodel.ProbabilityConstraint IsNot Nothing Then
            newmodel.Constraints.Remove(newmodel.ProbabilityConstraint)
        End If
        SystemOfSystems.Models.Add(newmodel)

        ' Both cost constraints are created with the new model as owner and then added to its
        ' constraint list. The copy constructor later finds them there by type.
        BaselineCostConstraint = New MSCBaselineCostConstraint(newmodel, "MSC Baseline Cost Constraint", "$")
        InvestmentsCostConstraint = New MSCInvestmentsCostConstraint(newmodel, "MSC Investments Cost Constraint", "$")
        ' Builds a stamp in the pattern yyyyMMdd_HHmmss (15 characters). Both constraints get the
        ' same prefix, so output they produce from one build shares a stamp.
        Dim timestamp As String = Date.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss")
        BaselineCostConstraint.Prefix = timestamp
        InvestmentsCostConstraint.Prefix = timestamp
        newmodel.Constraints.Add(BaselineCostConstraint)
        newmodel.Constraints.Add(InvestmentsCostConstraint)
    End Sub

    ''' <summary>
    ''' Copies onto the same site as the source.
    ''' </summary>
    Public Sub New(copy As MicrogridSizingCapability, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Site, copyUID)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Public Sub New(copy As MicrogridSizingCapability, forSite As Site, Optional copyUID As Boolean = False)
#Enable Warning IDE1006 ' Naming Styles
        ' Builds fresh lists and a fresh system, then fills them from the source. The lists are
        ' filled through their Add path, so wind generator copies still pass the uniqueness check
        ' in the AddingItem handler.
        MyBase.New(copy, forSite, copyUID)

        myDERs = New UIDObservableKeyedBindingListWithUndo(Of DER)(8, SortType.ASC)
        myWindGenerators = New UIDObservableKeyedBindingListWithUndo(Of MSCWindGenerator)(8, SortType.ASC)

        SystemOfSystems = New DRANONO.SystemOfSystems

        myMicrogrid = copy.myMicrogrid.Clone(copyUID)

        ' Clones each DER and wind generator into the new lists and records old-to-new ID mappings
        ' in IDMapManager; see DuplicateAll.
        DuplicateAll(copy.DERs, myDERs, copyUID)
        DuplicateAll(copy.WindGenerators, myWindGenerators, copyUID)
        myMarket = copy.myMarket.Clone(copyUID)

        myBattery = copy.myBattery.Clone(copyUID)
        mySolarGenerator = copy.mySolarGenerator.Clone(copyUID)

        ' The scalar settings are copied straight into the backing fields. This means the
        ' validation handlers for payback and interest rate do not run on the copied values.
        _maxPaybackPeriod = copy._maxPaybackPeriod
        _interestRate = copy._interestRate
        _solver = copy._solver
        ' Replaces the system created a few lines up with a clone of the source's system. The
        ' constraint stripping below is then repeated on the clone.
        SystemOfSystems = copy.SystemOfSystems.Clone(copyUID)

        If SystemOfSystems.CostConstraint IsNot Nothing Then
            SystemOfSystems.Constraints.Remove(SystemOfSystems.CostConstraint)
        End If
        If SystemOfSystems.ProbabilityConstraint IsNot Nothing Then
            SystemOfSystems.Constraints.Remove(SystemOfSystems.ProbabilityConstraint)
        End If

        'My MSCBaselineCostConstraint and MSCInvestmentsCostConstraint are part of the SystemOfSystems and the Model. 
        ' These need to be connected for this MSC that is being copied.
        Dim myMSCModel As MSCModel = TryCast(SystemOfSystems.Models.FirstOrDefault(), MSCModel)
        ' If the first model is not an MSCModel, the cost constraint properties are left as they
        ' are and nothing is relinked.
        If myMSCModel IsNot Nothing Then  'they need to be connected if not nothing

            ' Scans the cloned model's constraints by type. If a type appears more than once, the
            ' last match wins.
            For Each MC In myMSCModel.Constraints  'Each of our ModelConstraints in the myMSCModel
                Dim myMSCBaselineCostConstraint As MSCBaselineCostConstraint = TryCast(MC, MSCBaselineCostConstraint)
                Dim myMSCInvestmentsCostConstraint As MSCInvestmentsCostConstraint = TryCast(MC, MSCInvestmentsCostConstraint)
                If myMSCBaselineCostConstraint IsNot Nothing Then
                    BaselineCostConstraint = myMSCBaselineCostConstraint

                ElseIf myMSCInvestmentsCostConstraint IsNot Nothing Then
                    InvestmentsCostConstraint = myMSCInvestmentsCostConstraint

                End If

            Next

            ' Fallback when the cloned model holds no constraint of that type: the source's
            ' constraint is cloned into Models(0), which is the same model as myMSCModel because
            ' both come from the first entry.
            If BaselineCostConstraint Is Nothing Then
                BaselineCostConstraint = copy.BaselineCostConstraint.Clone(SystemOfSystems.Models.Item(0), copyUID)
            End If

            If InvestmentsCostConstraint Is Nothing Then
                InvestmentsCostConstraint = copy.InvestmentsCostConstraint.Clone(SystemOfSystems.Models.Item(0), copyUID)
            End If

            ' Links the model's cost constraints back to this new capability, not to the source it
            ' was cloned from.
            myMSCModel.ResolveMSCReference(Me)  'Connect myMSCBaselineCostConstraint and myMSCInvestmentsCostConstraint
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Rejects a new payback value when TestMaxPaybackPeriod reports errors; the same pattern
    ''' guards the interest rate below.
    ''' </summary>
    Private Sub me_ChangingMaxPaybackPeriod(sender As MicrogridSizingCapability, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMaxPaybackPeriod
        args.CancelIfErrors(TestMaxPaybackPeriod(args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingInterestRate(sender As MicrogridSizingCapability, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingInterestRate
        args.CancelIfErrors(TestInterestRate(args.NewValue, Nothing))
    End Sub

    ''' <summary>
    ''' Detaches the name-change handler first, so a removed DER no longer routes StringID changes
    ''' through this object.
    ''' </summary>
    Private Sub myDERs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of DER)) Handles myDERs.RemovedItem

        RemoveHandler args.Item.ChangingStringID, AddressOf DER_ChangingStringID

        ' Raise the behavior part of the CollectionChanged to other listeners.
        RaisePropertyChanged(NameOf(DERs))

        ' Raise the undo part of the CollectionChanged to other listeners.
        Dim mypack As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of DER)(myDERs, RemovedDEREvent, args, Me, "")
        ' RemovedDER is raised only when an undo pack was produced.
        If mypack IsNot Nothing Then
            RaiseEvent RemovedDER(Me,
                                  New ModifiedListWithUndoEventArgs(Of DER)(args, mypack))
        End If
    End Sub

    Private Sub myDERs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DER)) Handles myDERs.RemoveItemCanceled

        ' Raise the event to other listeners.
        RaiseEvent RemoveDERCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The move context is built only when someone subscribes to MovingDER, which avoids the work
    ''' otherwise.
    ''' </summary>
    Private Sub myDERs_MovingItem(sender As Object, args As MovingListItemEventArgs(Of DER)) Handles myDERs.MovingItem

        ' Raise the event to other listeners.
        If MovingDEREvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of DER)(Me, args)
            RaiseEvent MovingDER(Me, args)
        End If
    End Sub

    Private Sub myDERs_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of DER)) Handles myDERs.AfterMovingItem

        ' Raise the event to other listeners.
        RaiseEvent AfterMovingDER(Me, args)
    End Sub

    ''' <summary>
    ''' The property change is raised on every move, but the undo pack is built and MovedDER raised
    ''' only when there are subscribers.
    ''' </summary>
    Private Sub myDERs_MovedItem(sender As Object, args As MovedListItemEventArgs(Of DER)) Handles myDERs.MovedItem

        ' Raise the behavior part of the CollectionChanged to other listeners.
        RaisePropertyChanged(NameOf(DERs))

        ' Raise the undo part of the CollectionChanged to other listeners.
        If MovedDEREvent IsNot Nothing Then
            Dim mypack As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of DER)(Me, myDERs, args)
            RaiseEvent MovedDER(Me, New MovedListItemWithUndoEventArgs(Of DER)(args, mypack))
        End If
    End Sub

    Private Sub myDERs_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of DER)) Handles myDERs.MoveItemCanceled

        ' Raise the event to other listeners.
        RaiseEvent MoveDERCanceled(Me, args)
    End Sub

    Private Sub myDERs_CreateNewItem(forList As Object,
                                        ByRef item As DER) Handles myDERs.CreateNewItem
        ' Supplies a new DER for the list with a temporary name based on "DER Technology". The
        ' name is generated against the current list contents, starting from 1.
        item = New DER(Me, GenerateTempName(Of DER)("DER Technology", 1, myDERs, False, False))
    End Sub

    ''' <summary>
    ''' A duplicate StringID cancels the add with a verbose reason. The Adding event is still raised
    ''' afterwards, so listeners see the already-cancelled args.
    ''' </summary>
    Private Sub myWindGenerators_AddingItem(sender As Object, args As ModifyingListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AddingItem

        'Make sure that the name for the MSCWindGenerator is unique.
        If Not CheckIDUniqueness(Of MSCWindGenerator)(args.Item.StringID, myWindGenerators) Then
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the MSC.",
                                  LogCategories.Verbose)
        End If

        ' Raise the event to other listeners.
        If AddingWindGeneratorEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of MicrogridSizingCapability, MSCWindGenerator)(Me, args)
            RaiseEvent AddingWindGenerator(Me, args)
        End If
    End Sub

    Private Sub myWindGenerators_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AfterAddingItem

        ' Raise the event to other listeners.
        RaiseEvent AfterAddingWindGenerator(Me, args)
    End Sub

    ''' <summary>
    ''' Attaches the name-change handler; it is paired with the RemoveHandler in
    ''' myWindGenerators_RemovedItem, so an item is hooked only while it is in the list.
    ''' </summary>
    Private Sub myWindGenerators_AddedItem(sender As Object, args As ModifiedListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AddedItem
        '### Define event handlers for all the events that the item may raise that are defined by this class.
        AddHandler args.Item.ChangingStringID, AddressOf WindGenerators_ChangingStringID

        ' Raise the behavior part of the CollectionChanged to other listeners.
        RaisePropertyChanged(NameOf(WindGenerators))

        ' Raise the undo part of the CollectionChanged to other listeners.
        Dim mypack As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of MSCWindGenerator)(myWindGenerators, AddedWindGeneratorEvent, args, Me, "")
        If mypack IsNot Nothing Then
            RaiseEvent AddedWindGenerator(Me, New ModifiedListWithUndoEventArgs(Of MSCWindGenerator)(args, mypack))
        End If
    End Sub

    Private Sub myWindGenerators_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AddItemCanceled

        ' Raise the event to other listeners.
        RaiseEvent AddWindGeneratorCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' As with moves, the removal context is built only when RemovingWindGenerator has subscribers.
    ''' </summary>
    Private Sub myWindGenerators_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.RemovingItem

        ' Raise the event to other listeners.
        If RemovingWindGeneratorEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of MicrogridSizingCapability, MSCWindGenerator)(Me, args)
            RaiseEvent RemovingWindGenerator(Me, args)
        End If
    End Sub

    Private Sub myWindGenerators_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AfterRemovingItem

        ' Raise the event to other listeners.
        RaiseEvent AfterRemovingWindGenerator(Me, args)
    End Sub

    ''' <summary>
    ''' Detaching here keeps name changes on a removed generator from being checked against this
    ''' list.
    ''' </summary>
    Private Sub myWindGenerators_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.RemovedItem

        RemoveHandler args.Item.ChangingStringID, AddressOf WindGenerators_ChangingStringID

        ' Raise the behavior part of the CollectionChanged to other listeners.
        RaisePropertyChanged(NameOf(WindGenerators))

        ' Raise the undo part of the CollectionChanged to other listeners.
        Dim mypack As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of MSCWindGenerator)(myWindGenerators, RemovedWindGeneratorEvent, args, Me, "")
        If mypack IsNot Nothing Then
            RaiseEvent RemovedWindGenerator(Me,
                                            New ModifiedListWithUndoEventArgs(Of MSCWindGenerator)(args, mypack))
        End If
    End Sub

    Private Sub myWindGenerators_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.RemoveItemCanceled

        ' Raise the event to other listeners.
        RaiseEvent RemoveWindGeneratorCanceled(Me, args)
    End Sub

    Private Sub myWindGenerators_MovingItem(sender As Object, args As MovingListItemEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.MovingItem

        ' Raise the event to other listeners.
        If MovingWindGeneratorEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of MSCWindGenerator)(Me, args)
            RaiseEvent MovingWindGenerator(Me, args)
        End If
    End Sub

    Private Sub myWindGenerators_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.AfterMovingItem

        ' Raise the event to other listeners.
        RaiseEvent AfterMovingWindGenerator(Me, args)
    End Sub

    Private Sub myWindGenerators_MovedItem(sender As Object, args As MovedListItemEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.MovedItem

        ' Raise the behavior part of the CollectionChanged to other listeners.
        RaisePropertyChanged(NameOf(WindGenerators))

        ' Raise the undo part of the CollectionChanged to other listeners.
        If MovedWindGeneratorEvent IsNot Nothing Then
            Dim mypack As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of MSCWindGenerator)(Me, myWindGenerators, args)
            RaiseEvent MovedWindGenerator(Me, New MovedListItemWithUndoEventArgs(Of MSCWindGenerator)(args, mypack))
        End If
    End Sub

    Private Sub myWindGenerators_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of MSCWindGenerator)) Handles myWindGenerators.MoveItemCanceled

        ' Raise the event to other listeners.
        RaiseEvent MoveWindGeneratorCanceled(Me, args)
    End Sub

    Private Sub myWindGenerators_CreateNewItem(forList As Object,
                                        ByRef item As MSCWindGenerator) Handles myWindGenerators.CreateNewItem
        ' Same scheme as DERs, with the base name "Wind Technology".
        item = New MSCWindGenerator(Me, GenerateTempName(Of MSCWindGenerator)("Wind Technology", 1, myWindGenerators, False, False))
    End Sub

    ''' <summary>
    ''' Passes a DER rename to the shared helper along with this list and the label "DER", so the
    ''' new name can be judged against the DERs held here.
    ''' </summary>
    Private Sub DER_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(Of Guid, DER)(who, Me, myDERs, "DER", args)
    End Sub

    ''' <summary>
    ''' The same shared helper is used for wind generator renames, with the label "WindGenerator".
    ''' </summary>
    Private Sub WindGenerators_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(Of Guid, MSCWindGenerator)(who, Me, myWindGenerators, "WindGenerator", args)
    End Sub


    ''' <summary>
    ''' Clones each entity through IMSCEntity with this object as the new owner, adds it to the
    ''' target list, and absorbs the clone's own ID mappings. When UIDs are not kept, it also maps
    ''' the original GUID to the clone's GUID, so later lookups by old IDs resolve to the copies.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {Entity, IMSCEntity})(from As Common.Collections.IReadOnlyCollection(Of ET),
        [into] As IKeyedCollection(Of Guid, ET), copyUID As Boolean)
        ' Make copy of each entity, add it to the device, absorb the copied entity's mapping into our own dictionary,
        ' and then if UIDs are not preserved, map the original ID to the new one.

        For Each e0 As ET In from
            Dim e As ET = CType(CType(e0, IMSCEntity).Clone(Me, copyUID), ET)
            [into].Add(e)
            IDMapManager.AbsorbFrom(e)

            If Not copyUID Then _
                IDMapManager(e0) = e.GUID
        Next
    End Sub

    ''' <summary>
    ''' MILP solver choices with fixed numeric values from 0 to 3. ShortName holds a lowercase
    ''' identifier for each one, and Description marks whether the solver is included; the two
    ''' marked "not included" match the solver warnings registered in the shared constructor.
    ''' </summary>
    Public Enum Solvers
        <Display(Name:="CBC", Description:="included", ShortName:="cbc")>
        CBC = 0
        <Display(Name:="GLPK", Description:="included", ShortName:="glpk")>
        GLPK = 1
        <Display(Name:="Gurobi", Description:="not included", ShortName:="gurobi")>
        GUROBI = 2
        <Display(Name:="CPLEX", Description:="not included", ShortName:="cplex")>
        CPLEX = 3
    End Enum
End Class
