' Holds one variable's name, baseline and values keyed by date range, with a read-only public
' surface and a mutable subclass exposing setters and the live container. An empty map points at a
' shared empty SortedList, which each write path here swaps for a new SortedList first, so the
' shared instance stays empty. Copies clone every VariableValue with the copy's own mutability.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

<Serializable()> _
Public Class VariableUpgradeMap
    ' Purpose: the name of the variable
    Private _variable As String
    Public Property Variable() As String
        Get
            Return _variable
        End Get
        Protected Friend Set(ByVal value As String)
            _variable = value
        End Set
    End Property

    ' Purpose: the baseline value of the variable
    Private _baseline As Double
    Public Property Baseline() As Double
        Get
            Return _baseline
        End Get
        Protected Friend Set(ByVal value As Double)
            _baseline = value
        End Set
    End Property

    ' Purpose: the collection of values for the variable, as defined by this suboption choice
    Private _variableValues As IDictionary(Of DatePair, VariableValue)
    ''' <summary>
    ''' Shared placeholder for an empty map, recognised by reference.
    ''' </summary>
    <NonSerialized()> _
    Private Shared ReadOnly EMPTY_VVS As New SortedList(Of DatePair, VariableValue)(0)

    ' Purpose: gets the variable value container for the given date range, if there is one
    Default Public Property VariableValue(ByVal ofDates As DatePair) As VariableValue
        Get
            Dim toRet As VariableValue = Nothing
            ' A range with no entry returns Nothing rather than throwing.
            _variableValues.TryGetValue(ofDates, toRet)
            Return toRet
        End Get
        Protected Friend Set(ByVal value As VariableValue)
            ' Swap out the shared placeholder so the write does not reach every empty map.
            If _variableValues Is EMPTY_VVS Then
                _variableValues = New SortedList(Of DatePair, VariableValue)(5, DatePair.Comparer.INSTANCE)
            End If
            ' Indexer assignment replaces an existing entry for the same range, where Add would
            ' fail.
            _variableValues(ofDates) = value
        End Set
    End Property

    Public ReadOnly Property VariableValues() As ReadOnlyDictionary(Of DatePair, VariableValue)
        Get
            Return New ReadOnlyDictionary(Of DatePair, VariableValue)(_variableValues)
        End Get
    End Property

    Public Overridable Function Clone(Optional ByVal mutable As Boolean = False) As VariableUpgradeMap
        If Not mutable Then
            Return New VariableUpgradeMap(Me)
        Else
            Return New MutableVariableUpgradeMap(Me)
        End If
    End Function

    Protected Friend Overridable Sub Clear()
        _variable = String.Empty
        _baseline = 0.0

        ' Pointing back at the placeholder leaves any caller-supplied dictionary untouched.
        _variableValues = EMPTY_VVS
    End Sub

    Protected Friend Sub ResetVariableValues(ByVal values As IDictionary(Of DatePair, VariableValue))
        ' The given dictionary is stored itself, not copied.
        _variableValues = If(values, EMPTY_VVS)
    End Sub

    ''' <summary>
    ''' Hands out the live container so the mutable subclass can add entries directly.
    ''' </summary>
    Protected Function GetVariableValueContainer() As IDictionary(Of DatePair, VariableValue)
        If _variableValues Is EMPTY_VVS Then
            _variableValues = New SortedList(Of DatePair, VariableValue)(5, DatePair.Comparer.INSTANCE)
        End If
        Return _variableValues
    End Function

    Protected Friend Sub New(ByVal variable As String, ByVal baseline As Double, ByVal choices As IDictionary(Of DatePair, VariableValue))
        _variable = variable
        _baseline = baseline
        ResetVariableValues(choices)
    End Sub

    Protected Friend Sub New(ByVal copy As VariableUpgradeMap, Optional ByVal mutable As Boolean = False)
        _variable = copy._variable
        _baseline = copy._baseline
        ' Mutable copies get a growable SortedList; read-only copies use the placeholder for zero
        ' entries and a single-item dictionary for one.
        If mutable Then
            _variableValues = New SortedList(Of DatePair, VariableValue)(copy._variableValues.Count, DatePair.Comparer.INSTANCE)
        ElseIf copy._variableValues.Count = 0 Then
            _variableValues = EMPTY_VVS
        ElseIf copy._variableValues.Count = 1 Then
            _variableValues = New SingleItemDatePairDictionary(Of VariableValue)()
        Else
            _variableValues = New SortedList(Of DatePair, VariableValue)(copy._variableValues.Count, DatePair.Comparer.INSTANCE)
        End If
        For Each dateKV As KeyValuePair(Of DatePair, VariableValue) In copy._variableValues
            _variableValues.Add(dateKV.Key, dateKV.Value.Clone(mutable))
        Next dateKV
    End Sub
End Class

<Serializable()> _
Public Class MutableVariableUpgradeMap
    Inherits VariableUpgradeMap

    ''' <summary>
    ''' Shadows, not overrides: through a VariableUpgradeMap reference the read-only view is
    ''' returned.
    ''' </summary>
    Public Shadows ReadOnly Property VariableValues() As IDictionary(Of DatePair, VariableValue)
        Get
            Return MyBase.GetVariableValueContainer()
        End Get
    End Property

    Default Public Overloads Property VariableValue(ByVal ofDates As DatePair) As VariableValue
        Get
            Return MyBase.VariableValue(ofDates)
        End Get
        Set(ByVal value As VariableValue)
            MyBase.VariableValue(ofDates) = value
        End Set
    End Property

    Public Sub New(ByVal variable As String, ByVal baseline As Double, ByVal choices As IDictionary(Of DatePair, VariableValue))
        MyBase.New(variable, baseline, choices)
    End Sub

    Public Sub New(ByVal copy As VariableUpgradeMap)
        MyBase.New(copy, True)
    End Sub
End Class
