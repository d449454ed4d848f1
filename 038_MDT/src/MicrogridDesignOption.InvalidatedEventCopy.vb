' Adds to the partial design-option class the event it must expose to fulfil its IComplexOption
' interface contract.
Imports Common.Events
Imports Common.Databinding

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

#Region "Ereignisse"

    ''' <summary>
    ''' The handler type is generic, so subscribers receive the sender typed as IComplexOption with
    ''' InvalidateRealizationsEventArgs.
    ''' </summary>
    Public Event PreviousRealizationsInvalidated As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, InvalidateRealizationsEventArgs) Implements IComplexOption.PreviousRealizationsInvalidated

#Region "Line"

#End Region

#End Region

End Class
