''' <summary>
''' Enumerator over tree nodes. Current simply reports whatever node is held in _currNode.
''' </summary>
Friend Class TreeNodeEnumerator(Of T)
    Implements IEnumerator(Of TreeNode(Of T))

#Region "Fields"

    ''' <summary>Treee node currently enumerating over.</summary>
    Private _currNode As TreeNode(Of T)

#End Region

#Region "Properties"

    ''' <summary>The tree node currently pointed to by the enumerator.</summary>
    ''' <value>The current value of the enumerator.</value>
    Public ReadOnly Property Current As TreeNode(Of T) _
        Implements IEnumerator(Of TreeNode(Of T)).Current

        Get

            Return _currNode

        End Get

    End Property

#End Region

#Region "Public Methods"

    ''' <summary>Move the enumerator forward by one tree node.</summary>
    ''' <value>True if the enumerator was successfully moved, false otherwise.</value>
    Public Function MoveNext() As Boolean _
        Implements System.Collections.IEnumerator.MoveNext

    End Function

#End Region

#Region "Private "

    Private ReadOnly Property System_Collections_IEnumerator_Current As Object _
        Implements System.Collections.IEnumerator.Current

        Get

            ' The non-generic Current forwards to the generic one, so both always report the same
            ' node.
            Return Me.Current

        End Get

    End Property

    Public Sub Reset() _
        Implements System.Collections.IEnumerator.Reset

    End Sub


#End Region

#Region "IDisposable Interface"

    Private disposedValue As Boolean = False        ' To detect redundant calls


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The enumerator holds no resources, so Dispose only records that it ran.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

End Class
