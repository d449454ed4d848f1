' Stands for a new water junction while it is dragged onto the diagram. It supplies the palette
' image and the entity type name, and it makes a new junction in a given network under a generated
' name. Whether a drop is allowed is decided through DispatchAllowedDropEffects for the target
' node, and DoDrop is empty because each node handles the drop.
Imports Common.Units.Managed
Imports Common.Identified
Imports Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)

Public Class WaterJunctionDropRep
  Inherits DroppableDiagramItemRep

  ''' <summary>
  ''' Set only by the two-argument constructor; otherwise it stays Nothing.
  ''' </summary>
  Public Property StoredTierLoadConfiguration As StoredTierLoadConfiguration

  Public ReadOnly Property JunctionName As String
    Get
      Return StringID
    End Get
  End Property

  Public Overrides Sub DoDrop(onto As ucDiagram, evt As System.Windows.Forms.DragEventArgs)
    'Not implemented, as drag and drop is being implemented by each GoNode.
  End Sub


  Public Function MakeItem(wn As WaterNetwork) As WaterJunction
    ' The network's existing junctions are passed to GenerateTempName, so the new name is
    ' generated against those already present, starting from JunctionName.
    Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(JunctionName, 1, wn.Junctions, True, False)
    Return New WaterJunction(wn, newName)
  End Function


  Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
    ' The decision is passed on for the node under the cursor, with this item typed as
    ' WaterJunctionDropRep.
    Return DispatchAllowedDropEffects(Of WaterJunctionDropRep)(Me, onNode, evt, Nothing)
  End Function

  Public Overrides Function GetImage() As System.Drawing.Image
    Return My.Resources.Resources.Junction
  End Function

  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterJunction), "Name")
    End Get
  End Property

#Region "Construction"

  Public Sub New(newWRName As String)
    MyBase.New(newWRName)
  End Sub

  Public Sub New(newTLName As String, stlConfig As StoredTierLoadConfiguration)
    MyBase.New(newTLName)
    StoredTierLoadConfiguration = stlConfig
  End Sub

#End Region
End Class
