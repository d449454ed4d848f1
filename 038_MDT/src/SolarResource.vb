''' <summary>
''' Solar resource data: a SiteDataResource whose constructors hand everything to the base class,
''' whose type name comes from GetTypeName for this type, and whose Clone goes through the copy
''' constructor so the result is still a SolarResource.
''' </summary>
<Common.Util.TypeNameAttribute("solar resource")>
Public Class SolarResource
    Inherits SiteDataResource

    'CONSTRUCTORS
    Public Sub New()
        ' With no name given, the resource gets an empty one.
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="copy">The <see cref="SolarResource"/> to be copied</param>
    Public Sub New(ByVal copy As SolarResource, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

    'TYPENAME
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SolarResource)(Me, "Name")
        End Get
    End Property

#Region "Cloneable"

    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
        ' copyUID decides whether the clone keeps the source's UID.
        Return New SolarResource(Me, copyUID)
    End Function

#End Region

End Class
