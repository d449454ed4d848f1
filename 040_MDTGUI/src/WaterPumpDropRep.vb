' Describes a water pump that can be dragged onto the diagram, and builds the WaterPump entity for
' it. A constructor can seed it with one specification, which becomes both the baseline and the
' only allowable spec. The two MakeItem overloads create the pump inside a WaterNetwork: the first
' can attach it to a Microgrid, and the second builds it for a Bus. Drop permission is handed to
' the shared DroppableDiagramItemRep dispatcher.
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports Common.Collections
Imports Common.Logging
Imports Common.Databinding
Imports Northwoods.Go

Public Class WaterPumpDropRep
	Inherits DroppableDiagramItemRep

#Region "Fields"

	''' <summary>
	''' Stays Nothing when the single-argument constructor is used, so pumps made from that rep get
	''' a Nothing baseline specification.
	''' </summary>
	Private _InitialBaselineSpec As WaterPumpSpec

	''' <summary>
	''' Either Nothing or a one-element array holding the same spec as _InitialBaselineSpec, as set
	''' by the two-argument constructor.
	''' </summary>
	Private _InitialAllowableSpecs As IEnumerable(Of WaterPumpSpec)

#End Region

#Region "Properties"

	Public ReadOnly Property InitialBaselineSpec As WaterPumpSpec
        Get
            Return _InitialBaselineSpec
        End Get
	End Property

	Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of WaterPumpSpec)
        Get
            Return _InitialAllowableSpecs
        End Get
	End Property

	Public ReadOnly Property PumpName() As String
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
	''' The new pump's name is derived from PumpName and checked against the pumps already in wn.
	''' The allowable specs are copied only when the rep was built with a spec.
	''' </summary>
	Public Overloads Function MakeItem(ByVal wn As WaterNetwork, Optional ByVal mg As Microgrid = Nothing) As WaterPump
		Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterPump)(PumpName, 1, wn.Pumps, True)
		Dim retval As New WaterPump(wn, newName)
		retval.BaselineSpecification = InitialBaselineSpec
		retval.Microgrid = mg
		If InitialAllowableSpecs IsNot Nothing Then InitialAllowableSpecs.CopyTo(retval.Specifications)
		Return retval
	End Function

	''' <summary>
	''' Works like the Microgrid overload, but the pump is constructed for the given Bus and no
	''' Microgrid is assigned.
	''' </summary>
	Public Overloads Function MakeItem(ByVal wn As WaterNetwork, ByVal forBus As Bus) As WaterPump
		Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterPump)(PumpName, 1, wn.Pumps, True)
		Dim retval As New WaterPump(wn, forBus, newName)
		retval.BaselineSpecification = InitialBaselineSpec
		If InitialAllowableSpecs IsNot Nothing Then InitialAllowableSpecs.CopyTo(retval.Specifications)
		Return retval
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return DroppableDiagramItemRep.DispatchAllowedDropEffects(Me, onNode, evt)
	End Function

	Public Overrides Function GetImage() As System.Drawing.Image
		Return My.Resources.Resources.WaterPump
	End Function

#End Region

#Region "Constructor"

	Public Overrides ReadOnly Property EntityType As String
		Get
			Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterPump))
		End Get
	End Property

	Public Sub New(ByVal newWPName As String)
		MyBase.New(newWPName)
	End Sub

	''' <summary>
	''' The same spec goes to both fields, so a pump made from this rep has that spec as its
	''' baseline and as its only allowable spec.
	''' </summary>
	Public Sub New(ByVal newGenName As String, ByVal initSpec As WaterPumpSpec)
		MyBase.New(newGenName)
		Me._InitialBaselineSpec = initSpec
		Me._InitialAllowableSpecs = {initSpec}
	End Sub

#End Region

End Class
