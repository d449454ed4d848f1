' Holds a valve's result statistics on top of the shared water-link statistics, adding one
' weighted min/max/mean summary of the valve setting. That summary is filled by
' SetSettingStatistics, exposed read-only through Setting, and carried through copying and
' serialization under the key "_setting".
Imports MDT
Imports System.Runtime.Serialization
Imports MELVARIA.Statistics

Namespace Global.MDT
<Serializable()>
Public Class WaterValveStatistics
    Inherits WaterLinkStatistics

#Region "Member Variables"
    Private _setting As MinMaxWMean
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Replaces any earlier setting summary with a new object built from the supplied totals.
    ''' </summary>
    Public Sub SetSettingStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
        _setting = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
    End Sub

    ''' <summary>
    ''' Fills the link entries in the spec's flow units first, then the failure and operating
    ''' groups.
    ''' </summary>
    Overridable Overloads Sub LoadPropertyEntries(pipe As WaterValve, spec As WaterValveSpec, pe As PropertyEntry)
        LoadWaterLinkPropertyEntries(pe, spec.FlowUnits)
        LoadUnreliableOperablePropertyEntries(Of FailureMode)(pipe, spec, pe, "Failure Statistics", "Operating Statistics")
    End Sub

    ''' <summary>
    ''' Only base-class results are converted; the setting summary is left unchanged.
    ''' </summary>
    Public Overrides Sub ConvertAllResultUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System)
        MyBase.ConvertAllResultUnits(fromSys, toSys)

    End Sub
#End Region

#Region "Public Properties"

    Public ReadOnly Property Setting As MinMaxWMean
        Get
            Return _setting
        End Get
    End Property

#End Region

#Region "ISerializable Implementation"


    Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        ' This key must match the one read back in the deserialization constructor.
        info.AddValue("_setting", _setting)
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(copy As WaterValveStatistics)
        MyBase.New(copy)
        ' Gives the copy its own summary object rather than sharing the source's.
        _setting = New MinMaxWMean(copy._setting)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ExtractClassValue(_setting, "_setting", info, False)
    End Sub

#End Region

End Class
End Namespace
