' Models a diesel tank in a microgrid: a node that holds a set of allowable tank specifications,
' one baseline specification, an initial fuel quantity and a retrofit cost. Each setter sends its
' change through UndoManager, which raises the matching Changing/AfterChanging/Changed/Canceled
' events; the Changing handler for initial quantity cancels invalid values. Serialize embeds each
' specification object only once per pass, tracked in a set shared by every tank. Deserialize only
' records IDs in a ResolveData holder. ResolveAllReferences or ResolveSpecificationReferences must
' then bind those IDs to real specifications, and VerifyAllReferencesResolved reports whatever
' stayed unbound.
Imports MDT.TMO
Imports MDT.TMO.UtilFuncs
Imports System.ComponentModel
Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' A microgrid node whose allowable specifications and baseline are references to specifications
''' owned by the driver's database, never specifications it creates itself.
''' </summary>
<TypeNameAttribute("diesel tank")>
Public Class DieselTank
   Inherits MicrogridNodeEntity
   Implements ISpecified(Of DieselTankSpec), IGridComponent, ISpecifiedBase

#Region "Attributes"

   ''' <summary>
   ''' Held WithEvents so myDriver_RemovedDieselTankSpecification runs when a specification is
   ''' deleted from the driver's database; every constructor sets it to Driver.INSTANCE.
   ''' </summary>
   Protected WithEvents myDriver As Driver
   ''' <summary>
   ''' Allowable specifications, keyed by GUID and sorted ascending; TieAllCollections wires it to
   ''' this entity, and its count decides IsFixed, IsNull and whether MakeTechnologyOption builds an
   ''' option.
   ''' </summary>
   Private WithEvents mySpecs As UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec)
   ''' <summary>
   ''' Fuel in the tank at the start of an outage; constructors start it at -1, which
   ''' TestInitialQuantity accepts as the "full" marker.
   ''' </summary>
   Private _initQuant As Double
   ''' <summary>
   ''' Written only by ResetBaselineSpec, the copy constructor and reference resolution, so ordinary
   ''' changes always pass through the undoable setter.
   ''' </summary>
   Private _baselineSpec As DieselTankSpec
   ''' <summary>
   ''' Written only by ResetRetrofitCost, the copy constructor and Deserialize; negative values are
   ''' allowed and only draw a warning in CheckRetrofitCost.
   ''' </summary>
   Private _retrofitCost As Decimal
#End Region

#Region "Private Classes"

   ''' <summary>
   ''' Holds what Deserialize read until specifications can be looked up; stays in _resDat while
   ''' anything remains unbound, so later checks can report it.
   ''' </summary>
   Private Class ResolveData
      Public Property SpecIDs As System.Collections.Generic.ICollection(Of Guid)
      ''' <summary>
      ''' Reset to Guid.Empty once the baseline is found, so Guid.Empty here means nothing is left
      ''' to bind for the baseline.
      ''' </summary>
      Public Property BaseSpecID As Guid
      ''' <summary>
      ''' Specification objects embedded in the archive; used only to describe unresolved
      ''' specifications in GatherUnresolvedSpecifications, never bound to the tank.
      ''' </summary>
      Public Property StoredSpecs As ICollection(Of DieselTankSpec)

      ''' <summary>
      ''' Linear search by GUID over the embedded specifications; returns Nothing when the archive
      ''' held no copy of that ID.
      ''' </summary>
      Public Function FindStoredSpec(ByVal withID As Guid) As DieselTankSpec
         For Each spec In StoredSpecs
            If spec.GUID = withID Then Return spec
         Next

         Return Nothing
      End Function

      ''' <summary>
      ''' True only when both parts are done: for example BaseSpecID = Guid.Empty with SpecIDs empty
      ''' or Nothing gives True, while any ID left in SpecIDs gives False.
      ''' </summary>
      Public ReadOnly Property IsFullyResolved As Boolean
         Get
            If BaseSpecID <> Guid.Empty Then Return False
            If Not SpecIDs.IsNullOrEmpty() Then Return False
            Return True
         End Get
      End Property
   End Class

#End Region

#Region "Events"
   ''' <summary>
   ''' The twelve specification-list events implement the ISpecified contract; this class itself
   ''' handles AddedSpecification and RemovedSpecification to attach and detach property-change
   ''' forwarding.
   ''' </summary>
   Public Event AddingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingListEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AddingSpecification
   Public Event AfterAddingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingListEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AfterAddingSpecification
   Public Event AddedSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifiedListWithUndoEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AddedSpecification
   Public Event AddSpecificationCanceled As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyListCanceledEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AddSpecificationCanceled
   Public Event RemovingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingListEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).RemovingSpecification
   Public Event AfterRemovingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingListEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AfterRemovingSpecification
   Public Event RemovedSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifiedListWithUndoEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).RemovedSpecification
   Public Event RemoveSpecificationCanceled As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyListCanceledEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).RemoveSpecificationCanceled
   Public Event MovingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), MovingListItemEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).MovingSpecification
   Public Event AfterMovingSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), MovingListItemEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AfterMovingSpecification
   Public Event MovedSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), MovedListItemWithUndoEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).MovedSpecification
   Public Event MoveSpecificationCanceled As EventHandler(Of ISpecified(Of DieselTankSpec), MoveListItemCanceledEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).MoveSpecificationCanceled

   ''' <summary>
   ''' Their backing fields (the ...Event names) are passed to UndoManager by the indexed
   ''' BaselineSpecification setter, which raises them in order.
   ''' </summary>
   Public Event ChangingBaselineSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingValueEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).ChangingBaselineSpecification
   Public Event AfterChangingBaselineSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyingValueEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).AfterChangingBaselineSpecification
   Public Event ChangedBaselineSpecification As EventHandler(Of ISpecified(Of DieselTankSpec), ModifiedValueWithUndoEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).ChangedBaselineSpecification
   Public Event ChangeBaselineSpecificationCanceled As EventHandler(Of ISpecified(Of DieselTankSpec), ModifyValueCanceledEventArgs(Of DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).ChangeBaselineSpecificationCanceled

   ''' <summary>
   ''' Typed with DieselTank as sender, not an interface; me_ChangingInitialQuantity handles the
   ''' Changing event to veto invalid quantities.
   ''' </summary>
   Public Event ChangingInitialQuantity As EventHandler(Of DieselTank, ModifyingValueEventArgs(Of Double))
   Public Event AfterChangingInitialQuantity As EventHandler(Of DieselTank, ModifyingValueEventArgs(Of Double))
   Public Event ChangedInitialQuantity As EventHandler(Of DieselTank, ModifiedValueWithUndoEventArgs(Of Double))
   Public Event ChangeInitialQuantityCanceled As EventHandler(Of DieselTank, ModifyValueCanceledEventArgs(Of Double))

   ''' <summary>
   ''' No handler validates the retrofit cost before a change, so any Decimal, including a negative
   ''' one, is accepted.
   ''' </summary>
   Public Event ChangingRetrofitCost As EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) Implements ISpecifiedBase.ChangingRetrofitCost
   Public Event AfterChangingRetrofitCost As EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) Implements ISpecifiedBase.AfterChangingRetrofitCost
   Public Event ChangedRetrofitCost As EventHandler(Of ISpecifiedBase, ModifiedValueWithUndoEventArgs(Of Decimal)) Implements ISpecifiedBase.ChangedRetrofitCost
   Public Event ChangeRetrofitCostCanceled As EventHandler(Of ISpecifiedBase, ModifyValueCanceledEventArgs(Of Decimal)) Implements ISpecifiedBase.ChangeRetrofitCostCanceled
