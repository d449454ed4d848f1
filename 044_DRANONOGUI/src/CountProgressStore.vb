Imports Common

''' <summary>Represents a counter for timing.</summary>
Public Class CountProgressStore : Inherits Progress.BasicProgressMonitorable

    ''' <summary>The current count that is being reported.</summary>
    Public Property Current As Integer
        Get
            Return Progress
        End Get
        Set(value As Integer)
            SetCurrent(value)
        End Set
    End Property

    ''' <summary>Gets whether the count has reached the maximum.</summary>
    Public ReadOnly Property IsDone As Boolean
        Get
            ' Uses >= so a count that overshoots the total still reads as done.
            Return Progress >= Max
        End Get
    End Property

    ''' <summary>Initializes this ProgressStore.</summary>
    ''' <param name="total">The expected value to count to.</param>
    ''' <param name="current">The number of the element currently being worked. This will usually be the highest value seen.</param>
    Public Sub Reset(Optional total As Integer = 0, Optional current As Integer = 0)
        SetMax(total)
        SetCurrent(current)
    End Sub

    ''' <summary>
    ''' Both values default to 0, so a store built without arguments reports IsDone at once.
    ''' </summary>
    Public Sub New(Optional total As Integer = 0, Optional current As Integer = 0)
        MyBase.New(0, total, current, True)
    End Sub

End Class
