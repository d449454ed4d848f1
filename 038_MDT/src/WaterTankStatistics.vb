' Keeps demand and water level statistics for a water storage tank on top of the inherited failure
' and operating statistics, plus a weighted-mean holder that converts its own units. The two
' MinMaxWMean fields are filled by the Set methods and converted together with the base results
' when the unit system changes. They are also deep-copied, and written to and read back from the
' serialization stream under matching keys. The property-entry loader and TankReport read both
' fields, so the Set methods must have run first. WMean stores a weight sum, a weighted sum and
' their ratio, and converts each in its own units.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Text
Imports MDT.ComponentCollection
Imports Common.Util.UtilFuncs.HTML
Imports Common.Util.UtilFuncs
Imports System.Text.Json.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Common.Units.Managed
Imports Common.Util
Imports Common.DBT

<Serializable>
Public Class WaterTankStatistics
    Inherits UnreliableOperableStatistics

    ''' <summary>
    ''' Both stay Nothing until SetDemandStatistics or SetLevelStatistics replaces them whole; in
    ''' unit conversion their weights are in time units.
    ''' </summary>
    Private _demand As MinMaxWMean   'overloaded operational statistics
    Private _level As MinMaxWMean   'overloaded operational statistics

    Public Overrides Sub ConvertAllResultUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System)
        ' IsNot compares by reference, so two distinct system objects run every conversion even if
        ' their units are equal.
        If fromSys IsNot toSys Then
            MyBase.ConvertAllResultUnits(fromSys, toSys)
            If _demand IsNot Nothing Then
                'Converting the demand
                Dim fromDemUnits = fromSys.UnitOf(Driver.Units.Demand)
                Dim toDemUnits = toSys.UnitOf(Driver.Units.Demand)
                ' Time is the weight unit and the demand unit the value unit, so the weight sum
                ' follows time and the weighted sum follows demand × time.
                _demand.ConvertAllUnits(fromDemUnits, toDemUnits, fromSys.Time, toSys.Time)
            End If
            ' Level uses the system length unit as value and time as weight, the same pattern as
            ' demand.
            If _level IsNot Nothing Then _level.ConvertAllUnits(fromSys.Length, toSys.Length, fromSys.Time, toSys.Time)
        End If
    End Sub

    ''' <summary>
    ''' A new object replaces any earlier one instead of updating it, so copies taken before keep
    ''' their own values.
    ''' </summary>
    Public Sub SetDemandStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
        _demand = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
    End Sub

    Public Overridable Sub LoadWaterTankPropertyEntries(tank As WaterStorageTank, spec As WaterStorageTankSpec, pe As PropertyEntry)

        Dim ntwk = tank.WaterNetwork
        Dim unitSys = ntwk.UnitSystem

        '------- OUTAGE BASED FAILURE STATISTICS -------------

        #Region "UnreliableOperableStatistics"
        ' Failure entries are loaded under their own group before the operating group and the tank
        ' sub-properties.
        LoadUnreliableStatProperties(Of FailureMode)(tank, spec, pe, "Failure Statistics")
        #End Region


#Region "Operational Statistics"

        'overloaded operational statistics
        LoadOperatingPropertyEntries(pe, "Operating Statistics")
        ' Level styles use the tank's LevelUnits rather than the network system length, while
        ' demand uses the network unit system.
        Dim levelStyle = PropertyEntry.MakeStyle("", "#,##0.##", tank.LevelUnits)
        ' Weighted-mean styles multiply the unit by hours, so those entries are labelled in value
        ' × hour.
        Dim levelTimeStyle = PropertyEntry.MakeStyle("", "#,##0.##", tank.LevelUnits * Driver.Units.Hour)
        Dim demUnits = unitSys.UnitOf(Driver.Units.Demand)
        ' Demand shows four decimals where every other style shows two.
        Dim demStyle = PropertyEntry.MakeStyle("", "#,##0.####", demUnits)
        Dim demTimeStyle = PropertyEntry.MakeStyle("", "#,##0.##", demUnits * Driver.Units.Hour)

        'Water Level Stats
        pe.AddSubProperty("Min", Level.Min, "Water Level", "The minimum water level at any point for this tank.", levelStyle)
        pe.AddSubProperty("Max", Level.Max, "Water Level", "The maximum water level at any point for this tank.", levelStyle)
        pe.AddSubProperty("Mean", Level.Mean, "Water Level", "The average water level for this tank.", levelStyle)
        pe.AddSubProperty("Weighted Mean", Level.WeightedMean, "Water Level", "The time averaged water level for this tank.", levelTimeStyle)

        ''Water Demand Stats
        pe.AddSubProperty("Min", Demand.Min, "Demand", "The minimum demand at any point for this tank.", demStyle)
        pe.AddSubProperty("Max", Demand.Max, "Demand", "The maximum demand at any point for this tank.", demStyle)
        pe.AddSubProperty("Mean", Demand.Mean, "Demand", "The average demand for this tank.", demStyle)
        pe.AddSubProperty("Weighted Mean", Demand.WeightedMean, "Demand", "The time averaged demand for this tank.", demTimeStyle)


