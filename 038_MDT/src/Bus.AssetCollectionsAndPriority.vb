' Holds the bus's per-category asset lists and its priority, and derives totals and yes/no answers
' from those lists. There are ten undo-aware keyed lists, one per asset kind, and each is exposed
' through a typed property. The aggregate properties and gather methods walk a fixed set of these
' lists and combine per-list results from UtilFuncs; most of them leave out load sections.
' Priority edits go through UndoManager so each is recorded with change events, design-option
' lookups search the owning microgrid for this exact bus instance, and the Install overloads place
' the bus in a microgrid or a site.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection

''' <summary>
''' Represents a network bus where generators and loads can be physically connected.
''' </summary>
Partial Public Class Bus
    Inherits Node

#Region "Fields"

    ''' <summary>
    ''' Each asset kind lives in its own list keyed by entity identifier. WithEvents lets Handles
    ''' clauses in this class react to list events, and assigning a new list to one of these fields
    ''' moves those handlers onto the new instance.
    ''' </summary>
    Private WithEvents myLoadSects As UIDObservableKeyedBindingListWithUndo(Of ILoadSection)
    Private WithEvents myDGens As UIDObservableKeyedBindingListWithUndo(Of DieselGenerator)
    Private WithEvents myNGGens As UIDObservableKeyedBindingListWithUndo(Of NaturalGasGenerator)
    Private WithEvents myPGens As UIDObservableKeyedBindingListWithUndo(Of PropaneGenerator)
    Private WithEvents myWGens As UIDObservableKeyedBindingListWithUndo(Of WindGenerator)
    Private WithEvents myHGens As UIDObservableKeyedBindingListWithUndo(Of HydroGenerator)
    Private WithEvents mySGens As UIDObservableKeyedBindingListWithUndo(Of SolarGenerator)
    Private WithEvents myBats As UIDObservableKeyedBindingListWithUndo(Of Battery)
    Private WithEvents myInverters As UIDObservableKeyedBindingListWithUndo(Of Inverter)
    Private WithEvents myUPSs As UIDObservableKeyedBindingListWithUndo(Of UninterruptiblePowerSupply)

#End Region 'Fields

