Imports Common.Events
Imports Common.Logging
Imports Common.Undoing

' <summary>
' Defines in interface for those items which can reside on a bus.
' </summary>
Public Interface IBusEntity
    Inherits IMicrogridEntity

#Region " EVENTS "

    ' === CHANGING GRID COMPONENT ===
    ' event allowing tracking of the movement of a given grid
    ' component from one bus to another 
    Event ChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyingValueEventArgs(Of Bus))
    ''' <summary>
    ''' ChangingBus and AfterChangingBus share the modifying args type, and only ChangedBus
    ''' carries undo information.
    ''' </summary>
    Event AfterChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyingValueEventArgs(Of Bus))
    Event ChangedBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifiedValueWithUndoEventArgs(Of Bus))
    Event ChangeBusCanceled As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, Common.Events.ModifyValueCanceledEventArgs(Of Bus))

#End Region

#Region " PROPERTIES "

#Region " GRID COMPONENT TYPE "

#Region " BUS "

    ' === BUS ===
    ' the bus to which this load element is attached.
    <EventAffiliatedValue()>
    Property Bus As Bus

    ''' <summary>
    ''' Sets the <see cref="Bus"/> to the given value -
    ''' this is used to set the value and assign an undo
    ''' operation based upon the result.
    ''' </summary>
    WriteOnly Property Bus(undos As Common.Undoing.IUndoPack) As Bus

#End Region

#End Region

#End Region

#Region " METHODS "

    ' <summary>
    ' Setup simulation components for grid components as part of new
    ' simulation. The default here is merely to leave the selected
    ' simulation setup alone.
    ' </summary>
    Overloads Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)

    ''' <summary>
    ''' Ensures that the entity is connnected to exactly one
    ''' bus and that its attachment pathway has been noted.
    ''' </summary>
    Function CheckIsSinglyConnected(Optional errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Shadows hides the inherited Clone, so a call made through a base type reaches the base
    ''' member, not this overload. copyUID defaults to False.
    ''' </summary>
    Shadows Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity

#End Region

#Region " ERROR CODES "

    ''' <summary>
    ''' Members take the implicit values 0, 1 and 2 in declaration order, so inserting a member
    ''' renumbers every member after it. Because it is nested, outside code names it
    ''' IBusEntity.ERRS.
    ''' </summary>
    Enum ERRS
        NOT_CONNECTED_TO_BUS_BY_PATHS
        CONNECTED_TO_WRONG_BUS
        CONNECTED_TO_MULTI_BUS
    End Enum

#End Region

End Interface
