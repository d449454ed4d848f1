Option Strict On
Option Explicit On
Option Infer On

Imports MDT.BusDesignOption

Imports Logging = Common.Logging
Imports Util = Common.Util
Imports Distributions = Common.Numerics.Distributions
Imports Numerics = Common.Numerics
Imports Collections = Common.Collections
Imports Undoing = Common.Undoing
Imports Tuple = Common.Tuples.UtilFuncs

Imports DT = TMO.Time.DateTime
Imports TimeSpan = TMO.Time.TimeSpan
Imports Interval = TMO.Time.Interval

<Common.Util.TypeName("bus design option")>
Partial Public Class BusDesignOption
  Inherits BusEntity

#Region "Events"

  ''' <summary>
  ''' This event's arguments are UndoPackEventArgs rather than one of the per-list argument types
  ''' used below, so its handlers have a different signature from every list event in this class.
  ''' </summary>
  Public Event PreviousRealizationsInvalidated As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.UndoPackEventArgs)

#Region "Load Sections"
  ''' <summary>
  ''' Load sections follow the same four-step add sequence that the generator regions document:
  ''' Adding, then AfterAdding, then either Added or AddLoadSectionCanceled. Items are typed as
  ''' the ILoadSection interface, so handlers receive any implementation of it, not one concrete
  ''' class.
  ''' </summary>
  Public Event AddingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of ILoadSection))
  ''' <summary>
  ''' This event has the same delegate type as AddingLoadSection, so one handler method can be
  ''' attached to both stages.
  ''' </summary>
  Public Event AfterAddingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of ILoadSection))
  ''' <summary>
  ''' Only this event in the add sequence uses ModifiedListWithUndoEventArgs, so subscribers that
  ''' need the undo record for an add must listen here and not on the earlier stages.
  ''' </summary>
  Public Event AddedLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of ILoadSection))
  ''' <summary>
  ''' Cancellation is reported through its own arguments type, separate from the arguments of the
  ''' stage that was canceled.
  ''' </summary>
  Public Event AddLoadSectionCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of ILoadSection))

  ''' <summary>
  ''' Removal mirrors the add sequence: Removing, then AfterRemoving, then either Removed or
  ''' RemoveLoadSectionCanceled.
  ''' </summary>
  Public Event RemovingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of ILoadSection))
  ''' <summary>
  ''' This event shares its delegate type with RemovingLoadSection, so a single handler can serve
  ''' both stages.
  ''' </summary>
  Public Event AfterRemovingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of ILoadSection))
  ''' <summary>
  ''' As with adds, only the completed-removal event carries undo arguments.
  ''' </summary>
  Public Event RemovedLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of ILoadSection))
  Public Event RemoveLoadSectionCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of ILoadSection))

  ''' <summary>
  ''' Move events take their argument types from Common.Databinding, not Common.Events like the
  ''' add and remove events above. A move handler therefore cannot be reused for add or remove
  ''' with a matching signature.
  ''' </summary>
  Public Event MovingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of ILoadSection))
  ''' <summary>
  ''' Moving and AfterMoving share the MovingListItemEventArgs delegate type, so one handler can
  ''' cover both stages.
  ''' </summary>
  Public Event AfterMovingLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of ILoadSection))
  ''' <summary>
  ''' Of the four move events, only Moved carries undo arguments, which matches Added and Removed.
  ''' </summary>
  Public Event MovedLoadSection As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of ILoadSection))
  ''' <summary>
  ''' A canceled move is reported with its own arguments type, separate from the Moving arguments.
  ''' </summary>
  Public Event MoveLoadSectionCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of ILoadSection))
#End Region 'Load Sections

