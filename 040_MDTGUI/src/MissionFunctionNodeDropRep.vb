' Describes a mission function being dragged onto the diagram, keeping only its GUID. Both DoDrop
' forms find the object under the view's last input point and hand the drop to the shared
' dispatcher; the second also passes an undo pack. If that point is on empty canvas, they throw an
' ApplicationError. Drop checks go through a shared dispatcher as well.
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' Represents enough information to establish a Mission Node to be created for a particular MissionFunction.
''' </summary>
''' 
<Serializable()> _
Public Class MissionFunctionNodeDropRep

  Inherits MissionNodeDropRep

  ''' <summary>
  ''' GUID of the dragged mission function, copied in the constructor.
  ''' </summary>
  Private _mfID As Guid
  Public ReadOnly Property MissionFunctionID As Guid
    Get
      Return _mfID
    End Get
  End Property

  ''' <summary>
  ''' The hit test uses the view's last input position in document coordinates rather than the
  ''' coordinates carried by the event.
  ''' </summary>
  Public Overrides Function DoDrop(ByVal onto As ucMissionDiagram, ByVal evt As System.Windows.Forms.DragEventArgs) As DropResult
    Dim onObj As GoObject = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
    If onObj Is Nothing Then Throw New ApplicationError(
       "It should be impossible to drop a Mission Function Node directly onto the graph.  " &
       "It must be dropped onto another object.")

    Return DispatchDropAction(onto, Me, onObj, evt)
  End Function

  Public Overrides Function DoDrop(ByVal onto As ucMissionDiagram, ByVal evt As System.Windows.Forms.DragEventArgs,
                                   ByVal undos As IUndoPack) As DropResult
    Dim onObj As GoObject = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
    If onObj Is Nothing Then Throw New ApplicationError(
       "It should be impossible to drop an And Node directly onto the graph.  " &
       "It must be dropped onto another object.")

    Return DispatchDropAction(onto, Me, onObj, evt, undos)
  End Function

  Public Overrides Function GetImage() As Image
    Return My.Resources.MissionFunction
  End Function

  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(MissionFunction), "Name")
    End Get
  End Property

  Public Overrides Function IsDropEffectAllowed(ByVal onNode As GoObject, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return DispatchAllowedDropEffects(Me, onNode, evt, multiple)
  End Function

  ''' <summary>
  ''' missFunc must not be Nothing; only its GUID is kept.
  ''' </summary>
  Public Sub New(ByVal missFunc As MissionFunction)
    _mfID = missFunc.GUID
  End Sub

End Class
