Partial Public MustInherit Class TechnologySuboption

    ''' <summary>
    ''' What this suboption draws from each <see cref="Resource"/>, keyed by the resource's GUID: for
    ''' each implementation date, the amount drawn over each date range.
    ''' </summary>
    Private ReadOnly _resMods As New Common.Collections.Dictionary(Of Guid, EffectMap(Of Resource, Double))

    ''' <summary>
    ''' The effects of this suboption on the given resource, or Nothing where it draws nothing from it.
    ''' </summary>
    Public ReadOnly Property ResourceEffects(ByVal ofRes As Resource) As EffectMap(Of Resource, Double)
        Get
            Dim effs As EffectMap(Of Resource, Double) = Nothing
            If ofRes IsNot Nothing Then _resMods.TryGetValue(ofRes.GUID, effs)
            Return effs
        End Get
    End Property

End Class
