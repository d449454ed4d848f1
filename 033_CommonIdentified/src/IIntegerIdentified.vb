Imports System.Threading

''' <summary>
''' An interface for defining that a type implements a integer key property of
''' <c>ID</c>.  The only guarantee is that the ID will not change.
''' </summary>
Public Interface IIntegerIdentified
    ''' <summary>
    ''' The id of an object.  The id should be changeless.
    ''' </summary>
    ReadOnly Property ID() As Integer

    ''' <summary>
    ''' Provides a way to generate uniques keys or to just have global 
    ''' primary keys.
    ''' </summary>
    Class Generator
        ''' <summary>
        ''' The last integer that was generated.
        ''' </summary>
        Private Shared LAST_ID As Integer = Integer.MinValue

        ''' <summary>
        ''' Creates a new uniqu IIntegerIdentified value
        ''' </summary>
        Shared ReadOnly Property [Next]() As Integer
            Get
                ' Interlocked.Increment does the add and the read as one atomic step, so
                ' concurrent callers each get their own value. Since LAST_ID starts at
                ' Integer.MinValue, the first value returned is Integer.MinValue + 1.
                Return Interlocked.Increment(LAST_ID)
            End Get
        End Property

        ''' <summary>
        ''' Creates a new ID Generator.  It does not need to be created to use
        ''' since <c>[Next]</c> is Shared.
        ''' </summary>
        Private Sub New()
        End Sub
    End Class
End Interface
