''' <summary>
''' Pairs a date range with the value a variable takes over it. Setters are Protected Friend, and
''' MutableVariableValue adds a public Value setter. Clone returns either class, both built through
''' the copy constructor from the same two fields.
''' </summary>
<Serializable()> _
Public Class VariableValue
    ' Purpose: the date range this value applies to
    Private _dates As DatePair
    Public Property DateRange() As DatePair
        Get
            Return _dates
        End Get
        Protected Friend Set(ByVal value As DatePair)
            _dates = value
        End Set
    End Property

    ' Purpose: the value assigned over the given time to the variable
    Private _value As Double
    Public Property Value() As Double
        Get
            Return _value
        End Get
        Protected Friend Set(ByVal value As Double)
            _value = value
        End Set
    End Property


    ''' <summary>
    ''' Only Value becomes publicly settable in the mutable copy; DateRange stays Protected Friend
    ''' in both.
    ''' </summary>
    Public Overridable Function Clone(Optional ByVal mutable As Boolean = False) As VariableValue
        If Not mutable Then
            Return New VariableValue(Me)
        Else
            Return New MutableVariableValue(Me)
        End If
    End Function
    Protected Friend Overridable Sub Clear()
        'nothing
    End Sub

    Protected Friend Sub ResetDateRange(ByVal startDt As Date, ByVal endDt As Date)
        _dates.Reset(startDt, endDt)
    End Sub

    Protected Friend Sub New(ByVal startDate As Date, ByVal endDate As Date, ByVal value As Double)
        Me.New(New DatePair(startDate, endDate), value)
    End Sub
    Protected Friend Sub New(ByVal dates As DatePair, ByVal value As Double)
        _dates = dates
        _value = value
    End Sub

    Protected Friend Sub New(ByVal copy As VariableValue)
        _dates = copy._dates
        _value = copy._value
    End Sub
End Class

<Serializable()> _
Public Class MutableVariableValue
    Inherits VariableValue

    ''' <summary>
    ''' Shadows, not overrides: through a VariableValue reference the setter is still Protected
    ''' Friend.
    ''' </summary>
    Public Shadows Property Value() As Double
        Get
            Return MyBase.Value
        End Get
        Set(ByVal value As Double)
            MyBase.Value = value
        End Set
    End Property

    Public Sub New(ByVal startDate As Date, ByVal endDate As Date, ByVal value As Double)
        MyBase.New(startDate, endDate, value)
    End Sub
    Public Sub New(ByVal dates As DatePair, ByVal value As Double)
        MyBase.New(dates, value)
    End Sub

    Public Sub New(ByVal copy As VariableValue)
        MyBase.New(copy)
    End Sub
End Class