#End Region

#Region "IEntity"

   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Of DieselTank)(Me, "Name")
      End Get
   End Property
#End Region

#Region "ISpecified<DieselTankSpec>"


   ''' <summary>
   ''' Indexes the realization by this tank's microgrid, then asks that result for the specification
   ''' chosen for this tank; a Nothing at either step yields Nothing.
   ''' </summary>
   Public Overridable Function GetChosenSpecification(ByVal fromSR As SiteRealization) As DieselTankSpec Implements ISpecified(Of DieselTankSpec).GetChosenSpecification
      Return fromSR?(Microgrid)?.DieselTankSpecification(Me)
   End Function


   ''' <summary>
   ''' Base entries are always loaded; statistics entries are added only when the realization has
   ''' statistics for this tank, so a Nothing sr adds nothing more.
   ''' </summary>
   Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
      MyBase.LoadPropertyEntries(pe, sr)

      Dim mGr = sr?(Microgrid)
      Dim dt = mGr?.DieselTankStatistics(Me)

      If dt IsNot Nothing Then
         ' Reached only when dt is non-null, which requires sr to be non-null, so
         ' sr.PowerUtilityStatistics cannot be read from a Nothing sr here.
         dt.LoadPropertyEntries(pe, sr.PowerUtilityStatistics)
      End If
   End Sub

   Public Overridable Sub LoadSpecificationPropertyEntries(ByVal pe As PropertyEntry, ByVal sr As SiteRealization) Implements ISpecifiedBase.LoadSpecificationPropertyEntries
      UtilFuncs.LoadSpecificationPropertyEntries(Of DieselTankSpec)(Me, pe, sr)
   End Sub

#End Region

#Region "IComponent<DieselTank, DieselTankSpec>"

   Public Overrides ReadOnly Property MinConnections As Integer
      Get
         Return 1
      End Get
   End Property
#End Region

#Region "IMicrogridNode"

   ''' <summary>
   ''' Anything other than a DieselGenerator is rejected at once without the base checks; for a
   ''' generator the base rules still decide.
   ''' </summary>
   Default Public Overrides ReadOnly Property TestCanBeConnectedToByPath(ByVal other As IMicrogridNode) As Log
      Get
         If TypeOf other IsNot DieselGenerator Then
            Return MakeErrorLog("A diesel tank can only be connected to a diesel generator.")
         Else
            Return MyBase.TestCanBeConnectedToByPath(other)
         End If
      End Get
   End Property

#End Region

#Region "IMicrogridEntity(Of DieselTank)"

   ''' <summary>
   ''' Recomputed on every read by searching the design options, so it reflects current membership
   ''' but costs a search each time.
   ''' </summary>
   Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
      Get
         Return ComplexOption IsNot Nothing
      End Get
   End Property

   ''' <summary>
   ''' Searches the complex options' DieselTanks lists for this tank; Nothing means it is not in any
   ''' option.
   ''' </summary>
   Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
      Get
         Return FindMicrogridEntityComplexOption(Of DieselTank)(Me, Function(mdo) mdo.DieselTanks)
      End Get
   End Property
#End Region

