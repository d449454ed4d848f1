''' <summary>
''' Provides utility methods for certain <see cref="DateRangeMap(Of T)"/> cloning and conversion procedures.
''' </summary>
Public NotInheritable Class DateRangeMapCloner(Of T As Class)

    ''' <summary>
    ''' Clones a <see cref="DateRangeMap(Of T)"/> with derived <c>T2</c> objects into one with base <c>T</c> objects.
    ''' </summary>
    ''' <typeparam name="T2"></typeparam>
    ''' <param name="toCopy"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Note that if a DateRangeMap of ShiftEventData objects is cloned to DateRange of ShiftEventData objects this way, one also causes all the shift objects to no longer reference the map.
    ''' </remarks>
    Public Shared Function Clone(Of T2 As {Class, T})(toCopy As IReadOnlyDateRangeMap(Of T2)) As DateRangeMap(Of T)
        ' The view presents toCopy's entries typed as T without copying them, which lets the
        ' DateRangeMap(Of T) constructor take a map of the derived type.
        Return New DateRangeMap(Of T)(New DateRangeMapBaseView(Of T2, T)(toCopy), True)
    End Function
End Class
