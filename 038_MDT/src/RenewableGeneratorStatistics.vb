' Extends resourced-generator statistics with a summary of the energy a renewable generator
' produced but could neither serve to load nor store. The summary is replaced wholesale through
' SetEnergySpilledStatistics and read through EnergySpilled. It is shown as Min, Max, Average,
' Standard Deviation and Total property entries after the base generator entries. It is carried
' through binary serialization under the key "_energySpilled". The generator report reuses the
' base report text but cuts it off where the utilization section begins.
#Region "Option Statements"

Option Explicit On
Option Infer On
Option Strict On
#End Region

Imports MDT.Statistics

''' <summary>
''' A set of statistics for a renewable generator.
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class RenewableGeneratorStatistics
    Inherits ResourcedGeneratorStatistics

    ''' <summary>
    ''' Starts as an all-zero summary with a count of zero, so EnergySpilled has a value on a new
    ''' instance even before the setter runs.
    ''' </summary>
    Private _energySpilled As New MinMaxSumVariance(0, 0, 0, 0, 0, 0)

    Public Sub SetEnergySpilledStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        ' Replaces the previous summary outright; nothing is merged with earlier values.
        _energySpilled = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public ReadOnly Property EnergySpilled As MinMaxSumVariance
        Get
            Return _energySpilled
        End Get
    End Property

    Overridable Sub LoadRenewableGeneratorStatisticsPropertyEntries(Of SpecT As {RenewableGeneratorSpec, IVoltageNode})(pe As PropertyEntry, gen As RenewableGenerator(Of SpecT), spec As RenewableGeneratorSpec, sr As SiteRealization)

        Me.LoadGeneratorStatisticPropertyEntries(pe, gen, spec, sr, "Failure Statistics")

        ' Group node with no value of its own; the five statistics below hang under it, each
        ' formatted with the energy style.
        Dim enSpl As PropertyEntry = pe.AddSubProperty(
            "Energy Spilled", Nothing, "",
            "The energy produced by this generator that could not be applied to load or stored.")

        enSpl.AddSubProperty("Min", EnergySpilled.Min, "", "", PropertyEntry.ENERGY_STYLE)
        enSpl.AddSubProperty("Max", EnergySpilled.Max, "", "", PropertyEntry.ENERGY_STYLE)
        enSpl.AddSubProperty("Average", EnergySpilled.Mean, "", "", PropertyEntry.ENERGY_STYLE)
        enSpl.AddSubProperty("Standard Deviation", EnergySpilled.StandardDeviation, "", "", PropertyEntry.ENERGY_STYLE)
        enSpl.AddSubProperty("Total", EnergySpilled.Sum, "", "", PropertyEntry.ENERGY_STYLE)

    End Sub


    <Json.Serialization.JsonIgnore>
    Public Overrides ReadOnly Property GeneratorReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Get
            'since there is an iffy calculation operating the generator (e.g. taking a capacity credit) we
            'won't report these values for renewable generators
            Return StripUtilizationAndEfficiency(MyBase.GeneratorReport(unitSys, inHTML))

        End Get
    End Property

    ''' <summary>
    ''' The base class writes its values first; the key added here must match the one read back in
    ''' the deserialization constructor.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("_energySpilled", _energySpilled)

    End Sub

    Private Shared Function StripUtilizationAndEfficiency(baseRep As String) As String
        ' Everything from the first occurrence of "Utilization" onward is dropped, so the base
        ' report must contain that word.
        Dim upTo As String = baseRep.Remove(baseRep.IndexOf("Utilization"))

        ' "<u>" is checked before "<b>" because it sits nearest the cut in "<b><u>Utilization";
        ' with the opposite order the "<b>" would be left behind.
        If upTo.EndsWith("<u>") Then
            upTo = upTo.Remove(upTo.Length - 3)
        End If

        If upTo.EndsWith("<b>") Then
            upTo = upTo.Remove(upTo.Length - 3)
        End If

        ' Trailing tabs are removed before trailing line breaks. For example,
        ' "x<br>&nbsp;&nbsp;<b><u>Utilization" becomes "x".
        Do While upTo.EndsWith("&nbsp;")
            ' 6 is the length of "&nbsp;".
            upTo = upTo.Remove(upTo.Length - 6)
        Loop

        Do While upTo.EndsWith("<br>")
            ' 4 is the length of "<br>"; every trailing break goes, however many there are.
            upTo = upTo.Remove(upTo.Length - 4)
        Loop

        Return upTo

    End Function


    Public Sub New(Optional incUsableHeat As Boolean = False, Optional incOverallEff As Boolean = False)
        MyBase.New(incUsableHeat, incOverallEff)
    End Sub

    Public Sub New(copy As RenewableGeneratorStatistics)
        MyBase.New(copy)

    End Sub

    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)

        ' Reads the value that GetObjectData stored under "_energySpilled" back into the field.
        Statistics.ExtractClassValue(_energySpilled, "_energySpilled", info)

    End Sub


End Class
