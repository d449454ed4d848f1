Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Entities

Partial Public Class ucVariableSelectionPanel

    ''' <summary>
    ''' A block for each microgrid-level item of the realization that belongs to the microgrid
    ''' itself (items of design options come with their option) and whose specification can vary.
    ''' </summary>
    Private Sub AddMGRVariableSelectionItems(Of ItemT As {Entity, IMicrogridEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
        (realized As IEnumerable(Of ItemT), specOf As Func(Of ItemT, SpecT), inMicrogrid As IEnumerable(Of ItemT))
        If realized Is Nothing Then Exit Sub
        For Each item As ItemT In realized
            If Not BelongsAndVaries(Of ItemT)(item, inMicrogrid) Then Continue For
            AddMGVariableSelectionItem(Of ItemT, SpecT)(item, specOf(item))
        Next item
    End Sub

    ''' <summary>As <see cref="AddMGRVariableSelectionItems"/>, for the items of one bus.</summary>
    Private Sub AddBusVariableSelectionItems(Of ItemT As {Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
        (realized As IEnumerable(Of ItemT), specOf As Func(Of ItemT, SpecT), onBus As IEnumerable(Of ItemT))
        If realized Is Nothing Then Exit Sub
        For Each item As ItemT In realized
            If Not BelongsAndVaries(Of ItemT)(item, onBus) Then Continue For
            AddBusVariableSelectionItem(Of ItemT, SpecT)(item, specOf(item))
        Next item
    End Sub

    Private Shared Function BelongsAndVaries(Of ItemT As ISpecifiedBase)(item As ItemT, owned As IEnumerable(Of ItemT)) As Boolean
        If item Is Nothing Then Return False
        If owned IsNot Nothing AndAlso Not owned.Contains(item) Then Return False
        Return item.BaseSpecifications IsNot Nothing AndAlso item.BaseSpecifications.Count > 1
    End Function

End Class
