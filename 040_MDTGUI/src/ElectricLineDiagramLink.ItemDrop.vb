Imports Common.Databinding
Imports Common.Undoing

Partial Public Class ElectricLineDiagramLink

    ''' <summary>
    ''' Puts a newly made microgrid element (a bus, switch, transformer or node) where it was
    ''' dropped, adds it to the given microgrid list and splits this line around it, all in one
    ''' undo pack.
    ''' </summary>
    ''' <returns>The element, now in the microgrid and on the line.</returns>
    Private Function ExecuteMGItemDrop(Of T As {IMicrogridNode, ILocated})(onto As ucDiagram, item As T,
                                                                        intoList As IKeyedCollectionWithUndo(Of Guid, T)) As IMicrogridEntity
        If item Is Nothing Then Return Nothing
        Dim undos As UndoPack = MakeDropOnOtherUndoPack(item, myLine)
        item.Location(undos) = onto.gvDiagram.LastInput.DocPoint
        intoList.Add(item, undos)
        DropAssetOnLine(item, myLine, undos)
        Return item
    End Function

End Class
