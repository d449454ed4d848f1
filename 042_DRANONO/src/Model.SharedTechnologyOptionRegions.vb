Imports Common
Imports Common.TimeFuncs
Imports DRANONO.Diagrams
Imports DRANONO.OptPro

Partial Public Class Model
    Inherits Common.Entities.Entity

#Region "Shared Technology Options"

#Region "Spread Items Between Shared Technology Options"

#Region "SharedTechnologyOptions (Events)"

#Region "AddSharedTechnologyOption List Event Class"


#Region "AddSharedTechnologyOption (AddSharedTechnologyOption Property Events)"

#Region "AddSharedTechnologyOption (Property's Events)"


#End Region ' AddSharedTechnologyOption (Property's Events)

#End Region ' AddSharedTechnologyOption (Property Events)


#End Region ' AddSharedTechnologyOption (AddSharedTechnologyOption List Events)


#Region "RemoveSharedTechnologyOption List Events"

#Region "RemoveSharedTechnologyOption Property Events"

#Region "RemoveSharedTechnologyOption (Property Events)"

#Region "ProductionLines (Property's Events)"

#Region "ProductionLines List Events"

#End Region ' ProductionLines List Events


#End Region ' ProductionLines (Property's Events)

#Region "Cavities (Property's Events)"

#Region "Cavities List Events"

#End Region ' Cavities List Events


#End Region ' Cavities (Property's Events)

#Region "ProductionUnits (Property's Events)"

#Region "ProductionUnits List Events"

#End Region ' ProductionUnits List Events


#End Region ' ProductionUnits (Property's Events)

#Region "FurnaceUnits (Property's Events)"

#Region "FurnaceUnits List Events"

#End Region ' FurnaceUnits List Events


#End Region ' FurnaceUnits (Property's Events)

#Region "CureUnits (Property's Events)"

#Region "CureUnits List Events"

#End Region ' CureUnits List Events


#End Region ' CureUnits (Property's Events)

#Region "CuringPresses (Property's Events)"

#Region "CuringPresses List Events"

#End Region ' CuringPresses List Events


#End Region ' CuringPresses (Property's Events)

#Region "FurnaceChargers (Property's Events)"

#Region "FurnaceChargers List Events"

#End Region ' FurnaceChargers List Events


#End Region ' FurnaceChargers (Property's Events)

#Region "CureMachines (Property's Events)"

#Region "CureMachines List Events"

#End Region ' CureMachines List Events


#End Region ' CureMachines (Property's Events)

#Region "CureTemplates (Property's Events)"

#Region "CureTemplates List Events"

#End Region ' CureTemplates List Events


#End Region ' CureTemplates (Property's Events)

#Region "PressTypes (Property's Events)"

#Region "PressTypes List Events"

#End Region ' PressTypes List Events


#End Region ' PressTypes (Property's Events)

#Region "Vehicles (Property's Events)"

#Region "Vehicles List Events"

#End Region ' Vehicles List Events


#End Region ' Vehicles (Property's Events)

#End Region ' RemoveSharedTechnologyOption (Property Events)

#Region "RemovingSharedTechnologyOption Event Class"

#Region "RemovingSharedTechnologyOption (Property's Events)"

#Region "ProductionLines (Property's Events)"

#Region "ProductionLines List Events"

#End Region ' ProductionLines List Events


#End Region ' ProductionLines (Property's Events)

#Region "Cavities (Property's Events)"

#Region "Cavities List Events"

#End Region ' Cavities List Events


#End Region ' Cavities (Property's Events)

#Region "ProductionUnits (Property's Events)"

#Region "ProductionUnits List Events"

#End Region ' ProductionUnits List Events


#End Region ' ProductionUnits (Property's Events)

#Region "FurnaceUnits (Property's Events)"

#Region "FurnaceUnits List Events"

#End Region ' FurnaceUnits List Events


#End Region ' FurnaceUnits (Property's Events)

#Region "CureUnits (Property's Events)"

#Region "CureUnits List Events"

#End Region ' CureUnits List Events


#End Region ' CureUnits (Property's Events)

#Region "CuringPresses (Property's Events)"

#Region "CuringPresses List Events"

#End Region ' CuringPresses List Events


#End Region ' CuringPresses (Property's Events)

#Region "FurnaceChargers (Property's Events)"

#Region "FurnaceChargers List Events"

#End Region ' FurnaceChargers List Events


#End Region ' FurnaceChargers (Property's Events)

#Region "CureMachines (Property's Events)"

#Region "CureMachines List Events"

#End Region ' CureMachines List Events


#End Region ' CureMachines (Property's Events)

#Region "CureTemplates (Property's Events)"

#Region "CureTemplates List Events"

#End Region ' CureTemplates List Events


#End Region ' CureTemplates (Property's Events)

