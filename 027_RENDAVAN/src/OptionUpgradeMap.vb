Imports System.Collections.Generic

''' <summary>
''' The suboption chosen for one option in each date range, with the option's baseline suboption.
''' Writes go through Protected Friend members or MutableOptionUpgradeMap.
''' </summary>
<Serializable()> _
Public Class OptionUpgradeMap
    ' Purpose: the name of the option
    Private _option As String
    Public Property [Option]() As String
        Get
            Return _option
        End Get
        Protected Friend Set(ByVal value As String)
            _option = value
        End Set
    End Property

    ' Purpose: the name of the suboption the option has before any upgrade
    Private _baseSubopt As String
    Public Property BaselineSuboption() As String
        Get
            Return _baseSubopt
        End Get
        Protected Friend Set(ByVal value As String)
            _baseSubopt = value
        End Set
    End Property

    ' Purpose: the suboption chosen for each date range
    Private _choices As IDictionary(Of DatePair, SuboptionChoice)
    ''' <summary>
    ''' Shared empty sentinel. The indexer setter swaps in a new SortedList before its first write,
    ''' so the sentinel stays empty.
    ''' </summary>
    <NonSerialized()> _
    Private Shared ReadOnly EMPTY_CHOICES As New SortedList(Of DatePair, SuboptionChoice)(0)

    ' Purpose: gets the suboption choice for the given date range, if there is one
    Default Public Property SuboptionChoice(ByVal ofDates As DatePair) As SuboptionChoice
        Get
            Dim toRet As SuboptionChoice = Nothing
            ' Nothing when the container holds no choice for that range.
            _choices.TryGetValue(ofDates, toRet)
            Return toRet
        End Get
        Protected Friend Set(ByVal value As SuboptionChoice)
            If _choices Is EMPTY_CHOICES Then
                _choices = New SortedList(Of DatePair, SuboptionChoice)(5, DatePair.Comparer.INSTANCE)
            End If
            _choices(ofDates) = value
        End Set
    End Property

    Public ReadOnly Property SuboptionChoices() As ReadOnlyDictionary(Of DatePair, SuboptionChoice)
        Get
            Return New ReadOnlyDictionary(Of DatePair, SuboptionChoice)(_choices)
        End Get
    End Property

    Public Overridable Function Clone(Optional ByVal mutable As Boolean = False) As OptionUpgradeMap
        If Not mutable Then
            Return New OptionUpgradeMap(Me)
        Else
            Return New MutableOptionUpgradeMap(Me)
        End If
    End Function

    Protected Friend Sub ResetSuboptionChoices(ByVal choices As IDictionary(Of DatePair, SuboptionChoice))
        ' Keeps the given dictionary by reference; Nothing becomes the sentinel.
        _choices = If(choices, EMPTY_CHOICES)
    End Sub

    Protected Function GetSuboptionChoiceContainer() As IDictionary(Of DatePair, SuboptionChoice)
        If _choices Is EMPTY_CHOICES Then
            _choices = New SortedList(Of DatePair, SuboptionChoice)(5, DatePair.Comparer.INSTANCE)
        End If
        Return _choices
    End Function

    Protected Friend Sub New(ByVal [option] As String, ByVal baseSubopt As String, ByVal choices As IDictionary(Of DatePair, SuboptionChoice))
        _option = [option]
        _baseSubopt = baseSubopt
        ResetSuboptionChoices(choices)
    End Sub

    Protected Friend Sub New(ByVal copy As OptionUpgradeMap, Optional ByVal mutable As Boolean = False)
        _option = copy._option
        _baseSubopt = copy._baseSubopt
        ' As for variable upgrade maps: a mutable copy always gets a SortedList so entries can be
        ' added; an immutable one gets the smallest container that fits the count.
        If mutable Then
            _choices = New SortedList(Of DatePair, SuboptionChoice)(copy._choices.Count, DatePair.Comparer.INSTANCE)
        ElseIf copy._choices.Count = 0 Then
            _choices = EMPTY_CHOICES
        ElseIf copy._choices.Count = 1 Then
            _choices = New SingleItemDatePairDictionary(Of SuboptionChoice)()
        Else
            _choices = New SortedList(Of DatePair, SuboptionChoice)(copy._choices.Count, DatePair.Comparer.INSTANCE)
        End If
        For Each dateKV As KeyValuePair(Of DatePair, SuboptionChoice) In copy._choices
            ' Each choice is cloned with the same mutability as the map.
            _choices.Add(dateKV.Key, dateKV.Value.Clone(mutable))
        Next dateKV
    End Sub
End Class

<Serializable()> _
Public Class MutableOptionUpgradeMap
    Inherits OptionUpgradeMap

    ''' <summary>
    ''' Shadows the base property, so only a reference typed as MutableOptionUpgradeMap gets the
    ''' live, writable container. Through the base type it is a read-only view.
    ''' </summary>
    Public Shadows ReadOnly Property SuboptionChoices() As IDictionary(Of DatePair, SuboptionChoice)
        Get
            Return MyBase.GetSuboptionChoiceContainer()
        End Get
    End Property

    Default Public Overloads Property SuboptionChoice(ByVal ofDates As DatePair) As SuboptionChoice
        Get
            Return MyBase.SuboptionChoice(ofDates)
        End Get
        Set(ByVal value As SuboptionChoice)
            MyBase.SuboptionChoice(ofDates) = value
        End Set
    End Property

    Public Sub New(ByVal [option] As String, ByVal baseSubopt As String, ByVal choices As IDictionary(Of DatePair, SuboptionChoice))
        MyBase.New([option], baseSubopt, choices)
    End Sub

    Public Sub New(ByVal copy As OptionUpgradeMap)
        MyBase.New(copy, True)
    End Sub
End Class
