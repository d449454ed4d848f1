Imports Common.Collections
Imports Common.Exceptions

''' <summary>
''' Keeps the latest MaxDepth values in push order. Bottom is the oldest and Top the newest.
''' </summary>
Public Class MetricTracker

    Private ReadOnly _data As List(Of Double)

    Private _maxDepth As Integer
    Public Property MaxDepth As Integer
        Get
            Return _maxDepth
        End Get
        Set(value As Integer)
            If value <= 0 Then Throw New ApplicationError("Attempt to set the max depth for a metric tracker to a value <= 0.  The value must be strictly positive.")
            _maxDepth = value
            ' Lowering the depth drops the oldest surplus at once.
            PruneTheStack()
        End Set
    End Property

    Public ReadOnly Property CurrentStackDepth As Integer
        Get
            Return _data.Count
        End Get
    End Property

    Public ReadOnly Property Stack As IReadOnlyList(Of Double)
        Get
            ' Returns the live list, not a copy, so later pushes show through.
            Return _data
        End Get
    End Property

    Public Sub Push(val As Double)
        _data.Add(val)
        PruneTheStack()
    End Sub

    ''' <summary>
    ''' Unless explicitly set, we currently limit the data stack to at most one
    ''' top and one bottom entry.  In other words, we don't store the starting
    ''' value, 40 updates previous, and then the end value after 20 minutes.  But
    ''' we can still print out the above info.  This requires an extra metric
    ''' tracker however since the percent difference represented in the scenario
    ''' above lies between one of the "end points" of tracking and an interior
    ''' point.
    ''' </summary>
    Public Function GetPercentDifference(Optional index1 As Integer = -1, Optional index2 As Integer = -1) As Double
        ' -1 picks the oldest and newest entries. The result is an unsigned fraction: 100 then 75
        ' gives 0.25. If the first value is 0, the second value is returned as is.
        If index1 = -1 Then index1 = 0
        If index2 = -1 Then index2 = _data.Count - 1
        Dim val1 = _data(index1)
        Dim val2 = _data(index2)
        If val1 = 0 Then Return val2
        Return Math.Abs((val2 - val1) / val1)
    End Function

    Public ReadOnly Property Full As Boolean
        Get
            Return _data.Count >= _maxDepth
        End Get
    End Property

    Public ReadOnly Property Bottom As Double
        Get
            Return _data(0)
        End Get
    End Property

    Public ReadOnly Property Top As Double
        Get
            Return _data.Last()
        End Get
    End Property

    Protected Sub PruneTheStack()
        Dim datac = _data.Count
        If datac <= _maxDepth Then Return
        ' With depth 2 holding 5, 7, pushing 9 leaves 7, 9.
        Dim numToEnd = datac - _maxDepth
        _data.RemoveRange(0, numToEnd)
    End Sub

    Public Sub New(Optional maxDepth As Integer = 0)
        _data = New List(Of Double)(Math.Max(maxDepth, 2))
        ' 0 means the default depth of 2. A negative value throws through the setter.
        Me.MaxDepth = If(maxDepth = 0, 2, maxDepth)
    End Sub

    Public Sub New(copy As MetricTracker)
        _data = New List(Of Double)(copy._data)
        ' Copies the depth directly, bypassing the setter's check.
        _maxDepth = copy._maxDepth
    End Sub

End Class