#End Region


    End Sub

    Public ReadOnly Property Demand() As MinMaxWMean
        Get
            Return _demand
        End Get
    End Property


    'The operational statistics
    Public Sub SetLevelStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
        _level = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
    End Sub
    Public ReadOnly Property Level() As MinMaxWMean
        Get
            Return _level
        End Get
    End Property


    <JsonIgnore>
    Public Overridable ReadOnly Property TankReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Get

            ' Line breaks and tabs are chosen by inHTML so the same steps build either HTML or
            ' plain text.
            Dim newl, tabStr As String
            newl = Newline(inHTML)
            tabStr = Tab(inHTML)
            ' Only the unit labels come from unitSys; stored values are printed as they are, so
            ' labels and numbers agree only after ConvertAllResultUnits has moved the values into
            ' this system.
            If unitSys Is Nothing Then unitSys = Driver.Units.WNTR

            'Cache the demand/flow units and the length units
            Dim demandUnits As String = unitSys.UnitOf(Driver.Units.Demand).ToUnitString(inHTML)
            Dim lengthUnits As String = unitSys.Length.ToUnitString(inHTML)

            'Cache the builder for faster speed
            Dim outStr As New StringBuilder

            'Create a report that is human readable
            If inHTML Then outStr.Append("<html>")

            'Header
            outStr.Append(Bold(GetHeaderText(), inHTML)).Append(newl)

            'Demand stats. Summary group
            If inHTML Then outStr.Append("<hr><b>")
            ' Values are rounded to three decimals, e.g. 12.34567 prints as 12.346.
            Dim meanVal As Double = Math.Round(_demand.Mean, 3)
            outStr.Append("Demand (").Append(demandUnits).Append("):").Append(newl)
            ' Closes the bold opened after the rule, so only the group title is bold.
            If inHTML Then outStr.Append("</b>")
            outStr.Append(tabStr).Append(Bold("Mean: ", inHTML)).Append(meanVal).Append(newl)
            Dim minVal As Double = Math.Round(_demand.Min, 3)
            outStr.Append(tabStr).Append(Bold("Min: ", inHTML)).Append(minVal).Append(newl)
            Dim maxVal As Double = Math.Round(_demand.Max, 3)
            outStr.Append(tabStr).Append(Bold("Max: ", inHTML)).Append(maxVal).Append(newl)

            'Level stats. Summary group
            If inHTML Then outStr.Append("<hr><b>")
            ' The rounding variables are reused for the level group in the same order: mean, min,
            ' max.
            meanVal = Math.Round(_level.Mean, 3)
            outStr.Append("Level (").Append(lengthUnits).Append("):").Append(newl)
            If inHTML Then outStr.Append("</b>")
            outStr.Append(tabStr).Append(Bold("Mean: ", inHTML)).Append(meanVal).Append(newl)
            minVal = Math.Round(_level.Min, 3)
            outStr.Append(tabStr).Append(Bold("Min: ", inHTML)).Append(minVal).Append(newl)
            maxVal = Math.Round(_level.Max, 3)
            outStr.Append(tabStr).Append(Bold("Max: ", inHTML)).Append(maxVal).Append(newl)

            'End the report
            If inHTML Then outStr.Append("</html>")

            Return outStr.ToString()
        End Get
    End Property

    <JsonIgnore>
    Public Overridable ReadOnly Property TankReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Get
            ' The swap works because both calls build the header from the same base text, which
            ' the site version extends with an occurrence count.
            Return Me.TankReport(unitSys, inHTML).Replace(GetHeaderText(), GetHeaderText(realSite))
        End Get
    End Property


    ''' <summary>
    ''' The keys must match those read by the deserialization constructor, or the fields come back
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        'Have to serialize the overloaded property
        info.AddValue("_demand", _demand)
        info.AddValue("_level", _level)
    End Sub

    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String

        Dim header As String = "Water Tank Statistics:"
        If realSite Is Nothing Then
            Return header
        Else
            ' The count is the number of recorded outage durations in the site's power utility
            ' statistics, worded by MakePluralPhrase.
            Dim count As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count
            Return header & " (" & MakePluralPhrase("DBT Occurrence", count) & ")"
        End If

    End Function

    ''' <summary>
    ''' Leaves both fields Nothing until a Set method runs.
    ''' </summary>
    Public Sub New()
    End Sub


    'Data copier constructor
    Public Sub New(copy As WaterTankStatistics)
        ' The base part is copied first; each field then gets its own MinMaxWMean, and a Nothing
        ' field stays Nothing.
        MyBase.New(CType(copy, UnreliableOperableStatistics))
        'Overloaded stuff
        If copy._demand IsNot Nothing Then _demand = New MinMaxWMean(copy._demand)
        If copy._level IsNot Nothing Then _level = New MinMaxWMean(copy._level)
    End Sub

    'Source constructor
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)

        ' Reads back under the same keys that GetObjectData writes.
        ExtractClassValue(Of MinMaxWMean)(_demand, "_demand", info)
        ExtractClassValue(Of MinMaxWMean)(_level, "_level", info)
    End Sub

End Class
''' <summary>
''' Stores a weighted mean with its parts; WeightedMean is never computed here from WeightedSum and
''' SumOfWeights, only stored and converted as given.
''' </summary>
<Serializable()>
Public Class WMean

    Public Property SumOfWeights As Double

    Public Property WeightedSum As Double

    ''' <summary>
    ''' the number of points
    ''' </summary>
    Public Property Count As ULong

    Public Property WeightedMean As Double


    Public Sub ConvertAllUnits(fromValueUnits As Unit, toValueUnits As Unit, fromWeightUnits As [Unit], toWeightUnits As [Unit], Optional valDecPrec As Integer = -1, Optional wghtDecPrec As Integer = -1, Optional prodDecPrec As Integer = -1)
        ' Runs when value or weight units differ by reference; SumOfWeights changes only with
        ' weight units, and Count is never converted.
        If fromValueUnits IsNot toValueUnits OrElse fromWeightUnits IsNot toWeightUnits Then
            If (fromWeightUnits IsNot toWeightUnits) Then ConvertSumOfWeightsValue(fromWeightUnits, toWeightUnits, wghtDecPrec)

            ' WeightedSum is weight × value; WeightedMean (WeightedSum / SumOfWeights) carries
            ' value units only.
            Dim fromValueProductUnit = fromWeightUnits * fromValueUnits
            ' E.g. weights turned from hours to seconds: SumOfWeights 2 becomes 7200 and
            ' WeightedSum 20 becomes 72000, and their ratio stays 10 like WeightedMean.
            Dim toValueProductUnit = toWeightUnits * toValueUnits
            ConvertWeightedSumValue(fromValueProductUnit, toValueProductUnit, prodDecPrec)
            ConvertWeightedMeanValue(fromValueUnits, toValueUnits, valDecPrec)
        End If
    End Sub

    ''' <summary>
    ''' Each part has its own overridable step, so a subclass can change one conversion without
    ''' touching the others.
    ''' </summary>
    Public Overridable Sub ConvertSumOfWeightsValue(fromUnit as  [Unit], toUnit as  [Unit], Optional decPrec As Integer = - 1)
        SumOfWeights = ConvertValue(SumOfWeights,fromUnit, toUnit, decPrec)
    End Sub

    Public Overridable Sub ConvertWeightedSumValue(fromUnit as  [Unit], toUnit as  [Unit], Optional decPrec As Integer = - 1)
        WeightedSum = ConvertValue(WeightedSum,fromUnit, toUnit, decPrec)
    End Sub

    Public Overridable Sub ConvertWeightedMeanValue(fromUnit as  [Unit], toUnit as  [Unit], Optional decPrec As Integer = - 1)
        WeightedMean = ConvertValue(WeightedMean,fromUnit, toUnit, decPrec)
    End Sub

    ''' <summary>
    ''' Gets the weighted mean
    ''' </summary>
    ''' <value>The mean</value>
    <JsonIgnore>
    Public ReadOnly Property Mean As Double
        Get
            ' Returns the weighted mean, not a plain Sum / Count average.
            Return WeightedMean
        End Get
    End Property

    ''' <summary>
    ''' Takes all four values as given, with no check that weightedMean equals weightedSum /
    ''' sumOfWeights.
    ''' </summary>
    Public Sub New(count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
        Me.Count = count
        Me.SumOfWeights = sumOfWeights
        Me.WeightedSum = weightedSum
        Me.WeightedMean = weightedMean
    End Sub
    ''' <summary>
    ''' Copies the four values into a new object, so later conversions of one do not affect the
    ''' other.
    ''' </summary>
    Public Sub New(copy As WMean)
        Me.Count = copy.Count
        Me.SumOfWeights = copy.SumOfWeights
        Me.WeightedSum = copy.WeightedSum
        Me.WeightedMean = copy.WeightedMean
    End Sub
End Class