#Region "Events"

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' True as soon as any one of the three renewable lists holds a generator; batteries and other
    ''' storage are not considered.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators As Boolean
        Get
            Return SolarGenerators.Count > 0 OrElse
                   WindGenerators.Count > 0 OrElse
                   HydroGenerators.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Propane counts as fossil alongside diesel and natural gas; OrElse stops at the first
    ''' non-empty list.
    ''' </summary>
    Public ReadOnly Property HasFossilGenerators As Boolean
        Get
            Return DieselGenerators.Count > 0 OrElse
                   NaturalGasGenerators.Count > 0 OrElse
                   PropaneGenerators.Count > 0
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Determines if this Bus has any fragile components.
    ''' </summary>
    Public ReadOnly Property HasAnyFragility As Boolean
        Get
            ' Checks nine lists, which is every asset list except load sections, so fragile loads
            ' never make this true.
            Return UtilFuncs.HasAnyFragility(New IEnumerable(Of IFragile)() {myBats, myDGens, myNGGens, myWGens, myHGens, mySGens, myInverters, myUPSs, myPGens})
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not this bus has any components with failure modes.
    ''' </summary>
    ''' <returns>true if this bus has any components with failure modes, false otherwise</returns>
    Public ReadOnly Property HasAnyFailureModes As Boolean
        Get
            'any storage elements with failure modes?
            If UtilFuncs.HasAnyFailureModes(Batteries) Then
                ' Each check returns at the first category that has a failure mode, so later
                ' categories are not examined. Load sections are never checked.
                Return True
            End If

            'any generators with failure modes?
            If UtilFuncs.HasAnyFailureModes(DieselGenerators) Then
                Return True
            End If

            If UtilFuncs.HasAnyFailureModes(NaturalGasGenerators) Then
                Return True
            End If

            If UtilFuncs.HasAnyFailureModes(WindGenerators) Then
                Return True
            End If

            If UtilFuncs.HasAnyFailureModes(HydroGenerators) Then
                Return True
            End If

            If UtilFuncs.HasAnyFailureModes(SolarGenerators) Then
                Return True
            End If

            'any other elements with failure modes?
            If UtilFuncs.HasAnyFailureModes(Inverters) Then
                Return True
            End If
            If UtilFuncs.HasAnyFailureModes(UninterruptiblePowerSupplies) Then
                Return True
            End If

            If UtilFuncs.HasAnyFailureModes(PropaneGenerators) Then
                Return True
            End If

            'nope, nothing with a failure mode was found
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A read-only view keyed by Guid; unlike the per-category properties below, it offers no way
    ''' to add or remove assets.
    ''' </summary>
    Public ReadOnly Property AllAssets As IReadOnlyKeyedCollection(Of Guid, IEntity)
        Get
            Return _allAssets
        End Get
    End Property

    ''' <summary>
    ''' Gets the loads assigned to this bus.
    ''' </summary>
    Public ReadOnly Property LoadSections As IKeyedCollectionWithUndo(Of Guid, ILoadSection)
        Get
            ' The typed properties hand out the undo-aware lists themselves, so edits made through
            ' them change this bus directly and can carry an undo pack.
            Return myLoadSects
        End Get
    End Property

    ''' <summary>
    ''' Gets the diesel generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property DieselGenerators As IKeyedCollectionWithUndo(Of Guid, DieselGenerator)
        Get
            Return myDGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the natural gas generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property NaturalGasGenerators As IKeyedCollectionWithUndo(Of Guid, NaturalGasGenerator)
        Get
            Return myNGGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the propane generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property PropaneGenerators As IKeyedCollectionWithUndo(Of Guid, PropaneGenerator)
        Get
            Return myPGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the wind generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property WindGenerators As IKeyedCollectionWithUndo(Of Guid, WindGenerator)
        Get
            Return myWGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the solar generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property SolarGenerators As IKeyedCollectionWithUndo(Of Guid, SolarGenerator)
        Get
            Return mySGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the hydro generators assigned to this bus.
    ''' </summary>
    Public ReadOnly Property HydroGenerators As IKeyedCollectionWithUndo(Of Guid, HydroGenerator)
        Get
            Return myHGens
        End Get
    End Property

    ''' <summary>
    ''' Gets the batteries assigned to this bus.
    ''' </summary>
    Public ReadOnly Property Batteries As IKeyedCollectionWithUndo(Of Guid, Battery)
        Get
            Return myBats
        End Get
    End Property

    ''' <summary>
    ''' Gets the inverters assigned to this bus.
    ''' </summary>
    Public ReadOnly Property Inverters As IKeyedCollectionWithUndo(Of Guid, Inverter)
        Get
            Return myInverters
        End Get
    End Property

    ''' <summary>
    ''' Gets the UPSs assigned to this bus.
    ''' </summary>
    Public ReadOnly Property UninterruptiblePowerSupplies As IKeyedCollectionWithUndo(Of Guid, UninterruptiblePowerSupply)
        Get
            Return myUPSs
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the priority of this bus (larger value indicates higher priority).
    ''' </summary>
    <EventAffiliatedValue, Description("The priority of this bus relative to others (may play a role in load shedding).")>
    Public Property Priority As Integer
        Get
            Return _priority
        End Get
        Set(value As Integer)
            ' A plain assignment wraps the change in a fresh undo pack named after this bus's
            ' StringID, so each change made this way becomes its own undo step.
            Priority(New UndoPack(StringID)) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the priority of this bus (larger value indicates higher priority).
    ''' </summary>
    Public WriteOnly Property Priority(undos As IUndoPack) As Integer
        Set(value As Integer)
            ' Assigning the current value again does nothing: no undo entry is recorded and no
            ' change events are raised.
            If value <> Priority Then
                ' UndoManager receives the old and new values together with several pieces it
                ' needs to apply and reverse the edit. These are the ResetPriority callback that
                ' writes the value, the changing, after-changing, changed and canceled events, the
                ' property-changed notifier, and a change description, so both directions of the
                ' edit go through the same path.
                UndoManager.ExecuteUndoablePropertyChange(Of Bus, Integer)(Me,
                                                                           StringID,
                                                                           PRIORITY_TAG,
                                                                           _priority,
                                                                           value,
                                                                           Sub(v As Integer)
                                                                               ResetPriority(v)
                                                                           End Sub,
                                                                           ChangingPriorityEvent,
                                                                           AfterChangingPriorityEvent,
                                                                           ChangedPriorityEvent,
                                                                           ChangePriorityCanceledEvent,
                                                                           Sub(s)
                                                                               RaisePropertyChanged(s)
                                                                           End Sub,
                                                                           PRIORITY_PROP,
                                                                           "priority change",
                                                                           Common.Entities.UtilFuncs.BuildChangeDescription(PRIORITY_TAG, Me, Priority, value),
                                                                           undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the description of the Priority property.
    ''' </summary>
    Public Shared ReadOnly Property PriorityDescription As String
        Get
            ' PRIORITY_TAG identifies the property to GetDisplayValue, so the tag and the property
            ' it refers to must stay in step.
            Return UtilFuncs.GetDisplayValue(GetType(Bus), PRIORITY_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Gets the collection of load tiers used by loads in this bus.
    ''' </summary>
    Public ReadOnly Property UsedLoadTiers As Common.Collections.IReadOnlyCollection(Of LoadTier)
        Get
            ' Returns Nothing rather than an empty collection while Driver.INSTANCE is unset, so
            ' callers must handle Nothing.
            If Driver.INSTANCE Is Nothing Then
                Return Nothing
            Else
                Return UtilFuncs.GetUsedLoadTiers(LoadSections)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scans every design option of the owning microgrid and returns the first one whose bus
    ''' options reference this exact instance, compared with Is. Microgrid must be set, or the loop
    ''' throws NullReferenceException.
    ''' </summary>
    Public Overrides ReadOnly Property ComplexOption As IComplexOption
        Get
            'look for complex with option with buses
            For Each [option] As MicrogridDesignOption In Me.Microgrid.DesignOptions
                For Each busOption As BusDesignOption In [option].BusOptions
                    If busOption.Bus Is Me Then
                        Return [option]
                    End If
                Next
            Next

            'this bus must be a child of a different (presumably more complex) option
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Runs the same search as ComplexOption, but returns the matching BusDesignOption itself
    ''' instead of the design option that contains it.
    ''' </summary>
    Public ReadOnly Property ComplexBusOption As BusDesignOption
        Get
            'look for complex with option with buses
            For Each [option] As MicrogridDesignOption In Me.Microgrid.DesignOptions
                For Each busOption As BusDesignOption In [option].BusOptions
                    If busOption.Bus Is Me Then
                        Return busOption
                    End If
                Next
            Next

            'this bus has no bus option
            Return Nothing
        End Get
    End Property

    <Description("The total volume of all non-variable assets and components of this bus")>
    Public ReadOnly Property FixedVolume As Double
        Get
            ' Sums nine per-category volumes with load sections excluded, and each call names the
            ' spec type that matches its list. For example, a diesel term of 4.0 and a battery
            ' term of 1.5, with every other term 0, gives 5.5.
            Return UtilFuncs.ComputeFixedVolume(Of DieselGeneratorSpec)(DieselGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of NaturalGasGeneratorSpec)(NaturalGasGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of PropaneGeneratorSpec)(PropaneGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of SolarGeneratorSpec)(SolarGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of WindGeneratorSpec)(WindGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of HydroGeneratorSpec)(HydroGenerators) +
                   UtilFuncs.ComputeFixedVolume(Of BatterySpec)(Batteries) +
                   UtilFuncs.ComputeFixedVolume(Of UPSSpec)(UninterruptiblePowerSupplies) +
                   UtilFuncs.ComputeFixedVolume(Of InverterSpec)(Inverters)
        End Get
    End Property

    Public Shared ReadOnly Property FixedVolumeDescription As String
        Get
            ' The literal must match the property name; a rename that misses this string breaks
            ' the lookup.
            Return UtilFuncs.GetDisplayValue(GetType(Bus), "FixedVolume")
        End Get
    End Property

    <Description("The total weight of all non-variable assets and components of this bus")>
    Public ReadOnly Property FixedWeight As Double
        Get
            ' Covers the same nine categories as FixedVolume, but the spec type is inferred rather
            ' than named. For example, terms of 120 and 30 with the rest 0 give 150.
            Return UtilFuncs.ComputeFixedWeight(DieselGenerators) +
                   UtilFuncs.ComputeFixedWeight(NaturalGasGenerators) +
                   UtilFuncs.ComputeFixedWeight(PropaneGenerators) +
                   UtilFuncs.ComputeFixedWeight(SolarGenerators) +
                   UtilFuncs.ComputeFixedWeight(WindGenerators) +
                   UtilFuncs.ComputeFixedWeight(HydroGenerators) +
                   UtilFuncs.ComputeFixedWeight(Batteries) +
                   UtilFuncs.ComputeFixedWeight(UninterruptiblePowerSupplies) +
                   UtilFuncs.ComputeFixedWeight(Inverters)
        End Get
    End Property

    Public Shared ReadOnly Property FixedWeightDescription As String
        Get
            ' This literal likewise has to follow any rename of FixedWeight.
            Return UtilFuncs.GetDisplayValue(GetType(Bus), "FixedWeight")
        End Get
    End Property

    <Description("The total cost of all non-variable assets and components of this bus")>
    Public ReadOnly Property FixedCost As Decimal
        Get
            ' Reads the backing fields rather than the properties, which return the same lists.
            ' Starting from 0D keeps the whole sum in Decimal.
            Return 0D +
                   UtilFuncs.ComputeTotalCapitalCost(Of DieselGeneratorSpec)(myDGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of NaturalGasGeneratorSpec)(myNGGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of PropaneGeneratorSpec)(myPGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of SolarGeneratorSpec)(mySGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of WindGeneratorSpec)(myWGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of HydroGeneratorSpec)(myHGens) +
                   UtilFuncs.ComputeTotalCapitalCost(Of BatterySpec)(myBats) +
                   UtilFuncs.ComputeTotalCapitalCost(Of UPSSpec)(myUPSs) +
                   UtilFuncs.ComputeTotalCapitalCost(Of InverterSpec)(myInverters)
        End Get
    End Property

    Public Shared ReadOnly Property FixedCostDescription As String
        Get
            ' This literal likewise has to follow any rename of FixedCost.
            Return UtilFuncs.GetDisplayValue(GetType(Bus), "FixedCost")
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overridable Function ComputeBounds() As RectangleF
        ' Unlike the fragility and failure helpers, the bounds include load sections, so all ten
        ' lists contribute positions.
        Return UtilFuncs.ComputeBounds(New IEnumerable(Of ILocated)() {myLoadSects, myDGens, myNGGens, myWGens, myHGens, mySGens, myBats, myInverters, myUPSs, myPGens})
    End Function

    Public Function GatherAllFragileElements(
                                            Optional into As Common.Collections.ICollection(Of IFragile) = Nothing) _
                                            As IEnumerable(Of IFragile)
        ' Without a target, a new list with initial capacity 64 is created. Passing a collection
        ' lets a caller accumulate fragile elements from several buses into one place, and that
        ' same collection is returned.
        If into Is Nothing Then
            into = New Common.Collections.List(Of IFragile)(64)
        End If
        ' Load sections are not among the lists gathered here.
        UtilFuncs.GatherAllFragileElements(into, New IEnumerable(Of IFragile)() {myBats, myDGens, myNGGens, myWGens, myHGens, mySGens, myInverters, myUPSs, myPGens})
        Return into
    End Function

    Public Function GatherAllFailureElements(Optional into As Common.Collections.ICollection(Of IUnreliable(Of FailureMode)) = Nothing) As IEnumerable(Of IUnreliable(Of FailureMode))
        ' Follows the same target-or-new-list pattern as GatherAllFragileElements, and the
        ' supplied collection is also the return value.
        If into Is Nothing Then
            into = New Common.Collections.List(Of IUnreliable(Of FailureMode))(64)
        End If
        ' Items are appended in the order of these calls, from batteries first to propane
        ' generators last; load sections are not gathered.
        UtilFuncs.GatherAllFailureElements(into, Batteries)
        UtilFuncs.GatherAllFailureElements(into, DieselGenerators)
        UtilFuncs.GatherAllFailureElements(into, NaturalGasGenerators)
        UtilFuncs.GatherAllFailureElements(into, WindGenerators)
        UtilFuncs.GatherAllFailureElements(into, HydroGenerators)
        UtilFuncs.GatherAllFailureElements(into, SolarGenerators)
        UtilFuncs.GatherAllFailureElements(into, Inverters)
        UtilFuncs.GatherAllFailureElements(into, UninterruptiblePowerSupplies)
        UtilFuncs.GatherAllFailureElements(into, PropaneGenerators)
        Return into
    End Function

    Public Function SuspendNameChecking() As Boolean
        ' Hands back the flag's previous value so the caller can tell whether checking was on
        ' before it was switched off.
        Dim nameValidation As Boolean = _validateNames
        _validateNames = False
        Return nameValidation
    End Function

    Public Sub ResumeNameChecking()
        ' Always turns checking on, whatever SuspendNameChecking returned; a caller that needs the
        ' earlier state must keep it and act on it itself.
        _validateNames = True
    End Sub

    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        ' Generates a temporary name from the current StringID, checked against the target
        ' microgrid's existing buses, before the bus is added.
        StringID = Common.Identified.UtilFuncs.GenerateTempName(Of Bus)(StringID, 1, into.Busses, True, False)

        ' The undo pack, if any, is passed through so that adding the bus is recorded together
        ' with the caller's other changes.
        into.Busses.Add(Me, undos)
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        ' Placement in a site is handed to the shared helper, with the literal "Bus" and the same
        ' undo pack.
        UtilFuncs.InstallMicrogridEntity(Me, into, "Bus", undos)
    End Sub

#End Region 'Methods

End Class
