''' <summary>
''' Represents the actual choice over a suboption and date or dates for which data should be plugged into an SOS's models and echelons.
''' </summary>
<Serializable>
Public Class SuboptionChoice

    Private _dates As DatePair
    Private _subOpt As String

    ''' <summary>
    ''' Gets the dates for which this suboption is chosen.
    ''' </summary>
    Public Property DateRange As DatePair
        Get
            Return Me._dates
        End Get
        Protected Friend Set(value As DatePair)
            Me._dates = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the chosen suboption.
    ''' </summary>
    Public Property Suboption As String
        Get
            Return Me._subOpt
        End Get
        Protected Friend Set(value As String)
            Me._subOpt = value
        End Set
    End Property

    ''' <summary>
    ''' The mutable flag picks the result type. Both copy the date range and suboption from this
    ''' instance.
    ''' </summary>
    Public Overridable Function Clone(Optional mutable As Boolean = False) As SuboptionChoice
        If Not mutable Then
            Return New SuboptionChoice(Me)
        Else
            Return New MutableSuboptionChoice(Me)
        End If
    End Function

    ''' <summary>
    ''' Leaves an empty suboption and a range whose start and end are both the default DateTime.
    ''' </summary>
    Protected Friend Overridable Sub Clear()
        Me._subOpt = String.Empty
        Me.ResetDateRange(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Changes the existing DatePair through its Reset method instead of assigning a new one.
    ''' </summary>
    Protected Friend Sub ResetDateRange(startDt As System.DateTime, endDt As System.DateTime)
        Me._dates.Reset(startDt, endDt)
    End Sub

    ''' <summary>
    ''' Convenience overload that wraps the two dates in a DatePair.
    ''' </summary>
    Protected Friend Sub New(startDate As Date, endDate As Date, subOpt As String)
        Me.New(New DatePair(startDate, endDate), subOpt)
    End Sub

    Protected Friend Sub New(dates As DatePair, subOpt As String)
        Me._dates = dates
        Me._subOpt = subOpt
    End Sub

    Protected Friend Sub New(copy As SuboptionChoice)
        Me._dates = copy._dates
        Me._subOpt = copy._subOpt
    End Sub
End Class

''' <summary>
''' Represents a mutable SuboptionChoice instance.
''' </summary>
<Serializable>
Public Class MutableSuboptionChoice
    Inherits SuboptionChoice

    ''' <summary>
    ''' Gets or sets the chosen suboption.
    ''' </summary>
    Public Overloads Property Suboption As String
        Get
            Return MyBase.Suboption
        End Get
        Set(value As String)
            MyBase.Suboption = value
        End Set
    End Property

    Public Sub New(startDate As Date, endDate As Date, subOpt As String)
        MyBase.New(startDate, endDate, subOpt)
    End Sub

    Public Sub New(dates As DatePair, subOpt As String)
        MyBase.New(dates, subOpt)
    End Sub

    Public Sub New(copy As SuboptionChoice)
        MyBase.New(copy)
    End Sub
End Class
