' Represents an inverter that can be dragged onto a diagram. When it is dropped on a bus, it
' builds a new Inverter whose name is generated against that bus's existing inverters, then adds
' it to the bus's inverter list with an undo pack. The spec given at construction becomes both the
' baseline and the only allowable specification of every inverter it makes.
Imports System.Windows.Forms
Imports Northwoods.Go
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Public Class InverterDropRep : Inherits DroppableDiagramItemRep
    Private ReadOnly _InitialBaselineSpec As InverterSpec
    Private ReadOnly _InitialAllowableSpecs As IEnumerable(Of InverterSpec)
    Public ReadOnly Property InitialBaselineSpec As InverterSpec
        Get
            Return _InitialBaselineSpec
        End Get
    End Property
    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of InverterSpec)
        Get
            Return _InitialAllowableSpecs
        End Get
    End Property
    Public ReadOnly Property InverterName As String
        Get
            Return StringID
        End Get
    End Property
    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As DragEventArgs)
        ' The shared drop routine gets two delegates: one builds the inverter for the target bus,
        ' and the other adds it to that bus's inverters, passing along the undo pack.
        Me.DoDropBusItemOntoDiagram(onto, evt,
                             Function(b As Bus) MakeItem(b),
                             Function(b As Bus, i As Inverter, u As IUndoPack) b.Inverters.Add(i, u))
    End Sub
    Public Function MakeItem(ByVal forBus As Bus) As Inverter
        Dim newName As String = InverterName
        Dim i As Integer = 1
        ' The name starts from StringID, with a counter beginning at 1, and is checked against the
        ' inverters the bus already holds.
        Dim modifiedName As String = GenerateTempName(Of Inverter)(newName, i, forBus.Inverters, True, False)
        Dim ret As Inverter = New Inverter(forBus, modifiedName) With {.BaselineSpecification = InitialBaselineSpec}
        ' Allowable specs are copied only when set, so an inverter made by the name-only
        ' constructor gets no added specifications.
        If InitialAllowableSpecs IsNot Nothing Then Common.Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, ret.Specifications)
        Return ret
    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal onNode As GoObject, ByVal evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Common.Logging.Log)
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function
    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.Inverter
    End Function
    Public Overrides ReadOnly Property EntityType As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(Inverter), "Name")
        End Get
    End Property
    ''' <summary>
    ''' Leaves both initial specs Nothing, so made inverters have a Nothing baseline.
    ''' </summary>
    Public Sub New(ByVal newInvName As String)
        MyBase.New(newInvName)
    End Sub
    Public Sub New(ByVal newGenName As String, ByVal initSpec As InverterSpec)
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        ' The allowable set starts as a one-element array holding the baseline spec itself.
        _InitialAllowableSpecs = {initSpec}
    End Sub
End Class
