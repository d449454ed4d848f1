' Turns a switch dragged from the palette into a new Switch in the diagram's microgrid. DoDrop
' hit-tests the drop point. On empty space it builds a switch with MakeItem, places it at that
' point and adds it to the microgrid's switches with an undo pack. Over any object it hands the
' drop to the shared dispatch. MakeItem seeds the new switch's specifications from whatever the
' constructor stored.
Option Strict On
Option Explicit On
Option Infer On

Imports C1.Win.C1SuperTooltip
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing

''' <summary>
''' Drop rep for the switches in the diagram.
''' </summary>
Public Class SwitchDropRep : Inherits DroppableDiagramItemRep

    Public ReadOnly Property InitialBaselineSpec As SwitchSpec

    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of SwitchSpec)

    Public ReadOnly Property SwitchName As String
        Get
            Return StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)

        'find the document coordinates for the drop
        Dim loc As PointF = onto.gvDiagram.LastInput.DocPoint

        Dim obj = onto.GetObjectAtPoint(loc, True, True, True, False)

        'does nothing if the drop is on an existing switch because switches cannot contain any other types.
        If obj Is Nothing Then
            Dim mg As Microgrid = onto.Microgrid
            Dim newSw = MakeItem(mg)
            ' The location is set before the add, so the switch enters the collection already at
            ' the drop point.
            newSw.Location = loc
            Dim pack = MakeDropOnMicrogridUndoPack(newSw)
            mg.Switches.Add(newSw, pack)
        Else
            'other objects will dispatch using the usual mechanisms.
            DispatchDropAction(onto, Me, obj, evt)
        End If
    End Sub

    Public Function MakeItem(mg As Microgrid) As Switch
        Dim baseName = SwitchName
        Dim objNum As Integer = 1
        ' Derives the name from SwitchName, starting at number 1, and checks it against the
        ' microgrid's existing switches.
        Dim fullName = Common.Identified.UtilFuncs.GenerateTempName(Of Switch)(baseName, objNum, mg.Switches, True, False)
        Dim newSwitch = New Switch(mg, fullName) With {.BaselineSpecification = InitialBaselineSpec}
        ' After the one-argument constructor this is Nothing, so the switch gets only
        ' InitialBaselineSpec, which is also Nothing.
        If Me.InitialAllowableSpecs IsNot Nothing Then
            Common.Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, newSwitch.Specifications)
        End If
        Return newSwitch
    End Function

    Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)

        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function

    Public Overrides Function GetImage() As Image
        Return My.Resources.OpenSwitch
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(Switch), "Name")
        End Get
    End Property

    Public Sub New(newSwName As String)
        MyBase.New(newSwName)
    End Sub

    Public Sub New(newGenName As String, initSpec As SwitchSpec)
        MyBase.New(newGenName)
        Me.InitialBaselineSpec = initSpec
        ' The allowable list holds just the baseline spec, so MakeItem copies that single spec
        ' into the new switch's specifications.
        Me.InitialAllowableSpecs = {initSpec}
    End Sub

End Class
