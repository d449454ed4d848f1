#Region "Option Statements"

Option Explicit On
Option Infer On
Option Strict Off

#End Region

Imports MDT.Statistics
Imports MDT.RefuelerStatistics

''' <summary>
''' A single realization of the statistics from a site
''' </summary>
<Serializable()>
Public Class SiteStatistics
    Inherits ResourcedLoadedStatistics

    ''' <summary>
    ''' Gets or sets the thermal load statistics for this Site.
    ''' </summary>
    Public Property ThermalStats As ThermalLoadStatistics

    ''' <summary>
    ''' Gets or sets a the refueler statistics corresponding to diesel fuel for this Site.
    ''' </summary>
    Public Property DieselRefuelerStats As RefuelerStatistics

    ''' <summary>
    ''' Gets or sets a the refueler statistics corresponding to propane fuel for this Site.
    ''' </summary>
    Public Property PropaneRefuelerStats As RefuelerStatistics

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property HasThermalStats As Boolean
        Get
            ' Relies on ThermalStats being set. Both public constructors always assign it.
            Return ThermalStats.HasThermalLoadStats
        End Get
    End Property

    Public Overridable Sub LoadPropertyEntries(ByVal pe As PropertyEntry, ByVal puStats As PowerUtilityStatistics)
        LoadDieselUsePropertyEntries(puStats, pe, Me)
        LoadDieselEfficiencyPropertyEntries(puStats, pe)
        LoadPropaneUsePropertyEntries(puStats, pe, Me)
        LoadPropaneEfficiencyPropertyEntries(puStats, pe)
        LoadNaturalGasUsePropertyEntries(puStats, pe, Me)
        LoadNaturalGasEfficiencyPropertyEntries(puStats, pe)

    End Sub

    ''' <summary>
    ''' These key names must match the ones read in the deserialization constructor below.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("_thermStats", ThermalStats)
        info.AddValue("_dieselRefuelerStats", DieselRefuelerStats)
        info.AddValue("_propaneRefuelerStats", PropaneRefuelerStats)
    End Sub

    Public Sub New()
        MyBase.New()
        ThermalStats = New ThermalLoadStatistics
        DieselRefuelerStats = New RefuelerStatistics
        PropaneRefuelerStats = New RefuelerStatistics
    End Sub

    ''' <summary>
    ''' Each sub-statistic is rebuilt from the source, so the copy does not hold the source's
    ''' instances.
    ''' </summary>
    Public Sub New(ByVal copy As SiteStatistics)
        MyBase.New(copy)
        ThermalStats = New ThermalLoadStatistics(copy.ThermalStats)
        DieselRefuelerStats = New RefuelerStatistics(copy.DieselRefuelerStats)
        PropaneRefuelerStats = New RefuelerStatistics(copy.PropaneRefuelerStats)
    End Sub

    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)

        Statistics.ExtractClassValue(ThermalStats, "_thermStats", info)

        ' If no "_dieselRefuelerStats" entry is extracted, the value stored under "_refuelerStats"
        ' is read into the diesel stats instead.
        If Not Statistics.ExtractClassValue(DieselRefuelerStats, "_dieselRefuelerStats", info) Then
            Statistics.ExtractClassValue(DieselRefuelerStats, "_refuelerStats", info)
        End If
        Statistics.ExtractClassValue(PropaneRefuelerStats, "_propaneRefuelerStats", info)
    End Sub


End Class
