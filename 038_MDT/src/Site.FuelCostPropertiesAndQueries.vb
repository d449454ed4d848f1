' Part of Site that holds the site's child collections, the undoable fuel-cost settings and a few
' queries that look through the site's microgrids. Each cost property has two setters. The plain
' setter wraps the value in a new UndoPack and passes it to the indexed write-only setter. The
' indexed setter drops assignments that change nothing and hands real changes to
' UndoManager.ExecuteUndoablePropertyChange. That call receives the backing field, a reset
' callback and the property's changing, after-changing, changed and canceled events. The generator
' and load-section queries read through the Microgrids property, while
' ValidateAllModelCommittments walks the backing list directly.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Util
Imports JEGAFE
Imports MDT.CoreFuncs
Imports MDT.Undoing
Imports DRANONO

Partial Public Class Site
    Inherits SystemOfSystems

#Region " Entity Property Children "

#Region " Microgrids "

    ''' <summary>
    ''' Backing list of the site's microgrids, keyed by UID and declared WithEvents so Handles
    ''' clauses in Site can react to its list events. ValidateAllModelCommittments iterates this
    ''' field directly.
    ''' </summary>
    Private WithEvents myMicrogrids As UIDObservableKeyedBindingListWithUndo(Of Microgrid)

#End Region

#Region " Resources "

    ''' <summary>
    ''' One keyed list per renewable resource kind, so each kind is stored and looked up separately.
    ''' </summary>
    Private WithEvents mySolarResources As UIDObservableKeyedBindingListWithUndo(Of SolarResource)
    Private WithEvents myWindResources As UIDObservableKeyedBindingListWithUndo(Of WindResource)
    Private WithEvents myHydroResources As UIDObservableKeyedBindingListWithUndo(Of HydroResource)

#End Region

#Region " Missions and Mission Functions "
    ''' <summary>
    ''' List to hold missions of this site.
    ''' </summary>
    Private WithEvents myMissions As UIDObservableKeyedBindingListWithUndo(Of Mission)

    ''' <summary>
    ''' List to hold mission functions of this site.
    ''' </summary>
    Private WithEvents myMissionFuncs As UIDObservableKeyedBindingListWithUndo(Of MissionFunction)

#End Region

#Region " Groups "

    ''' <summary>
    ''' Backing list of the site's node groups, declared WithEvents like the other child lists.
    ''' </summary>
    Private WithEvents myGroups As UIDObservableKeyedBindingListWithUndo(Of SiteNodeGroup)

#End Region

#Region " Necessitation Dependencies "

    ''' <summary>
    ''' Backing list of the site's necessitation dependencies; the events below pass the Site as
    ''' sender with an argument typed to this item kind.
    ''' </summary>
    Private WithEvents myNecDeps As UIDObservableKeyedBindingListWithUndo(Of SiteNecessitationDependency)

    ''' <summary>
    ''' Public events for the remove-cancel and move steps of a necessitation dependency, in the
    ''' order moving, after-moving, moved, with a separate event for a canceled move.
    ''' </summary>
    Public Event RemoveNecessitationDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of SiteNecessitationDependency))
    Public Event MovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of SiteNecessitationDependency))
    Public Event AfterMovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of SiteNecessitationDependency))
    Public Event MovedNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of SiteNecessitationDependency))
    Public Event MoveNecessitationDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, MoveListItemCanceledEventArgs(Of SiteNecessitationDependency))

#End Region

#End Region

    ''' <summary>
    ''' If distinct strings are not found for the string IDs of elements in this
    ''' site, then the names are being used and they are likely full names that
    ''' include parents to make them unique.
    ''' </summary>
    Public Property FullNames As Boolean?

    ''' <summary>
    ''' Stops at the first microgrid that reports a renewable generator. A site with no microgrids
    ''' returns False.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators() As Boolean
        Get
            For Each microgrid As Microgrid In Microgrids
                If microgrid.HasRenewableGenerators Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same short-circuit scan as HasRenewableGenerators, checking fossil generators instead; no
    ''' microgrids gives False.
    ''' </summary>
    Public ReadOnly Property HasFossilGenerators() As Boolean
        Get

            For Each microgrid In Me.Microgrids
                If microgrid.HasFossilGenerators Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Turns name validation off and returns the flag's previous value. ResumeNameChecking sets the
    ''' flag to True whatever this returned, so the return value is how a caller learns that
    ''' checking was already off before it suspended.
    ''' </summary>
    Public Function SuspendNameChecking() As Boolean
        Dim ret = _validateNames
        _validateNames = False
        Return ret
    End Function

    Public Sub ResumeNameChecking()
        _validateNames = True
    End Sub