#Region "ISpecified<DieselTankSpec"

   ''' <summary>
   ''' Builds a new KeyedCollectionBaseView over mySpecs on every call, exposing the diesel tank
   ''' specifications as the base Specification type.
   ''' </summary>
   Public ReadOnly Property BaseSpecifications As IReadOnlyKeyedCollection(Of Guid, Specification) Implements ISpecifiedBase.BaseSpecifications
      Get
         Return New KeyedCollectionBaseView(Of Guid, DieselTankSpec, Specification)(mySpecs)
      End Get
   End Property

   Public ReadOnly Property BaseBaselineSpecification As Specification Implements ISpecifiedBase.BaseBaselineSpecification
      Get
         Return BaselineSpecification
      End Get
   End Property

   ''' <summary>
   ''' Returns the live undo-aware list, so callers edit this tank's allowable specifications
   ''' directly through its API.
   ''' </summary>
   Public ReadOnly Property Specifications As IKeyedCollectionWithUndo(Of Guid, DieselTankSpec) Implements ISpecified(Of DieselTankSpec).Specifications
      Get
         Return mySpecs
      End Get
   End Property

   Public Shared ReadOnly Property SpecificationsDescription As String

      Get
         Return GetDisplayValue(GetType(DieselTank), "Specifications")
      End Get
   End Property

   Public ReadOnly Property NullSpecification As Specification Implements ISpecifiedBase.NullSpecification
      Get
         Return Driver.INSTANCE.NullDieselTankSpec
      End Get
   End Property
#End Region

   ''' <summary>
   ''' Every diesel tank specification in the driver's database, not just those allowed for this
   ''' tank.
   ''' </summary>
   Public ReadOnly Property AllSpecifications As IEnumerable(Of Specification) Implements ISpecifiedBase.AllSpecifications
      Get
         Return Driver.INSTANCE.DieselTankSpecifications
      End Get
   End Property

#Region "Element Properties"

   Public Property BaselineSpecification As DieselTankSpec Implements ISpecified(Of DieselTankSpec).BaselineSpecification
      Get
         Return _baselineSpec
      End Get
      Set(ByVal value As DieselTankSpec)
         ' A plain assignment gets a new, unnamed UndoPack so it still runs through the undoable
         ' path and raises the events.
         BaselineSpecification(New UndoPack("")) = value
      End Set
   End Property
   Public WriteOnly Property BaselineSpecification(ByVal undos As IUndoPack) As DieselTankSpec Implements ISpecified(Of DieselTankSpec).BaselineSpecification
      Set(ByVal value As DieselTankSpec)
         ' Passes the old and new values, ResetBaselineSpec as the writer, the four events and
         ' BASELINE_SPEC_PROP; unlike RetrofitCost there is no equality guard, so assigning the
         ' same value still reaches UndoManager.
         UndoManager.ExecuteUndoablePropertyChange(Of DieselTank, ISpecified(Of DieselTankSpec), DieselTankSpec)(Me, Me, "BaselineSpecification", _baselineSpec, value, Sub(v) ResetBaselineSpec(v), ChangingBaselineSpecificationEvent, AfterChangingBaselineSpecificationEvent, ChangedBaselineSpecificationEvent, ChangeBaselineSpecificationCanceledEvent, Sub(s) RaisePropertyChanged(s), BASELINE_SPEC_PROP, "baseline spec change", Common.Entities.UtilFuncs.BuildChangeDescription(Of DieselTankSpec)("Baseline Specification", Me, _baselineSpec, value), undos, Nothing, True)
      End Set
   End Property
   Public Shared ReadOnly Property BaselineSpecificationDescription As String
      Get
         Return GetDisplayValue(GetType(DieselTank), "BaselineSpecification")
      End Get
   End Property

   Public Property RetrofitCost As Decimal Implements ISpecifiedBase.RetrofitCost
      Get
         Return _retrofitCost
      End Get
      Set(ByVal value As Decimal)
         ' As with BaselineSpecification, a plain assignment is wrapped in a new unnamed UndoPack.
         RetrofitCost(New UndoPack("")) = value
      End Set
   End Property
   Public WriteOnly Property RetrofitCost(ByVal undos As IUndoPack) As Decimal Implements ISpecifiedBase.RetrofitCost
      Set(ByVal value As Decimal)
         ' Same-value assignments stop here, so they raise no events and record no undo entry.
         If value <> RetrofitCost Then
            UndoManager.ExecuteUndoablePropertyChange(Of ISpecifiedBase, Decimal)(Me, StringID, RETROFIT_COST_TAG, _retrofitCost, value, Sub(v) ResetRetrofitCost(v), ChangingRetrofitCostEvent, AfterChangingRetrofitCostEvent, ChangedRetrofitCostEvent, ChangeRetrofitCostCanceledEvent, Sub(s) RaisePropertyChanged(s), RETROFIT_COST_PROP, "Retrofit Cost", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Decimal)("retrofit cost", TypeName, RetrofitCost, value), undos, Nothing, True)
         End If
      End Set
   End Property
   Public Shared ReadOnly Property RetrofitCostDescription As String
      Get
         Return GetDisplayValue(GetType(DieselTank), RETROFIT_COST_TAG)
      End Get
   End Property
#End Region