#Region "Diesel Generators"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddDieselGenerator">AddDieselGenerator</see></remarks>
  Public Event AddingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddDieselGenerator">AddDieselGenerator</see></remarks>
  Public Event AfterAddingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddDieselGenerator">AddDieselGenerator</see></remarks>
  Public Event AddedDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingDieselGenerator">AddingDieselGenerator</see> 
  ''' or in <see cref="AfterAddingDieselGenerator">AfterAddingDieselGenerator</see></remarks>
  Public Event AddDieselGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveDieselGenerator">RemoveDieselGenerator</see></remarks>
  Public Event RemovingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveDieselGenerator">RemoveDieselGenerator</see></remarks>
  Public Event AfterRemovingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveDieselGenerator">RemoveDieselGenerator</see></remarks>
  Public Event RemovedDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingDieselGenerator">RemovingDieselGenerator</see> 
  ''' or in <see cref="AfterRemovingDieselGenerator">AfterRemovingDieselGenerator</see></remarks>
  Public Event RemoveDieselGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of DieselGenerator))

  ''' <summary>
  ''' Diesel generator moves follow the load section pattern: Moving, then AfterMoving, then
  ''' either Moved or MoveDieselGeneratorCanceled. Unlike the add and remove events above them,
  ''' these have no doc comments.
  ''' </summary>
  Public Event MovingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of DieselGenerator))
  ''' <summary>
  ''' This event has the same delegate type as MovingDieselGenerator.
  ''' </summary>
  Public Event AfterMovingDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of DieselGenerator))
  ''' <summary>
  ''' This is the only diesel move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedDieselGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of DieselGenerator))
  Public Event MoveDieselGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of DieselGenerator))
#End Region 'Diesel Generators

#Region "Natural Gas Generator"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddNaturalGasGenerator">AddNaturalGasGenerator</see></remarks>
  Public Event AddingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddNaturalGasGenerator">AddNaturalGasGenerator</see></remarks>
  Public Event AfterAddingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddNaturalGasGenerator">AddNaturalGasGenerator</see></remarks>
  Public Event AddedNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingNaturalGasGenerator">AddingNaturalGasGenerator</see> 
  ''' or in <see cref="AfterAddingNaturalGasGenerator">AfterAddingNaturalGasGenerator</see></remarks>
  Public Event AddNaturalGasGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveNaturalGasGenerator">RemoveNaturalGasGenerator</see></remarks>
  Public Event RemovingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveNaturalGasGenerator">RemoveNaturalGasGenerator</see></remarks>
  Public Event AfterRemovingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveNaturalGasGenerator">RemoveNaturalGasGenerator</see></remarks>
  Public Event RemovedNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingNaturalGasGenerator">RemovingNaturalGasGenerator</see> 
  ''' or in <see cref="AfterRemovingNaturalGasGenerator">AfterRemovingNaturalGasGenerator</see></remarks>
  Public Event RemoveNaturalGasGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of NaturalGasGenerator))

  ''' <summary>
  ''' Natural gas generator moves use the same four-stage order and Databinding argument types as
  ''' the other move events.
  ''' </summary>
  Public Event MovingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of NaturalGasGenerator))
  Public Event AfterMovingNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of NaturalGasGenerator))
  ''' <summary>
  ''' The undo-carrying move event for natural gas generators. The earlier stages use
  ''' MovingListItemEventArgs, which has no undo information.
  ''' </summary>
  Public Event MovedNaturalGasGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of NaturalGasGenerator))
  Public Event MoveNaturalGasGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of NaturalGasGenerator))
#End Region 'Natural Gas Generator

#Region "Propane Generator"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddPropaneGenerator">AddPropaneGenerator</see></remarks>
  Public Event AddingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddPropaneGenerator">AddPropaneGenerator</see></remarks>
  Public Event AfterAddingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddPropaneGenerator">AddPropaneGenerator</see></remarks>
  Public Event AddedPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingPropaneGenerator">AddingPropaneGenerator</see> 
  ''' or in <see cref="AfterAddingPropaneGenerator">AfterAddingPropaneGenerator</see></remarks>
  Public Event AddPropaneGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemovePropaneGenerator">RemovePropaneGenerator</see></remarks>
  Public Event RemovingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemovePropaneGenerator">RemovePropaneGenerator</see></remarks>
  Public Event AfterRemovingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemovePropaneGenerator">RemovePropaneGenerator</see></remarks>
  Public Event RemovedPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingPropaneGenerator">RemovingPropaneGenerator</see> 
  ''' or in <see cref="AfterRemovingPropaneGenerator">AfterRemovingPropaneGenerator</see></remarks>
  Public Event RemovePropaneGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of PropaneGenerator))

  ''' <summary>
  ''' Propane generator moves use the same four-stage order, and Moving and AfterMoving share one
  ''' delegate type.
  ''' </summary>
  Public Event MovingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of PropaneGenerator))
  Public Event AfterMovingPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of PropaneGenerator))
  ''' <summary>
  ''' This is the only propane move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedPropaneGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of PropaneGenerator))
  Public Event MovePropaneGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of PropaneGenerator))
#End Region 'Propane Generator

