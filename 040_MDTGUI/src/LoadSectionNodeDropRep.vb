Imports Northwoods.Go
Imports DRANONO
Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Marked Serializable for use as drag data. It stores only the load section GUID, and targets
''' resolve it through Site.LoadSections(True) when needed.
''' </summary>
<Serializable>
Public Class LoadSectionNodeDropRep
    Inherits MissionNodeDropRep

    ''' <summary>
    ''' The load section's ID for retrieval
    ''' </summary>
    Private _lsID As Guid

    ''' <summary>
    ''' Get the load section's ID
    ''' </summary>
    Public ReadOnly Property LoadSectionID As Guid
        Get
            ' The GUID captured at construction. It does not change after that.
            Return _lsID
        End Get
    End Property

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
        If dropObj Is Nothing Then Throw New ApplicationError("It should be impossible to drop a Load Section Node directly onto the graph.  " &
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
        If dropObj Is Nothing Then Throw New ApplicationError("It should be impossible to drop a Load Section Node directly onto the graph.  " &
                                                              "It must be dropped onto another object.")

        ' Call the dispatcher
        Return DispatchDropAction(onto, Me, dropObj, evt, undos)
    End Function

    Public Overrides Function GetImage() As Image
        Return My.Resources.Load
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            ' The name comes from the concrete LoadSection type, even though the constructor
            ' accepts any ILoadSection.
            Return Common.Util.UtilFuncs.GetTypeName(GetType(LoadSection), "Name")
        End Get
    End Property

    Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' The target node decides whether the load section may land there.
        Return DispatchAllowedDropEffects(Me, onNode, evt, multiple)
    End Function

    ''' <summary>
    ''' ls is dereferenced here, so it must not be Nothing. Only its GUID is kept.
    ''' </summary>
    Public Sub New(ls As ILoadSection)
        MyBase.New()

        ' Save the ID for later
        _lsID = ls.GUID
    End Sub
End Class