#Region "Properties"

   Public ReadOnly Property IsFixed As Boolean Implements ISpecified(Of DieselTankSpec).IsFixed
      Get
         ' Exactly one allowable specification means the choice of tank is fixed rather than a
         ' decision.
         Return mySpecs.Count = 1
      End Get
   End Property

   Public Overrides ReadOnly Property CanBeNull As Boolean
      Get
         Return mySpecs.ContainsKey(Guid.Empty)
      End Get
   End Property

   Public Overrides ReadOnly Property IsNull As Boolean
      Get
         ' AndAlso guards Single: with zero or several specifications IsFixed is False and Single
         ' is never called, so it cannot throw.
         Return IsFixed AndAlso mySpecs.Single.IsNull
      End Get
   End Property

   Public Overrides ReadOnly Property NullStatus As INullable.NullStatusEnum
      Get
         ' IsNull is tested before CanBeNull, so a tank fixed to a null specification reports
         ' IsNull even if CanBeNull also holds.
         If IsNull Then
            Return INullable.NullStatusEnum.IsNull
         ElseIf CanBeNull Then
            Return INullable.NullStatusEnum.CanBeNull
         Else
            Return INullable.NullStatusEnum.CannotBeNull
         End If
      End Get
   End Property
#End Region

#Region "IInstallable Implementation"

   Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
      ' StringID is replaced with a name generated from it against the microgrid's existing diesel
      ' tanks before the tank is added under the given undo pack.
      StringID = GenerateTempName(StringID, 1, into.DieselTanks, True, False)
      into.DieselTanks.Add(Me, undos)
   End Sub

   Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
      ' Site installs are delegated to the shared helper, with "Diesel Tank" as the type label.
      InstallMicrogridEntity(Me, into, "Diesel Tank", undos)
   End Sub
#End Region

