' Holds a single maximum value and converts it between units in place.
Imports Common

<Serializable()>
Public Class MaxStat
#Region "Members"
#Region "Persisted Quantities"
#End Region ' Persisted Quantities
#Region "Computed Quantities"
#End Region ' Computed Quantities
#End Region ' Members

#Region "Properties"
    Public Property Max As Double
    ''' <summary>
    ''' Converts Max only. Derived classes add overloads that call this one first and then convert
    ''' their own fields.
    ''' </summary>
    Public Sub ConvertAllUnits(ByVal fromValueUnits As Units.Managed.Unit, ByVal toValueUnits As Units.Managed.Unit, _
                                         Optional decPrec As Integer = -1)
        ConvertMaxValue(fromValueUnits, toValueUnits, decPrec)
    End Sub

    Public Overridable Sub ConvertMaxValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        ' Overwrites Max with the converted value; decPrec is passed on to UtilFuncs.ConvertValue
        ' unchanged.
        Max = UtilFuncs.ConvertValue(Max, fromUnit, toUnit, decPrec)
    End Sub
#End Region ' Properties

#Region "Methods"

#Region "Constructors"
    ''' <summary>No observation yet: the maximum starts at 0.</summary>
    Public Sub New()
        Me.New(0.0R)
    End Sub

    Public Sub New(ByVal max As Double)
        Me.Max = max
    End Sub
    ''' <summary>
    ''' Takes only the source's Max; the source object is left as it was.
    ''' </summary>
    Public Sub New(ByVal copy As MaxStat) 'copy constructor
        Max = copy.Max
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
