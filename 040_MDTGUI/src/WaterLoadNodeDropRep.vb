Imports Common
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Drag representation of a water junction. Only the junction's GUID is carried, not the junction
''' object.
''' </summary>
Public Class WaterLoadNodeDropRep
  Inherits MissionNodeDropRep

  Private _wjID As Guid

  Public ReadOnly Property WaterJunctionID As Guid
    Get
      Return _wjID
    End Get
  End Property

  ''' <summary>Handle removing the dragged object from the control's representation of the model and validity checking for the drop.  The dragged item is then added.</summary>
  Public Overrides Function DoDrop(onto As ucMissionDiagram, evt As DragEventArgs) As DropResult

    'Get the Go object at the drop point:
    Dim tmp As Northwoods.Go.GoObject = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)

    ' The drop must land on an existing diagram object. With nothing under the point, this
    ' raises an error instead of returning a result.
    If tmp Is Nothing Then Throw New ApplicationError("It should be impossible to drop a Water Junction Node directly onto the graph.  It must be dropped onto another object.")

    'Dispatch the appropriate drop action for the current model object that the drop is targeted and the present dragged representation - this one!
    Return DispatchDropAction(Of WaterLoadNodeDropRep)(onto, Me, tmp, evt)

  End Function

  ''' <summary>Handle removing the dragged object from the control's representation of the model and validity checking for the drop.  The dragged item is then added.</summary>
  Public Overrides Function DoDrop(onto As ucMissionDiagram, evt As DragEventArgs, undos As IUndoPack) As DropResult

    'Get the Go object at the drop point:
    Dim tmp As Northwoods.Go.GoObject = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)

    ' Same as the overload above, but the undo pack is passed on so the drop is recorded in it.
    If tmp Is Nothing Then Throw New ApplicationError("It should be impossible to drop a Water Junction Node directly onto the graph.  It must be dropped onto another object.")

    'Dispatch the appropriate drop action for the current model object that the drop is targeted and the present dragged representation - this one!
    Return DispatchDropAction(Of WaterLoadNodeDropRep)(onto, Me, tmp, evt, undos)

  End Function

  Public Overrides Function GetImage() As System.Drawing.Image
    Return My.Resources.Load
  End Function

  ''' <summary>Indicate what type of Entity this Drop Rep represents</summary>
  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterJunction), "Name")
    End Get
  End Property

  ''' <summary>Provide a list of allowed drop effects for this insertion.</summary>
  Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    ' The allowed effects depend on the type of the target, which works out the answer for this
    ' representation.
    Return DispatchAllowedDropEffects(Of WaterLoadNodeDropRep)(Me, onNode, evt, multiple)
  End Function

  Public Sub New(wj As WaterJunction)
    ' Only the GUID is kept, so the representation holds no reference to the junction.
    _wjID = wj.GUID
  End Sub
End Class
