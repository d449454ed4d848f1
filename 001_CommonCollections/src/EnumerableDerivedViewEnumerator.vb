' Walks a BaseT enumerator while presenting each element as DerivedT, passing MoveNext, Reset and
' disposal through to the wrapped enumerator.
Imports System.Collections.Generic


Public Class EnumerableDerivedViewEnumerator(Of BaseT, DerivedT As BaseT)
  Implements IEnumerator(Of DerivedT)

  'data member
  Private _wrapped As System.Collections.Generic.IEnumerator(Of BaseT)

  Public Sub New(wrapped As System.Collections.Generic.IEnumerator(Of BaseT))
    MyBase.New
    _wrapped = wrapped
  End Sub

#Region "Current"
  Public ReadOnly Property Current As DerivedT Implements IEnumerator(Of DerivedT).Current
    Get
      ' The cast happens on each read of Current: an element that is not a DerivedT makes
      ' DirectCast throw InvalidCastException, while the non-generic Current returns it uncast.
      Return DirectCast(_wrapped.Current, DerivedT)
    End Get
  End Property

  Private ReadOnly Property CurrentNonGeneric As Object Implements System.Collections.IEnumerator.Current
    Get
      Return _wrapped.Current
    End Get
  End Property

  '//move next
  Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
    Return _wrapped.MoveNext
  End Function

  '//reset
  Public Sub Reset() Implements System.Collections.IEnumerator.Reset
    _wrapped.Reset()
  End Sub
#End Region

#Region "Dispose"
  Dim _disposedValue As Boolean = False ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' The wrapped enumerator is disposed at most once, and only on an explicit Dispose, since the
    ' flag is set even when disposing is False.
    If Not Me._disposedValue Then
      If disposing Then
        If _wrapped IsNot Nothing Then
          _wrapped.Dispose()
        End If
      End If
    End If
    Me._disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
