Imports Common.Undoing

Partial Public MustInherit Class DroppableDiagramItemRep

    ''' <summary>
    ''' Drops a bus asset on empty diagram space. A bus asset needs a bus: a new bus is added to
    ''' the diagram's microgrid at the drop point, the asset is put on it beside the bus and linked
    ''' to it, all in one undo pack.
    ''' </summary>
    Protected Function DropBusItemOntoDiagram(Of ItemT As {Class, IMicrogridNode})(
        ByVal onto As ucDiagram,
        ByVal dropPt As System.Drawing.PointF,
        ByVal makeFunc As Func(Of Bus, ItemT),
        ByVal addFunc As Action(Of Bus, ItemT, IUndoPack)
    ) As (ItemT, Line, IUndoPack)

        Dim mg As Microgrid = onto.Microgrid
        Dim newBus As New Bus(mg, Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("Bus", 1, mg.Busses, True, False))
        newBus.Location = dropPt
        Dim newItem As ItemT = makeFunc(newBus)
        Dim undos As UndoPack = MakeDropOnMicrogridUndoPack(newItem)
        mg.Busses.Add(newBus, undos)
        newItem.Location = UtilFuncs.ComputeDropLocation(newItem, newBus, onto.gvDiagram)
        addFunc(newBus, newItem, undos)
        Dim newLine As Line = MDT.UtilFuncs.InstallLine(newBus, newItem, undos)
        Return (newItem, newLine, undos)
    End Function

End Class
