' Carries a generator name and optional starting specifications from the inventory tree, and turns
' a drop on a diagram into a new PropaneGenerator on a bus. DoDrop hands the work to the inherited
' DoDropBusItemOntoDiagram. It gives that helper MakeItem as the factory, plus a delegate that
' adds the result to the bus's PropaneGenerators. MakeItem picks a label that is unique on that
' bus and copies the starting specs onto the new generator. DispatchAllowedDropEffects decides
' whether a drop is allowed.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms

Imports Common
Imports Common.Util
Imports Common.Logging
Imports Common.Undoing

''' <summary>
'''Represents a <see cref="PropaneGenerator"/> that can be dragged from the <see cref="ucInventoryTree">inventory tree</see>
'''to be dropped on a document.
''' </summary>
Public Class PropaneGeneratorDropRep
	Inherits DroppableDiagramItemRep
#Region "Properties"
	''' <summary>
	''' Both specs stay Nothing under the name-only constructor, so MakeItem then sets the baseline
	''' to Nothing and copies no allowable specs.
	''' </summary>
	Public ReadOnly Property InitialBaselineSpec() As PropaneGeneratorSpec
	Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of PropaneGeneratorSpec)

	Public ReadOnly Property GeneratorName() As String
		Get
			Return Me.StringID
		End Get
	End Property
#End Region 'Properties

#Region "Methods"
	Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As DragEventArgs)
		' The first lambda builds the generator for the bus the helper chose; the second adds it
		' to that bus's PropaneGenerators, passing along the helper's third argument.
		Me.DoDropBusItemOntoDiagram(Of PropaneGenerator)(onto, evt, Function(b) MakeItem(b), Sub(b, i, u) b.PropaneGenerators.Add(i, u))
	End Sub

	Public Function MakeItem(forBus As Bus) As PropaneGenerator
		Dim Label As String = Me.GeneratorName
		Dim Count As Integer = 1
		' The label is checked against the generators already on this bus, starting from a count
		' of 1.
		Dim NewCntrLbl As String = Identified.UtilFuncs.GenerateTempName(Of PropaneGenerator)(Label, Count, forBus.PropaneGenerators, True, False)
		Dim retval As PropaneGenerator = New PropaneGenerator(forBus, NewCntrLbl) With {.BaselineSpecification = Me.InitialBaselineSpec}
		'
		'Add all allowable specs to new generator...
		If (Me.InitialAllowableSpecs IsNot Nothing) Then
			' Under the two-argument constructor, this copies the single spec that is also the
			' baseline.
			Collections.UtilFuncs.CopyTo(Me.InitialAllowableSpecs, retval.Specifications)
		End If
		'
		Return retval
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		' Nothing type-specific is checked here; the whole decision goes to the shared dispatcher
		' with this rep.
		Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
	End Function

	Public Overrides Function GetImage() As System.Drawing.Image
		Return My.Resources.PropaneGen
	End Function
#End Region 'Methods

#Region "Constructor(s)"
	Public Overrides ReadOnly Property EntityType() As String
		Get
			Return Util.UtilFuncs.GetTypeName(GetType(PropaneGenerator), "Name")
		End Get
	End Property

	Public Sub New(ByVal newGenName As String)
		MyBase.New(newGenName)
	End Sub

	Public Sub New(ByVal newGenName As String, ByVal initSpec As PropaneGeneratorSpec)
		MyBase.New(newGenName)
		Me.InitialBaselineSpec = initSpec
		Me.InitialAllowableSpecs = {initSpec}
	End Sub
#End Region 'Constructor(s)

End Class