#Region "PressTypes (Property's Events)"

#Region "PressTypes List Events"

#End Region ' PressTypes List Events


#End Region ' PressTypes (Property's Events)

#Region "Vehicles (Property's Events)"

#Region "Vehicles List Events"

#End Region ' Vehicles List Events


#End Region ' Vehicles (Property's Events)

#End Region ' RemovingSharedTechnologyOption (Property's Events)


#End Region ' RemovingSharedTechnologyOption Event Class


#Region "AfterRemovingSharedTechnologyOption Event Class"

#Region "AfterRemovingSharedTechnologyOption (Property's Events)"

#Region "ProductionLines (Property's Events)"

#Region "ProductionLines List Events"

#End Region ' ProductionLines List Events


#End Region ' ProductionLines (Property's Events)

#Region "Cavities (Property's Events)"

#Region "Cavities List Events"

#End Region ' Cavities List Events


#End Region ' Cavities (Property's Events)

#Region "ProductionUnits (Property's Events)"

#Region "ProductionUnits List Events"

#End Region ' ProductionUnits List Events


#End Region ' ProductionUnits (Property's Events)

#Region "FurnaceUnits (Property's Events)"

#Region "FurnaceUnits List Events"

#End Region ' FurnaceUnits List Events


#End Region ' FurnaceUnits (Property's Events)

#Region "CureUnits (Property's Events)"

#Region "CureUnits List Events"

#End Region ' CureUnits List Events


#End Region ' CureUnits (Property's Events)

#Region "CuringPresses (Property's Events)"

#Region "CuringPresses List Events"

#End Region ' CuringPresses List Events


#End Region ' CuringPresses (Property's Events)

#Region "FurnaceChargers (Property's Events)"

#Region "FurnaceChargers List Events"

#End Region ' FurnaceChargers List Events


#End Region ' FurnaceChargers (Property's Events)

#Region "CureMachines (Property's Events)"

#Region "CureMachines List Events"

#End Region ' CureMachines List Events


#End Region ' CureMachines (Property's Events)

#Region "CureTemplates (Property's Events)"

#Region "CureTemplates List Events"

#End Region ' CureTemplates List Events


#End Region ' CureTemplates (Property's Events)

#Region "PressTypes (Property's Events)"

#Region "PressTypes List Events"

#End Region ' PressTypes List Events


#End Region ' PressTypes (Property's Events)

#Region "Vehicles (Property's Events)"

#Region "Vehicles List Events"

#End Region ' Vehicles List Events


#End Region ' Vehicles (Property's Events)

#End Region ' AfterRemovingSharedTechnologyOption (Property's Events)


#End Region ' AfterRemovingSharedTechnologyOption Event Class


#Region "RemovedSharedTechnologyOption Event Class"

#Region "RemovedSharedTechnologyOption (Property's Events)"

#Region "ProductionLines (Property's Events)"

#Region "ProductionLines List Events"

#End Region ' ProductionLines List Events


#End Region ' ProductionLines (Property's Events)

#Region "Cavities (Property's Events)"

#Region "Cavities List Events"

#End Region ' Cavities List Events


#End Region ' Cavities (Property's Events)

#Region "ProductionUnits (Property's Events)"

#Region "ProductionUnits List Events"

#End Region ' ProductionUnits List Events


#End Region ' ProductionUnits (Property's Events)

#Region "FurnaceUnits (Property's Events)"

#Region "FurnaceUnits List Events"

#End Region ' FurnaceUnits List Events


#End Region ' FurnaceUnits (Property's Events)

#Region "CureUnits (Property's Events)"

#Region "CureUnits List Events"

#End Region ' CureUnits List Events


#End Region ' CureUnits (Property's Events)

#Region "CuringPresses (Property's Events)"

#Region "CuringPresses List Events"

#End Region ' CuringPresses List Events


#End Region ' CuringPresses (Property's Events)

#Region "FurnaceChargers (Property's Events)"

#Region "FurnaceChargers List Events"

#End Region ' FurnaceChargers List Events


#End Region ' FurnaceChargers (Property's Events)

#Region "CureMachines (Property's Events)"

#Region "CureMachines List Events"

#End Region ' CureMachines List Events


#End Region ' CureMachines (Property's Events)

#Region "CureTemplates (Property's Events)"

#Region "CureTemplates List Events"

#End Region ' CureTemplates List Events


#End Region ' CureTemplates (Property's Events)

#Region "PressTypes (Property's Events)"

#Region "PressTypes List Events"

#End Region ' PressTypes List Events


#End Region ' PressTypes (Property's Events)

#Region "Vehicles (Property's Events)"

#Region "Vehicles List Events"

#End Region ' Vehicles List Events


#End Region ' Vehicles (Property's Events)

#End Region ' RemovedSharedTechnologyOption (Property's Events)


