Imports MDT
Imports System.Drawing

Imports Common
Imports Common.Util.StringUtils

Imports Common.Util
Imports Common.Databinding
Imports Common.Time
Imports Common.Numeric.NumericUtils

Imports Common.Events
Imports Common.Events.UtilFuncs

Imports Common.Exceptions
Imports Common.Undoing
Imports MELVARIA.ManagedUnits
Imports MELVARIA.Reflection
Imports Common.Collections
Imports Common.Progress
Imports Common.DataManagement
Namespace Global.MDT
Partial Public Class WaterJunction
  Inherits WaterNodeEntity


#Region " Interface ILoadContainer"

  ''' <summary>
  ''' Event to raise when removing a load data item from the load data list in the ILoadContainer implementation is canceled.
  ''' </summary>
  Public Shadows Event RemoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemoveLoadDataSetCanceled

  ''' <summary>Event to raise when a load data item in the list in the ILoadContainer implementation is about to be moved.</summary>
  Public Shadows Event MovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovingLoadDataSet

  ''' <summary>Event to raise when a load data item in the load data list in the ILoadContainer implementation is moved.</summary>
  Public Shadows Event AfterMovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterMovingLoadDataSet

  ''' <summary>Event to raise when a load data item in the list in the ILoadContainer implementation is moved.</summary>
  Public Shadows Event MovedLoadDataSet As EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovedLoadDataSet

  ''' <summary>Event to raise when moving a load data item in the load data list in the ILoadContainer implementation is canceled.</summary>
  Public Shadows Event MoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MoveLoadDataSetCanceled

  ''' <summary>Event to raise when the load start day in the ILoadContainer implementation is about to be changed.</summary>
  Public Shadows Event ChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangingStartDay

  ''' <summary>Event to raise when the load start day in the ILoadContainer implementation is about to be changed.</summary>
  Public Shadows Event AfterChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.AfterChangingStartDay

  ''' <summary>Event to raise when the load start day in the ILoadContainer implementation is changed.</summary>
  Public Shadows Event ChangedStartDay As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangedStartDay

  ''' <summary>Event to raise when changing the load start day in the ILoadContainer implementation is canceled.</summary>
  Public Shadows Event ChangeStartDayCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangeStartDayCanceled

#End Region 'Interface ILoadContainer

#Region " Interface IElevated"

  ''' <summary>Event to raise when the elevation in the IElevated implementation is about to be changed.</summary>
  Public Shadows Event ChangingElevation As EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.ChangingElevation

  ''' <summary>Event to raise when the elevation in the IElevated implementation is about to be changed.</summary>
  Public Shadows Event AfterChangingElevation As EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.AfterChangingElevation

  ''' <summary>Event to raise when the elevation in the IElevated implementation is changed.</summary>
  Public Shadows Event ChangedElevation As EventHandler(Of IElevated, ModifiedValueWithUndoEventArgs(Of Double)) Implements IElevated.ChangedElevation

#End Region 'Interface IElevated

End Class
End Namespace
