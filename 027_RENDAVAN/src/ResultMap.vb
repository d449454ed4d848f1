''' <summary>
''' Base for the result maps an evaluator returns: the responses it computed, keyed by response
''' function name, and free-text annotations.
''' </summary>
<Serializable>
Public MustInherit Class ResultMap

    <Serializable>
    Private Class RespKeyedCol
        Inherits KeyedCollection(Of String, Response)

        Public Sub New()
        End Sub

        Public Sub New(copy As KeyedCollection(Of String, Response))
            MyBase.New(copy)
        End Sub

        Protected Overrides Function GetKeyForItem(item As Response) As String
            Return item.ResponseFunction
        End Function

        Public Overrides Function Clone(Optional withContents As Boolean = True) As KeyedCollection(Of String, Response)
            If Not withContents Then
                Return New RespKeyedCol
            Else
                Return New RespKeyedCol(Me)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Shared placeholder for maps with no responses. ResetResponses never adds to it.
    ''' </summary>
    <NonSerialized>
    Private Shared ReadOnly EMPTY_RESPONSES As New RespKeyedCol

    Private _responses As KeyedCollection(Of String, Response)
    Private _annotations As String

    ''' <summary>
    ''' Gets the responses, keyed by response function name.
    ''' </summary>
    Public ReadOnly Property Responses As ReadOnlyKeyedCollection(Of String, Response)
        Get
            Return New ReadOnlyKeyedCollection(Of String, Response)(Me._responses)
        End Get
    End Property

    ''' <summary>
    ''' Gets the evaluator's annotations on these results; Nothing when it gave none.
    ''' </summary>
    Public Property Annotations As String
        Get
            Return Me._annotations
        End Get
        Protected Friend Set(value As String)
            Me._annotations = value
        End Set
    End Property

    ''' <summary>
    ''' The responses are replaced with the placeholder rather than cleared, so a collection
    ''' adopted from outside is not emptied.
    ''' </summary>
    Protected Friend Overridable Sub Clear()
        Me._annotations = Nothing
        Me._responses = EMPTY_RESPONSES
    End Sub

    Protected Friend Sub ResetResponses(resps As ICollection(Of Response))
        Dim keyed = TryCast(resps, KeyedCollection(Of String, Response))
        If keyed IsNot Nothing Then
            Me.ResetResponses(keyed)
        ElseIf resps Is Nothing OrElse resps.Count = 0 Then
            Me._responses = EMPTY_RESPONSES
        Else
            ' Other collections are copied into a keyed one; two responses with one function
            ' name raise ArgumentException.
            Dim col As New RespKeyedCol
            For Each resp As Response In resps
                col.Add(resp)
            Next
            Me._responses = col
        End If
    End Sub

    Protected Friend Sub ResetResponses(resps As KeyedCollection(Of String, Response))
        ' Keyed input is adopted by reference; empty or Nothing input takes the placeholder.
        Me._responses = If(resps Is Nothing OrElse resps.Count = 0, EMPTY_RESPONSES, resps)
    End Sub

    Protected Friend Sub New(resps As ICollection(Of Response), Optional annotations As String = Nothing)
        Me.ResetResponses(resps)
        Me._annotations = annotations
    End Sub

    Protected Friend Sub New(resps As KeyedCollection(Of String, Response), Optional annotations As String = Nothing)
        Me.ResetResponses(resps)
        Me._annotations = annotations
    End Sub
End Class
