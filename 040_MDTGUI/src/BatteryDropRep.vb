Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' The palette item for a battery: dropped on a bus, or on an asset that leads to one, it adds a
''' new battery to that bus; dropped on empty diagram space it adds one with a bus of its own.
''' </summary>
Public Class BatteryDropRep
    Inherits DroppableDiagramItemRep

    Public ReadOnly Property InitialBaselineSpec As BatterySpec

    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of BatterySpec)

    Public ReadOnly Property BatteryName As String
        Get
            Return StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)
        ' The new battery is added to the bus through the drop's undo pack.
        DoDropBusItemOntoDiagram(Of Battery)(onto, evt, Function(b) MakeItem(b), Sub(b, i, u) b.Batteries.Add(i, u))
    End Sub

    ''' <summary>
    ''' The name is made unique against the bus's existing batteries, starting from BatteryName.
    ''' </summary>
    Public Function MakeItem(forBus As Bus) As Battery
        Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of Battery)(BatteryName, 1, forBus.Batteries, True, False)
        Dim newBat As New Battery(forBus, newName)
        newBat.BaselineSpecification = InitialBaselineSpec
        ' With the one-argument constructor both specs stay Nothing: no baseline is set and no
        ' specifications are copied.
        If InitialAllowableSpecs IsNot Nothing Then Common.Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, newBat.Specifications)
        Return newBat
    End Function

    Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DispatchAllowedDropEffects(Of BatteryDropRep)(Me, onNode, evt, Nothing)
    End Function

    Public Overrides Function GetImage() As Image
        Return My.Resources.Battery
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(Battery), "Name")
        End Get
    End Property

    Public Sub New(newBatName As String)
        MyBase.New(newBatName)
    End Sub

    ''' <summary>
    ''' The single spec becomes both the baseline and the only allowable spec.
    ''' </summary>
    Public Sub New(newBatName As String, initSpec As BatterySpec)
        MyBase.New(newBatName)
        _InitialBaselineSpec = initSpec
        _InitialAllowableSpecs = {initSpec}
    End Sub

End Class
