Imports System.Collections.Generic

''' <summary>
''' The values an evaluator returns for one requested response: a single value, cumulative values
''' and per-period values, each keyed by the date range of its period. A kind of value that was not
''' computed is left empty, or negative infinity for the single value.
''' </summary>
<Serializable>
Public Class Response

    ''' <summary>
    ''' Shared empty placeholder for a kind of value not supplied. It is only ever handed out
    ''' wrapped read-only, so it stays empty.
    ''' </summary>
    <NonSerialized>
    Private Shared ReadOnly EMPTY_VALUES As New Dictionary(Of DatePair, Double)(0)

    Private ReadOnly _respFunc As String
    Private ReadOnly _singleValue As Double
    Private ReadOnly _cumValues As IDictionary(Of DatePair, Double)
    Private ReadOnly _perValues As IDictionary(Of DatePair, Double)

    ''' <summary>
    ''' Gets the name of the response function, as given in the RequestedResponse it answers.
    ''' </summary>
    Public ReadOnly Property ResponseFunction As String
        Get
            Return Me._respFunc
        End Get
    End Property

    ''' <summary>
    ''' Gets the single value; Double.NegativeInfinity when none was supplied.
    ''' </summary>
    Public ReadOnly Property SingleValue As Double
        Get
            Return Me._singleValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the cumulative values, one for each period; empty when none were supplied.
    ''' </summary>
    Public ReadOnly Property CumulativeValues As ReadOnlyDictionary(Of DatePair, Double)
        Get
            Return New ReadOnlyDictionary(Of DatePair, Double)(Me._cumValues)
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of each period; empty when none were supplied.
    ''' </summary>
    Public ReadOnly Property PerPeriodValues As ReadOnlyDictionary(Of DatePair, Double)
        Get
            Return New ReadOnlyDictionary(Of DatePair, Double)(Me._perValues)
        End Get
    End Property

    ''' <summary>
    ''' The dictionaries are kept by reference, not copied; Nothing becomes an empty one.
    ''' UpgradeMap.GetNewResponseDictionary and CreateCumulativeResponseDictionary build them for a
    ''' time frame.
    ''' </summary>
    Public Sub New(respFunc As String,
                   Optional cumValues As IDictionary(Of DatePair, Double) = Nothing,
                   Optional perPeriodValues As IDictionary(Of DatePair, Double) = Nothing,
                   Optional singleValue As Double = Double.NegativeInfinity)
        Me._respFunc = respFunc
        Me._cumValues = If(cumValues, EMPTY_VALUES)
        Me._perValues = If(perPeriodValues, EMPTY_VALUES)
        Me._singleValue = singleValue
    End Sub
End Class
