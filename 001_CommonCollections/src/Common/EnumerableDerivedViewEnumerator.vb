' Presents an enumerator of BaseT elements as an enumerator of DerivedT by forwarding every call
' to the wrapped enumerator. MoveNext, Reset and both Current properties pass straight through,
' and disposing this enumerator disposes the wrapped one, which the wrapper therefore owns.
Imports Common.Collections
Imports System.Collections
Imports System.Collections.Generic

Namespace Global.Common

    Public Class EnumerableDerivedViewEnumerator(Of BaseT, DerivedT As BaseT)
        Implements IEnumerator(Of DerivedT)

        Private _wrapped As IEnumerator(Of BaseT)

#Region "Constructors"
        Public Sub New(ByVal wrapped As IEnumerator(Of BaseT))
            _wrapped = wrapped
        End Sub
#End Region

#Region "Read Properties"
        ''' <summary>
        ''' Each read converts the wrapped element to DerivedT, which only succeeds for elements
        ''' that really are DerivedT.
        ''' </summary>
        Public ReadOnly Property Current As DerivedT Implements IEnumerator(Of DerivedT).Current

            Get
                Return _wrapped.Current
            End Get

        End Property
#End Region

#Region "Movement Functions"
        Public Function MoveNext() As Boolean Implements IEnumerator(Of DerivedT).MoveNext

            Return _wrapped.MoveNext()

        End Function

        Public Sub Reset() Implements IEnumerator(Of DerivedT).Reset

            _wrapped.Reset()

        End Sub
#End Region

#Region "Dispose and IDisposable"
        Private _disposedValue As Boolean = False

        ''' <summary>
        ''' The wrapped enumerator is disposed at most once, and only on the explicit disposing
        ''' path.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            If Not _disposedValue Then

                If disposing Then _wrapped.Dispose()

            End If

            _disposedValue = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)

            GC.SuppressFinalize(Me)

        End Sub
#End Region

#Region "IEnumerator Members"
        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current

            Get

                Return _wrapped.Current

            End Get

        End Property
#End Region

    End Class
End Namespace
