''' <summary>
''' Defines the interface for a load section in the microgrid which
''' contains a set of loads.
''' </summary>
Public Interface ILoadSection
    Inherits ILoadContainer, IGridComponent,
    IVoltageNode, IBusEntity, IMicrogridNode, Common.Entities.IEntity

#Region " EVENTS "

    ''' <summary>
    ''' ChangingPriority and AfterChangingPriority share the same modifying args type. Only
    ''' ChangedPriority carries args with undo information, and a cancelled change is reported
    ''' separately through ChangePriorityCanceled.
    ''' </summary>
    Event ChangingPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, Common.Events.ModifyingValueEventArgs(Of Integer))
    Event AfterChangingPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, Common.Events.ModifyingValueEventArgs(Of Integer))
    Event ChangedPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, Common.Events.ModifiedValueWithUndoEventArgs(Of Integer))
    Event ChangePriorityCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, Common.Events.ModifyValueCanceledEventArgs(Of Integer))

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Gets or sets the priority of the load
    ''' within overall grid planning.
    ''' </summary>
    <Common.Events.EventAffiliatedValue()>
    <System.ComponentModel.Description("The priority of this load section relative to all other load sections (lower values are more important)")>
    Property [Priority] As Integer

    ''' <summary>
    ''' Sets the <see cref="[Priority]"/>
    ''' to the given value - this is
    ''' used to set the value and
    ''' assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property [Priority](undos As Common.Undoing.IUndoPack) As Integer

    ''' <summary>
    ''' Validates Priority. Lower values mean a more important section, per the property
    ''' description, so ordering by importance is ascending.
    ''' </summary>
    Function CheckPriority(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ''' <summary>
    ''' Determines whether or not the load contained in this
    ''' section is a water pump.
    ''' </summary>
    ReadOnly Property IsWaterPump As Boolean
#End Region

End Interface
