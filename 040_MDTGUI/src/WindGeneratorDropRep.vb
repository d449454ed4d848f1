' Drag-and-drop palette item that creates wind generators on diagram buses. On drop, the shared
' bus-drop helper calls MakeItem for the target bus and adds the result to that bus's
' WindGenerators along with the helper's third argument. MakeItem gives the generator a name based
' on StringID that is chosen against the bus's existing generators, and it applies the initial
' specifications held by this item.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports Common
Imports Common.Identified.UtilFuncs
Imports Common.Undoing
Imports DRANONO
Imports Northwoods.Go
Imports Common.Logging
Imports Common.Collections
Imports Common.Util

Public Class WindGeneratorDropRep
  Inherits DroppableDiagramItemRep

  ''' <summary>
  ''' Set only by the two-argument constructor; with the one-argument constructor these stay
  ''' Nothing, so the generator gets no baseline and no allowable specs are copied.
  ''' </summary>
  Public ReadOnly Property InitialBaselineSpec As WindGeneratorSpec
  Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of WindGeneratorSpec)
  Public ReadOnly Property GeneratorName As String
    Get
      Return Me.StringID
    End Get
  End Property

  Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)

    Me.DoDropBusItemOntoDiagram(onto, evt, Function(b) Me.MakeItem(b), Sub(b, i, u) b.WindGenerators.Add(i, u))

  End Sub
  Public Function MakeItem(forBus As Bus) As WindGenerator

    Dim workVar As Int32 = 1
    ' The name stem is GeneratorName, with 1 as the starting counter and the bus's current
    ' generators as the set to check against.
    Dim genName As String = GenerateTempName(Me.GeneratorName,
                                             workVar,
                                             forBus.WindGenerators,
                                             True,
                                             False)
    Dim result As WindGenerator = New WindGenerator(forBus, genName)
    result.BaselineSpecification = Me.InitialBaselineSpec
    If Me.InitialAllowableSpecs IsNot Nothing Then
      ' Each spec is copied into the generator's keyed collection of allowable specifications.
      Common.Collections.UtilFuncs.CopyTo(Of WindGeneratorSpec, Common.Databinding.IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec))(Me.InitialAllowableSpecs, result.Specifications)
    End If

    Return result

  End Function
  Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)

    ' The decision is delegated to the shared dispatcher, typed to this rep class.
    Return DroppableDiagramItemRep.DispatchAllowedDropEffects(Of WindGeneratorDropRep)(Me, onNode, evt, Nothing)

  End Function
  Public Overrides Function GetImage() As System.Drawing.Image

    Return My.Resources.WindGenerator

  End Function
  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(WindGenerator), "Name")
    End Get
  End Property

#Region " CTOR "

  Public Sub New(newGenName As String)
    MyBase.New(newGenName)
    'nothing
  End Sub
  Public Sub New(newGenName As String, initSpec As WindGeneratorSpec)
    MyBase.New(newGenName)
    Me._InitialBaselineSpec = initSpec
    ' The single given spec serves as both the baseline and the only allowable spec.
    Me._InitialAllowableSpecs = New WindGeneratorSpec() {initSpec}
  End Sub

#End Region

End Class
