''' <summary>
''' Builds a file-dialog filter string with one description and pattern pair per FileFormatGroup,
''' and keeps the groups in the same order in Groups. Groups(i), counting from zero, is the group
''' behind the i-th pair. For example, a group named Images whose formats hold .png and .jpg gives
''' "Images (*.png;*.jpg)|*.png;*.jpg". Groups without formats are left out of both the filter and
''' Groups.
''' </summary>
Public Class FileFilterGroupMap

#Region "Fields"

    Private _filter As String
    Public ReadOnly Property Filter As String
        Get
            Return _filter
        End Get
    End Property

    Private ReadOnly _indexMap As Collections.List(Of Serialization.FileFormatGroup)
    Public ReadOnly Property Groups As Collections.IReadOnlyList(Of Serialization.FileFormatGroup)
        Get
            Return _indexMap
        End Get
    End Property

#End Region

#Region "Methods"

    Protected Sub BuildFilterAndMap(groups As IEnumerable(Of Serialization.FileFormatGroup))
        ' Groups with no formats are filtered out so that Groups indexes stay aligned with the
        ' pairs. If none remain, Filter stays Nothing and Groups stays empty.
        Dim e = groups.Where(Function(g) g.Formats.Count > 0).GetEnumerator()
        If Not e.MoveNext() Then Exit Sub

        Dim str = BuildFilter(e.Current)
        _filter = str
        _indexMap.Add(e.Current)

        While e.MoveNext()
            ' A bar separates pairs; one is written only before the second and later pairs.
            _filter &= "|"
            str = BuildFilter(e.Current)
            _filter &= str
            _indexMap.Add(e.Current)
        End While
    End Sub
    Protected Function BuildFilter(group As Serialization.FileFormatGroup) As String
        Dim index As Integer = 0
        Dim exts As String = String.Empty
        ' Patterns are joined with semicolons in the HashSet's enumeration order.
        For Each fmt In group.Formats
            If index <> 0 Then exts &= ";"
            exts &= "*" & fmt.Extension
            index += 1
        Next

        BuildFilter = group.Name
        ' Without formats only the name is returned, with no pattern half.
        If group.Formats.Count > 0 Then BuildFilter &= " (" & exts & ")|" & exts
    End Function

#End Region

#Region "Constructors"

    Public Sub New(ParamArray groups As FileFormatGroup())
        Me.New(groups.AsEnumerable())
    End Sub
    Public Sub New(groups As IEnumerable(Of Serialization.FileFormatGroup))
        _indexMap = New Collections.List(Of Serialization.FileFormatGroup)(4)
        BuildFilterAndMap(groups)
    End Sub

#End Region

End Class
