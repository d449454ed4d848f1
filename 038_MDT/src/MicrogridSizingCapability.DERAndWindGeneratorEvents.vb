Imports MDT.ModelDatabinding
Imports Common
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Databinding.DataManagement
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Undoing
Imports Common.Util

Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

#Region "Events"

#Region "Modify Events"

#Region "DER Add and Remove"

    ''' <summary>    Event that occurs once the DER has been removed from this capability list    </summary>
    Public Event RemovedDER As EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of DER))

    ''' <summary>    Event that occurs when the DER remove has been canceled for this capability list    </summary>
    Public Event RemoveDERCanceled As EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of DER))

#End Region 'DER Add and Remove

#End Region 'Modify Events

#Region "Move Events"

#Region "DER Move"

    ''' <summary>    Event that occurs before a DER is about to be moved up or down in this capability list    </summary>
    Public Event MovingDER As EventHandler(Of MicrogridSizingCapability, MovingListItemEventArgs(Of DER))

    ''' <summary>    Event that occurs after a DER is moved up or down in this capability list but before the indexes are 
    ''' reset    </summary>
    Public Event AfterMovingDER As EventHandler(Of MicrogridSizingCapability, MovingListItemEventArgs(Of DER))

    ''' <summary>    Event that occurs after a DER is moved up or down in this capability list    </summary>
    Public Event MovedDER As EventHandler(Of MicrogridSizingCapability, MovedListItemWithUndoEventArgs(Of DER))

    ''' <summary>    Event that occurs after a DER's move has been canceled for this capability list    </summary>
    Public Event MoveDERCanceled As EventHandler(Of MicrogridSizingCapability, MoveListItemCanceledEventArgs(Of DER))

#End Region 'DER Move

#End Region 'Move Events

#Region "Collection Events"

#Region "WindGenerator Collection"

    ''' <summary>    Event that occurs before a WindGenerator is added to the Generator capability    </summary>
    Public Event AddingWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs after a WindGenerator is added to the Generator capability but before 
    ''' MicrogridSizingCapability does anything related to the setup of WindGenerator    </summary> 
    Public Event AfterAddingWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs once the WindGenerator has been added to the Generator capability    </summary>
    Public Event AddedWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs when the WindGenerator add has been canceled for the Generator capability    </summary>
    Public Event AddWindGeneratorCanceled As EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs before a WindGenerator is removed from the Generator capability    </summary>
    Public Event RemovingWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs after a WindGenerator is removed from the Generator capability but before 
    ''' MicrogridSizingCapability does anything related to the removal of WindGenerator   </summary> 
    Public Event AfterRemovingWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCWindGenerator))

    ''' <summary>    Event that occurs once the WindGenerator has been removed from the Generator capability    </summary>
    Public Event RemovedWindGenerator As EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCWindGenerator))

#End Region 'WindGenerator Collection

#End Region 'Collection Events

#End Region 'Events

End Class