#Region "Wind Generator"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddWindGenerator">AddWindGenerator</see></remarks>
  Public Event AddingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddWindGenerator">AddWindGenerator</see></remarks>
  Public Event AfterAddingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddWindGenerator">AddWindGenerator</see></remarks>
  Public Event AddedWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingWindGenerator">AddingWindGenerator</see> 
  ''' or in <see cref="AfterAddingWindGenerator">AfterAddingWindGenerator</see></remarks>
  Public Event AddWindGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveWindGenerator">RemoveWindGenerator</see></remarks>
  Public Event RemovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveWindGenerator">RemoveWindGenerator</see></remarks>
  Public Event AfterRemovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveWindGenerator">RemoveWindGenerator</see></remarks>
  Public Event RemovedWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingWindGenerator">RemovingWindGenerator</see> 
  ''' or in <see cref="AfterRemovingWindGenerator">AfterRemovingWindGenerator</see></remarks>
  Public Event RemoveWindGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of WindGenerator))

  ''' <summary>
  ''' Wind generator moves use the same four-stage order, and Moving and AfterMoving share one
  ''' delegate type.
  ''' </summary>
  Public Event MovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of WindGenerator))
  Public Event AfterMovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of WindGenerator))
  ''' <summary>
  ''' This is the only wind move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedWindGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of WindGenerator))
  Public Event MoveWindGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of WindGenerator))
#End Region 'Wind Generator

#Region "Hydro Generator"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddHydroGenerator">AddHydroGenerator</see></remarks>
  Public Event AddingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddHydroGenerator">AddHydroGenerator</see></remarks>
  Public Event AfterAddingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddHydroGenerator">AddHydroGenerator</see></remarks>
  Public Event AddedHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingHydroGenerator">AddingHydroGenerator</see> 
  ''' or in <see cref="AfterAddingHydroGenerator">AfterAddingHydroGenerator</see></remarks>
  Public Event AddHydroGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveHydroGenerator">RemoveHydroGenerator</see></remarks>
  Public Event RemovingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveHydroGenerator">RemoveHydroGenerator</see></remarks>
  Public Event AfterRemovingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveHydroGenerator">RemoveHydroGenerator</see></remarks>
  Public Event RemovedHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingHydroGenerator">RemovingHydroGenerator</see> 
  ''' or in <see cref="AfterRemovingHydroGenerator">AfterRemovingHydroGenerator</see></remarks>
  Public Event RemoveHydroGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of HydroGenerator))

  ''' <summary>
  ''' Hydro generator moves use the same four-stage order, and Moving and AfterMoving share one
  ''' delegate type.
  ''' </summary>
  Public Event MovingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of HydroGenerator))
  Public Event AfterMovingHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of HydroGenerator))
  ''' <summary>
  ''' This is the only hydro move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedHydroGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of HydroGenerator))
  Public Event MoveHydroGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of HydroGenerator))
#End Region 'Hydro Generator

#Region "Solar Generator"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddSolarGenerator">AddSolarGenerator</see></remarks>
  Public Event AddingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of SolarGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddSolarGenerator">AddSolarGenerator</see></remarks>
  Public Event AfterAddingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of SolarGenerator))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddSolarGenerator">AddSolarGenerator</see></remarks>
  Public Event AddedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of SolarGenerator))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingSolarGenerator">AddingSolarGenerator</see> 
  ''' or in <see cref="AfterAddingSolarGenerator">AfterAddingSolarGenerator</see></remarks>
  Public Event AddSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of SolarGenerator))

#End Region 'Solar Generator

#Region "Battery"

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveBattery">RemoveBattery</see></remarks>
  Public Event AfterRemovingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of Battery))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveBattery">RemoveBattery</see></remarks>
  Public Event RemovedBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of Battery))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingBattery">RemovingBattery</see> 
  ''' or in <see cref="AfterRemovingBattery">AfterRemovingBattery</see></remarks>
  Public Event RemoveBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of Battery))

  ''' <summary>
  ''' Battery moves use the same four-stage order, and Moving and AfterMoving share one delegate
  ''' type.
  ''' </summary>
  Public Event MovingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of Battery))
  Public Event AfterMovingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of Battery))
  ''' <summary>
  ''' This is the only battery move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of Battery))
  Public Event MoveBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of Battery))
#End Region 'Battery

