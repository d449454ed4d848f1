Imports System.Drawing
Imports Common.Events
Imports Common.Undoing

'''<summary>
'''A model for any object that has a location in space, represented by an X-Y coordinate
'''</summary>
Public Interface ILocated

    '''<summary>
    '''The X-Y coordinate location of the inheriting object
    '''</summary>
    '''<remarks></remarks>
    <EventAffiliatedValue()>
    Overloads Property Location As PointF

    ''' <summary>
    ''' Write-only overload taking an IUndoPack, so the move can be undone through that pack.
    ''' </summary>
    Overloads WriteOnly Property Location(ByVal undos As IUndoPack) As PointF

    ''' <summary>
    ''' Changing and AfterChanging carry the proposed point. ChangedLocation carries the
    ''' undo-bearing result, and ChangeLocationCanceled reports a stopped change.
    ''' </summary>
    Event ChangingLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF))
    Event AfterChangingLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF))
    Event ChangedLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifiedValueWithUndoEventArgs(Of PointF))
    Event ChangeLocationCanceled As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyValueCanceledEventArgs(Of PointF))
End Interface
