Partial Class frmEditLoadSection

    ''' <summary>
    ''' Listens to the load section being edited: its affiliated values, the adding and removing
    ''' of its load configurations, and the values of each configuration. Mirrored by
    ''' <see cref="RemoveLoadSectionHandlers"/>.
    ''' </summary>
    Protected Overridable Sub AddLoadSectionHandlers(ByVal l As LoadSection)
        If l Is Nothing Then Exit Sub
        AddAllAffiliatedValueEvents(Of frmEditLoadSection, LoadSection)(l, Me)
        AddHandler l.AddedLoadDataSet, AddressOf loadSection_AddedLoadDataSet
        AddHandler l.AddLoadDataSetCanceled, AddressOf loadSection_AddLoadDataSetCanceled
        AddHandler l.RemovedLoadDataSet, AddressOf loadSection_RemovedLoadDataSet
        AddHandler l.RemoveLoadDataSetCanceled, AddressOf loadSection_RemoveLoadDataSetCanceled
        AddAllTierConfigHandlers(l)
    End Sub

    ''' <summary>Undoes <see cref="AddLoadSectionHandlers"/>.</summary>
    Protected Overridable Sub RemoveLoadSectionHandlers(ByVal l As LoadSection)
        If l Is Nothing Then Exit Sub
        RemoveAllAffiliatedValueEvents(Of frmEditLoadSection, LoadSection)(l, Me)
        RemoveHandler l.AddedLoadDataSet, AddressOf loadSection_AddedLoadDataSet
        RemoveHandler l.AddLoadDataSetCanceled, AddressOf loadSection_AddLoadDataSetCanceled
        RemoveHandler l.RemovedLoadDataSet, AddressOf loadSection_RemovedLoadDataSet
        RemoveHandler l.RemoveLoadDataSetCanceled, AddressOf loadSection_RemoveLoadDataSetCanceled
        RemoveAllTierConfigHandlers(l)
    End Sub

End Class
