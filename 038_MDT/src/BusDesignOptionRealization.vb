' Holds one concrete choice of specification for each variable component of a bus design option
' (diesel, natural gas, propane, solar, wind and hydro generators, batteries, inverters and UPSs),
' on top of the fixed pieces shared by every realization of that option. Queries merge the
' per-type variable maps with FixedItems. Install pushes the choices into a bus realization or a
' bus: items whose chosen spec is null are removed and the others are added. Serialize writes only
' GUID pairs. Deserialize parks those GUIDs in ResolveData, so ResolveAllReferences must run
' afterwards against the owning microgrid design option before the maps, the option and the fixed
' pieces are usable. Site, microgrid and bus are read through the option and can never be set
' here.
Imports System.Text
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
Imports DRANONO
Imports TMO.UtilFuncs

''' <summary>
''' A realization does not own its bus. It reaches site, microgrid and bus through the
''' BusDesignOption it realizes, and keeps only item-to-spec selections of its own.
''' </summary>
Public Class BusDesignOptionRealization
  Inherits BasicStringAndUniquelyIdentified
  Implements IBusEntity
  Implements Common.Serialization.ISerializable
  Implements IVerifiable

#Region " Fields "

  ''' <summary>
  ''' These tags are written by Serialize and read back by Deserialize, so renaming one makes
  ''' previously saved archives lose that section on load.
  ''' </summary>
  Private Const BUS_ID_TAG As String = "BusID"
  Private Const DES_OPT_ID_TAG As String = "DesignOptionID"
  Private Const DGEN_INFO_TAG As String = "DieselGenInfo"
  Private Const NGGEN_INFO_TAG As String = "NatGasGenInfo"
  Private Const PGEN_INFO_TAG As String = "PropaneGenInfo"
  Private Const SGEN_INFO_TAG As String = "SolarGenInfo"
  Private Const WGEN_INFO_TAG As String = "WindGenInfo"
  Private Const HGEN_INFO_TAG As String = "HydroGenInfo"
  Private Const BAT_INFO_TAG As String = "BatteryInfo"
  Private Const INV_INFO_TAG As String = "InverterInfo"
  Private Const UPS_INFO_TAG As String = "UPSInfo"

  ''' <summary>
  ''' The option being realized. It is Nothing after the parameterless constructor and after
  ''' Deserialize until ResolveAllReferences finds it; while it is Nothing, Site, Microgrid and Bus
  ''' return Nothing and the Install overloads do nothing.
  ''' </summary>
  Private _busOpt As BusDesignOption
  ''' <summary>
  ''' Each map pairs an item with the spec chosen for it. A map stays Nothing until the first Add
  ''' (through ValidateMap), until ResolveInfo resolves an entry for it, or until a copy is made
  ''' from a non-null source. Every null check below depends on that lazy creation. An entry whose
  ''' spec IsNull means the item is removed when installed.
  ''' </summary>
  Private _dGens As Dictionary(Of DieselGenerator, DieselGeneratorSpec)
  Private _ngGens As Dictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)
  Private _pGens As Dictionary(Of PropaneGenerator, PropaneGeneratorSpec)
  Private _wGens As Dictionary(Of WindGenerator, WindGeneratorSpec)
  Private _hGens As Dictionary(Of HydroGenerator, HydroGeneratorSpec)
  Private _sGens As Dictionary(Of SolarGenerator, SolarGeneratorSpec)
  Private _bats As Dictionary(Of Battery, BatterySpec)
  Private _invs As Dictionary(Of Inverter, InverterSpec)
  Private _upss As Dictionary(Of UninterruptiblePowerSupply, UPSSpec)
  ''' <summary>
  ''' Holds the GUIDs read by Deserialize until ResolveAllReferences turns them into objects. It is
  ''' set back to Nothing only once every GUID has resolved.
  ''' </summary>
  Private _resDat As ResolveData

#End Region ' Fields

#Region " Events "

  ''' <summary>
  ''' These are declared Shadows so the interface events replace any same-named events of the base
  ''' class. Only Serializing and Deserializing are raised in this class, from Serialize and
  ''' Deserialize.
  ''' </summary>
  Public Shadows Event Deserializing(obj As ISerializable, data As DeserializeEventArgs) Implements ISerializable.Deserializing
  Public Shadows Event Serializing(obj As ISerializable, data As SerializeEventArgs) Implements ISerializable.Serializing

  Public Shadows Event ChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus
  Public Shadows Event AfterChangingBus(sender As IBusEntity, args As ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus
  Public Shadows Event ChangedBus(sender As IBusEntity, args As ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus
  Public Shadows Event ChangeBusCanceled(sender As IBusEntity, args As ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

  ''' <summary>
  ''' Declared Private, these satisfy IMicrogridEntity without becoming public members of the class,
  ''' and no code here raises them.
  ''' </summary>
  Private Event ChangingMicrogrid(sender As IMicrogridEntity, args As ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
  Private Event AfterChangingMicrogrid(sender As IMicrogridEntity, args As ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
  Private Event ChangedMicrogrid(sender As IMicrogridEntity, args As ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
  Private Event ChangeMicrogridCanceled(sender As IMicrogridEntity, args As ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

  Public Shadows Event ChangingSite(sender As ISiteEntity, args As ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
  Public Shadows Event AfterChangingSite(sender As ISiteEntity, args As ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
  Public Shadows Event ChangedSite(sender As ISiteEntity, args As ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
  Public Shadows Event ChangeSiteCanceled(sender As ISiteEntity, args As ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

  Public Shadows Event OnRemoved(sender As ISiteEntity, args As UndoPackEventArgs) Implements ISiteEntity.OnRemoved

  ''' <summary>
  ''' Forwards the undo pack of a deletion to OnRemoved subscribers, wrapped in UndoPackEventArgs,
  ''' so listeners can record their own reversal in the same pack.
  ''' </summary>
  Public Overridable Shadows Sub OnDeleted(ByVal undos As IUndoPack) Implements ISiteEntity.OnDeleted
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

#End Region ' Events

#Region " Data "

  ''' <summary>
  ''' These are the pieces common to every realization of the option, held as a shared reference and
  ''' not as a copy. Many members dereference it without a null check, so it must not be Nothing.
  ''' The constructors default it to FixedPieces.EMPTY, and ResolveAllReferences replaces it with
  ''' the option's FixedParts.
  ''' </summary>
  Public Property FixedItems As BusDesignOption.FixedPieces

  ''' <summary>
  ''' The getter yields Nothing when there is no option. The setter always throws, because the site
  ''' follows from the option.
  ''' </summary>
  Public Shadows Property Site As Site Implements ISiteEntity.Site
    Get
      Return _busOpt?.Site
    End Get
    Set(value As Site)
      Throw New ApplicationError("Cannot reset the site of a bus design option realization.")
    End Set
  End Property
  ''' <summary>
  ''' The undo-aware setter required by ISiteEntity is rejected the same way, so no undo record is
  ''' ever produced for it.
  ''' </summary>
  Public Shadows WriteOnly Property Site(ByVal undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(s As Site)
      Throw New ApplicationError("Cannot reset the site of a bus design option realization.")
    End Set
  End Property

  ''' <summary>
  ''' The microgrid is read through the option, just as Site is. Both setters below always throw.
  ''' </summary>
  Public Shadows Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
    Get
      Return _busOpt?.Microgrid
    End Get
    Set(value As Microgrid)
      Throw New ApplicationError("Cannot change the microgrid assignment of a bus realization.")
    End Set
  End Property
  Public Shadows WriteOnly Property Microgrid(ByVal undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(mg As Microgrid)
      Throw New ApplicationError("Cannot change the microgrid assignment of bus realization.")
    End Set
  End Property

  ''' <summary>
  ''' The bus is likewise taken from the option. Reassigning it from here is refused in both setter
  ''' forms.
  ''' </summary>
  Public Shadows Property Bus As Bus Implements IBusEntity.Bus
    Get
      Return _busOpt?.Bus
    End Get
    Set(value As Bus)
      Throw New ApplicationError("Bus affiliation cannot be reassigned through the BusDesignOptionRealization.")
    End Set
  End Property
  Public Shadows WriteOnly Property Bus(ByVal undos As IUndoPack) As Bus Implements IBusEntity.Bus
    Set(value As Bus)
      Throw New ApplicationError("Bus affiliation cannot be reassigned through the BusDesignOptionRealization.")
    End Set
  End Property

  ''' <summary>
  ''' Without a bus, which happens whenever there is no option, the answer is False rather than an
  ''' exception.
  ''' </summary>
  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
    Get
      Return (Bus IsNot Nothing) AndAlso Bus.IsPartOfPath
    End Get
  End Property

  ''' <summary>
  ''' Reports whether there are any renewable generators associated with the bus.
  ''' Solar, wind, and hydro generators are considered "renewable."
  ''' </summary>
  ''' <value>
  ''' True if there is at least one solar, wind, or hydro generator on the bus.
  ''' </value>
  Public ReadOnly Property HasRenewableGenerators As Boolean
    Get
      ' nonNullOnly is True, so items whose chosen spec is null are not counted. A bus whose only
      ' solar entry is mapped to a null spec therefore reports False.
      Return (SolarGenerators(True).Count > 0) OrElse (WindGenerators(True).Count > 0) OrElse (HydroGenerators(True).Count > 0)
    End Get
  End Property

  ''' <summary>
  ''' Reports whether there are any fossil-fuel generators associated with the bus.
  ''' Diesel, natural gas, and propane generators are considered fossil-fuel generators.
  ''' </summary>
  ''' <value>
  ''' True if there is at least one diesel, natural gas, or propane generator on the bus.
  ''' </value>
  Public ReadOnly Property HasFossilGenerators As Boolean
    Get
      ' The same rule applies here: for example, one diesel generator with a real spec plus two
      ' propane generators with null specs gives True.
      Return (DieselGenerators(True).Count > 0) OrElse (NaturalGasGenerators(True).Count > 0) OrElse (PropaneGenerators(True).Count > 0)
    End Get
  End Property

  ''' <summary>
  ''' This implementation adds nothing to pe.
  ''' </summary>
  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
  End Sub

  ''' <summary>
  ''' Gets the design option for which these are the realized components.
  ''' </summary>
  ''' <value>
  ''' The <see cref="BusDesignOption"/> for which this is the realization.
  ''' </value>
  Public ReadOnly Property [Option] As BusDesignOption
    Get
      ' The value is Nothing until the option is set by a constructor or by ResolveAllReferences.
      Return _busOpt
    End Get
  End Property

  ''' <summary>
  ''' Load sections come only from the fixed pieces; no variable map here holds loads.
  ''' </summary>
  Public ReadOnly Property LoadSections As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
    Get
      Return FixedItems.LoadSections
    End Get
  End Property

  ''' <summary>
  ''' ValidateMap creates the map on first use and assigns it back through ByRef. The call binds to
  ''' Dictionary.Add, so adding the same generator a second time throws instead of replacing its
  ''' spec.
  ''' </summary>
  Public Sub AddDieselGenerator(gen As DieselGenerator, spec As DieselGeneratorSpec)
    ValidateMap(_dGens).Add(gen, spec)
  End Sub
  ''' <summary>
  ''' The result lists variable entries first and then fixed ones; see GetItems for each case. The
  ''' shared EMPTY_DGENS keys are returned when both sources are empty.
  ''' </summary>
  Public ReadOnly Property DieselGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of DieselGenerator)
    Get
      Return GetItems(Of DieselGenerator, DieselGeneratorSpec)(_dGens, FixedItems.DieselGenerators, nonNullOnly, EMPTY_DGENS.Keys)
    End Get
  End Property
  ''' <summary>
  ''' The lambda defers reading FixedItems until TotalGeneration runs. Capacities are summed over
  ''' every fixed and variable entry: for example, fixed specs of 50 and 50 plus a variable spec of
  ''' 100 give 200.
  ''' </summary>
  Public ReadOnly Property TotalDieselGeneration As Double
    Get
      Return TotalGeneration(Of DieselGenerator, DieselGeneratorSpec)(_dGens, Function() FixedItems.DieselGenerators)
    End Get
  End Property
  ''' <summary>
  ''' The result can be the live variable map, the live fixed map, or a merged copy, depending on
  ''' which of them is empty. Callers should treat it as read-only.
  ''' </summary>
  Public ReadOnly Property DieselGeneratorSelections As IReadOnlyDictionary(Of DieselGenerator, DieselGeneratorSpec)
    Get
      Return GetSelections(Of DieselGenerator, DieselGeneratorSpec)(_dGens, FixedItems.DieselGenerators, EMPTY_DGENS)
    End Get
  End Property

  ''' <summary>
  ''' Natural gas, propane, solar, wind and hydro generators below follow the same add, list, total
  ''' and selection pattern as the diesel generators above.
  ''' </summary>
  Public Sub AddNaturalGasGenerator(gen As NaturalGasGenerator, spec As NaturalGasGeneratorSpec)
    ValidateMap(_ngGens).Add(gen, spec)
  End Sub
  Public ReadOnly Property NaturalGasGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of NaturalGasGenerator)
    Get
      Return GetItems(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens, FixedItems.NaturalGasGenerators, nonNullOnly, EMPTY_NGGENS.Keys)
    End Get
  End Property
  Public ReadOnly Property TotalNaturalGasGeneration As Double
    Get
      Return TotalGeneration(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens, Function() FixedItems.NaturalGasGenerators)
    End Get
  End Property
  Public ReadOnly Property NaturalGasGeneratorSelections As IReadOnlyDictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)
    Get
      Return GetSelections(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens, FixedItems.NaturalGasGenerators, EMPTY_NGGENS)
    End Get
  End Property

  Public Sub AddPropaneGenerator(gen As PropaneGenerator, spec As PropaneGeneratorSpec)
    ValidateMap(_pGens).Add(gen, spec)
  End Sub
  Public ReadOnly Property PropaneGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of PropaneGenerator)
    Get
      Return GetItems(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens, FixedItems.PropaneGenerators, nonNullOnly, EMPTY_PGENS.Keys)
    End Get
  End Property
  Public ReadOnly Property TotalPropaneGeneration As Double
    Get
      Return TotalGeneration(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens, Function() FixedItems.PropaneGenerators)
    End Get
  End Property
  Public ReadOnly Property PropaneGeneratorSelections As IReadOnlyDictionary(Of PropaneGenerator, PropaneGeneratorSpec)
    Get
      Return GetSelections(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens, FixedItems.PropaneGenerators, EMPTY_PGENS)
    End Get
  End Property

  Public Sub AddSolarGenerator(gen As SolarGenerator, spec As SolarGeneratorSpec)
    ValidateMap(_sGens).Add(gen, spec)
  End Sub
  Public ReadOnly Property SolarGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of SolarGenerator)
    Get
      Return GetItems(Of SolarGenerator, SolarGeneratorSpec)(_sGens, FixedItems.SolarGenerators, nonNullOnly, EMPTY_SGENS.Keys)
    End Get
  End Property
  Public ReadOnly Property TotalSolarGeneration As Double
    Get
      Return TotalGeneration(Of SolarGenerator, SolarGeneratorSpec)(_sGens, Function() FixedItems.SolarGenerators)
    End Get
  End Property
  Public ReadOnly Property SolarGeneratorSelections As IReadOnlyDictionary(Of SolarGenerator, SolarGeneratorSpec)
    Get
      Return GetSelections(Of SolarGenerator, SolarGeneratorSpec)(_sGens, FixedItems.SolarGenerators, EMPTY_SGENS)
    End Get
  End Property

  Public Sub AddWindGenerator(gen As WindGenerator, spec As WindGeneratorSpec)
    ValidateMap(_wGens).Add(gen, spec)
  End Sub
  Public ReadOnly Property WindGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of WindGenerator)
    Get
      Return GetItems(Of WindGenerator, WindGeneratorSpec)(_wGens, FixedItems.WindGenerators, nonNullOnly, EMPTY_WGENS.Keys)
    End Get
  End Property
  Public ReadOnly Property TotalWindGeneration As Double
    Get
      Return TotalGeneration(Of WindGenerator, WindGeneratorSpec)(_wGens, Function() FixedItems.WindGenerators)
    End Get
  End Property
  Public ReadOnly Property WindGeneratorSelections As IReadOnlyDictionary(Of WindGenerator, WindGeneratorSpec)
    Get
      Return GetSelections(Of WindGenerator, WindGeneratorSpec)(_wGens, FixedItems.WindGenerators, EMPTY_WGENS)
    End Get
  End Property

  Public Sub AddHydroGenerator(gen As HydroGenerator, spec As HydroGeneratorSpec)
    ValidateMap(_hGens).Add(gen, spec)
  End Sub
  Public ReadOnly Property HydroGenerators(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of HydroGenerator)
    Get
      Return GetItems(Of HydroGenerator, HydroGeneratorSpec)(_hGens, FixedItems.HydroGenerators, nonNullOnly, EMPTY_HGENS.Keys)
    End Get
  End Property
  Public ReadOnly Property TotalHydroGeneration As Double
    Get
      Return TotalGeneration(Of HydroGenerator, HydroGeneratorSpec)(_hGens, Function() FixedItems.HydroGenerators)
    End Get
  End Property
  Public ReadOnly Property HydroGeneratorSelections As IReadOnlyDictionary(Of HydroGenerator, HydroGeneratorSpec)
    Get
      Return GetSelections(Of HydroGenerator, HydroGeneratorSpec)(_hGens, FixedItems.HydroGenerators, EMPTY_HGENS)
    End Get
  End Property

  ''' <summary>
  ''' Batteries, inverters and UPSs follow the same add, list and selection pattern, but there is no
  ''' generation total for them.
  ''' </summary>
  Public Sub AddBattery(bat As Battery, spec As BatterySpec)
    ValidateMap(_bats).Add(bat, spec)
  End Sub
  Public ReadOnly Property Batteries(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of Battery)
    Get
      Return GetItems(Of Battery, BatterySpec)(_bats, FixedItems.Batteries, nonNullOnly, EMPTY_BATS.Keys)
    End Get
  End Property
  Public ReadOnly Property BatterySelections As IReadOnlyDictionary(Of Battery, BatterySpec)
    Get
      Return GetSelections(Of Battery, BatterySpec)(_bats, FixedItems.Batteries, EMPTY_BATS)
    End Get
  End Property

  Public Sub AddInverter(inv As Inverter, spec As InverterSpec)
    ValidateMap(_invs).Add(inv, spec)
  End Sub
  Public ReadOnly Property Inverters(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of Inverter)
    Get
      Return GetItems(Of Inverter, InverterSpec)(_invs, FixedItems.Inverters, nonNullOnly, EMPTY_INVS.Keys)
    End Get
  End Property
  Public ReadOnly Property InverterSelections As IReadOnlyDictionary(Of Inverter, InverterSpec)
    Get
      Return GetSelections(Of Inverter, InverterSpec)(_invs, FixedItems.Inverters, EMPTY_INVS)
    End Get
  End Property

  Public Sub AddUPS(ups As UninterruptiblePowerSupply, spec As UPSSpec)
    ValidateMap(_upss).Add(ups, spec)
  End Sub
  Public ReadOnly Property UPSs(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of UninterruptiblePowerSupply)
    Get
      Return GetItems(Of UninterruptiblePowerSupply, UPSSpec)(_upss, FixedItems.UPSs, nonNullOnly, EMPTY_UPSS.Keys)
    End Get
  End Property
  Public ReadOnly Property UPSSelections As IReadOnlyDictionary(Of UninterruptiblePowerSupply, UPSSpec)
    Get
      Return GetSelections(Of UninterruptiblePowerSupply, UPSSpec)(_upss, FixedItems.UPSs, EMPTY_UPSS)
    End Get
  End Property

  ''' <summary>
  ''' The realization is empty only when the fixed pieces are empty and no variable map has a key.
  ''' </summary>
  Public ReadOnly Property IsEmpty As Boolean
    Get
      Return FixedItems.IsEmpty AndAlso Not HasVariableFeatures
    End Get
  End Property

  Public ReadOnly Property HasVariableFeatures As Boolean
    Get
      ' The ?. operator passes Nothing for maps never created. A map whose entries all have null
      ' specs still counts as a variable feature, because only keys are tested.
      Return Not AllNullOrEmpty(_dGens?.Keys, _pGens?.Keys, _ngGens?.Keys, _wGens?.Keys, _sGens?.Keys, _hGens?.Keys, _bats?.Keys, _upss?.Keys, _invs?.Keys)
    End Get
  End Property

#End Region ' Data

#Region " Operations "

  ''' <summary>
  ''' Determines whether the bus design option realization is owned by a given
  ''' bus design option.
  ''' </summary>
  ''' <param name="errLog">
  ''' (Optional, default is Nothing) A <see cref="Log">log</see> to which to
  ''' record synchronization errors.
  ''' </param>
  ''' <returns>
  ''' An error <see cref="Log">log</see> containing error records for any problems
  ''' found.  If the optional <paramref name="errLog"/> is provided, then the same
  ''' object is returned with any new error entries added.
  ''' </returns>
  ''' <remarks>
  ''' This method is generally called when an exception is thrown and is indicative of a 
  ''' programmatic error.
  ''' </remarks>
  Public Overridable Shadows Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
    ' ValidateLog supplies the log that is returned; no ownership condition is checked here, so
    ' nothing is added to it.
    Return ValidateLog(errLog)
  End Function
  ''' <summary>
  ''' The values of this enum are the keys of the warning prototypes registered in the shared
  ''' constructor and raised by VerifyUsability.
  ''' </summary>
  Private Enum ERRS
    NULL_DTANK_ONLY
    NULL_PTANK_ONLY
  End Enum
  ''' <summary>
  ''' One manager is shared by all instances and tied to this type; the shared constructor fills its
  ''' prototypes before any instance can log.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(BusDesignOptionRealization), False)
  Shared Sub New()
    ' {0} and {1} are filled in that order by the argument array in VerifyUsability: first the
    ' generator's type and ID, then the parent's StringID. The string array describes them in the
    ' same order.
    LOGENTMGR.Prototype(ERRS.NULL_DTANK_ONLY) = MakePrototype(LogCategories.WARNING, "{0} of {1} is not null and is paired only with null fuel tanks.",
                                                              "This message is generated when the only fuel tank(s) allowed for a diesel generator is/are the null fuel tank." &
                                                              "  It indicates that there is no fuel available to the generator.  If this is the intention then this warning can be ignored" &
                                                              " but be warned that the generator may be unusable in any analyses.",
                                                              New String() {"The type and name of this diesel generator.", "The type and name of the design option realization."})
    LOGENTMGR.Prototype(ERRS.NULL_PTANK_ONLY) = MakePrototype(LogCategories.WARNING, "{0} of {1} is not null and is paired only with null fuel tanks.",
                                                              "This message is generated when the only fuel tank(s) allowed for a propane generator is/are the null fuel tank." &
                                                              "  It indicates that there is no fuel available to the generator.  If this is the intention then this warning can be ignored" &
                                                              " but be warned that the generator may be unusable in any analyses.",
                                                              New String() {"The type and name of this propane generator.", "The type and name of the design option realization."})
    ' This confirms that the manager was built for this class before any entry is raised.
    LOGENTMGR.AssertEntityType(GetType(BusDesignOptionRealization))
  End Sub
  ''' <summary>
  ''' These zero-capacity dictionaries are shared by every instance and returned by GetItems and
  ''' GetSelections when both sources are empty. That avoids allocating on each query, but it means
  ''' callers must never cast them back and modify them.
  ''' </summary>
  Private Shared ReadOnly EMPTY_SGENS As IReadOnlyDictionary(Of SolarGenerator, SolarGeneratorSpec) = New Dictionary(Of SolarGenerator, SolarGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_WGENS As IReadOnlyDictionary(Of WindGenerator, WindGeneratorSpec) = New Dictionary(Of WindGenerator, WindGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_HGENS As IReadOnlyDictionary(Of HydroGenerator, HydroGeneratorSpec) = New Dictionary(Of HydroGenerator, HydroGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_DGENS As IReadOnlyDictionary(Of DieselGenerator, DieselGeneratorSpec) = New Dictionary(Of DieselGenerator, DieselGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_NGGENS As IReadOnlyDictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec) = New Dictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_PGENS As IReadOnlyDictionary(Of PropaneGenerator, PropaneGeneratorSpec) = New Dictionary(Of PropaneGenerator, PropaneGeneratorSpec)(0)
  Private Shared ReadOnly EMPTY_BATS As IReadOnlyDictionary(Of Battery, BatterySpec) = New Dictionary(Of Battery, BatterySpec)(0)
  Private Shared ReadOnly EMPTY_INVS As IReadOnlyDictionary(Of Inverter, InverterSpec) = New Dictionary(Of Inverter, InverterSpec)(0)
  Private Shared ReadOnly EMPTY_UPSS As IReadOnlyDictionary(Of UninterruptiblePowerSupply, UPSSpec) = New Dictionary(Of UninterruptiblePowerSupply, UPSSpec)(0)

  ''' <summary>
  ''' The copy keeps the same option and, because copyUID is True, the same UID; see the copy
  ''' constructor for what is shared and what is duplicated.
  ''' </summary>
  Public Function Clone() As BusDesignOptionRealization
    Return New BusDesignOptionRealization(Me, True)
  End Function
  ''' <summary>
  ''' The interface clone forms always throw, because a realization without a design option has no
  ''' bus, microgrid or site to follow.
  ''' </summary>
  Public Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity Implements IBusEntity.Clone
    Throw New ApplicationError("A BusDesignOptionRealization cannot be cloned without a bus design option.")
  End Function
  Public Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone
    Throw New ApplicationError("A BusDesignOptionRealization cannot be cloned without a bus design option.")
  End Function
  Public Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
    Throw New ApplicationError("A BusDesignOptionRealization cannot be cloned without a bus design option.")
  End Function

  ''' <summary>
  ''' Returns False only when there is no option. Otherwise it reuses the microgrid realization's
  ''' entry for this bus, or creates and adds a new BusRealization, before installing into it; in
  ''' both cases the result is True.
  ''' </summary>
  Public Function Install(into As MicrogridRealization) As Boolean
    If _busOpt Is Nothing Then
      Return False
    End If
    Dim busReal As BusRealization = into.BusRealization(Bus)
    If busReal IsNot Nothing Then
      Install(busReal, Nothing)
      Return True
    End If
    Dim newReal As New BusRealization(Bus)
    into.BusRealizations.Add(newReal)
    Install(newReal, Nothing)
    Return True
  End Function

  ''' <summary>
  ''' Fixed pieces go in first, then each variable map in turn. Within a map, a null spec removes
  ''' the item from the target and any other spec adds it with that spec.
  ''' </summary>
  Public Sub Install(into As BusRealization, Optional undos As IUndoPack = Nothing)
    If FixedItems IsNot Nothing Then
      FixedItems.Install(into, Nothing)
    End If
    ' Lambdas bind the generic helper to the BusRealization add and remove method for each type;
    ' maps that were never created are skipped inside the helper.
    Install(Of Battery, BatterySpec)(_bats, Sub(bat, spec) into.AddBattery(bat, spec), Sub(bat) into.RemoveBattery(bat))
    Install(Of Inverter, InverterSpec)(_invs, Sub(inv, spec) into.AddInverter(inv, spec), Sub(inv) into.RemoveInverter(inv))
    Install(Of DieselGenerator, DieselGeneratorSpec)(_dGens, Sub(gen, spec) into.AddDieselGenerator(gen, spec), Sub(gen) into.RemoveDieselGenerator(gen))
    Install(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens, Sub(gen, spec) into.AddNaturalGasGenerator(gen, spec), Sub(gen) into.RemoveNaturalGasGenerator(gen))
    Install(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens, Sub(gen, spec) into.AddPropaneGenerator(gen, spec), Sub(gen) into.RemovePropaneGenerator(gen))
    Install(Of SolarGenerator, SolarGeneratorSpec)(_sGens, Sub(gen, spec) into.AddSolarGenerator(gen, spec), Sub(gen) into.RemoveSolarGenerator(gen))
    Install(Of WindGenerator, WindGeneratorSpec)(_wGens, Sub(gen, spec) into.AddWindGenerator(gen, spec), Sub(gen) into.RemoveWindGenerator(gen))
    Install(Of HydroGenerator, HydroGeneratorSpec)(_hGens, Sub(gen, spec) into.AddHydroGenerator(gen, spec), Sub(gen) into.RemoveHydroGenerator(gen))
    Install(Of UninterruptiblePowerSupply, UPSSpec)(_upss, Sub(ups, spec) into.AddUPS(ups, spec), Sub(ups) into.RemoveUPS(ups))
  End Sub

  Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
    ' Installation into a site is delegated to the shared microgrid-entity routine, with a label
    ' naming this kind of entity.
    InstallMicrogridEntity(Me, into, "Bus Design Option Realization", undos)
  End Sub

  ''' <summary>
  ''' With no option nothing happens. If the microgrid already has a bus with the option bus's GUID,
  ''' that existing instance receives the items instead of adding a second bus; otherwise the
  ''' option's bus is added with the undo pack and then filled.
  ''' </summary>
  Public Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install
    If _busOpt IsNot Nothing Then
      Dim existing As Bus = Nothing
      If into.Busses.TryGetItem(Bus.GUID, existing) Then
        Install(existing, undos)
        Return
      End If
      into.Busses.Add(Bus, undos)
      Install(Bus, undos)
    End If
  End Sub

  ''' <summary>
  ''' Unlike the BusRealization overload, this one works on the item objects themselves. Each kept
  ''' item's own specification list is reset to the chosen spec, and the item is then placed in the
  ''' bus's collection.
  ''' </summary>
  Public Sub Install(into As Bus, Optional undos As IUndoPack = Nothing) Implements IBusEntity.Install
    If FixedItems IsNot Nothing Then
      FixedItems.Install(into)
    End If
    Install(Of Battery, BatterySpec)(_bats, into.Batteries)
    Install(Of Inverter, InverterSpec)(_invs, into.Inverters)
    Install(Of DieselGenerator, DieselGeneratorSpec)(_dGens, into.DieselGenerators)
    Install(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens, into.NaturalGasGenerators)
    Install(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens, into.PropaneGenerators)
    Install(Of SolarGenerator, SolarGeneratorSpec)(_sGens, into.SolarGenerators)
    Install(Of WindGenerator, WindGeneratorSpec)(_wGens, into.WindGenerators)
    Install(Of HydroGenerator, HydroGeneratorSpec)(_hGens, into.HydroGenerators)
    Install(Of UninterruptiblePowerSupply, UPSSpec)(_upss, into.UninterruptiblePowerSupplies)
  End Sub

  ''' <summary>
  ''' Decimal starts at zero. The fixed cost and each map's capital cost are added, and maps still
  ''' Nothing are skipped.
  ''' </summary>
  Public Function ComputePurchaseCost() As Decimal
    Dim cost As Decimal
    If FixedItems IsNot Nothing Then
      cost += FixedItems.ComputePurchaseCost()
    End If
    If _bats IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of Battery, BatterySpec)(_bats)
    End If
    If _invs IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of Inverter, InverterSpec)(_invs)
    End If
    If _dGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of DieselGenerator, DieselGeneratorSpec)(_dGens)
    End If
    If _ngGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens)
    End If
    If _pGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens)
    End If
    If _sGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of SolarGenerator, SolarGeneratorSpec)(_sGens)
    End If
    If _wGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of WindGenerator, WindGeneratorSpec)(_wGens)
    End If
    If _hGens IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of HydroGenerator, HydroGeneratorSpec)(_hGens)
    End If
    If _upss IsNot Nothing Then
      cost += ComputeTotalCapitalCost(Of UninterruptiblePowerSupply, UPSSpec)(_upss)
    End If
    Return cost
  End Function

  ''' <summary>
  ''' The volume of the fixed pieces is added to the spec volume of every entry in each map;
  ''' AddVolume accumulates through its ByRef argument and ignores maps that are Nothing.
  ''' </summary>
  Public Function ComputeVolume() As Double
    Dim volume As Double = 0.0
    If FixedItems IsNot Nothing Then
      volume += FixedItems.ComputeVolume()
    End If
    AddVolume(Of BatterySpec, Battery)(_bats, volume)
    AddVolume(Of InverterSpec, Inverter)(_invs, volume)
    AddVolume(Of DieselGeneratorSpec, DieselGenerator)(_dGens, volume)
    AddVolume(Of PropaneGeneratorSpec, PropaneGenerator)(_pGens, volume)
    AddVolume(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(_ngGens, volume)
    AddVolume(Of SolarGeneratorSpec, SolarGenerator)(_sGens, volume)
    AddVolume(Of WindGeneratorSpec, WindGenerator)(_wGens, volume)
    AddVolume(Of HydroGeneratorSpec, HydroGenerator)(_hGens, volume)
    AddVolume(Of UPSSpec, UninterruptiblePowerSupply)(_upss, volume)
    Return volume
  End Function

  ''' <summary>
  ''' Weight is accumulated the same way as volume: fixed pieces first, then every entry of every
  ''' created map.
  ''' </summary>
  Public Function ComputeWeight() As Double
    Dim weight As Double = 0.0
    If FixedItems IsNot Nothing Then
      weight += FixedItems.ComputeWeight()
    End If
    AddWeight(Of BatterySpec, Battery)(_bats, weight)
    AddWeight(Of InverterSpec, Inverter)(_invs, weight)
    AddWeight(Of DieselGeneratorSpec, DieselGenerator)(_dGens, weight)
    AddWeight(Of PropaneGeneratorSpec, PropaneGenerator)(_pGens, weight)
    AddWeight(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(_ngGens, weight)
    AddWeight(Of SolarGeneratorSpec, SolarGenerator)(_sGens, weight)
    AddWeight(Of WindGeneratorSpec, WindGenerator)(_wGens, weight)
    AddWeight(Of HydroGeneratorSpec, HydroGenerator)(_hGens, weight)
    AddWeight(Of UPSSpec, UninterruptiblePowerSupply)(_upss, weight)
    Return weight
  End Function

  Public Overrides Function ToString() As String
    Return MyBase.ToString()
  End Function

  ''' <summary>
  ''' One section is written per component type, in a fixed order. writeSingularHeaders is True, so
  ''' each non-empty section gets its header even for a single item. Only the final inverter section
  ''' omits the blank separator line. outTxt is created with capacity 1024 when the caller gives
  ''' none.
  ''' </summary>
  Public Overridable Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100, Optional outTxt As StringBuilder = Nothing, Optional inHTML As Boolean = True) As StringBuilder
    If outTxt Is Nothing Then
      outTxt = New StringBuilder(1024)
    End If
    Dim tabs As String = HTML.Tab(inHTML, leadTabs)
    WriteGeneratorText(Of DieselGenerator, DieselGeneratorSpec)(DieselGeneratorSelections, outTxt, "Diesel Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(NaturalGasGeneratorSelections, outTxt, "Natural Gas Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of PropaneGenerator, PropaneGeneratorSpec)(PropaneGeneratorSelections, outTxt, "Propane Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of WindGenerator, WindGeneratorSpec)(WindGeneratorSelections, outTxt, "Wind Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of HydroGenerator, HydroGeneratorSpec)(HydroGeneratorSelections, outTxt, "Hydro Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of SolarGenerator, SolarGeneratorSpec)(SolarGeneratorSelections, outTxt, "Solar Generators:", tabs, True, True, inHTML)
    WriteGeneratorText(Of Battery, BatterySpec)(BatterySelections, outTxt, "Batteries:", tabs, True, True, inHTML)
    WriteGeneratorText(Of UninterruptiblePowerSupply, UPSSpec)(UPSSelections, outTxt, "UPSs:", tabs, True, True, inHTML)
    WriteGeneratorText(Of Inverter, InverterSpec)(InverterSelections, outTxt, "Inverters:", tabs, False, True, inHTML)
    Return outTxt
  End Function

  ''' <summary>
  ''' No connectivity condition is tested here; the log is only ensured and returned.
  ''' </summary>
  Public Overridable Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log Implements IBusEntity.CheckIsSinglyConnected
    Return ValidateLog(errLog)
  End Function

  Public Overridable Function VerifyUsability(Optional errLog As Log = Nothing) As Log Implements IVerifiable.VerifyUsability
    Return ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' Warns about diesel and propane generators that are kept (non-null spec) but have no usable
  ''' fuel. A tank counts as usable only if the parent's selections map it to a non-null spec, so a
  ''' tank missing from those selections counts the same as a null one, and a generator with no
  ''' tanks at all is always warned about.
  ''' </summary>
  Public Overridable Function VerifyUsability(parent As MicrogridDesignOptionRealization, Optional errLog As Log = Nothing) As Log
    ' The result of ValidateLog is discarded and errLog is returned at the end, so the method
    ' relies on ValidateLog filling in the ByRef argument when it is Nothing.
    ValidateLog(errLog)
    Dim dTanks As IReadOnlyDictionary(Of DieselTank, DieselTankSpec) = parent.DieselTankSelections
    If _dGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In _dGens
        If Not kvp.Value.IsNull Then
          Dim onlyNullTanks As Boolean = True
          ' The loop stops at the first tank with a real spec. For example, tanks T1 mapped to
          ' null and T2 mapped to a real spec give no warning.
          For Each tank As DieselTank In kvp.Key.Tanks
            Dim tankSpec As DieselTankSpec = Nothing
            If dTanks.TryGetValue(tank, tankSpec) AndAlso Not tankSpec.IsNull Then
              onlyNullTanks = False
              Exit For
            End If
          Next
          If onlyNullTanks Then
            ' AddEntryIf receives the registry along with the prototype key, and the argument
            ' order matches {0} and {1} in the prototype text.
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NULL_DTANK_ONLY, errLog, Driver.LogEntryRegistry, New Object() {kvp.Key.GetTypeAndIDString(), parent.StringID})
          End If
        End If
      Next
    End If
    ' The propane check repeats the diesel logic against the parent's propane tank selections.
    Dim pTanks As IReadOnlyDictionary(Of PropaneTank, PropaneTankSpec) = parent.PropaneTankSelections
    If _pGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In _pGens
        If Not kvp.Value.IsNull Then
          Dim onlyNullTanks As Boolean = True
          For Each tank As PropaneTank In kvp.Key.Tanks
            Dim tankSpec As PropaneTankSpec = Nothing
            If pTanks.TryGetValue(tank, tankSpec) AndAlso Not tankSpec.IsNull Then
              onlyNullTanks = False
              Exit For
            End If
          Next
          If onlyNullTanks Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NULL_PTANK_ONLY, errLog, Driver.LogEntryRegistry, New Object() {kvp.Key.GetTypeAndIDString(), parent.StringID})
          End If
        End If
      Next
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Items are matched by reference identity (Is), not by GUID. Variable maps are searched first,
  ''' then the fixed pieces, so an item present in both resolves to its variable spec. An argument
  ''' that is not an ISpecifiedBase gives Nothing.
  ''' </summary>
  Public Function FindSpecification(forItem As Object) As Specification
    Dim item As ISpecifiedBase = TryCast(forItem, ISpecifiedBase)
    If item Is Nothing Then
      Return Nothing
    End If
    If _dGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In _dGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _ngGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of NaturalGasGenerator, NaturalGasGeneratorSpec) In _ngGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _pGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In _pGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _wGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of WindGenerator, WindGeneratorSpec) In _wGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _hGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of HydroGenerator, HydroGeneratorSpec) In _hGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _sGens IsNot Nothing Then
      For Each kvp As KeyValuePair(Of SolarGenerator, SolarGeneratorSpec) In _sGens
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _bats IsNot Nothing Then
      For Each kvp As KeyValuePair(Of Battery, BatterySpec) In _bats
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _invs IsNot Nothing Then
      For Each kvp As KeyValuePair(Of Inverter, InverterSpec) In _invs
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    If _upss IsNot Nothing Then
      For Each kvp As KeyValuePair(Of UninterruptiblePowerSupply, UPSSpec) In _upss
        If kvp.Key Is item Then Return kvp.Value
      Next
    End If
    ' This is reached only when no variable map holds the item, and it relies on FixedItems being
    ' non-null.
    Dim fixedSpec As Specification = FixedItems.FindSpecification(item)
    If fixedSpec IsNot Nothing Then
      Return fixedSpec
    End If
    Return Nothing
  End Function

#End Region ' Operations

#Region " Serialization "

  ''' <summary>
  ''' Serializing is raised before anything is written. When there is no option, empty GUIDs are
  ''' written for bus and option, and maps that are Nothing or empty are omitted entirely, so their
  ''' tags are absent on reload.
  ''' </summary>
  Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Serialize
    ValidateLog(errLog)
    RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))
    ' The bus GUID comes through the Bus property, which reads the option; the guard on _busOpt
    ' prevents a null dereference.
    into.AddGuid(BUS_ID_TAG, If(_busOpt Is Nothing, Guid.Empty, Bus.GUID))
    into.AddGuid(DES_OPT_ID_TAG, If(_busOpt Is Nothing, Guid.Empty, _busOpt.GUID))
    If Not IsNullOrEmpty(_dGens) Then
      into.AddObject(DGEN_INFO_TAG, MakeSerializable(Of DieselGenerator, DieselGeneratorSpec)(_dGens))
    End If
    If Not IsNullOrEmpty(_pGens) Then
      into.AddObject(PGEN_INFO_TAG, MakeSerializable(Of PropaneGenerator, PropaneGeneratorSpec)(_pGens))
    End If
    If Not IsNullOrEmpty(_ngGens) Then
      into.AddObject(NGGEN_INFO_TAG, MakeSerializable(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_ngGens))
    End If
    If Not IsNullOrEmpty(_sGens) Then
      into.AddObject(SGEN_INFO_TAG, MakeSerializable(Of SolarGenerator, SolarGeneratorSpec)(_sGens))
    End If
    If Not IsNullOrEmpty(_wGens) Then
      into.AddObject(WGEN_INFO_TAG, MakeSerializable(Of WindGenerator, WindGeneratorSpec)(_wGens))
    End If
    If Not IsNullOrEmpty(_hGens) Then
      into.AddObject(HGEN_INFO_TAG, MakeSerializable(Of HydroGenerator, HydroGeneratorSpec)(_hGens))
    End If
    If Not IsNullOrEmpty(_bats) Then
      into.AddObject(BAT_INFO_TAG, MakeSerializable(Of Battery, BatterySpec)(_bats))
    End If
    If Not IsNullOrEmpty(_invs) Then
      into.AddObject(INV_INFO_TAG, MakeSerializable(Of Inverter, InverterSpec)(_invs))
    End If
    If Not IsNullOrEmpty(_upss) Then
      into.AddObject(UPS_INFO_TAG, MakeSerializable(Of UninterruptiblePowerSupply, UPSSpec)(_upss))
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Only GUIDs are captured here. Until ResolveAllReferences runs, the maps, the option and
  ''' FixedItems keep whatever state the constructor gave them.
  ''' </summary>
  Public Overridable Function Deserialize(typeTag As Object, [from] As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
    ValidateLog(errLog)
    RaiseEvent Deserializing(Me, New DeserializeEventArgs([from], typeTag, forAppVersion, errLog))
    _resDat = New ResolveData() With {
      .BusID = ExtractGuid([from], BUS_ID_TAG, StringID),
      .OptionID = ExtractGuid([from], DES_OPT_ID_TAG, StringID),
      .DGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], DGEN_INFO_TAG, StringID, Nothing, ""),
      .NGGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], NGGEN_INFO_TAG, StringID, Nothing, ""),
      .PGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], PGEN_INFO_TAG, StringID, Nothing, ""),
      .SolarGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], SGEN_INFO_TAG, StringID, Nothing, ""),
      .WindGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], WGEN_INFO_TAG, StringID, Nothing, ""),
      .HydroGenInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], HGEN_INFO_TAG, StringID, Nothing, ""),
      .BatteryInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], BAT_INFO_TAG, StringID, Nothing, ""),
      .InverterInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], INV_INFO_TAG, StringID, Nothing, ""),
      .UPSInfo = DRANONO.UtilFuncs.ExtractIDDictionary(Of Guid)([from], UPS_INFO_TAG, StringID, Nothing, "")
    }
    Return errLog
  End Function

  ''' <summary>
  ''' The bus is looked up first in the microgrid's busses and then among the option buses. Then the
  ''' option is found by GUID, then each map is filled from items of the option or the bus and from
  ''' the global spec lists held by Driver.INSTANCE. A missing bus or a missing option throws.
  ''' _resDat is kept if any item entries remain unresolved.
  ''' </summary>
  Public Sub ResolveAllReferences(mgDesOpt As MicrogridDesignOption)
    If _resDat IsNot Nothing Then
      Dim resolvedBus As Bus = Nothing
      If Not mgDesOpt.Microgrid.Busses.TryGetItem(_resDat.BusID, resolvedBus) Then
        ' The fallback covers a bus that belongs to an option but is not yet in the microgrid's
        ' collection.
        For Each busOpt As BusDesignOption In mgDesOpt.BusOptions
          If busOpt.Bus IsNot Nothing AndAlso busOpt.Bus.GUID = _resDat.BusID Then
            resolvedBus = busOpt.Bus
            _resDat.BusID = Guid.Empty
            Exit For
          End If
        Next
      End If
      If resolvedBus Is Nothing Then
        Throw New ApplicationError("Unable to resolve reference to bus in bus design option realization " & StringID)
      End If
      _resDat.BusID = Guid.Empty
      ' The matched option's ID is cleared so IsFullyResolved can later see that it was found.
      For Each desOpt As BusDesignOption In mgDesOpt.BusOptions
        If desOpt.GUID = _resDat.OptionID Then
          _busOpt = desOpt
          _resDat.OptionID = Guid.Empty
          Exit For
        End If
      Next
      If _busOpt Is Nothing Then
        Throw New ApplicationError("Unable to resolve reference to bus design option in realization " & StringID)
      End If
      ' The option's item list is searched before the bus's (see ResolveInfo), and specs come from
      ' the global registry, so an item whose spec is not registered stays pending.
      ResolveInfo(Of Battery, BatterySpec)(_resDat.BatteryInfo, _bats, _busOpt.Batteries, resolvedBus.Batteries, Driver.INSTANCE.BatterySpecifications)
      ResolveInfo(Of UninterruptiblePowerSupply, UPSSpec)(_resDat.UPSInfo, _upss, _busOpt.UninterruptiblePowerSupplies, resolvedBus.UninterruptiblePowerSupplies, Driver.INSTANCE.UninterruptiblePowerSupplySpecifications)
      ResolveInfo(Of Inverter, InverterSpec)(_resDat.InverterInfo, _invs, _busOpt.Inverters, resolvedBus.Inverters, Driver.INSTANCE.InverterSpecifications)
      ResolveInfo(Of DieselGenerator, DieselGeneratorSpec)(_resDat.DGenInfo, _dGens, _busOpt.DieselGenerators, resolvedBus.DieselGenerators, Driver.INSTANCE.DieselGeneratorSpecifications)
      ResolveInfo(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(_resDat.NGGenInfo, _ngGens, _busOpt.NaturalGasGenerators, resolvedBus.NaturalGasGenerators, Driver.INSTANCE.NaturalGasGeneratorSpecifications)
      ResolveInfo(Of PropaneGenerator, PropaneGeneratorSpec)(_resDat.PGenInfo, _pGens, _busOpt.PropaneGenerators, resolvedBus.PropaneGenerators, Driver.INSTANCE.PropaneGeneratorSpecifications)
      ResolveInfo(Of SolarGenerator, SolarGeneratorSpec)(_resDat.SolarGenInfo, _sGens, _busOpt.SolarGenerators, resolvedBus.SolarGenerators, Driver.INSTANCE.SolarGeneratorSpecifications)
      ResolveInfo(Of WindGenerator, WindGeneratorSpec)(_resDat.WindGenInfo, _wGens, _busOpt.WindGenerators, resolvedBus.WindGenerators, Driver.INSTANCE.WindGeneratorSpecifications)
      ResolveInfo(Of HydroGenerator, HydroGeneratorSpec)(_resDat.HydroGenInfo, _hGens, _busOpt.HydroGenerators, resolvedBus.HydroGenerators, Driver.INSTANCE.HydroGeneratorSpecifications)
      ' The fixed pieces are always taken from the resolved option, replacing the EMPTY default
      ' given by the constructor.
      FixedItems = _busOpt.FixedParts
      ' IsFullyResolved also trims any empty GUID maps to Nothing as a side effect.
      If _resDat.IsFullyResolved Then
        _resDat = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' Moves each GUID pair whose item and spec both resolve from infoCol into myCol. For example,
  ''' with {A→s1, B→s2} where A and s1 resolve but B does not, myCol gains A and infoCol keeps only
  ''' B. Both arguments are ByRef, so property arguments such as _resDat.BatteryInfo are written
  ''' back when set to Nothing, and a newly created myCol lands in the field.
  ''' </summary>
  Protected Sub ResolveInfo(Of ItemT As IUniquelyIdentified, SpecT)(ByRef infoCol As System.Collections.Generic.IDictionary(Of Guid, Guid), ByRef myCol As Dictionary(Of ItemT, SpecT), masterItemList1 As IReadOnlyKeyedCollection(Of Guid, ItemT), masterItemList2 As IReadOnlyKeyedCollection(Of Guid, ItemT), masterSpecList As IReadOnlyKeyedCollection(Of Guid, SpecT))
    If infoCol IsNot Nothing Then
      If infoCol.Count = 0 Then
        infoCol = Nothing
        Return
      End If
      ' Resolved keys are collected and removed only after the loop, because removing entries from
      ' a dictionary while enumerating it throws.
      Dim resolved As New List(Of Guid)(infoCol.Count)
      For Each info As KeyValuePair(Of Guid, Guid) In infoCol
        Dim item As ItemT = Nothing
        ' The first list takes priority; the second is tried only when the first has no item with
        ' that GUID.
        If Not masterItemList1.TryGetItem(info.Key, item) Then
          masterItemList2.TryGetItem(info.Key, item)
        End If
        If item IsNot Nothing Then
          Dim spec As SpecT = Nothing
          If masterSpecList.TryGetItem(info.Value, spec) Then
            If myCol Is Nothing Then
              ' The map is created lazily, sized to the pending count, as a UIDDictionary like the
              ' maps created elsewhere.
              myCol = New UIDDictionary(Of ItemT, SpecT)(infoCol.Count)
            End If
            myCol.Add(item, spec)
            resolved.Add(info.Key)
          End If
        End If
      Next
      For Each id As Guid In resolved
        infoCol.Remove(id)
      Next
      If infoCol.Count = 0 Then
        infoCol = Nothing
      End If
    End If
  End Sub

  Protected Function MakeSerializable(Of T As IUniquelyIdentified)(data As IEnumerable(Of T)) As System.Collections.Generic.List(Of Guid)
    ' The meaning of the Boolean flag is left to ExtractUIDs.
    Return ExtractUIDs(data, True)
  End Function

  ''' <summary>
  ''' Converts item→spec pairs into item GUID→spec GUID. A Nothing spec is stored as an empty GUID,
  ''' and Nothing data gives Nothing. Two keys with the same GUID would make result.Add throw.
  ''' </summary>
  Protected Function MakeSerializable(Of T As IUniquelyIdentified, SpecT As IUniquelyIdentified)(data As IEnumerable(Of KeyValuePair(Of T, SpecT))) As Dictionary(Of Guid, Guid)
    If data Is Nothing Then
      Return Nothing
    End If
    ' Count() enumerates the data once just to size the result.
    Dim result As New Dictionary(Of Guid, Guid)(data.Count())
    For Each kvp As KeyValuePair(Of T, SpecT) In data
      Dim specID As Guid = If(kvp.Value Is Nothing, Guid.Empty, kvp.Value.GUID)
      result.Add(kvp.Key.GUID, specID)
    Next
    Return result
  End Function

  ''' <summary>
  ''' No pending-reference check is made here; the log is only ensured and returned.
  ''' </summary>
  Public Overridable Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Return errLog
  End Function

#End Region ' Serialization

#Region " Helpers "

  ''' <summary>
  ''' Writes one line per entry in the form "name -&gt; spec". The header and an extra indent are
  ''' added when there are several entries or writeSingularHeaders is set. Names use the StringID
  ''' for several entries and the type-and-ID string for a single one, with each word capitalised.
  ''' </summary>
  Private Shared Sub WriteGeneratorText(Of GenT As IEntity, SpecT As Specification)(gens As IReadOnlyDictionary(Of GenT, SpecT), outTxt As StringBuilder, genDesc As String, tabs As String, Optional addNewline As Boolean = True, Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True)
    If Not IsNullOrEmpty(gens) Then
      ' tabs is a local copy, so the extra indent affects only the lines of this section.
      If gens.Count > 1 OrElse writeSingularHeaders Then
        outTxt.Append(tabs).Append(genDesc).Append(HTML.Newline(inHTML, 1))
        tabs &= HTML.Tab(inHTML, 1)
      End If
      Dim multiple As Boolean = gens.Count > 1
      For Each kvp As KeyValuePair(Of GenT, SpecT) In gens
        Dim itemName As String = EachWordUpper(If(multiple, kvp.Key.StringID, kvp.Key.GetTypeAndIDString()))
        outTxt.Append(tabs).Append(itemName).Append(" -> ").Append(kvp.Value.ToString()).Append(HTML.Newline(inHTML, 1))
      Next
      If addNewline Then
        outTxt.Append(HTML.Newline(inHTML, 1))
      End If
    End If
  End Sub

  Private Shared Function TotalGeneration(Of GenT As Generator(Of SpecT), SpecT As GeneratorSpec)(myGens As Dictionary(Of GenT, SpecT), fixedExtract As Func(Of IDictionary(Of GenT, SpecT))) As Double
    ' fixedExtract is called only once, when the total is computed. Its result is dereferenced
    ' directly, so it must not be Nothing.
    Dim fixedGens As IDictionary(Of GenT, SpecT) = fixedExtract()
    Dim fixedTotal As Double = fixedGens.Sum(Function(wg) wg.Value.Capacity)
    If myGens Is Nothing Then
      Return fixedTotal
    End If
    ' Capacities of the fixed entries and of every variable entry are added, whatever kind of spec
    ' each carries.
    Return fixedTotal + myGens.Sum(Function(wg) wg.Value.Capacity)
  End Function

  ''' <summary>
  ''' The total is accumulated into the caller's variable through ByRef, so each call adds to the
  ''' running sum; a Nothing map leaves it unchanged.
  ''' </summary>
  Private Shared Sub AddVolume(Of SpecT As Specification, T As ISpecified(Of SpecT))(col As IReadOnlyDictionary(Of T, SpecT), ByRef volume As Double)
    If col IsNot Nothing Then
      volume += col.Sum(Function(kvp) kvp.Value.Volume)
    End If
  End Sub

  Private Shared Sub AddWeight(Of SpecT As Specification, T As ISpecified(Of SpecT))(col As IReadOnlyDictionary(Of T, SpecT), ByRef weight As Double)
    If col IsNot Nothing Then
      weight += col.Sum(Function(kvp) kvp.Value.Weight)
    End If
  End Sub

  ''' <summary>
  ''' The items' own Specifications collections are changed in place. Clear comes before Add so each
  ''' kept item ends with exactly the chosen spec, and any other holder of the same item object sees
  ''' the change too.
  ''' </summary>
  Private Shared Sub Install(Of ItemT As ISpecified(Of SpecT), SpecT As Specification)(fullCol As IReadOnlyDictionary(Of ItemT, SpecT), intoCol As ICollection(Of ItemT))
    If fullCol IsNot Nothing Then
      For Each kvp As KeyValuePair(Of ItemT, SpecT) In fullCol
        If kvp.Value.IsNull Then
          intoCol.Remove(kvp.Key)
        Else
          Dim specs As IKeyedCollectionWithUndo(Of Guid, SpecT) = kvp.Key.Specifications
          specs.Clear()
          specs.Add(kvp.Value)
          intoCol.Add(kvp.Key)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Same policy as the overload above, but the add and remove actions are supplied by the caller,
  ''' so the target object owns how items are stored.
  ''' </summary>
  Private Shared Sub Install(Of ItemT, SpecT As Specification)(fullCol As IReadOnlyDictionary(Of ItemT, SpecT), addMeth As Action(Of ItemT, SpecT), removeMeth As Action(Of ItemT))
    If fullCol IsNot Nothing Then
      For Each kvp As KeyValuePair(Of ItemT, SpecT) In fullCol
        If kvp.Value.IsNull Then
          removeMeth(kvp.Key)
        Else
          addMeth(kvp.Key, kvp.Value)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' There are four cases. Both sources empty gives the shared empty set. nonNullOnly builds a
  ''' filtered list. Only one non-empty source gives its live Keys view. Otherwise a concatenated
  ''' list is returned. For example, with variable {g1→null, g2→s} and fixed {g3→s3}, nonNullOnly
  ''' gives [g2, g3] and the full list is [g1, g2, g3]. An item present in both sources appears
  ''' twice.
  ''' </summary>
  Private Shared Function GetItems(Of ItemT, SpecT As Specification)(dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT), nonNullOnly As Boolean, emptySet As IReadOnlyCollection(Of ItemT)) As IReadOnlyCollection(Of ItemT)
    If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then
      Return emptySet
    ElseIf nonNullOnly Then
      ' Each source is null-checked separately, because one can be Nothing while the other is
      ' non-empty.
      Dim capacity As Integer = If(dict Is Nothing, 0, dict.Count) + If(fixedSet Is Nothing, 0, fixedSet.Count)
      Dim nonNullItems As New List(Of ItemT)(capacity)
      If dict IsNot Nothing Then
        For Each kvp As KeyValuePair(Of ItemT, SpecT) In dict
          If Not kvp.Value.IsNull Then
            nonNullItems.Add(kvp.Key)
          End If
        Next
      End If
      If fixedSet IsNot Nothing Then
        For Each kvp As KeyValuePair(Of ItemT, SpecT) In fixedSet
          If Not kvp.Value.IsNull Then
            nonNullItems.Add(kvp.Key)
          End If
        Next
      End If
      Return nonNullItems
    ElseIf IsNullOrEmpty(dict) Then
      Return fixedSet.Keys
    ElseIf IsNullOrEmpty(fixedSet) Then
      Return dict.Keys
    Else
      Dim allItems As New List(Of ItemT)(dict.Keys)
      allItems.AddRange(fixedSet.Keys)
      Return allItems
    End If
  End Function

  Private Shared Function GetSelections(Of ItemT As IUniquelyIdentified, SpecT As Specification)(dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT), emptySet As IReadOnlyDictionary(Of ItemT, SpecT)) As IReadOnlyDictionary(Of ItemT, SpecT)
    ' When only one source has entries it is returned directly rather than copied. Only when both
    ' have entries is a new UIDDictionary built from the variable map, with the fixed entries
    ' copied into it.
    If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then
      Return emptySet
    ElseIf IsNullOrEmpty(dict) Then
      Return fixedSet
    ElseIf IsNullOrEmpty(fixedSet) Then
      Return dict
    Else
      Return Common.Collections.UtilFuncs.CopyTo(fixedSet, New UIDDictionary(Of ItemT, SpecT)(dict))
    End If
  End Function

  ''' <summary>
  ''' Returns the item itself when it already belongs to forBus. Otherwise it clones through the
  ''' IBusEntity interface for that bus and resolves the clone's references before returning it.
  ''' </summary>
  Private Shared Function CloneIf(Of T As {IBusEntity, Entity})(item As T, forBus As Bus, Optional copyUID As Boolean = True) As T
    If forBus Is item.Bus Then
      Return item
    End If
    Dim copy As T = DirectCast(DirectCast(item, IBusEntity).Clone(forBus, copyUID), T)
    copy.ResolveAllReferences()
    Return copy
  End Function

  ''' <summary>
  ''' The list is created lazily, with a default capacity of 5, and written back to the caller's
  ''' field through ByRef.
  ''' </summary>
  Private Shared Function ValidateList(Of T)(ByRef l As List(Of T), Optional initCap As Integer = 5) As List(Of T)
    If l Is Nothing Then
      l = New List(Of T)(initCap)
    End If
    Return l
  End Function

  ''' <summary>
  ''' The map is created lazily as a UIDDictionary and written back to the caller's field through
  ''' ByRef, so the field stays Nothing until the first Add.
  ''' </summary>
  Private Shared Function ValidateMap(Of KeyT As IUniquelyIdentified, ValT)(ByRef d As Dictionary(Of KeyT, ValT), Optional initCap As Integer = 5) As Dictionary(Of KeyT, ValT)
    If d Is Nothing Then
      d = New UIDDictionary(Of KeyT, ValT)(initCap)
    End If
    Return d
  End Function

#End Region ' Helpers

#Region " Construction "

  ''' <summary>
  ''' There is no option, the fixed pieces are empty and the name is empty; ResolveAllReferences is
  ''' what fills in the option later.
  ''' </summary>
  Public Sub New()
    Me.New(Nothing, BusDesignOption.FixedPieces.EMPTY, String.Empty)
  End Sub

  Public Sub New(forOpt As BusDesignOption, Optional name As String = "")
    Me.New(forOpt, BusDesignOption.FixedPieces.EMPTY, name)
  End Sub

  ''' <summary>
  ''' All the other constructors that take an option end here. The option and fixed pieces are
  ''' stored as given, with no check that they belong together.
  ''' </summary>
  Public Sub New(forOpt As BusDesignOption, fixedParts As BusDesignOption.FixedPieces, Optional name As String = "")
    MyBase.New(name)
    FixedItems = fixedParts
    _busOpt = forOpt
  End Sub

  Public Sub New(copy As BusDesignOptionRealization, Optional copyUID As Boolean = True)
    Me.New(copy, copy._busOpt, copyUID)
  End Sub

  ''' <summary>
  ''' Each non-null map is copied into a new UIDDictionary, so adding to the copy does not affect
  ''' the source. The items, the specs and FixedItems are the same objects, and _resDat is not
  ''' carried over.
  ''' </summary>
  Public Sub New(copy As BusDesignOptionRealization, forOpt As BusDesignOption, Optional copyUID As Boolean = True)
    MyBase.New(copy, copyUID)
    _busOpt = forOpt
    If copy._dGens IsNot Nothing Then
      _dGens = New UIDDictionary(Of DieselGenerator, DieselGeneratorSpec)(copy._dGens)
    End If
    If copy._pGens IsNot Nothing Then
      _pGens = New UIDDictionary(Of PropaneGenerator, PropaneGeneratorSpec)(copy._pGens)
    End If
    If copy._wGens IsNot Nothing Then
      _wGens = New UIDDictionary(Of WindGenerator, WindGeneratorSpec)(copy._wGens)
    End If
    If copy._hGens IsNot Nothing Then
      _hGens = New UIDDictionary(Of HydroGenerator, HydroGeneratorSpec)(copy._hGens)
    End If
    If copy._sGens IsNot Nothing Then
      _sGens = New UIDDictionary(Of SolarGenerator, SolarGeneratorSpec)(copy._sGens)
    End If
    If copy._ngGens IsNot Nothing Then
      _ngGens = New UIDDictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(copy._ngGens)
    End If
    If copy._bats IsNot Nothing Then
      _bats = New UIDDictionary(Of Battery, BatterySpec)(copy._bats)
    End If
    If copy._invs IsNot Nothing Then
      _invs = New UIDDictionary(Of Inverter, InverterSpec)(copy._invs)
    End If
    If copy._upss IsNot Nothing Then
      _upss = New UIDDictionary(Of UninterruptiblePowerSupply, UPSSpec)(copy._upss)
    End If
    FixedItems = copy.FixedItems
  End Sub

#End Region ' Construction

  ''' <summary>
  ''' Holds the GUID references read by Deserialize. Each Info map goes from item GUID to spec GUID,
  ''' and entries are removed as ResolveInfo resolves them.
  ''' </summary>
  Protected Class ResolveData

    Public Property OptionID As Guid
    Public Property BusID As Guid
    Public Property DGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property NGGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property PGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property SolarGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property WindGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property HydroGenInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property BatteryInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property InverterInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)
    Public Property UPSInfo As System.Collections.Generic.IDictionary(Of Guid, Guid)

    ''' <summary>
    ''' Reading this property mutates the object, because ReduceAllCollections sets empty maps to
    ''' Nothing before both IDs are tested against the empty GUID.
    ''' </summary>
    Public ReadOnly Property IsFullyResolved As Boolean
      Get
        Return ReduceAllCollections() AndAlso OptionID = Guid.Empty AndAlso BusID = Guid.Empty
      End Get
    End Property

    ''' <summary>
    ''' Returns True only when every item map is Nothing after empty ones have been dropped; it does
    ''' not look at OptionID or BusID.
    ''' </summary>
    Public Function ReduceAllCollections() As Boolean
      If DGenInfo IsNot Nothing AndAlso DGenInfo.Count = 0 Then DGenInfo = Nothing
      If NGGenInfo IsNot Nothing AndAlso NGGenInfo.Count = 0 Then NGGenInfo = Nothing
      If PGenInfo IsNot Nothing AndAlso PGenInfo.Count = 0 Then PGenInfo = Nothing
      If SolarGenInfo IsNot Nothing AndAlso SolarGenInfo.Count = 0 Then SolarGenInfo = Nothing
      If WindGenInfo IsNot Nothing AndAlso WindGenInfo.Count = 0 Then WindGenInfo = Nothing
      If HydroGenInfo IsNot Nothing AndAlso HydroGenInfo.Count = 0 Then HydroGenInfo = Nothing
      If BatteryInfo IsNot Nothing AndAlso BatteryInfo.Count = 0 Then BatteryInfo = Nothing
      If InverterInfo IsNot Nothing AndAlso InverterInfo.Count = 0 Then InverterInfo = Nothing
      If UPSInfo IsNot Nothing AndAlso UPSInfo.Count = 0 Then UPSInfo = Nothing
      Return DGenInfo Is Nothing AndAlso NGGenInfo Is Nothing AndAlso PGenInfo Is Nothing AndAlso
             SolarGenInfo Is Nothing AndAlso WindGenInfo Is Nothing AndAlso HydroGenInfo Is Nothing AndAlso
             BatteryInfo Is Nothing AndAlso InverterInfo Is Nothing AndAlso UPSInfo Is Nothing
    End Function

  End Class

End Class