#Region " Diesel Fuel Cost "

    ''' <summary>
    ''' The getter reads the backing field directly. The setter passes a new UndoPack built with an
    ''' empty string, so a plain assignment takes the same undoable path as the indexed setter
    ''' below.
    ''' </summary>
    <EventAffiliatedValue(),
        Description("The cost of diesel fuel in $/gallon at this site.")>
    Public Property DieselFuelCost() As Double
        Get
            Return _dieselFuelCost
        End Get
        Set(ByVal setVal As Double)
            Me.DieselFuelCost(New UndoPack("")) = setVal
        End Set
    End Property

    ''' <summary>
    ''' An equal value returns at once, raising no events and recording nothing. For example,
    ''' setting 3.5 when the cost is already 3.5 does nothing, while setting 4.0 sends old 3.5 and
    ''' new 4.0 to the UndoManager. The comparison is Double &lt;&gt;, so an assignment of NaN is
    ''' never treated as unchanged.
    ''' </summary>
    <EventAffiliatedValue(),
  Description("The cost of diesel fuel in $/gallon at this site.")>
    Public WriteOnly Property DieselFuelCost(undos As IUndoPack) As Double
        Set(ByVal setVal As Double)
            If setVal <> Me.DieselFuelCost Then
                ' The change description is built before the change runs, so Me.DieselFuelCost
                ' still gives the old value here. ResetDieselFuelCost is the callback that writes
                ' a value, DIESEL_FUEL_COST_PROP is the key passed to RaisePropertyChanged, and
                ' the caller's undos pack is forwarded unchanged.
                Me.UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(DieselFuelCost), _dieselFuelCost, setVal,
                                                             Sub(v) ResetDieselFuelCost(v), ChangingDieselFuelCostEvent,
                                                             AfterChangingDieselFuelCostEvent, ChangedDieselFuelCostEvent,
                                                             ChangeDieselFuelCostCanceledEvent,
                                                             Sub(s) RaisePropertyChanged(s), DIESEL_FUEL_COST_PROP,
                                                             "diesel fuel cost change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(NameOf(DieselFuelCost),
                                                                                                          Me, Me.DieselFuelCost,
                                                                                                          setVal), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared so it needs no Site instance; the text is resolved through GetDisplayValue from the
    ''' type and property name.
    ''' </summary>
    Public Shared ReadOnly Property DieselFuelCostDescription As String
        Get
            Return GetDisplayValue(GetType(Site), NameOf(Site.DieselFuelCost))
        End Get
    End Property

#End Region

    'The fixed cost of a diesel fuel delivery
    <EventAffiliatedValue(),
     Description("The fixed cost of getting a delivery of diesel fuel.")>
    Public Property DieselDeliveryCharge() As Double
        Get
            ' Returns the backing field; the setter routes through the indexed setter with a new
            ' UndoPack, like DieselFuelCost.
            Return _dieselDeliveryCharge
        End Get
        Set(setVal As Double)
            Me.DieselDeliveryCharge(New UndoPack("")) = setVal
        End Set
    End Property

    <EventAffiliatedValue(),
     Description("The fixed cost of getting a delivery of diesel fuel.")>
    Public WriteOnly Property DieselDeliveryCharge(undos As IUndoPack) As Double
        Set(setVal As Double)
            ' Omits Me on the getter but behaves the same as DieselFuelCost: no call when the
            ' value is unchanged, and the description is built from the pre-change value.
            If setVal <> DieselDeliveryCharge Then
                ' Events, reset callback and the DIESEL_DEL_CHRG_PROP key are all the
                ' delivery-charge ones, so listeners to the fuel-cost events are not notified of
                ' this change.
                Me.UndoManager.ExecuteUndoablePropertyChange(Me, StringID,
                                                             NameOf(DieselDeliveryCharge),
                                                             _dieselDeliveryCharge, setVal,
                                                             Sub(v) ResetDieselDeliveryCharge(v),
                                                             ChangingDieselDeliveryChargeEvent,
                                                             AfterChangingDieselDeliveryChargeEvent,
                                                             ChangedDieselDeliveryChargeEvent,
                                                             ChangeDieselDeliveryChargeCanceledEvent,
                                                             Sub(s) RaisePropertyChanged(s),
                                                             DIESEL_DEL_CHRG_PROP,
                                                             "diesel delivery charge change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(
                                                                            NameOf(DieselDeliveryCharge),
                                                                            Me, DieselDeliveryCharge,
                                                                            setVal), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display text for DieselDeliveryCharge, resolved through GetDisplayValue from the type and
    ''' property name.
    ''' </summary>
    Public Shared ReadOnly Property DieselDeliveryChargeDescription As String
        Get
            Return GetDisplayValue(GetType(Site), NameOf(Site.DieselDeliveryCharge))
        End Get
    End Property

#Region " Propane Fuel Cost "

    ''' <summary>
    ''' Cost of propane fuel in $/gallon at this site.
    ''' </summary>
    <EventAffiliatedValue(),
        Description("The cost of propane fuel in $/gallon at this site.")>
    Public Property PropaneFuelCost() As Double
        Get
            Return _propaneFuelCost
        End Get
        Set(ByVal setVal As Double)
            ' A plain assignment goes through the indexed setter with a new UndoPack, the same
            ' path as the diesel properties.
            Me.PropaneFuelCost(New UndoPack("")) = setVal
        End Set
    End Property

    <EventAffiliatedValue(),
      Description("The cost of propane fuel in $/gallon at this site.")>
    Public WriteOnly Property PropaneFuelCost(undos As IUndoPack) As Double
        Set(ByVal setVal As Double)
            ' An unchanged value is ignored; any other value goes to the UndoManager with the
            ' propane events, ResetPropaneFuelCost and PROPANE_FUEL_COST_PROP.
            If setVal <> Me.PropaneFuelCost Then
                Me.UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(PropaneFuelCost), _propaneFuelCost, setVal,
                                                             Sub(v) ResetPropaneFuelCost(v), ChangingPropaneFuelCostEvent,
                                                             AfterChangingPropaneFuelCostEvent, ChangedPropaneFuelCostEvent,
                                                             ChangePropaneFuelCostCanceledEvent,
                                                             Sub(s) RaisePropertyChanged(s), PROPANE_FUEL_COST_PROP,
                                                             "propane fuel cost change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(NameOf(PropaneFuelCost),
                                                                                                          Me, Me.PropaneFuelCost,
                                                                                                          setVal), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display text for PropaneFuelCost, resolved through GetDisplayValue from the type and
    ''' property name.
    ''' </summary>
    Public Shared ReadOnly Property PropaneFuelCostDescription As String
        Get
            Return GetDisplayValue(GetType(Site), NameOf(Site.PropaneFuelCost))
        End Get
    End Property