#Region "Element Properties"

   ''' <summary>
   ''' The description gives the unit (gallons) and the -1 "full" convention that
   ''' TestInitialQuantity enforces.
   ''' </summary>
   <EventAffiliatedValueAttribute(), Description("The amount of fuel that is in the tank at the beginning of an outage (gallons). -1 indicates full no mater the size.")>
   Public Property InitialQuantity As Double
      Get
         Return _initQuant
      End Get
      Set(ByVal value As Double)
         InitialQuantity(New UndoPack("")) = value
      End Set
   End Property
   Public WriteOnly Property InitialQuantity(ByVal undos As IUndoPack) As Double
      Set(ByVal value As Double)
         ' This overload takes no reset callback, unlike the baseline and retrofit setters;
         ' me_ChangingInitialQuantity may cancel the change before it takes effect.
         UndoManager.ExecuteUndoablePropertyChange(Of DieselTank, Double)(Me, INIT_QUANT_TAG, _initQuant, value, ChangingInitialQuantityEvent, AfterChangingInitialQuantityEvent, ChangedInitialQuantityEvent, ChangeInitialQuantityCanceledEvent, Sub(s) RaisePropertyChanged(s), INIT_QUANT_PROP, "initial quantity change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Initial Quantity", Me, _initQuant, value), undos, Nothing, True)
      End Set
   End Property
   Public Shared ReadOnly Property InitialQuantityDescription As String
      Get
         Return GetDisplayValue(GetType(DieselTank), INIT_QUANT_TAG)
      End Get
   End Property

   ''' <summary>
   ''' Validates the stored value, while TestInitialQuantity validates a candidate value before it
   ''' is stored.
   ''' </summary>
   Public Overridable Function CheckInitialQuantity(Optional ByVal errLog As Log = Nothing) As Log
      Return TestInitialQuantity(_initQuant, errLog)
   End Function

   Public Overridable Function TestInitialQuantity(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      ' Accepted values are zero or above, or exactly -1: 250 and -1 pass, while -2 or -0.5 add
      ' INVALID_QUANTITY with the value, this tank and its microgrid as arguments.
      If potential < 0.0# AndAlso potential <> -1.0# Then LOGENTMGR.AddEntryIf(ERRS.INVALID_QUANTITY, errLog, Me, Driver.LogEntryRegistry, potential, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))

      Return errLog
   End Function
#End Region

   ''' <summary>
   ''' Returns Nothing with fewer than two specifications because there is nothing to choose
   ''' between; otherwise it builds an option holding one suboption per allowable specification.
   ''' </summary>
   Public Function MakeTechnologyOption() As ModelTechnologyOption Implements IOptionalEntity.MakeTechnologyOption
      If Specifications.Count < 2 Then Return Nothing

      Dim into As New DieselTankOption(myMicrogrid, Me)
      ConditionTechnologyOption(into)

      MakeAllSuboptions(into)

      Return into
   End Function

#Region "Errors and Verification"

   ''' <summary>
   ''' Integer keys into LOGENTMGR; each value gets its message prototype in the shared constructor.
   ''' </summary>
   Private Enum ERRS As Integer
      INVALID_QUANTITY
      NO_SPECS
      NO_BASELINE_SPEC
      NO_TANK_ONLY_SPEC
      UNRESOLVED_BASE_SPEC
      UNRESOLVED_SPECS
      NEGATIVE_RETROFIT_COST
      UNOWNED
   End Enum

   ''' <summary>
   ''' One manager is shared by all diesel tanks, so the prototypes are registered once per type
   ''' rather than per instance.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DieselTank), False)

   Shared Sub New()
      ' Each prototype's {n} placeholders are filled in the order of the extra arguments given to
      ' AddEntryIf, so arguments at call sites must keep that order.
      LOGENTMGR.Prototype(ERRS.NO_SPECS) = MakePrototype(LogCategories.Error, "{0} of {1} does not have any allowable specifications.", "A diesel tank must have at least 1 allowable specification assigned.  If the choice of diesel tank is a decision variable, then there should be multiple specifications assigned." & Environment.NewLine & Environment.NewLine & "If it is your intention for this diesel tank to be excluded from grid configurations, assign only the null specification to it.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank."})
      LOGENTMGR.Prototype(ERRS.NO_BASELINE_SPEC) = MakePrototype(LogCategories.Error, "{0} of {1} does not have an assigned baseline specification.", "A diesel tank must have a baseline specification even if it is the null diesel tank specification.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank."})
      LOGENTMGR.Prototype(ERRS.NO_TANK_ONLY_SPEC) = MakePrototype(LogCategories.Warning, "{0} of {1} has only the null specification assigned.", "This message is generated when the only specification allowed for a diesel tank is the null specification.  It indicates that there is in fact no diesel tank here at all.  This is only an informative message to make sure that this is intended.  This makes sense as a selection for cases where you wish to perform a one-off or what-if analysis that does not include a particular diesel tank.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank."})
      LOGENTMGR.Prototype(ERRS.INVALID_QUANTITY) = MakePrototype(LogCategories.Error, "{0} is an invalid initial quantity for {1} of {2}.", "The initial quantity of a diesel tank must be a strictly positive number or -1 to indicate that it will be initially full regardless of the size of the tank.", New String() {"The invalid initial quantity value.", "The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank."})
      LOGENTMGR.Prototype(ERRS.UNRESOLVED_BASE_SPEC) = MakePrototype(LogCategories.Warning, "{0} of {1} was unable to resolve the baseline specification using the current specification database.  The ID not found is {2}.", "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank.", "The unique identifier of the specification that cannot be found."})
      LOGENTMGR.Prototype(ERRS.UNRESOLVED_SPECS) = MakePrototype(LogCategories.Warning, "{0} of {1} was unable to resolve all design specifications using the current specification database.  The ID(s) not found are:{2}.", "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank.", "The unique identifier(s) of the specification(s) that cannot be found."})
      LOGENTMGR.Prototype(ERRS.NEGATIVE_RETROFIT_COST) = MakePrototype(LogCategories.Warning, "{0} of {1} has a negative retrofit cost.", "A negative retrofit cost will in effect result in a net payment for keeping the baseline technology.  If this is the intent, then you can safely ignore this message.", New String() {"The type and name of this diesel tank.", "The type and name of the microgrid owner of this diesel tank."})
      LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error, "{0} is not part of a microgrid or a microgrid design option.", "This can happen when a diesel tank is created but not explicitly added to a microgrid or microgrid design option.", New String() {"The type and name of the this diesel tank."})
      LOGENTMGR.AssertEntityType(GetType(DieselTank))
   End Sub

   ''' <summary>
   ''' An empty list logs NO_SPECS; a single null specification logs the NO_TANK_ONLY_SPEC warning.
   ''' Both cannot fire together, because IsNull requires exactly one specification.
   ''' </summary>
   Public Overridable Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasSpecifications
      ValidateLog(errLog)

      If mySpecs.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_SPECS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))
      If IsNull Then LOGENTMGR.AddEntryIf(ERRS.NO_TANK_ONLY_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))

      Return errLog
   End Function

   ''' <summary>
   ''' Type.EmptyTypes picks the parameterless BaselineSpecification; a lookup by name alone would
   ''' be ambiguous because of the indexed IUndoPack overload.
   ''' </summary>
   Private Shared ReadOnly BASELINE_SPEC_PROP As PropertyInfo = GetType(DieselTank).GetProperty("BaselineSpecification", Type.EmptyTypes)

   Public Overridable Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasBaselineSpecification
      ValidateLog(errLog)

      ' Only Nothing counts as missing; a tank whose baseline is the null specification passes
      ' this check.
      If _baselineSpec Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_BASELINE_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))

      Return errLog
   End Function

   ''' <summary>
   ''' Same lookup rule as BASELINE_SPEC_PROP, needed because RetrofitCost also has an indexed
   ''' IUndoPack overload.
   ''' </summary>
   Private Shared ReadOnly RETROFIT_COST_PROP As PropertyInfo = GetType(DieselTank).GetProperty(RETROFIT_COST_TAG, Type.EmptyTypes)

   Public Overridable Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckRetrofitCost
      ValidateLog(errLog)

      ' Only strictly negative costs warn; zero is accepted silently.
      If _retrofitCost < 0D Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_RETROFIT_COST, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()))

      Return errLog
   End Function

   Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      ' The first two branches are empty on purpose: the tank counts as owned if it sits in a
      ' complex option or its GUID is in its microgrid's DieselTanks; only otherwise is UNOWNED
      ' logged.
      If IsInComplexOption Then
      ElseIf Microgrid IsNot Nothing AndAlso Microgrid.DieselTanks.ContainsKey(GUID) Then
      Else
         LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
      End If

      Return errLog
   End Function

   Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
      ' The base checks run first and return the log that every check below adds to, so one log
      ' collects all findings.
      errLog = MyBase.VerifyUsability(errLog)

      CheckInitialQuantity(errLog)
      CheckHasSpecifications(errLog)
      CheckHasBaselineSpecification(errLog)
      CheckRetrofitCost(errLog)
      CheckIsOwned(errLog)

      Return errLog
   End Function

   Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      ' Adds this type's prototypes after the base ones, so the list covers every entry a tank can
      ' produce.
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
      ' The base Entity entries are registered before this type's entries into the same registry.
      Entity.RegisterAllLogEntries(Of String)(reg)
      LOGENTMGR.RegisterAllEntries(Of String)(reg)
   End Sub
