' Stores FileFormatGroup lists under caller-chosen tag objects, with DEFAULT_TAG used for
' overloads without a tag and for a tag of Nothing passed to AddGroup(tag, group). Lookups by
' extension scan a tag's groups in the order they were added. CreateFilterMap builds one
' FileFilterGroupMap per tag into a cache and reuses it. AddGroup discards that cache, and so does
' deserialization, because the cache field is not serialized. The next CreateFilterMap call then
' rebuilds the maps from the current groups.
Imports Common.Collections

<Serializable()> Public Class FileFormatManager

#Region "Fields"

    ''' <summary>
    ''' A default tag value for this manager object.
    ''' </summary>
    <NonSerialized()> Public Shared ReadOnly DEFAULT_TAG As New Object

    Private ReadOnly _groups As New Dictionary(Of Object, List(Of FileFormatGroup))

    <NonSerialized()> Private _filterMap As Dictionary(Of Object, FileFilterGroupMap)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Add a group under a tag.
    ''' </summary>
    Public Sub AddGroup(tag As Object, group As FileFormatGroup)
        ' Dictionary keys cannot be Nothing, so a Nothing tag is filed under DEFAULT_TAG.
        If tag Is Nothing Then tag = DEFAULT_TAG

        Dim l As List(Of FileFormatGroup) = Nothing
        If Not _groups.TryGetValue(tag, l) Then : l = New List(Of FileFormatGroup)(1) : _groups.Add(tag, l) : End If
        l.Add(group)
        ' Any new group makes the cached filter maps stale, so the cache is discarded and rebuilt
        ' on the next CreateFilterMap.
        _filterMap = Nothing
    End Sub

    ''' <summary>
    ''' Add a group under a default tag.
    ''' </summary>
    Public Sub AddGroup(group As FileFormatGroup)
        AddGroup(DEFAULT_TAG, group)
    End Sub

    Public Sub AddGroup(tag As Object, name As String, ParamArray formats As FileFormat())
        AddGroup(tag, New FileFormatGroup(name, formats))
    End Sub

    Public Sub AddGroup(name As String, ParamArray formats As FileFormat())
        AddGroup(DEFAULT_TAG, name, formats)
    End Sub

    Public Sub AddGroup(tag As Object, ParamArray formats As FileFormat())
        ' CStr(Nothing) selects the named overload, so the group takes its name from the first
        ' format.
        AddGroup(tag, CStr(Nothing), formats)
    End Sub

    Public Sub AddGroup(ParamArray formats As FileFormat())
        AddGroup(DEFAULT_TAG, CStr(Nothing), formats)
    End Sub

    Public Function GetGroupIndex(ext As String) As Integer
        Return GetGroupIndex(DEFAULT_TAG, ext)
    End Function

    ''' <summary>
    ''' The result is the position in FormatGroups(tag), in the order the groups were added. It is
    ''' -1 for an unknown tag or an unmatched extension.
    ''' </summary>
    Public Function GetGroupIndex(tag As Object, ext As String) As Integer
        ext = PrepareExtension(ext)

        Dim l As List(Of FileFormatGroup) = Nothing
        If Not _groups.TryGetValue(tag, l) Then Return -1

        For i = 0 To l.Count - 1
            ' The extension is already normalized here, and GetFileFormat normalizes it again the
            ' same way.
            If l(i).GetFileFormat(ext) IsNot Nothing Then Return i
        Next

        Return -1
    End Function

    Public Function GetGroup(ext As String) As FileFormatGroup
        Return GetGroup(DEFAULT_TAG, ext)
    End Function

    Public Function GetGroup(tag As Object, ext As String) As FileFormatGroup
        ext = PrepareExtension(ext)

        Dim l As List(Of FileFormatGroup) = Nothing
        If Not _groups.TryGetValue(tag, l) Then Return Nothing

        For Each g In l
            ' The first group that was added and contains the extension wins, even if later groups
            ' contain it too.
            If g.GetFileFormat(ext) IsNot Nothing Then Return g
        Next

        Return Nothing
    End Function

    Public Function GetFileFormat(ext As String) As FileFormat
        Return GetFileFormat(DEFAULT_TAG, ext)
    End Function

    Public Function GetFileFormat(tag As Object, ext As String) As FileFormat
        ' GetGroup and the group's GetFileFormat each normalize the extension, so ext can be
        ' passed unprepared.
        Dim g = GetGroup(tag, ext)
        If g Is Nothing Then Return Nothing
        Return g.GetFileFormat(ext)
    End Function

    Public Function CreateFilterMap() As FileFilterGroupMap
        Return CreateFilterMap(DEFAULT_TAG)
    End Function

    Public Function CreateFilterMap(tag As Object) As FileFilterGroupMap
        ' A Nothing cache means a group was added or the object was deserialized since the last
        ' build.
        If _filterMap Is Nothing Then RebuildFilterMapCache()

        Dim fmp As FileFilterGroupMap = Nothing
        ' A tag with no groups gives Nothing. Otherwise the same cached map instance is returned
        ' on each call until the cache is rebuilt.
        If Not _filterMap.TryGetValue(tag, fmp) Then Return Nothing
        Return fmp
    End Function

    Protected Sub RebuildFilterMapCache()
        _filterMap = New Dictionary(Of Object, FileFilterGroupMap)(_groups.Count)
        For Each pair In _groups
            'This line depends on IEnumerable(Of FileFormatGroup) being an upcast of List(Of FileFormatGroup)
            _filterMap.Add(pair.Key, New FileFilterGroupMap(pair.Value))
        Next
    End Sub

    Public Sub Clear()
        _groups.Clear()
        ' The cache is emptied rather than discarded, so filter maps are not rebuilt until
        ' AddGroup runs again.
        If _filterMap IsNot Nothing Then _filterMap.Clear()
    End Sub

#End Region

#Region "Properties"

#Region "Group Properties"

    Public ReadOnly Property FormatGroups As IReadOnlyList(Of FileFormatGroup)
        Get
            Return Me.FormatGroups(DEFAULT_TAG)
        End Get
    End Property

    Public ReadOnly Property FormatGroups(tag As Object) As IReadOnlyList(Of FileFormatGroup)
        Get
            Dim l As List(Of FileFormatGroup) = Nothing
            _groups.TryGetValue(tag, l)
            ' An unknown tag leaves l as Nothing, so the result is Nothing rather than an empty
            ' list. A known tag returns the stored list itself.
            Return l
        End Get
    End Property

#End Region

#End Region

End Class
