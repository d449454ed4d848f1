' Describes a named set of FileFormat values. The formats live in a HashSet, so a format equal by
' name and extension is stored only once. Extensions is a cached list derived from the formats:
' AddFormat clears it, and it is rebuilt on the next read. Because that cache is not serialized,
' it is also rebuilt after deserialization. Equality and hashing use the name and the set of
' formats, regardless of order.
Imports Common.Collections
Imports Common.Util

''' <summary>This object represents a the supported extensions and actions of a serialization type.</summary>
<Serializable()> Public Class FileFormatGroup
    Implements IEquatable(Of FileFormatGroup)

#Region "Fields"

    ''' <summary>Provides the friendly name of this file type.</summary>
    Private ReadOnly _name As String

    ''' <summary>Provides the collection of supported extensions for this type.</summary>
    <NonSerialized()>
    Private _extensions As List(Of String) = Nothing

    Private ReadOnly _formats As New HashSet(Of FileFormat)


#End Region

#Region "Methods"

#Region "Format Methods"

    Public Sub AddFormat(fmt As FileFormat)
        If Not _formats.Contains(fmt) Then _formats.Add(fmt)
        ' Clearing the cache makes Extensions include the new format on its next read.
        _extensions = Nothing
    End Sub

    Public Function GetFileFormat(ext As String) As FileFormat
        ext = PrepareExtension(ext)

        ' Returns the first format with a matching extension. The order of a HashSet is
        ' unspecified, so if formats share an extension, which one is returned is not fixed.
        For Each f In _formats
            If f.Extension = ext Then Return f
        Next

        Return Nothing
    End Function

#End Region

#End Region

#Region "Properties"

    Public Overrides Function GetHashCode() As Integer
        Dim formatsHash As Integer = 0
        ' XOR does not depend on order, which matches Equals comparing the formats as a set.
        For Each f In _formats : formatsHash = formatsHash Xor f.GetHashCode() : Next
        ' A Nothing name hashes like an empty string.
        GetHashCode = HashCombine(If(_name, "").GetHashCode(), formatsHash)
    End Function

#Region "Format Properties"

    Public ReadOnly Property Formats As IReadOnlyCollection(Of FileFormat)
        Get
            Return _formats
        End Get
    End Property

#End Region

#Region "Public Properties"

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Extensions As IReadOnlyList(Of String)
        Get
            If _extensions Is Nothing Then RebuildExtensions()
            Return _extensions
        End Get
    End Property

#End Region

#End Region

    Public Function CreateFilterMap() As FileFilterGroupMap
        Return New FileFilterGroupMap({Me})
    End Function

#Region "Kernel"

    Public Overrides Function ToString() As String
        ' For example, a group Images holding one format Images with .png prints "Images Images
        ' (*.png)".
        ToString = _name

        Dim e = _formats.GetEnumerator()
        If Not e.MoveNext() Then Exit Function

        ToString &= " " & e.Current.ToString()
        While e.MoveNext()
            ToString &= ", " & e.Current.ToString()
        End While
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Equals(TryCast(obj, FileFormatGroup))
    End Function

    Public Overloads Function Equals(other As FileFormatGroup) As Boolean Implements IEquatable(Of FileFormatGroup).Equals
        If other Is Nothing Then Exit Function
        If other Is Me Then Return True


        ' Differing names or counts reject equality before any per-format check.
        If _name <> other._name OrElse _formats.Count <> other._formats.Count Then Exit Function


        ' With equal counts and no duplicates in either set, finding each of this group's formats
        ' in the other proves the two sets are equal.
        For Each fmt In _formats
            If Not other._formats.Contains(fmt) Then Return False
        Next

        Return True
    End Function

    Private Function RebuildExtensions() As List(Of String)
        _extensions = New List(Of String)(_formats.Select(Function(x) x.Extension))
        Return _extensions
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        ' CStr(Nothing) picks the name overload, leaving the name Nothing and the group empty.
        Me.New(CStr(Nothing))
    End Sub
    Public Sub New(name As String)
        _name = name
    End Sub

    Public Sub New(name As String, ParamArray formats As FileFormat())
        _name = name
        ' An explicit name wins; otherwise the first format's name is used.
        If _name Is Nothing AndAlso formats.Length > 0 Then _name = formats(0).Name
        For Each fmt In formats : _formats.Add(fmt) : Next
    End Sub

    'When using this constructor, the Name field will be set to the name of the first format, or an empty string if there were no formats provided, if no name is explicitly given.
    Public Sub New(ParamArray formats As FileFormat())
        _name = Name
        ' When _name is Nothing, the first format's name is used, or an empty string if no formats
        ' were given.
        If _name Is Nothing Then _name = If(formats.Length > 0, formats(0).Name, "")
        For Each fmt In formats : _formats.Add(fmt) : Next
    End Sub

#End Region

End Class
