Imports MDT.ModelException.Entities
Imports Common.Databinding
Imports Common.DatabaseIO
Imports Common.DataManagement
Imports Common.Events
Imports Common.Logging
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.ConvertValue
Imports MDTBus = MDT.Bus
Imports MDTLine = MDT.Line
Imports MDTSwitch = MDT.Switch

Imports jt = Common.Util.ConvertValue.JsonTools

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

    ''' <summary>
    ''' These use ISiteEntity, not Microgrid, as the sender type because an event that implements an
    ''' interface event must have exactly the delegate type the interface declares.
    ''' </summary>
    Public Event ChangingSite As UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    Public Event AfterChangingSite As UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    Public Event ChangedSite As UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    Public Event ChangeSiteCanceled As UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled
    ''' <summary>
    ''' Because of WithEvents, assigning a new list to any of these fields moves the Handles
    ''' bindings from the old list to the new one. Handlers stay attached only to the list the field
    ''' currently holds.
    ''' </summary>
    Private WithEvents myLines As UIDObservableKeyedBindingListWithUndo(Of MDTLine)
    Private WithEvents myNodes As UIDObservableKeyedBindingListWithUndo(Of Node)
    Private WithEvents myBusses As UIDObservableKeyedBindingListWithUndo(Of MDTBus)
    Private WithEvents mySwitches As UIDObservableKeyedBindingListWithUndo(Of MDTSwitch)
    Private WithEvents myTransformers As UIDObservableKeyedBindingListWithUndo(Of Transformer)
    Private WithEvents myThermLoads As UIDObservableKeyedBindingListWithUndo(Of ThermalLoad)
    Private WithEvents myDesOpts As UIDObservableKeyedBindingListWithUndo(Of MicrogridDesignOption)
    Private WithEvents myDieselTanks As UIDObservableKeyedBindingListWithUndo(Of DieselTank)
    Private WithEvents myPropaneTanks As UIDObservableKeyedBindingListWithUndo(Of PropaneTank)
    Private WithEvents myNecDeps As UIDObservableKeyedBindingListWithUndo(Of MicrogridNecessitationDependency)
    Private WithEvents myGroups As UIDObservableKeyedBindingListWithUndo(Of MicrogridNodeGroup)
End Class
