Imports Common

''' <summary>
''' Class used to express the mean of a series of observations through their sum and count
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class Mean

#Region "Properties"
    ''' <summary>
    ''' Sum of the values measured
    ''' </summary>
    Public Property Sum As Double

    ''' <summary>
    ''' Count (number observations)
    ''' </summary>
    Public Property Count As ULong

    ''' <summary>
    ''' Only Sum is converted. Count is a number of observations and has no unit.
    ''' </summary>
    Public Overridable Sub ConvertSumValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        Sum = UtilFuncs.ConvertValue(Sum, fromUnit, toUnit, decPrec)
    End Sub

    ''' <summary>
    ''' Returns 0 rather than NaN when Count is 0. For example, Sum 12 and Count 4 give 3.
    ''' </summary>
    Public ReadOnly Property Value As Double
        Get
            If Count <> 0 Then Return Sum / Count
            Return 0.0R
        End Get
    End Property
#End Region ' Properties

#Region "Methods"

#Region "Constructors"

    Public Sub New(ByVal sum As Double, ByVal count As ULong)
        Me.Sum = sum
        Me.Count = count
    End Sub
    Public Sub New(ByVal copy As Mean) 'copy constructor
        Sum = copy.Sum
        Count = copy.Count
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
