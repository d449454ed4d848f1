''' <summary>
''' Builds a file-dialog filter string with one pair per FileFormat, such as "Text (*.txt)|*.txt",
''' and keeps the formats in the same order. The default indexer, counting from zero, returns the
''' format behind the pair at that position. With no formats, Filter is an empty string.
''' </summary>
Public Class FileFilterMap

#Region "Fields"

    Private _filter As String
    Public ReadOnly Property Filter As String
        Get
            Return _filter
        End Get
    End Property

    Default Public ReadOnly Property FormatGroup(index As Integer) As Serialization.FileFormat
        Get
            Return _indexMap(index)
        End Get
    End Property
    Private ReadOnly _indexMap As New List(Of Serialization.FileFormat)

#End Region

#Region "Methods"

    Protected Sub BuildFilterAndMap(formats As IEnumerable(Of Serialization.FileFormat))
        _filter = ""

        For Each fmt In formats
            ' A bar separator is added before every pair except the first, because the map is
            ' still empty when the first pair is written.
            If _indexMap.Count > 0 Then _filter &= "|"
            _filter &= BuildFilter(fmt)
            _indexMap.Add(fmt)
        Next
    End Sub
    Protected Function BuildFilter(format As Serialization.FileFormat) As String
        Dim exts = "*" & format.Extension
        Return format.Name & " (" & exts & ")|" & exts
    End Function

#End Region

#Region "Constructors"

    Public Sub New(ParamArray groups As FileFormat())
        Me.New(groups.AsEnumerable())
    End Sub
    Public Sub New(group As FileFormatGroup)
        ' The cast makes the call resolve to the IEnumerable overload, and the group's formats
        ' arrive in HashSet order.
        Me.New(DirectCast(group.Formats, IEnumerable(Of Serialization.FileFormat)))
    End Sub
    Public Sub New(formats As IEnumerable(Of Serialization.FileFormat))
        BuildFilterAndMap(formats)
    End Sub

#End Region

End Class