#End Region ' RemovedSharedTechnologyOption Event Class


#Region "RemoveSharedTechnologyOptionCanceled Event Class"

#Region "RemoveSharedTechnologyOptionCanceled (Property's Events)"

#Region "ProductionLines (Property's Events)"

#Region "ProductionLines List Events"

#End Region ' ProductionLines List Events


#End Region ' ProductionLines (Property's Events)

#Region "Cavities (Property's Events)"

#Region "Cavities List Events"

#End Region ' Cavities List Events


#End Region ' Cavities (Property's Events)

#Region "ProductionUnits (Property's Events)"

#Region "ProductionUnits List Events"

#End Region ' ProductionUnits List Events


#End Region ' ProductionUnits (Property's Events)

#Region "FurnaceUnits (Property's Events)"

#Region "FurnaceUnits List Events"

#End Region ' FurnaceUnits List Events


#End Region ' FurnaceUnits (Property's Events)

#Region "CureUnits (Property's Events)"

#Region "CureUnits List Events"

#End Region ' CureUnits List Events


#End Region ' CureUnits (Property's Events)

#Region "CuringPresses (Property's Events)"

#Region "CuringPresses List Events"

#End Region ' CuringPresses List Events


#End Region ' CuringPresses (Property's Events)

#Region "FurnaceChargers (Property's Events)"

#Region "FurnaceChargers List Events"

#End Region ' FurnaceChargers List Events


#End Region ' FurnaceChargers (Property's Events)

#Region "CureMachines (Property's Events)"

#Region "CureMachines List Events"

#End Region ' CureMachines List Events


#End Region ' CureMachines (Property's Events)

#Region "CureTemplates (Property's Events)"

#Region "CureTemplates List Events"

#End Region ' CureTemplates List Events


#End Region ' CureTemplates (Property's Events)

#Region "PressTypes (Property's Events)"

#Region "PressTypes List Events"

#End Region ' PressTypes List Events


#End Region ' PressTypes (Property's Events)

#Region "Vehicles (Property's Events)"

#Region "Vehicles List Events"

#End Region ' Vehicles List Events


#End Region ' Vehicles (Property's Events)

#End Region ' RemoveSharedTechnologyOptionCanceled (Property's Events)


#End Region ' RemoveSharedTechnologyOptionCanceled Event Class

#End Region ' RemoveSharedTechnologyOption Property Events

#End Region ' RemoveSharedTechnologyOption List Events

#Region "MovingSharedTechnologyOption List Event Class"

#Region "MovingSharedTechnologyOption (MovingListItemEventArgs Events)"


#End Region ' MovingSharedTechnologyOption (MovingListItemEventArgs Events)


#End Region ' MovingSharedTechnologyOption List Event Class

#Region "AfterMovingSharedTechnologyOption List Event Class"

#Region "AfterMovingSharedTechnologyOption (MovingListItemEventArgs Events)"


#End Region ' AfterMovingSharedTechnologyOption (MovingListItemEventArgs Events)


#End Region ' AfterMovingSharedTechnologyOption List Event Class

#Region "MovedSharedTechnologyOption List Event Class"

#Region "MovedSharedTechnologyOption (MovedListItemEventArgs Events)"


#End Region ' MovedSharedTechnologyOption (MovedListItemEventArgs Events)


#End Region ' MovedSharedTechnologyOption List Event Class

#Region "MoveSharedTechnologyOptionCanceled List Event Class"

#Region "MoveSharedTechnologyOptionCanceled (MoveListItemCanceledEventArgs Events)"


#End Region ' MoveSharedTechnologyOptionCanceled (MoveListItemCanceledEventArgs Events)


#End Region ' MoveSharedTechnologyOptionCanceled List Event Class


#End Region ' SharedTechnologyOptions (Events)

#End Region ' Spread Items Between Shared Technology Options

#End Region ' Shared Technology Options

#Region "Compound Options"

#Region "CompoundOptions (Events)"

#Region "AddCompoundOption List Event Class"

#Region "AddCompoundOption (ModifyingListEventArgs Events)"


#End Region ' AddCompoundOption (ModifyingListEventArgs Events)

#Region "AfterAddCompoundOption (ModifyingListEventArgs Events)"


#End Region ' AfterAddCompoundOption (ModifyingListEventArgs Events)

#Region "AddedCompoundOption (ModifiedListWithUndoEventArgs Events)"


#End Region ' AddedCompoundOption (ModifiedListWithUndoEventArgs Events)

#Region "AddCompoundOptionCanceled (ModifyListCanceledEventArgs Events)"

#End Region ' AddCompoundOptionCanceled (ModifyListCanceledEventArgs Events)


#End Region ' AddCompoundOption List Event Class

#End Region ' CompoundOptions (Events)

#End Region ' Compound Options


End Class
