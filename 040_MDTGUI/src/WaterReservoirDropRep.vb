' Represents a water reservoir that can be dragged onto the diagram. MakeItem creates a
' WaterReservoir in a given WaterNetwork, with a name derived from ReservoirName and checked
' against that network's existing reservoirs. Drop permission is handed to the shared
' DroppableDiagramItemRep dispatcher, and the palette image and entity type name identify
' WaterReservoir.
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports Northwoods.Go

Public Class WaterReservoirDropRep
    Inherits DroppableDiagramItemRep

#Region "Properties"

	Public ReadOnly Property ReservoirName() As String
		Get
			Return Me.StringID
		End Get
	End Property

#End Region

#Region "Methods"

    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        Return
    End Sub

	''' <summary>
	''' Only the network and name are set, and no specification is applied, unlike the pump rep.
	''' </summary>
	Public Overloads Function MakeItem(ByVal wn As WaterNetwork) As WaterReservoir
		Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterReservoir)(Me.ReservoirName, 1, wn.Reservoirs, True)
		Return New WaterReservoir(wn, newName)
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
		Return DroppableDiagramItemRep.DispatchAllowedDropEffects(Me, onNode, evt)
	End Function

	Public Overrides Function GetImage() As System.Drawing.Image
		Return My.Resources.Resources.Reservoir
	End Function

#End Region

#Region "Constructor"

	''' <summary>
	''' Reports WaterReservoir's type name, which is what identifies the entity kind this rep
	''' creates.
	''' </summary>
	Public Overrides ReadOnly Property EntityType As String
		Get
			Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterReservoir))
		End Get
	End Property

	Public Sub New(ByVal newWRName As String)
		MyBase.New(newWRName)
	End Sub

#End Region

End Class
