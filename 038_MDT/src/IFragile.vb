Imports Common.Events
Imports Common.Units
Imports Common.Units.Conversion
Imports Common.Units.Managed
Imports Common.Collections
Imports Common.Databinding
Imports Common.Undoing
Imports Microsoft.VisualBasic.CompilerServices
Imports Common.Logging
Imports Common.Extensions
Imports Common.Exceptions
Imports Common.Identified

''' <summary>
''' Provides the interface by which an object is fragile.
''' </summary>
Public Interface IFragile
    Inherits IStringAndUniquelyIdentified

#Region " EVENTS "

#Region " FRAGILITY CURVE ADD EVENTS "

    ' === FRAGILITY CURVE ADD EVENTS ===
    ' fired before, during, after, and subsequent to 
    ' a fragility curve can be added to this earthquake fragility specification.
    Event AddingFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    ''' <summary>
    ''' The events carry a Hazard key with a FragilityCurve value, the same pairing used by the
    ''' FragilityCurves dictionary. Only AddedFragilityCurve carries undo information.
    ''' </summary>
    Event AfterAddingFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    Event AddedFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
    Event AddFragilityCurveCanceled As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve))

    ' === FRAGILITY CURVE REMOVE EVENTS ===
    ' fired before, during, after, and subsequent to 
    ' a fragility curve is removed from the earthquake fragility specification.
    Event RemovingFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    ''' <summary>
    ''' Removal mirrors the add events with the same Hazard and FragilityCurve payload.
    ''' </summary>
    Event AfterRemovingFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    Event RemovedFragilityCurve As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
    Event RemoveFragilityCurveCanceled As Common.Events.UtilFuncs.EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve))

#End Region

#End Region

#Region " METHODS "

    ' === CheckFragilityCurves ===
    ' checks that the fragility curves offered are of the same type of this
    ' ground motion's SPECIFICATION_TYPE; callable at the START of simulation.
    Function CheckFragilityCurve(fc As FragilityCurve, Optional errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Reverse of the indexer below: given a curve, it finds the hazard that curve is held
    ''' under.
    ''' </summary>
    Function FindHazard(ofFC As FragilityCurve) As Hazard

#Region " DICTIONARY OVERLOADS - NO LISTS "

    ''' <summary>
    ''' Because this is a dictionary keyed by Hazard, each hazard holds at most one
    ''' FragilityCurve.
    ''' </summary>
    ReadOnly Property FragilityCurves As Common.Databinding.IDictionaryWithUndo(Of Hazard, FragilityCurve)

    ''' <summary>
    ''' Gets a particular fragllity curve associated with this earthquake based upon
    ''' the hazard against which it is to be assessed.
    ''' </summary>
    Default Property FragilityCurve(haz As Hazard) As FragilityCurve

    ''' <summary>
    ''' Allows setting of the fragility curve internally but subject to an undo pack.
    ''' </summary>
    Default WriteOnly Property FragilityCurve(haz As Hazard, undos As IUndoPack) As FragilityCurve

#End Region

    ''' <summary>
    ''' Loads the properties for this element.
    ''' </summary>
    Sub LoadFragilePropertyEntries(pe As PropertyEntry)

#End Region

End Interface
