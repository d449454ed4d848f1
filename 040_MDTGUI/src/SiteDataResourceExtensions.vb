Imports System.Runtime.CompilerServices
Imports Common.Undoing

''' <summary>
''' What the resource editors ask of a site resource beyond its own members: the site it belongs
''' to (the one site of the running application) and taking over the values of a stored profile.
''' </summary>
Public Module SiteDataResourceExtensions

    ''' <summary>The site the resource belongs to: the application's site.</summary>
    <Extension()> Public Function Site(res As SiteDataResource) As Global.MDT.Site
        Return If(Driver.INSTANCE Is Nothing, Nothing, Driver.INSTANCE.Site)
    End Function

    ''' <summary>
    ''' Gives the resource the timing and the values of the profile's resource, all under one undo
    ''' pack. A profile made from the resource itself changes nothing.
    ''' </summary>
    <Extension()> Public Sub ApplyStoredProfile(res As SiteDataResource, profile As StoredResourceProfile, undos As IUndoPack)
        If res Is Nothing OrElse profile Is Nothing Then Exit Sub
        Dim src As SiteDataResource = profile.DataResource
        If src Is Nothing OrElse src Is res Then Exit Sub
        If undos Is Nothing Then undos = New UndoPack("Apply stored profile " & Common.Entities.UtilFuncs.GetTypeAndIDString(profile) &
                                                      " to " & Common.Entities.UtilFuncs.GetTypeAndIDString(res))
        res.SetPeriodAndInterval(src.Period, src.PeriodUnits, src.Interval, src.IntervalUnits, undos)
        Dim srcData As IListWithUndo(Of Double) = src.LoadDataList
        Dim dstData As IListWithUndo(Of Double) = res.LoadDataList
        If srcData Is Nothing OrElse dstData Is Nothing Then Exit Sub
        For i As Integer = 0 To Math.Min(srcData.Count, dstData.Count) - 1
            If dstData(i) <> srcData(i) Then dstData.Item(i, undos) = srcData(i)
        Next i
    End Sub

End Module