#End Region

    'The fixed cost of a propane fuel delivery
    <EventAffiliatedValue(),
     Description("The fixed cost of getting a delivery of propane fuel.")>
    Public Property PropaneDeliveryCharge() As Double
        Get
            Return _propaneDeliveryCharge
        End Get
        Set(setVal As Double)
            ' Routes a plain assignment through the indexed setter with a new UndoPack.
            Me.PropaneDeliveryCharge(New UndoPack("")) = setVal
        End Set
    End Property

    <EventAffiliatedValue(),
     Description("The fixed cost of getting a delivery of propane fuel.")>
    Public WriteOnly Property PropaneDeliveryCharge(undos As IUndoPack) As Double
        Set(setVal As Double)
            ' Same skip-if-equal rule. The undo entry carries the propane delivery charge events
            ' and the PROPANE_DEL_CHRG_PROP key.
            If setVal <> PropaneDeliveryCharge Then
                Me.UndoManager.ExecuteUndoablePropertyChange(Me, StringID,
                                                             NameOf(PropaneDeliveryCharge),
                                                             _propaneDeliveryCharge, setVal,
                                                             Sub(v) ResetPropaneDeliveryCharge(v),
                                                             ChangingPropaneDeliveryChargeEvent,
                                                             AfterChangingPropaneDeliveryChargeEvent,
                                                             ChangedPropaneDeliveryChargeEvent,
                                                             ChangePropaneDeliveryChargeCanceledEvent,
                                                             Sub(s) RaisePropertyChanged(s),
                                                             PROPANE_DEL_CHRG_PROP,
                                                             "propane delivery charge change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(
                                                                            NameOf(PropaneDeliveryCharge),
                                                                            Me, PropaneDeliveryCharge,
                                                                            setVal), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display text for PropaneDeliveryCharge, resolved through GetDisplayValue from the type and
    ''' property name.
    ''' </summary>
    Public Shared ReadOnly Property PropaneDeliveryChargeDescription As String
        Get
            Return GetDisplayValue(GetType(Site), NameOf(Site.PropaneDeliveryCharge))
        End Get
    End Property

