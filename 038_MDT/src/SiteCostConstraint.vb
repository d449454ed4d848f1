Imports Common.Util

''' <summary>
''' Represents a local constraint for a site that limits the total life-cycle cost associated with that site.
''' </summary>
<TypeName("site cost metric")>
Public MustInherit Class SiteCostConstraint
  Inherits SiteConstraint

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SiteCostConstraint)(Me, "Name")
    End Get
  End Property

  Public Sub New(ByVal forSOS As Site)
    MyBase.New(forSOS)
  End Sub
  Public Sub New(ByVal forSOS As Site, ByVal name As String, Optional units As String = "")
    MyBase.New(forSOS, name, units)
  End Sub
  Public Sub New(ByVal forProto As Prototype, forSOS As Site)
    MyBase.New(forProto, forSOS)
  End Sub
  Public Sub New(ByVal copy As SiteCostConstraint, Optional copyUID As Boolean = False)
    ' This goes through the site-taking overload with the source's site, but keeps copyUID
    ' defaulting to False.
    Me.New(copy, copy.Site, copyUID)
  End Sub
  ''' <summary>
  ''' Unlike the overload above, copyUID defaults to True here.
  ''' </summary>
  Public Sub New(ByVal copy As SiteCostConstraint, ByVal forSOS As Site, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSOS, copyUID)
  End Sub

End Class