#End Region

   Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
      ' Copies into the same microgrid through the copy constructor; copyUID is passed to the base
      ' to decide whether the GUID is kept.
      Return New DieselTank(Me, copyUID)
   End Function

   Public Overrides Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) As IMicrogridEntity
      Return New DieselTank(Me, forMG, copyUID)
   End Function

#Region "Equality Comparison"

   ''' <summary>
   ''' Delegates to the = operator once obj is known to be a DieselTank; other types are unequal.
   ''' </summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim o2 = TryCast(obj, DieselTank)
      Return o2 IsNot Nothing AndAlso Me = o2
   End Function

   ''' <summary>
   ''' idMap is used only by the base comparison; specifications and baseline are compared by object
   ''' identity, so equal-looking but distinct specification objects make the tanks unequal.
   ''' </summary>
   Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      If Not MyBase.Equals(other, idMap) Then Return False

      Dim o2 = TryCast(other, DieselTank)
      If o2 Is Nothing Then Return False
      If Not o2.mySpecs.ItemListEquality(mySpecs, ReferenceEqualityComparer(Of DieselTankSpec).INSTANCE) Then Return False
      If o2._initQuant <> _initQuant Then Return False
      If o2._retrofitCost <> _retrofitCost Then Return False
      If o2._baselineSpec IsNot _baselineSpec Then Return False

      Return True
   End Function

   ''' <summary>
   ''' Same field checks as Equals, but the base part is compared without GUIDs.
   ''' </summary>
   Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      If Not MyBase.NonGUIDEquals(other) Then Return False

      Dim o2 = TryCast(other, DieselTank)
      If o2 Is Nothing Then Return False
      If Not o2.mySpecs.ItemListEquality(mySpecs, ReferenceEqualityComparer(Of DieselTankSpec).INSTANCE) Then Return False
      If o2._initQuant <> _initQuant Then Return False
      If o2._retrofitCost <> _retrofitCost Then Return False
      If o2._baselineSpec IsNot _baselineSpec Then Return False

      Return True
   End Function

   Public Shared Operator =(ByVal o1 As DieselTank, ByVal o2 As DieselTank) As Boolean
      If o1 Is o2 Then Return True 'This shortcut takes care of self comparison and Nothing = Nothing.
      ' Compares the shared base state through the SiteNodeEntity operator before the tank fields
      ' below.
      If Not (DirectCast(o1, SiteNodeEntity) = DirectCast(o2, SiteNodeEntity)) Then Return False
      If Not o1.mySpecs.ItemListEquality(o2.mySpecs, ReferenceEqualityComparer(Of DieselTankSpec).INSTANCE) Then Return False
      If o1._initQuant <> o2._initQuant Then Return False
      If o1._retrofitCost <> o2._retrofitCost Then Return False
      If o1._baselineSpec IsNot o2._baselineSpec Then Return False

      Return True
   End Operator

   Public Shared Operator <>(ByVal o1 As DieselTank, ByVal o2 As DieselTank) As Boolean
      ' Defined as the exact negation of =, so both stay consistent.
      Return Not o1 = o2
   End Operator
#End Region