#Region " Natural Gas Cost "

    ''' <summary>
    ''' The cost of natural gas in $/MMBTU at this site.
    ''' </summary>
    <EventAffiliatedValue(),
        Description("The cost of natural gas in $/MMBTU at this site.")>
    Public Property NaturalGasCost() As Double
        Get
            ' Backed by _natGasCost. The value is per MMBTU rather than per gallon, so it is not
            ' directly comparable with the diesel and propane costs.
            Return _natGasCost
        End Get
        Set(ByVal setVal As Double)
            Me.NaturalGasCost(New UndoPack("")) = setVal
        End Set
    End Property

    <EventAffiliatedValue(),
       Description("The cost of natural gas in $/MMBTU at this site.")>
    Public WriteOnly Property NaturalGasCost(undos As IUndoPack) As Double
        Set(ByVal setVal As Double)
            ' Equal values are dropped. A change is applied through ResetNaturalGasCost and
            ' reported under NAT_GAS_COST_PROP.
            If setVal <> Me.NaturalGasCost Then
                Me.UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(NaturalGasCost), _natGasCost, setVal,
                                                             Sub(v) ResetNaturalGasCost(v), ChangingNaturalGasCostEvent,
                                                             AfterChangingNaturalGasCostEvent, ChangedNaturalGasCostEvent,
                                                             ChangeNaturalGasCostCanceledEvent,
                                                             Sub(s) RaisePropertyChanged(s), NAT_GAS_COST_PROP,
                                                             "natural gas cost change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(NameOf(NaturalGasCost),
                                                                                                          Me, Me.NaturalGasCost,
                                                                                                          setVal), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display text for NaturalGasCost, resolved through GetDisplayValue from the type and property
    ''' name.
    ''' </summary>
    Public Shared ReadOnly Property NaturalGasCostDescription As String
        Get
            Return GetDisplayValue(GetType(Site), NameOf(Site.NaturalGasCost))
        End Get
    End Property

#End Region

    Public Sub MakeAllTemporaryJunctions()

    End Sub

    Public Sub UninstallAllTemporaryJunctions()

    End Sub

    ''' <summary>
    ''' Microgrids placed on the DMs connected to this site cannot migrate.
    ''' </summary>
    Public Overridable Sub ValidateAllModelCommittments()
        ' Passes each microgrid in the backing list to CorrectOwnership, in list order; an empty
        ' list does nothing.
        For Each microgrid As Microgrid In myMicrogrids
            Me.CorrectOwnership(microgrid)
        Next
    End Sub

    Public Overridable ReadOnly Property HasAnyHazards As Boolean
        Get
            ' Defers entirely to PowerUtility, which must be set before this is read.
            Return Me.PowerUtility.HasAnyHazards
        End Get
    End Property

    Public Overrides Function CheckCommitment(ofModel As Model, Optional errLog As Log = Nothing) As Log
        ' Ownership is corrected before the base check runs, so the base class checks the
        ' corrected ownership. The base result, including the optional errLog, is returned
        ' unchanged.
        CorrectOwnership(ofModel)
        Return MyBase.CheckCommitment(ofModel, errLog)
    End Function

    ''' <summary>
    ''' Getting all load sections of this site.
    ''' </summary>
    Public ReadOnly Property LoadSections(Optional includeComplexOpts As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
        Get
            ' Collects load sections across the site's microgrids through GetMicrogridItems. The
            ' includeComplexOpts flag is forwarded to each microgrid's own LoadSections, and the
            ' result is keyed by Guid.
            Return GetMicrogridItems(Of ILoadSection)(Function(m) m.LoadSections(includeComplexOpts))
        End Get
    End Property

    ''' <summary>
    ''' Only items with more than one base specification are checked; the others are skipped and
    ''' never added to nameCache. The cache is supplied by the caller, so repeated calls with the
    ''' same cache also find a repeat across lists. The first repeated StringID sets FullNames to
    ''' True and returns True, leaving the rest of the list unchecked and uncached. For example,
    ''' items with StringID "X" and 2, 1 and 3 specifications: the first adds "X", the second is
    ''' skipped, and the third hits the cache. FullNames is never set to False here, so a list with
    ''' no repeats leaves it as it was.
    ''' </summary>
    Private Function TestDuplicateName(Of T As ISpecifiedBase)(itemList As IEnumerable(Of T), nameCache As Common.Collections.HashSet(Of String)) As Boolean
        For Each item In itemList
            If item.BaseSpecifications.Count > 1 Then
                If nameCache.Contains(item.StringID) Then
                    FullNames = True
                    Return True
                Else
                    nameCache.Add(item.StringID)
                End If
            End If
        Next
        Return False
    End Function


End Class
