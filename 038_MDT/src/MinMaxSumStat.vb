Imports Common

''' <summary>
''' Class used to express the statistics of a continuous measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxSumStat
    Inherits MinMaxStat
#Region "Properties"
    ''' <summary>
    ''' Converts in this order: Max, then Min, then Sum. Variance, ImmediateMean and the weighted
    ''' figures of subclasses are not touched.
    ''' </summary>
    Public Overloads Sub ConvertAllUnits(ByVal fromValueUnits As Units.Managed.Unit, ByVal toValueUnits As Units.Managed.Unit, _
                                         Optional decPrec As Integer = -1)
        ' Compares the unit objects by reference. When both are the same object nothing is
        ' converted, including Max and Min.
        If fromValueUnits Is toValueUnits Then Return
        MyBase.ConvertAllUnits(fromValueUnits, toValueUnits, decPrec)
        ConvertSumValue(fromValueUnits, toValueUnits, decPrec)
    End Sub

    ''' <summary>
    ''' Sum of the values measured for the SumStat
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sum As Double

    Public Overridable Sub ConvertSumValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        Sum = UtilFuncs.ConvertValue(Sum, fromUnit, toUnit, decPrec)
    End Sub

#End Region ' Properties

#Region "Methods"


#Region "Constructors"

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double)
        MyBase.New(min, max)
        Me.Sum = sum
    End Sub
    Public Sub New(ByVal copy As MinMaxSumStat) 'copy constructor
        MyBase.New(copy)
        Sum = copy.Sum
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
