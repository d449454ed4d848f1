' Lets a hydro generator be dragged from a palette and dropped onto a bus in a diagram. DoDrop
' passes the shared bus-drop routine a factory, MakeItem, plus an adder that puts the new
' generator into that bus's collection. MakeItem builds a name unique among the bus's existing
' generators from the item's string ID. It then seeds the baseline and allowable specifications
' supplied at construction.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go
Public Class HydroGeneratorDropRep
    Inherits DroppableDiagramItemRep
    Public ReadOnly Property InitialBaselineSpec As HydroGeneratorSpec
    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of HydroGeneratorSpec)
    Public ReadOnly Property GeneratorName As String
        Get
            Return Me.StringID
        End Get
    End Property
    Public Overrides Sub DoDrop(onto As GUI.ucDiagram, evt As System.Windows.Forms.DragEventArgs)
        ' The adder passes the undo pack along, so the insertion can be undone.
        Me.DoDropBusItemOntoDiagram(Of HydroGenerator)(onto, evt, Function(b As Bus) Me.MakeItem(b), Function(b As Bus, i As HydroGenerator, u As IUndoPack) b.HydroGenerators.Add(i, u))
    End Sub
    Public Overloads Function MakeItem(forBus As Bus) As HydroGenerator
        Dim newName As String = Me.GeneratorName
        Dim i As Integer = 1
        ' The counter starts at 1 and the candidate name is checked against the generators already
        ' on this bus.
        Dim tempName As String = Common.Identified.UtilFuncs.GenerateTempName(Of HydroGenerator)(newName, i, forBus.HydroGenerators, True, False)

        Dim newGen As HydroGenerator = New HydroGenerator(forBus, tempName)
        With newGen
            .BaselineSpecification = Me.InitialBaselineSpec
            ' With the one-argument constructor both initial specs stay Nothing, so the baseline
            ' is set to Nothing and nothing is copied.
            If Me.InitialAllowableSpecs IsNot Nothing Then
                Common.Collections.UtilFuncs.CopyTo(Of HydroGeneratorSpec, IKeyedCollectionWithUndo(Of Guid, HydroGeneratorSpec))(Me.InitialAllowableSpecs, newGen.Specifications)
            End If
            Return newGen
        End With

    End Function
    Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        ' The shared dispatcher decides the effect and returns any log with it.
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function
    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.HydroGenerator
    End Function
    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(HydroGenerator), "Name")
        End Get
    End Property
    Public Sub New(ByVal newGenName As String)
        MyBase.New(newGenName)

    End Sub
    Public Sub New(ByVal newGenName As String, ByVal initSpec As HydroGeneratorSpec)
        MyBase.New(newGenName)
        Me.InitialBaselineSpec = initSpec
        ' The allowable set holds only the baseline spec, so MakeItem copies that single spec into
        ' the generator's Specifications.
        Me.InitialAllowableSpecs = New HydroGeneratorSpec() {initSpec}
    End Sub
End Class
