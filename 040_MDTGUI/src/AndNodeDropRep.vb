Imports Northwoods.Go
Imports DRANONO

Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util


''' <summary>
''' Marked Serializable so it can travel as drag data. It holds no state, so its type alone
''' tells the target which kind of node is being dropped.
''' </summary>
<Serializable>
Public Class AndNodeDropRep
    Inherits MissionNodeDropRep


    ''' <summary>
    ''' Performs/executes a drop of this type of object into the environment
    ''' of the graph.  This should only be called when the user actually
    ''' lets go.
    ''' </summary>
    ''' <param name="onto">The diagram into which this object is to be dropped.</param>
    ''' <param name="evt">The drag event.  The event pass in should be the same instance as was
    ''' passed in to the IsAllowedDropEffect() function.</param>
    ''' <returns>The drop result</returns>
    Public Overrides Function DoDrop(onto As ucMissionDiagram, evt As DragEventArgs) As DropResult
        ' Get the object at the point
        Dim dropObj = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
        ' If nothing is there, then exception
        If dropObj Is Nothing Then Throw New ApplicationError("It should be impossible to drop an And Node directly onto the graph.  " &
                                                              "It must be dropped onto another object.")

        ' Call the dispatcher
        Return DispatchDropAction(onto, Me, dropObj, evt)
    End Function

    ''' <summary>
    ''' Performs/executes a drop of this type of object into the environment
    ''' of the graph.  This should only be called when the user actually
    ''' lets go.
    ''' </summary>
    ''' <param name="onto">The diagram into which this object is to be dropped.</param>
    ''' <param name="evt">The drag event.  The event pass in should be the same instance as was
    ''' passed in to the IsAllowedDropEffect() function.</param>
    ''' <param name="undos">The IUndoPack into which the undo information will be added</param>
    ''' <returns>The drop result</returns>
    Public Overrides Function DoDrop(onto As ucMissionDiagram, evt As DragEventArgs, undos As IUndoPack) As DropResult
        ' Get the object at the point
        Dim dropObj = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
        ' If nothing is there, then exception
        If dropObj Is Nothing Then Throw New ApplicationError("It should be impossible to drop an And Node directly onto the graph.  " &
                                                              "It must be dropped onto another object.")

        ' Call the dispatcher
        Return DispatchDropAction(onto, Me, dropObj, evt, undos)
    End Function

    Public Overrides Function GetImage() As Image
        ' Palette image without the text overlay.
        Return My.Resources.AndGateNoTxt
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            ' The name is taken from the AndDiagramNode type, not from AndNode.
            Return Common.Util.UtilFuncs.GetTypeName(GetType(AndDiagramNode), "Name")
        End Get
    End Property

    Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' The target node decides the effect. This rep passes itself along with the multiple
        ' flag.
        Return DispatchAllowedDropEffects(Me, onNode, evt, multiple)
    End Function
End Class
