''' <summary>
''' Represents the responses requested at the level of one echelon of an SOS. An echelon carries
''' no option upgrades of its own.
''' </summary>
<Serializable>
Public Class EchelonUpgradeMap
    Inherits UpgradeMap

    Private _echelon As String

    ''' <summary>
    ''' Gets the full path of the echelon.
    ''' </summary>
    Public Property Echelon As String
        Get
            Return Me._echelon
        End Get
        Protected Friend Set(value As String)
            Me._echelon = value
        End Set
    End Property

    Public Overrides Function Clone(Optional mutable As Boolean = False) As UpgradeMap
        If Not mutable Then
            Return New EchelonUpgradeMap(Me)
        Else
            Return New MutableEchelonUpgradeMap(Me)
        End If
    End Function

    Protected Friend Overrides Sub Clear()
        Me._echelon = String.Empty
        MyBase.Clear()
    End Sub

    Protected Friend Sub New(
                   echelon As String,
                   tfi As TimeframeInformation,
                   desResps As KeyedCollection(Of String, RequestedResponse))

        ' Nothing for the option upgrades gives the shared empty collection.
        MyBase.New(tfi, Nothing, desResps)
        Me._echelon = echelon
    End Sub

    Protected Friend Sub New(copy As EchelonUpgradeMap, Optional mutable As Boolean = False)
        MyBase.New(copy, mutable)
        Me._echelon = copy._echelon
    End Sub
End Class

''' <summary>
''' Represents a mutable EchelonUpgradeMap instance: the type a mutable clone takes, and one that code
''' outside this library can build.
''' </summary>
<Serializable>
Public Class MutableEchelonUpgradeMap
    Inherits EchelonUpgradeMap

    Public Sub New(
                   echelon As String,
                   tfi As TimeframeInformation,
                   desResps As KeyedCollection(Of String, RequestedResponse))

        MyBase.New(echelon, tfi, desResps)
    End Sub

    Public Sub New(copy As EchelonUpgradeMap)
        MyBase.New(copy, True)
    End Sub
End Class
