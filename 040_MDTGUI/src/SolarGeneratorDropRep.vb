' Palette item that, when dropped on the diagram, builds a SolarGenerator for the target bus and
' adds it to that bus's SolarGenerators collection. DoDrop passes MakeItem and an add callback to
' the inherited DoDropBusItemOntoDiagram. MakeItem names the new generator from StringID and seeds
' its specifications from the constructor's spec.
Imports Common.Undoing
Imports Northwoods.Go
Imports System.ComponentModel
Imports Common.Util
Imports Common.Logging

''' <summary>
''' A representation of SolarGeneratorSpec. that can be put on a palette.  Being dragged onto a Bus will create a corresponding SolarGenerator on that Bus.
''' </summary>
Public Class SolarGeneratorDropRep
    Inherits DroppableDiagramItemRep

    ''' <summary>
    ''' With this constructor both spec properties stay Nothing, so MakeItem sets no baseline and
    ''' copies no specifications.
    ''' </summary>
    Public Sub New(ByVal newGenName As String)
        MyBase.New(newGenName)
    End Sub

    Public Sub New(ByVal newGenName As String,
                   ByVal initSpec As SolarGeneratorSpec)
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        ' The allowable set holds only the baseline spec.
        _InitialAllowableSpecs = New SolarGeneratorSpec() {initSpec}
    End Sub

    Public ReadOnly Property InitialBaselineSpec() As SolarGeneratorSpec

    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of SolarGeneratorSpec)

    Public ReadOnly Property GeneratorName() As String
        Get
            Return StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(ByVal onto As MDT.GUI.ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        ' MakeItem builds the generator for the target bus, and the lambda adds it to that bus's
        ' collection along with the pack value the helper supplies.
        DoDropBusItemOntoDiagram(Of SolarGenerator)(onto, evt, AddressOf MakeItem, Function(bus, gen, pack) bus.SolarGenerators.Add(gen, pack))
    End Sub

    Public Function MakeItem(ByVal forBus As Bus) As SolarGenerator
        Dim genName = GeneratorName
        Dim count = 1
        ' The name is derived from GeneratorName against the names already in this bus's generator
        ' collection, with count starting at 1.
        Dim tempGenName As String = Common.Identified.UtilFuncs.GenerateTempName(Of SolarGenerator)(genName, count, forBus.SolarGenerators, True, False)
        Dim item As New SolarGenerator(forBus, tempGenName) With {.BaselineSpecification = InitialBaselineSpec}
        ' This is Nothing only when the one-argument constructor was used.
        If InitialAllowableSpecs IsNot Nothing Then
            Common.Collections.UtilFuncs.CopyTo(Of SolarGeneratorSpec, Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SolarGeneratorSpec))(InitialAllowableSpecs, item.Specifications)
        End If
        Return item
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return DispatchAllowedDropEffects(Of SolarGeneratorDropRep)(Me, onNode, evt, Nothing)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.PV
    End Function

    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(SolarGenerator), "Name")
        End Get
    End Property
End Class
