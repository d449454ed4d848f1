''' <summary>
''' Represents the results an evaluator returns for one echelon of an SOS.
''' </summary>
<Serializable>
Public Class EchelonResultMap
    Inherits ResultMap

    Private _echelon As String

    ''' <summary>
    ''' Gets the name of the echelon.
    ''' </summary>
    Public Property Echelon As String
        Get
            Return Me._echelon
        End Get
        Protected Friend Set(value As String)
            Me._echelon = value
        End Set
    End Property

    Protected Friend Overrides Sub Clear()
        MyBase.Clear()
        Me._echelon = String.Empty
    End Sub

    Public Sub New(echelon As String, resps As ICollection(Of Response), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._echelon = echelon
    End Sub

    Public Sub New(echelon As String, resps As KeyedCollection(Of String, Response), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._echelon = echelon
    End Sub
End Class

''' <summary>
''' Echelon result maps keyed by Echelon. Clone(False) returns an empty collection of this type.
''' </summary>
<Serializable>
Public Class EchelonResultMapKeyedCollection
    Inherits KeyedCollection(Of String, EchelonResultMap)

    Public Sub New()
    End Sub

    Public Sub New(copy As KeyedCollection(Of String, EchelonResultMap))
        MyBase.New(copy)
    End Sub

    Protected Overrides Function GetKeyForItem(item As EchelonResultMap) As String
        Return item.Echelon
    End Function

    Public Overrides Function Clone(Optional withContents As Boolean = True) As KeyedCollection(Of String, EchelonResultMap)
        If Not withContents Then
            Return New EchelonResultMapKeyedCollection
        Else
            Return New EchelonResultMapKeyedCollection(Me)
        End If
    End Function
End Class
