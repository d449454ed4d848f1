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
    ''' Because of WithEvents, assigning a new list to any of these fields moves the Handles
    ''' bindings from the old list to the new one. Handlers stay attached only to the list the field
    ''' currently holds. Every entity collection starts with capacity 8 and keeps its items in
    ''' ascending order.
    ''' </summary>
    Private WithEvents myLines As New UIDObservableKeyedBindingListWithUndo(Of MDTLine)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myNodes As New UIDObservableKeyedBindingListWithUndo(Of Node)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myBusses As New UIDObservableKeyedBindingListWithUndo(Of MDTBus)(8, Common.Collections.SortType.Ascending)
    Private WithEvents mySwitches As New UIDObservableKeyedBindingListWithUndo(Of MDTSwitch)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myTransformers As New UIDObservableKeyedBindingListWithUndo(Of Transformer)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myThermLoads As New UIDObservableKeyedBindingListWithUndo(Of ThermalLoad)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myDesOpts As New UIDObservableKeyedBindingListWithUndo(Of MicrogridDesignOption)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myDieselTanks As New UIDObservableKeyedBindingListWithUndo(Of DieselTank)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myPropaneTanks As New UIDObservableKeyedBindingListWithUndo(Of PropaneTank)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myNecDeps As New UIDObservableKeyedBindingListWithUndo(Of MicrogridNecessitationDependency)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myGroups As New UIDObservableKeyedBindingListWithUndo(Of MicrogridNodeGroup)(8, Common.Collections.SortType.Ascending)
End Class
