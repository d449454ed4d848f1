Imports MDT
Imports Common.Util

Namespace Global.MDT
''' <summary>
''' Pairs an entity with a Specification that is missing or different on it. Equality and hashing
''' use only the Specification, not the entity or issue.
''' </summary>
Public Class UnresolvedSpecInfo

    ''' <summary>
    ''' Specifies how the UnresolvedSpecifiedInfo has an issue.
    ''' </summary>
    Public Enum IssueEnum As Integer

        ''' <summary>
        ''' Missing specifies the Specification is missing, i.e., was not found.
        ''' </summary>
        Missing = 0

        ''' <summary>
        ''' Different specifies the Specification exists but it was not the expected/proper type or it is different.
        ''' </summary>
        Different = 1

    End Enum

    ''' <summary>
    ''' Gets the Specified Entity.
    ''' </summary>
    Public ReadOnly Property SpecifiedEntity As ISpecifiedBase

    ''' <summary>
    ''' Gets the Specification.
    ''' </summary>
    Public ReadOnly Property Specification As Specification

    ''' <summary>
    ''' Gets the issue.
    ''' </summary>
    Public ReadOnly Property Issue As IssueEnum

    ''' <summary>
    ''' Gets the Difference when Different.
    ''' </summary>
    Public ReadOnly Property Differences As Common.Collections.IReadOnlyDictionary(Of String, Pair(Of Object, Object))

    ''' <summary>
    ''' Hashes only the Specification, so infos for different entities with the same Specification
    ''' share a hash, in line with Equals.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.Specification.GetHashCode()
    End Function

    ''' <summary>
    ''' Gets whether there are differences; i.e. if Issue = Different and Differences is not empty.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HasDifferences As Boolean
        Get
            ' A Missing issue never reports differences, even if diffs were supplied. Nothing and
            ' an empty dictionary both give False.
            Return Me.Issue = IssueEnum.Different AndAlso Not Common.Collections.UtilFuncs.IsNullOrEmpty(Me.Differences)
        End Get
    End Property

    ''' <summary>
    ''' Gets the Specification Type of the Specification.
    ''' </summary>
    Public ReadOnly Property SpecificationType As String
        Get
            Return EachWordUpper(Me.Specification.TypeName)
        End Get
    End Property

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        Dim fsi = TryCast(obj, UnresolvedSpecInfo)
        ' Two infos are equal when their Specifications have the same GUID, whatever their entity,
        ' issue or differences.
        Return fsi IsNot Nothing AndAlso fsi.Specification.GUIDEquals(Me.Specification)
    End Function

    ''' <summary>
    ''' Creates a UnresolvedSpecifiedInfo.
    ''' </summary>
    ''' <param name="ent">Specified Entity whose Specification is missing or different.</param>
    ''' <param name="spec">Specification.</param>
    ''' <param name="issue">Issue with the Specification.</param>
    ''' <param name="diffs">Has differences in the case of Different.</param>
    Public Sub New(ent As ISpecifiedBase, spec As Specification, Optional issue As IssueEnum = IssueEnum.Missing, Optional diffs As Common.Collections.IReadOnlyDictionary(Of String, Pair(Of Object, Object)) = Nothing)
        Me.SpecifiedEntity = ent
        Me.Specification = spec
        Me.Issue = issue
        ' Differences stays Nothing unless supplied, which HasDifferences treats as no
        ' differences.
        Me.Differences = diffs
    End Sub

End Class
End Namespace
