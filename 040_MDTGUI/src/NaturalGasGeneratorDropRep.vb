' Serves as the drag-and-drop template for adding a natural gas generator to a bus on the diagram.
' It keeps the name captured when the drag starts and, optionally, one initial specification. When
' the item is dropped, DoDrop hands DoDropBusItemOntoDiagram two lambdas. One builds the generator
' through MakeItem for the target bus, and the other adds it to that bus's generator collection
' under the drop's undo pack. MakeItem derives the generator's name from the stored name. It then
' applies the stored baseline and allowable specifications.
Imports Common
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified
Imports Northwoods.Go

Imports MDT.UtilFuncs

Public Class NaturalGasGeneratorDropRep : Inherits DroppableDiagramItemRep

    ''' <summary>
    ''' With this constructor both specification fields stay Nothing, so MakeItem produces a
    ''' generator with no baseline and copies no allowable specifications.
    ''' </summary>
    Public Sub New(ByVal newGenName As String)
        MyBase.New(newGenName)
    End Sub

    ''' <summary>
    ''' The single spec becomes both the baseline and the only allowable spec, so a generator built
    ''' from this template starts with a one-element specification list.
    ''' </summary>
    Public Sub New(ByVal newGenName As String, initSpec As NaturalGasGeneratorSpec)
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        _InitialAllowableSpecs = New NaturalGasGeneratorSpec() {initSpec}
    End Sub

    Private _InitialBaselineSpec As NaturalGasGeneratorSpec
    ''' <summary>
    ''' Nullable.
    ''' </summary>
    Public ReadOnly Property InitialBaselineSpec As NaturalGasGeneratorSpec
        Get
            Return _InitialBaselineSpec
        End Get
    End Property

    Private _InitialAllowableSpecs As IEnumerable(Of NaturalGasGeneratorSpec)
    ''' <summary>
    ''' Nullable.
    ''' </summary>
    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of NaturalGasGeneratorSpec)
        Get
            Return _InitialAllowableSpecs
        End Get
    End Property

    Public ReadOnly Property GeneratorName As String
        Get
            ' StringID is the name passed to the base constructor, and MakeItem uses it as the
            ' seed for the generator's name.
            Return StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        ' The adder receives the undo pack u, so the insertion into the bus's collection can be
        ' undone with the rest of the drop.
        DoDropBusItemOntoDiagram(onto, evt,
                                 Function(b) MakeItem(b),
                                 Sub(b, i, u) b.NaturalGasGenerators.Add(i, u))
    End Sub

    Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function

    Public Function MakeItem(forBus As Bus) As NaturalGasGenerator
        Dim genName As String = GeneratorName
        Dim namenum As Integer = 1
        ' GenerateTempName is given the bus's existing generators, so the chosen name is checked
        ' against generators on that bus only, starting from counter 1.
        Dim tempName As String = GenerateTempName(Of NaturalGasGenerator)(genName, namenum, forBus.NaturalGasGenerators, True, False)
        Dim gen As New NaturalGasGenerator(forBus, tempName) With {.BaselineSpecification = Me.InitialBaselineSpec}
        With gen
            ' The allowable list is Nothing when the one-argument constructor was used, so copying
            ' is skipped and the generator keeps its own default Specifications.
            If InitialAllowableSpecs IsNot Nothing Then
                Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, .Specifications)
            End If
        End With
        Return gen
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.NaturalGasGen
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return GetTypeName(GetType(NaturalGasGenerator), "Name")
        End Get
    End Property
End Class