#Region "Serialization"

   ''' <summary>
   ''' Archive keys and reflection names; renaming one changes what Deserialize looks for and what
   ''' INIT_QUANT_PROP finds.
   ''' </summary>
   Private Const INIT_QUANT_TAG As String = "InitialQuantity"
   Private Shared ReadOnly INIT_QUANT_PROP As PropertyInfo = GetType(DieselTank).GetProperty(INIT_QUANT_TAG, Type.EmptyTypes)

   Private Const SPEC_IDS_TAG As String = "SpecIDs"
   Private Const BASE_SPEC_ID_TAG As String = "BaselineSpecID"

   ''' <summary>
   ''' The base is written first. Each specification object is embedded at most once per pass: if
   ''' tanks A and B both allow spec S, A embeds S and B writes only its ID. Specification IDs,
   ''' baseline ID and retrofit cost follow.
   ''' </summary>
   Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      into.AddDouble(INIT_QUANT_TAG, _initQuant)

      ' The baseline is embedded as a child named by its GUID string; if it is also in the
      ' allowable list, the check below then skips it there.
      If TestSpecSerialize(BaselineSpecification) Then into.AddChild(BaselineSpecification, typeTag, BaselineSpecification.GUID.ToString, errLog)
      Common.Entities.UtilFuncs.SerializeEntities(into, Specifications, typeTag, errLog, Function(spec) TestSpecSerialize(spec))

      ' The ID list is written only when there are specifications; the baseline ID is always
      ' written, as Guid.Empty when there is no baseline.
      If Not mySpecs.IsNullOrEmpty() Then into.AddObject(SPEC_IDS_TAG, ExtractUIDs(mySpecs, True))
      into.AddGuid(BASE_SPEC_ID_TAG, If(_baselineSpec Is Nothing, Guid.Empty, _baselineSpec.GUID))
      into.AddDecimal(RETROFIT_COST_TAG, _retrofitCost)

      Return errLog
   End Function

   Private Const RETROFIT_COST_TAG As String = "RetrofitCost"

   ''' <summary>
   ''' Embedded specifications go into a temporary store and only the IDs are recorded in _resDat;
   ''' mySpecs and _baselineSpec stay unbound until ResolveAllReferences or
   ''' ResolveSpecificationReferences runs.
   ''' </summary>
   Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      Dim tmpSpecStore As New List(Of DieselTankSpec)(12)
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, tmpSpecStore, False)
      _resDat = New ResolveData() With {.SpecIDs = from.ExtractIDList(SPEC_IDS_TAG, "Diesel Tank Specification IDs", Nothing, "No Specifications Assigned"),
                                         .BaseSpecID = from.ExtractGuid(BASE_SPEC_ID_TAG, Guid.Empty, errLog, StringID, ""),
                                         .StoredSpecs = tmpSpecStore}


      _initQuant = from.ExtractDouble(INIT_QUANT_TAG, 0.0#, errLog, StringID, "")
      _retrofitCost = from.ExtractDecimal(RETROFIT_COST_TAG, 0.0@, errLog, StringID, "$0")

      Return errLog
   End Function

   ''' <summary>
   ''' Shared by every tank and never cleared by Serialize itself; callers must clear it between
   ''' passes, or specifications written earlier will be skipped in the next archive.
   ''' </summary>
   Private Shared ReadOnly STORE_SPEC_IDS As New HashSet(Of Guid)(24)

   ''' <summary>
   ''' Returns True the first time a GUID is seen in a pass and records it; repeats and Nothing
   ''' return False.
   ''' </summary>
   Private Shared Function TestSpecSerialize(ByVal spec As DieselTankSpec) As Boolean
      If spec Is Nothing Then Return False
      Dim out = Not STORE_SPEC_IDS.Contains(spec.GUID)
      If out Then STORE_SPEC_IDS.Add(spec.GUID)
      Return out
   End Function

   ''' <summary>
   ''' Non-Nothing while deserialized references are still pending or partly unresolved.
   ''' </summary>
   Private _resDat As ResolveData

   Public Overrides Sub ResolveAllReferences()
      MyBase.ResolveAllReferences()

      ' Nothing pending means this tank was built in memory or is already fully resolved, so there
      ' is nothing to bind.
      If _resDat Is Nothing Then Return

      Dim specColl = myDriver.DieselTankSpecifications

      ' A found baseline clears BaseSpecID. On a miss the tank falls back to the driver's entry
      ' under Guid.Empty, and BaseSpecID is kept so VerifyAllReferencesResolved can report the
      ' lost ID.
      If Not specColl.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then
         specColl.TryGetItem(Guid.Empty, _baselineSpec)
      Else
         _resDat.BaseSpecID = Guid.Empty
      End If

      ' Binds the recorded IDs into mySpecs from the driver's collection; IsFullyResolved
      ' afterwards counts anything left in SpecIDs as unresolved.
      ResolveEntities(_resDat.SpecIDs, specColl, mySpecs, Nothing)

      ' The holder is kept when something failed, so the verification and gathering methods can
      ' still see the missing IDs and embedded copies.
      If _resDat.IsFullyResolved Then _resDat = Nothing
   End Sub

   ''' <summary>
   ''' Binds the specification IDs read from a save to the specifications of the given master
   ''' list, as ResolveAllReferences does with the driver's list.
   ''' </summary>
   Public Sub ResolveSpecificationReferences(ByVal masterList As IKeyedCollection(Of Guid, DieselTankSpec)) Implements ISpecified(Of DieselTankSpec).ResolveSpecificationReferences
      ' Same steps as ResolveAllReferences against the supplied list, with the branches swapped: a
      ' hit clears BaseSpecID, a miss falls back to the Guid.Empty entry.
      If _resDat Is Nothing Then Return
      If masterList.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then
         _resDat.BaseSpecID = Guid.Empty
      Else
         masterList.TryGetItem(Guid.Empty, _baselineSpec)
      End If
      ResolveEntities(_resDat.SpecIDs, masterList, mySpecs, Nothing)
      If _resDat.IsFullyResolved Then _resDat = Nothing
   End Sub

   ''' <summary>
   ''' Base references are verified first; with nothing pending no entries are added.
   ''' </summary>
   Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyAllReferencesResolved(errLog)

      If _resDat Is Nothing Then Return errLog

      ' The baseline warning carries the unresolved ID as its third argument, since no other
      ' information about the missing specification remains.
      If _resDat.BaseSpecID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_BASE_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString), _resDat.BaseSpecID.ToString)
      ' All remaining specification IDs are joined into a single listing for one warning rather
      ' than one entry per ID.
      If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.SpecIDs.Count > 0 Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_SPECS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(myMicrogrid.GetTypeAndIDString), MakeListing(_resDat.SpecIDs, True, 1))

      Return errLog
   End Function

   Public Overridable Sub ClearStoreSpecificationCaches() Implements ISpecifiedBase.ClearStoreSpecificationCaches
      ' Clears the set shared by all tanks, so the next Serialize embeds every specification
      ' again.
      STORE_SPEC_IDS.Clear()
   End Sub

   ''' <summary>
   ''' Also clears the shared serialization set. For each ID still pending it reports the copy
   ''' embedded in the archive; IDs with no embedded copy are skipped, because there is no
   ''' specification object to report.
   ''' </summary>
   Public Overridable Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing) As IReadOnlyList(Of UnresolvedSpecInfo) Implements ISpecifiedBase.GatherUnresolvedSpecifications
      STORE_SPEC_IDS.Clear()
      If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
      If _resDat Is Nothing OrElse _resDat.IsFullyResolved Then Return specList

      If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.StoredSpecs IsNot Nothing Then
         For Each id In _resDat.SpecIDs
            Dim spec = _resDat.FindStoredSpec(id)
            If spec IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, spec, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
         Next
      End If

      If _resDat.BaseSpecID <> Guid.Empty Then
         Dim blSpec = _resDat.FindStoredSpec(_resDat.BaseSpecID)
         If blSpec IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, blSpec, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
      End If

      Return specList
   End Function

#End Region

#Region "Constructors"

   ''' <summary>
   ''' Raw write used as UndoManager's callback for do, undo and redo; it raises no events itself.
   ''' </summary>
   Protected Sub ResetBaselineSpec(ByVal toVal As DieselTankSpec)
      _baselineSpec = toVal
   End Sub

   ''' <summary>
   ''' Raw write used as UndoManager's callback for retrofit cost changes; it raises no events
   ''' itself.
   ''' </summary>
   Protected Sub ResetRetrofitCost(ByVal toVal As Decimal)
      _retrofitCost = toVal
   End Sub

   Public Sub New(ByVal mg As Microgrid)
      Me.New(mg, String.Empty)
   End Sub

   Public Sub New(ByVal mg As Microgrid,
                  ByVal name As String)
      MyBase.New(mg, name)

      ' Set before anything else so the driver-removal handler is active for the tank's whole
      ' life.
      myDriver = Driver.INSTANCE

      _initQuant = -1.0#

      _resDat = Nothing
      mySpecs = New UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec)(8, SortType.Ascending)
      _baselineSpec = Driver.INSTANCE.NullDieselTankSpec
      _retrofitCost = 0.0@
      ' The list is tied only after all fields are set, so the throwing factory and undo wiring
      ' are in place before any specification change.
      TieAllCollections()

      ' The field already holds the null specification, so this assignment passes the same old and
      ' new value through the undoable setter and its events.
      BaselineSpecification = Driver.INSTANCE.NullDieselTankSpec
   End Sub

   Public Sub New(ByVal copy As DieselTank,
                  Optional ByVal copyUID As Boolean = False)
      ' Keeps the copy in the source tank's microgrid.
      Me.New(copy, copy.Microgrid, copyUID)
   End Sub

   Public Sub New(ByVal copy As DieselTank,
                  ByVal forMG As Microgrid,
                  Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, forMG, copyUID)

      myDriver = Driver.INSTANCE

      _initQuant = -1.0#

      _resDat = Nothing
      mySpecs = New UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec)(8, SortType.Ascending)
      _baselineSpec = Driver.INSTANCE.NullDieselTankSpec
      _retrofitCost = 0.0@
      TieAllCollections()

      ' Copied fields are written directly, so copying raises no change events and records no
      ' undo; the baseline is the same object as the source's.
      _initQuant = copy._initQuant
      copy.mySpecs.CopyTo(mySpecs)
      _baselineSpec = copy._baselineSpec
      _retrofitCost = copy._retrofitCost
   End Sub

