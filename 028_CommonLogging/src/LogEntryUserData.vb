''' <summary>
''' Provides information to a Log in the case that the LogEntry is "Null".
''' "Null" Log Entries will either be not logged at all or else
''' given a default message and caetgory.
''' </summary>
Public Class LogEntryUserData

#Region " Properties "
    Private _Tag As Object
    ''' <summary>
    ''' Tag is the only settable member. Issuer and IssuerType are fixed once constructed.
    ''' </summary>
    Public Property Tag As Object
        Get
            Return _Tag
        End Get
        Set(value As Object)
            _Tag = value
        End Set
    End Property

    Private _Issuer As Object
    Public ReadOnly Property Issuer As Object
        Get
            Return _Issuer
        End Get
    End Property

    Private _IssuerType As Type
    Public ReadOnly Property IssuerType As Type
        Get
            Return _IssuerType
        End Get
    End Property

#End Region

    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal issuer As Object)
        ' IssuerType comes from the issuer's runtime type. A Nothing issuer leaves IssuerType as
        ' Nothing instead of throwing.
        Me.New(issuer, issuer?.GetType, Nothing)
    End Sub

    Public Sub New(ByVal issuer As Object, ByVal tag As Object)
        Me.New(issuer, issuer?.GetType, tag)
    End Sub

    Public Sub New(ByVal issuerType As Type)
        Me.New(Nothing, issuerType, Nothing)
    End Sub

    Public Sub New(ByVal issuerType As Type, ByVal tag As Object)
        Me.New(Nothing, issuerType, tag)
    End Sub

    ''' <summary>
    ''' Keeps the given type even when it differs from the issuer's own runtime type, unlike the
    ''' constructors that take only an issuer.
    ''' </summary>
    Public Sub New(ByVal issuer As Object, ByVal issuerType As Type)
        Me.New(issuer, issuerType, Nothing)
    End Sub

    Public Sub New(ByVal issuer As Object, ByVal issuerType As Type, ByVal tag As Object)
        Me.Tag = tag
        _Issuer = issuer
        _IssuerType = issuerType
    End Sub
End Class
