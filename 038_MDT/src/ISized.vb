Imports Common.Events
Imports Common.Undoing
Imports System.Drawing

''' <summary>
''' Model for an Object with a size in units
''' </summary>
''' <remarks></remarks>
Public Interface ISized

    ''' <summary>
    ''' The size (height-width) in units of an inheriting object
    ''' </summary>
    ''' <remarks></remarks>
    Overloads Property Size As SizeF

    ''' <summary>
    ''' Write-only overload taking an IUndoPack, so the resize can be undone.
    ''' </summary>
    Overloads WriteOnly Property Size(undos As IUndoPack) As SizeF

    ''' <summary>
    ''' The events carry the proposed SizeF, the undo-bearing result, or the cancellation.
    ''' </summary>
    Event ChangingSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyingValueEventArgs(Of SizeF))
    Event AfterChangingSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyingValueEventArgs(Of SizeF))
    Event ChangedSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifiedValueWithUndoEventArgs(Of SizeF))
    Event ChangeSizeCanceled As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyValueCanceledEventArgs(Of SizeF))
End Interface
