Imports Common.Databinding
Imports Common.Entities
Imports Common.Events

Partial Public Class Model
   Inherits Entity
   Implements ISOSEntity, ITimeframeProvider, IDisposable

#Region "Events"

   ''' <summary>
   ''' This event allows subscribers to validate setting the
   ''' <c>Model.StartDate</c> property.
   ''' To cancel the setting, set the <see cref="EventArgs(Of T).Cancel">Cancel</see>
   ''' argument to <c>True</c>. After setting the <c>StartDate</c>,
   ''' the opposite happens (the <see cref="AfterChangingStartDate">AfterChangingStartDate</see> event is raised).
   ''' </summary>
   ''' <remarks>Setting the <c>StartDate</c> will be canceled if any subscriber sets <c>Cancel</c> to <c>True</c>.</remarks>
   Public Event ChangingStartDate As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Date)) Implements ITimeframeProvider.ChangingStartDate

   ''' <summary>
   ''' This event occurs after a <see cref="ChangingStartDate">ChangingStartDate</see> has finished 
   ''' without being canceled. When this event is raised, the 
   ''' <c>StartDate</c> 
   ''' has already been changed.
   ''' </summary>
   ''' <remarks>It is possible for a subscriber to cancel the setting (by setting the <c>Cancel</c> to <c>True</c>), 
   ''' but if that happens this event is not raised.</remarks>
   Public Event AfterChangingStartDate As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Date)) Implements ITimeframeProvider.AfterChangingStartDate

   ''' <summary>
   ''' This event allows subscribers to know when the 
   ''' <c>StartDate</c> property has changed.
   ''' </summary>
   Public Event ChangedStartDate As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of Date)) Implements ITimeframeProvider.ChangedStartDate

   ''' <summary>
   ''' This event allows subscribers to know when setting the 
   ''' <c>StartDate</c> property has been canceled.
   ''' </summary>
   ''' <remarks>When <see cref="ChangeStartDateCanceled">ChangeStartDateCanceled</see> is raised, no changes have been made
   ''' and no setting will take place.</remarks>
   Public Event ChangeStartDateCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of Date)) Implements ITimeframeProvider.ChangeStartDateCanceled

   ''' <summary>
   ''' This event allows subscribers to validate setting the
   ''' <c>Model.NumTimeIntervals</c> property.
   ''' To cancel the setting, set the <see cref="EventArgs(Of T).Cancel">Cancel</see>
   ''' argument to <c>True</c>. After setting the <c>NumTimeIntervals</c>,
   ''' the opposite happens (the <see cref="AfterChangingNumTimeIntervals">AfterChangingNumTimeIntervals</see> event is raised).
   ''' </summary>
   ''' <remarks>Setting the <c>NumTimeIntervals</c> will be canceled if any subscriber sets <c>Cancel</c> to <c>True</c>.</remarks>
   Public Event ChangingNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.ChangingNumTimeIntervals

#End Region

End Class
