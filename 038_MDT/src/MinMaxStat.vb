Imports Common

''' <summary>
''' Class used to express the statistics of a continuous measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxStat
    Inherits MaxStat
#Region "Properties"
    ''' <summary>
    ''' Converts Max through the base, then Min. This level has no same-unit check, so the
    ''' conversion runs even when both units are the same object.
    ''' </summary>
    Public Overloads Sub ConvertAllUnits(ByVal fromValueUnits As Units.Managed.Unit, ByVal toValueUnits As Units.Managed.Unit, _
                               Optional decPrec As Integer = -1)
        MyBase.ConvertAllUnits(fromValueUnits, toValueUnits, decPrec)
        ConvertMinValue(fromValueUnits, toValueUnits, decPrec)
    End Sub

    ''' <summary>
    ''' Min of the MinStat
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Min As Double

    Public Overridable Sub ConvertMinValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        Min = UtilFuncs.ConvertValue(Min, fromUnit, toUnit, decPrec)
    End Sub
#End Region ' Properties

#Region "Methods"


#Region "Constructors"

    Public Sub New(ByVal min As Double, ByVal max As Double)
        MyBase.New(max)
        Me.Min = min
    End Sub
    Public Sub New(ByVal copy As MinMaxStat) 'copy constructor
        MyBase.New(copy)
        Min = copy.Min
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
