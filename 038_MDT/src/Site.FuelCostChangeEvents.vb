Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports DRANONO
Imports Common
Imports Common.Util

Partial Public Class Site
    Inherits SystemOfSystems

#Region " Utility Billing System Properties "

#Region "   Site Node Group Order"

    ''' <summary>
    ''' Occurs when a move of a SiteNodeGroup to a new place in the site's node group order is
    ''' canceled. Handlers receive the Site itself as the sender, typed as Site, so they need no
    ''' cast, and a MoveListItemCanceledEventArgs(Of SiteNodeGroup) object with the event
    ''' parameters. Every Handles clause and AddHandler call for this event depends on both type
    ''' arguments, so changing either one breaks each subscriber. RaiseEvent does nothing when
    ''' no handler is attached.
    ''' </summary>
    Public Event MoveNodeGroupCanceled As EventHandler(Of Site, MoveListItemCanceledEventArgs(Of SiteNodeGroup))

#End Region

#Region "   Diesel"

    ''' <summary>
    ''' Site.ChangingDieselDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangingDieselDeliveryCharge value is changing.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs before the <see cref="DieselDeliveryCharge">Site.DieselDeliveryCharge</see>
    ''' value is changed. Provides a property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event ChangingDieselDeliveryCharge As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))


    ''' <summary>
    ''' Site.AfterChangingDieselDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     AfterChangingDieselDeliveryCharge value will be changed.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs after the <see cref="DieselDeliveryCharge">Site.DieselDeliveryCharge</see>
    ''' A property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event AfterChangingDieselDeliveryCharge As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangedDieselDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose ChangedDieselDeliveryCharge 
    '''     value has changed.</param>
    ''' <param name="e">A <see cref="ModifiedValueWithUndoEventArgs(Of Double)">Common.Events.ModifiedValueWithUndoEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>
    ''' Occurs after the <see cref="DieselDeliveryCharge">Site.DieselDeliveryCharge</see> value has changed.
    ''' Indicates that the value has changed.</remarks>
    Public Event ChangedDieselDeliveryCharge As EventHandler(Of Site, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangeDieselDeliveryChargeCanceled event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangeDieselDeliveryChargeCanceled value was canceled.</param>
    ''' <param name="e">A <see cref="ModifyValueCanceledEventArgs(Of Double)">Common.Events.ModifyValueCanceledEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs when a change to the 
    ''' <see cref="DieselDeliveryCharge">Site.DieselDeliveryCharge</see> property
    ''' is canceled by an event handler.</remarks>
    Public Event ChangeDieselDeliveryChargeCanceled As EventHandler(Of Site, ModifyValueCanceledEventArgs(Of Double))


    ''' <summary>
    ''' Site.ChangingDieselFuelCost event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangingDieselFuelCost value is changing.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs before the <see cref="DieselFuelCost">Site.DieselFuelCost</see>
    ''' value is changed. Provides a property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event ChangingDieselFuelCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))


    ''' <summary>
    ''' Site.AfterChangingDieselFuelCost event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     AfterChangingDieselFuelCost value will be changed.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs after the <see cref="DieselFuelCost">Site.DieselFuelCost</see>
    ''' A property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event AfterChangingDieselFuelCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangedDieselFuelCost event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose ChangedDieselFuelCost 
    '''     value has changed.</param>
    ''' <param name="e">A <see cref="ModifiedValueWithUndoEventArgs(Of Double)">Common.Events.ModifiedValueWithUndoEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>
    ''' Occurs after the <see cref="DieselFuelCost">Site.DieselFuelCost</see> value has changed.
    ''' Indicates that the value has changed.</remarks>
    Public Event ChangedDieselFuelCost As EventHandler(Of Site, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangeDieselFuelCostCanceled event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangeDieselFuelCostCanceled value was canceled.</param>
    ''' <param name="e">A <see cref="ModifyValueCanceledEventArgs(Of Double)">Common.Events.ModifyValueCanceledEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs when a change to the 
    ''' <see cref="DieselFuelCost">Site.DieselFuelCost</see> property
    ''' is canceled by an event handler.</remarks>
    Public Event ChangeDieselFuelCostCanceled As EventHandler(Of Site, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "   Propane"
    ''' <summary>
    ''' Site.ChangingPropaneDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangingPropaneDeliveryCharge value is changing.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs before the <see cref="PropaneDeliveryCharge">Site.PropaneDeliveryCharge</see>
    ''' value is changed. Provides a property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event ChangingPropaneDeliveryCharge As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))


    ''' <summary>
    ''' Site.AfterChangingPropaneDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     AfterChangingPropaneDeliveryCharge value will be changed.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs after the <see cref="PropaneDeliveryCharge">Site.PropaneDeliveryCharge</see>
    ''' A property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event AfterChangingPropaneDeliveryCharge As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangedPropaneDeliveryCharge event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose ChangedPropaneDeliveryCharge 
    '''     value has changed.</param>
    ''' <param name="e">A <see cref="ModifiedValueWithUndoEventArgs(Of Double)">Common.Events.ModifiedValueWithUndoEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>
    ''' Occurs after the <see cref="PropaneDeliveryCharge">Site.PropaneDeliveryCharge</see> value has changed.
    ''' Indicates that the value has changed.</remarks>
    Public Event ChangedPropaneDeliveryCharge As EventHandler(Of Site, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Site.ChangePropaneDeliveryChargeCanceled event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangePropaneDeliveryChargeCanceled value was canceled.</param>
    ''' <param name="e">A <see cref="ModifyValueCanceledEventArgs(Of Double)">Common.Events.ModifyValueCanceledEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs when a change to the 
    ''' <see cref="PropaneDeliveryCharge">Site.PropaneDeliveryCharge</see> property
    ''' is canceled by an event handler.</remarks>
    Public Event ChangePropaneDeliveryChargeCanceled As EventHandler(Of Site, ModifyValueCanceledEventArgs(Of Double))


    ''' <summary>
    ''' Site.ChangingPropaneFuelCost event
    ''' </summary>
    ''' <param name="sender">The <see cref="Site">Site</see> whose
    '''     ChangingPropaneFuelCost value is changing.</param>
    ''' <param name="e">A <see cref="ModifyingValueEventArgs(Of Double)">Common.Events.ModifyingValueEventArgs(Of Double)</see> 
    '''     object containing the event parameters.</param>
    ''' <remarks>Occurs before the <see cref="PropaneUnitCost">Site.PropaneUnitCost</see>
    ''' value is changed. Provides a property value that can be validated, modified, or canceled 
    ''' before the value has actually changed.</remarks>
    Public Event ChangingPropaneFuelCost As EventHandler(Of Site, ModifyingValueEventArgs(Of Double))

#End Region

#End Region


End Class
