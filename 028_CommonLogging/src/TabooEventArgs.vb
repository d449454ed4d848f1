''' <summary>
''' Used when a Tag (or IssuerType) has been disallowed from a registry.
''' </summary>
Public Class TabooEventArgs(Of TagT)
    Inherits EventArgs

    Private _Tag As TagT
    Private _Issuer As Object
    Private _IssuerType As Type

#Region " Properties "
    Public ReadOnly Property Tag As TagT
        Get
            Return _Tag
        End Get
    End Property

    Public ReadOnly Property Issuer As Object
        Get
            Return _Issuer
        End Get
    End Property

    Public ReadOnly Property IssuerType As Type
        Get
            Return _IssuerType
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Only the tag is required; issuer and issuerType default to Nothing and are stored exactly as
    ''' passed. There is no check that issuerType matches the issuer's runtime type.
    ''' </summary>
    Public Sub New(ByVal tag As TagT, Optional ByVal issuer As Object = Nothing, Optional ByVal issuerType As Type = Nothing)
        _Tag = tag
        _Issuer = issuer
        _IssuerType = issuerType
    End Sub
End Class