#Region "Inverter"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddInverter">AddInverter</see></remarks>
  Public Event AddingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddInverter">AddInverter</see></remarks>
  Public Event AfterAddingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddInverter">AddInverter</see></remarks>
  Public Event AddedInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingInverter">AddingInverter</see> 
  ''' or in <see cref="AfterAddingInverter">AfterAddingInverter</see></remarks>
  Public Event AddInverterCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveInverter">RemoveInverter</see></remarks>
  Public Event RemovingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveInverter">RemoveInverter</see></remarks>
  Public Event AfterRemovingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveInverter">RemoveInverter</see></remarks>
  Public Event RemovedInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of Inverter))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingInverter">RemovingInverter</see> 
  ''' or in <see cref="AfterRemovingInverter">AfterRemovingInverter</see></remarks>
  Public Event RemoveInverterCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of Inverter))

  ''' <summary>
  ''' Inverter moves use the same four-stage order, and Moving and AfterMoving share one delegate
  ''' type.
  ''' </summary>
  Public Event MovingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of Inverter))
  Public Event AfterMovingInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of Inverter))
  ''' <summary>
  ''' This is the only inverter move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedInverter As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of Inverter))
  Public Event MoveInverterCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of Inverter))
#End Region 'Inverter

#Region "UninterruptiblePowerSupply"
  ''' <summary>
  ''' Trigger that a new Item is about to be added to the OwningList List
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddUninterruptiblePowerSupply">AddUninterruptiblePowerSupply</see></remarks>
  Public Event AddingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddUninterruptiblePowerSupply">AddUninterruptiblePowerSupply</see></remarks>
  Public Event AfterAddingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that a new Item has been added to the list
  ''' </summary>
  ''' <remarks>Triggered in <see cref="AddUninterruptiblePowerSupply">AddUninterruptiblePowerSupply</see></remarks>
  Public Event AddedUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that the Add has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="AddingUninterruptiblePowerSupply">AddingUninterruptiblePowerSupply</see> 
  ''' or in <see cref="AfterAddingUninterruptiblePowerSupply">AfterAddingUninterruptiblePowerSupply</see></remarks>
  Public Event AddUninterruptiblePowerSupplyCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that an Item is about to be removed from the list Items
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveUninterruptiblePowerSupply">RemoveUninterruptiblePowerSupply</see></remarks>
  Public Event RemovingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveUninterruptiblePowerSupply">RemoveUninterruptiblePowerSupply</see></remarks>
  Public Event AfterRemovingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyingListEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that an Item has been removed from the list 
  ''' </summary>
  ''' <remarks>Triggered in <see cref="RemoveUninterruptiblePowerSupply">RemoveUninterruptiblePowerSupply</see></remarks>
  Public Event RemovedUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' Trigger that the Remove has been Canceled by a subscriber to the Event
  ''' </summary>
  ''' <remarks>The Cancel could have been done in <see cref="RemovingUninterruptiblePowerSupply">RemovingUninterruptiblePowerSupply</see> 
  ''' or in <see cref="AfterRemovingUninterruptiblePowerSupply">AfterRemovingUninterruptiblePowerSupply</see></remarks>
  Public Event RemoveUninterruptiblePowerSupplyCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Events.ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply))

  ''' <summary>
  ''' UPS moves use the same four-stage order, and Moving and AfterMoving share one delegate type.
  ''' This region's closing directive has no trailing label, unlike the others.
  ''' </summary>
  Public Event MovingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of UninterruptiblePowerSupply))
  Public Event AfterMovingUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovingListItemEventArgs(Of UninterruptiblePowerSupply))
  ''' <summary>
  ''' This is the only UPS move event whose arguments carry undo information.
  ''' </summary>
  Public Event MovedUninterruptiblePowerSupply As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of UninterruptiblePowerSupply))
  Public Event MoveUninterruptiblePowerSupplyCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of UninterruptiblePowerSupply))
#End Region

#End Region 'Events


#Region "Fields"

#End Region 'Fields

#Region "Realization Management"

#Region "Fixed System State"

#Region "Battery Charge Times"
  ''' <summary>
  ''' The type is the nested BusDesignOption.FixedPieces, written out in full even though the file
  ''' imports MDT.BusDesignOption. It also has no initializer and starts as Nothing.
  ''' </summary>
  Private _fixedPieces As BusDesignOption.FixedPieces

#End Region 'Battery Charge Times

#End Region 'Fixed System State

#End Region 'Realization Management

End Class