#End Region

#Region "Event Handlers"

   Private Sub me_AddedSpecification(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTankSpec)) Handles Me.AddedSpecification
      ' Added specifications' property changes are forwarded as this tank's own notifications
      ' until the matching removal detaches them.
      AddHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent
   End Sub

   Private Sub me_RemovedSpecification(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTankSpec)) Handles Me.RemovedSpecification
      ' Detaches the handler added on insertion so a removed specification no longer raises
      ' notifications through this tank.
      RemoveHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent
   End Sub

#End Region

#Region "Helper Methods"

   Private Function OnCreateNewSpec() As DieselTankSpec
      ' Given to the list as its new-item factory; throwing ensures the tank only references
      ' specifications that already exist in the database.
      Throw New ApplicationError("Diesel tank specifications cannot be created by the diesel tank class.  The DieselTank class can only reference existing specifications.")
   End Function

   Private Sub TieAllCollections()
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, DieselTank, DieselTankSpec)(Me, mySpecs, "Specifications", "Specification", Function() OnCreateNewSpec())
   End Sub

   Private Sub me_ChangingInitialQuantity(ByVal sender As DieselTank, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingInitialQuantity
      ' No log is passed, so errors come only from this value's test; any error cancels the change
      ' before the field is written.
      args.CancelIfErrors(TestInitialQuantity(args.NewValue))
   End Sub

   Private Sub myDriver_RemovedDieselTankSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTankSpec)) Handles myDriver.RemovedDieselTankSpecification
      ' A specification deleted from the database is dropped here and, if it was the baseline,
      ' replaced by the null specification, all under the driver's undo pack so one undo restores
      ' both.
      mySpecs.Remove(args.Item, args.UndoPack)
      If args.Item Is _baselineSpec Then BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullDieselTankSpec
   End Sub

   ''' <summary>
   ''' One suboption per allowable specification, in the sorted order of mySpecs.
   ''' </summary>
   Private Sub MakeAllSuboptions(ByVal into As DieselTankOption)
      If into Is Nothing Then Return
      For Each spec In Specifications
         MakeSuboption(spec, into)
      Next
   End Sub

   Private Sub MakeSuboption(ByVal forSpec As DieselTankSpec, ByVal into As DieselTankOption)
      If into Is Nothing Then Return
      ' Each suboption ties one specification to the option and this tank's microgrid.
      Dim sub1 As New DieselTankSpecSuboption(into, myMicrogrid, forSpec)
      into.ModelSuboptions.Add(sub1)
   End Sub
#End Region

End Class
