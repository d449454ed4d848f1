''' <summary>
''' Represents a link between two site components
''' </summary>
<Common.Util.TypeNameAttribute("site necessitation dependency")>
Public Class SiteNecessitationDependency
    Inherits SiteDependency

    'CONSTRUCTORS
    Public Sub New(ByVal s As Site)
        ' Only the owning site is passed on, so the base class decides the name and every other
        ' initial value.
        MyBase.New(s)
    End Sub

    Public Sub New(ByVal s As Site, ByVal name As String)
        MyBase.New(s, name)
    End Sub

    ''' <summary>
    ''' Builds a site necessitation dependency from a microgrid one through the base constructor for
    ''' that type; unlike the other copy constructors, no target site or copyUID flag is given here.
    ''' </summary>
    Public Sub New(ByVal copy As MicrogridNecessitationDependency)
        MyBase.New(copy)
    End Sub

    Public Sub New(ByVal copy As SiteNecessitationDependency, Optional ByVal copyUID As Boolean = False)
        ' Keeps the copy in the same site as its source by passing copy.Site on; a Nothing copy
        ' fails here with a NullReferenceException when Site is read.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As SiteDependency, Optional ByVal copyUID As Boolean = False)
        ' Lets any SiteDependency, not only a necessitation one, be turned into a
        ' SiteNecessitationDependency in the source's own site.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As SiteDependency, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
    End Sub

    Public Sub New(ByVal copy As SiteNecessitationDependency, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
    End Sub

    'TYPENAME
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SiteNecessitationDependency)(Me, "Name")
        End Get
    End Property

    'ISITEENTITY'INSTALL
    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        ' arrayN is the starting counter and the current StringID is the base name that
        ' GenerateTempName uses to build the new ID.
        Dim arrayN As Integer = 1, tempID As String = Me.StringID
        ' The ID is checked against the target site's necessitation dependencies and replaced
        ' before the add, so the collection only ever sees the final ID.
        Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(tempID, arrayN, into.NecessitationDependencies, True, False)

        ' The undo pack goes along with the add so that the installation can be reverted.
        into.NecessitationDependencies.Add(Me, undos)
    End Sub

    'DESCRIBABLE
    Public Overrides Function Describe(Optional inHTML As Boolean = False) As String
        ' With several terms the sentence is laid out as parenthesised alternatives joined by
        ' "or"; with one term, the term follows "of" directly.
        Dim desc As New System.Text.StringBuilder(255),
            nl As String = Common.Util.UtilFuncs.HTML.Newline(inHTML, 1),
            multiple As Boolean = Terms.Count > 1

        If inHTML Then desc.Append("<html>")

        ' The target's description starts the sentence, so its first letter is upper-cased.
        Dim targetString As String = Common.Util.UtilFuncs.FirstCharUpper(Me.GetTargetTypeAndIDString(inHTML))
        desc.Append("""" & targetString & """ requires the " & _
                    Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.HTML.Italic("presence", inHTML), inHTML) & " of ")

        ' For two terms A and B, the text ends up as: of :, then (, then tab A, then ) or, then (,
        ' then tab B, then ). With no terms, the loop does not run and the sentence ends right
        ' after "of".
        If multiple Then desc.Append(":"c).Append(nl) Else desc.Append(" "c)

        With Me.Terms
            Dim last As Integer = .Count - 1
            For i As Integer = 0 To last
                If multiple Then desc.Append("("c).Append(nl)

                Dim t As DependencyTerm = .Item(i),
                    termString As String = Me.GetTermTypeAndIDString(t, inHTML)
                If multiple Then desc.Append(Common.Util.UtilFuncs.HTML.Tab(inHTML, 1))
                desc.Append(termString)

                ' The closing bracket and "or" go only between terms; the closing bracket for the
                ' last term is written after the loop.
                If i <> last Then
                    If multiple Then
                        desc.Append(nl)
                        desc.Append(")"c)
                    End If
                    desc.Append(" "c)
                    desc.Append(Common.Util.UtilFuncs.HTML.Italic(Common.Util.UtilFuncs.HTML.Bold("or", inHTML), inHTML))
                    desc.Append(nl)
                End If
            Next i
        End With

        If multiple Then desc.Append(nl).Append(")")

        desc.Append("."c)
        If inHTML Then desc.Append("</html>")
        Return desc.ToString
    End Function

    'CLONE
    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
        ' Goes through the copy constructor, so the clone stays in the source's site and keeps its
        ' UID only when copyUID is True.
        Return New SiteNecessitationDependency(Me, copyUID)
    End Function

    Public Overloads Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
        Return New SiteNecessitationDependency(Me, forSite, copyUID)
    End Function

    Private Enum ERRS
        UNOWNED
    End Enum

#Region "Equality"

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Same instance is equal at once; otherwise only another SiteNecessitationDependency can
        ' match, through the = operator.
        If obj Is Me Then Return True

        Dim ppc As SiteNecessitationDependency = TryCast(obj, SiteNecessitationDependency)
        Return ppc IsNot Nothing AndAlso Me = ppc
    End Function

    Public Overloads Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then : Return True
        Else

            Dim o As SiteNecessitationDependency = TryCast(other, SiteNecessitationDependency)
            ' A different dependency type is never equal, even when the base fields match.
            If o Is Nothing Then : Return False
            Else : Return MyBase.Equals(o, idMap)
            End If

        End If
    End Function

    Public Overloads Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then : Return True
        Else

            Dim o As SiteNecessitationDependency = TryCast(other, SiteNecessitationDependency)
            ' Same type check as Equals, then only non-GUID data is compared by the base class.
            If o Is Nothing Then : Return False
            Else : Return MyBase.NonGUIDEquals(o)
            End If

        End If
    End Function

    Public Overloads Shared Operator =(ByVal o1 As SiteNecessitationDependency, ByVal o2 As SiteNecessitationDependency) As Boolean
        ' Also covers both operands being Nothing. The casts pick the SiteDependency operator, so
        ' this operator does not call itself again.
        If o1 Is o2 Then : Return True
        Else : Return CType(o1, SiteDependency) = CType(o2, SiteDependency)
        End If
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As SiteNecessitationDependency, ByVal o2 As SiteNecessitationDependency) As Boolean
        ' Defined as the exact negation of =, so the two operators can never disagree.
        Return Not o1 = o2
    End Operator

#End Region

End Class

''' <summary>
''' Represents an independent subset of the <see cref="Node">nodes</see> that make up a <see cref="Site"/>.
''' </summary>
<Common.Util.TypeNameAttribute("site node group")>
Public Class SiteNodeGroup
    Inherits NodeGroup

    'CONSTRUCTORS
    Public Sub New(ByVal forSite As Site)
        ' The name defaults to an empty string.
        Me.New(forSite, String.Empty)
    End Sub

    Public Sub New(ByVal forSite As Site, ByVal name As String)
        MyBase.New(forSite, name)
    End Sub

    Public Sub New(ByVal copy As SiteNodeGroup, Optional ByVal copyUID As Boolean = False)
        ' The copy stays in its source's site; copy.Site is read, so a Nothing copy throws.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As SiteNodeGroup, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
    End Sub

    Public Sub New(ByVal copy As NodeGroup, Optional ByVal copyUID As Boolean = False)
        ' Lets any NodeGroup be copied into a SiteNodeGroup in the source's own site.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As NodeGroup, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
    End Sub

    'OWNER
    Public Overrides ReadOnly Property Owner() As Common.Entities.IEntity
        Get
            ' A site node group's owner is always its site.
            Return Me.Site
        End Get
    End Property

    'CLONE
    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
        Return New SiteNodeGroup(Me, copyUID)
    End Function

    Public Overloads Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
        Return New SiteNodeGroup(Me, forSite, copyUID)
    End Function

    'INSTALL
    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        Dim arrayN As Integer = 1, tempID As String = Me.StringID
        ' The ID is made unique against the site's existing node groups before the add, in the
        ' same way as for necessitation dependencies.
        Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(tempID, arrayN, into.NodeGroups, True, False)

        into.NodeGroups.Add(Me, undos)
    End Sub

End Class
