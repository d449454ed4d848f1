''' <summary>
''' Represents the results an evaluator returns for one model of an SOS.
''' </summary>
<Serializable>
Public Class ModelResultMap
    Inherits ResultMap

    Private _model As String

    ''' <summary>
    ''' Gets the name of the model.
    ''' </summary>
    Public Property Model As String
        Get
            Return Me._model
        End Get
        Protected Friend Set(value As String)
            Me._model = value
        End Set
    End Property

    Protected Friend Overrides Sub Clear()
        MyBase.Clear()
        Me._model = String.Empty
    End Sub

    Public Sub New(model As String, resps As ICollection(Of Response), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._model = model
    End Sub

    Public Sub New(model As String, resps As KeyedCollection(Of String, Response), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._model = model
    End Sub
End Class

''' <summary>
''' Model result maps keyed by Model. Clone(False) returns an empty collection of this type.
''' </summary>
<Serializable>
Public Class ModelResultMapKeyedCollection
    Inherits KeyedCollection(Of String, ModelResultMap)

    Public Sub New()
    End Sub

    Public Sub New(copy As KeyedCollection(Of String, ModelResultMap))
        MyBase.New(copy)
    End Sub

    Protected Overrides Function GetKeyForItem(item As ModelResultMap) As String
        Return item.Model
    End Function

    Public Overrides Function Clone(Optional withContents As Boolean = True) As KeyedCollection(Of String, ModelResultMap)
        If Not withContents Then
            Return New ModelResultMapKeyedCollection
        Else
            Return New ModelResultMapKeyedCollection(Me)
        End If
    End Function
End Class
