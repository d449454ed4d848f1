Imports System.Runtime.CompilerServices
Imports Common.Undoing

''' <summary>
''' Helpers for the handlers of the observable collections' change events.
''' </summary>
Public Module UtilFuncs

    ''' <summary>
    ''' Finds the undo pack that the handler of a list change event should record into: the
    ''' pack given to the mutator that is running (the list's LastUndoPack); else relevantEnt
    ''' itself when it is an <see cref="IUndoPack"/>, or the pack held by relevantEnt when it is
    ''' an <see cref="IUndoRedo"/>; else, when relevantEnt is an event's handler list that is not
    ''' empty, a new pack, so that those handlers still receive one. Otherwise Nothing: no pack
    ''' was given and no one listens, so there is nothing to record.
    ''' </summary>
    <Extension>
    Public Function ResolveUndoPack(Of T)(list As IListWithUndo(Of T), relevantEnt As Object) As IUndoPack
        Return ResolvePack(list, relevantEnt)
    End Function

    ''' <summary>
    ''' As the overload above, with a dictionary.
    ''' </summary>
    <Extension>
    Public Function ResolveUndoPack(Of KeyT, T)(dict As IDictionaryWithUndo(Of KeyT, T), relevantEnt As Object) As IUndoPack
        Return ResolvePack(dict, relevantEnt)
    End Function

    ''' <summary>
    ''' The pack given to the list's running mutator, or a new pack when none was given; never
    ''' Nothing.
    ''' </summary>
    <Extension>
    Public Function ResolveUndoPack(Of T)(list As IListWithUndo(Of T)) As IUndoPack
        Dim pack As IUndoPack = If(list Is Nothing, Nothing, list.LastUndoPack)
        Return If(pack, New UndoPack(""))
    End Function

    Private Function ResolvePack(holder As IUndoRedo, relevantEnt As Object) As IUndoPack
        If holder IsNot Nothing AndAlso holder.LastUndoPack IsNot Nothing Then Return holder.LastUndoPack
        If TypeOf relevantEnt Is IUndoPack Then Return DirectCast(relevantEnt, IUndoPack)
        If TypeOf relevantEnt Is IUndoRedo Then
            Dim held As IUndoPack = DirectCast(relevantEnt, IUndoRedo).LastUndoPack
            If held IsNot Nothing Then Return held
        End If
        If TypeOf relevantEnt Is [Delegate] Then Return New UndoPack("")
        Return Nothing
    End Function

    ''' <summary>
    ''' The context text of a move, e.g. "Move of Line 3 in Microgrid 1 from index 2 to index 0."
    ''' </summary>
    Public Function MakeMovingItemContext(Of T)(itemDesc As String, owner As String, args As MovingListItemEventArgs(Of T)) As String
        Return "Move of " & itemDesc & " in " & owner & " from index " & args.Index & " to index " & args.NewIndex & "."
    End Function

End Module
