''' <summary>
''' Class used to express the statistics of a continuous measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxMeanStat
    Inherits MinMaxSumStat

#Region "Properties"

    ''' <summary>
    ''' Count (number observations)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Count As ULong = 0

    ''' <summary>
    ''' Returns 0 when Count is 0. For example, Sum 10 and Count 4 give 2.5. Unit conversion never
    ''' changes Count.
    ''' </summary>
    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property Mean As Double
        Get
            If Count <> 0 Then Return Sum / Count
            Return 0.0R
        End Get
    End Property
#End Region ' Properties

#Region "Methods"

#Region "Constructors"

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
        MyBase.New(min, max, sum)
        Me.Count = count
    End Sub
    Public Sub New(ByVal copy As MinMaxMeanStat) 'copy constructor
        MyBase.New(copy)
        Count = copy.Count
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
