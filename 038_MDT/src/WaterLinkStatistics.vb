Imports System.Text.Json.Serialization
Imports Common
Imports Common.Util
Imports Common.Util.UtilFuncs

''' <summary>
''' Statistics for a water link: flow rate and fraction of time open, on top of the operating and
''' failure statistics inherited from the base class.
''' </summary>
<Serializable> Public Class WaterLinkStatistics
  Inherits UnreliableOperableStatistics
  Implements IWaterLinkStatistics

#Region "Member Variables"

  Private _fractionOpen As MinMaxWMean
  Private _flowrate As MinMaxWMean

#End Region

#Region "Unit Conversion Support"

  ''' <inheritdoc/>
  Public Overrides Sub ConvertAllResultUnits(
      fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System)
    ' The same system instance on both sides means nothing to convert, and returning here also
    ' keeps the base class from converting.
    If Object.ReferenceEquals(fromSys, toSys) Then Return
    MyBase.ConvertAllResultUnits(fromSys, toSys)
    ' Flow statistics may never have been set. Fraction open is a ratio, so it has no unit and
    ' is left as is.
    If _flowrate IsNot Nothing Then
      Dim fromUnit As Common.Units.Managed.Unit = fromSys.UnitOf(Driver.Units.Flow)
      Dim toUnit As Common.Units.Managed.Unit = toSys.UnitOf(Driver.Units.Flow)
      ' Time units are passed as well because the weighted mean is time-weighted, and its
      ' weights change with the time unit.
      _flowrate.ConvertAllUnits(fromUnit, toUnit, fromSys.Time, toSys.Time)
    End If
  End Sub

#End Region

#Region "Flowrate Statistics"

  ''' <summary>
  '''       Sets the statistics information collected on the flowrate experienced on this link.
  ''' </summary>
  ''' <param name="min">             The min. </param>
  ''' <param name="max">             The max. </param>
  ''' <param name="sum">             The sum. </param>
  ''' <param name="count">           Number of. </param>
  ''' <param name="sumOfWeights">    The sum of weights. </param>
  ''' <param name="weightedSum">     The weighted sum. </param>
  ''' <param name="weightedMean">    The weighted mean. </param>
  Public Sub SetFlowrateStatistics(
  min As Double, max As Double, sum As Double, count As ULong,
  sumOfWeights As Double, weightedSum As Double, weightedMean As Double) _
  Implements IWaterLinkStatistics.SetFlowrateStatistics
    ' Replaces any earlier flow statistics instead of merging them; the caller supplies values
    ' that are already aggregated.
    _flowrate = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <summary>
  '''       Gets the collected statistics on the flowrate on this link.
  ''' </summary>
  Public ReadOnly Property Flowrate As MinMaxWMean Implements IWaterLinkStatistics.Flowrate
    Get
      Return _flowrate
    End Get
  End Property

#End Region

#Region "Open Statistics"

  ''' <summary>
  '''       Sets the statistics information collected on the fraction of time this link is open.
  ''' </summary>
  ''' <param name="min">             The min. </param>
  ''' <param name="max">             The max. </param>
  ''' <param name="sum">             The sum. </param>
  ''' <param name="count">           Number of. </param>
  ''' <param name="sumOfWeights">    The sum of weights. </param>
  ''' <param name="weightedSum">     The weighted sum. </param>
  ''' <param name="weightedMean">    The weighted mean. </param>
  Public Sub SetFractionOpenStatistics(
    min As Double, max As Double, sum As Double, count As ULong,
    sumOfWeights As Double, weightedSum As Double, weightedMean As Double) _
    Implements IWaterLinkStatistics.SetFractionOpenStatistics
    _fractionOpen = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <summary>
  '''       Gets the collected statistics on the fraction time open information on this link.
  ''' </summary>
  Public ReadOnly Property FractionOpen As MinMaxWMean _
  Implements IWaterLinkStatistics.FractionOpen
    Get
      Return _fractionOpen
    End Get
  End Property

#End Region

#Region "Serialization Support"

  ''' <inheritdoc />
  Public Overrides Sub GetObjectData(
      info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
    ' Keys must match the names read back by ExtractClassValue in the serialization constructor.
    info.AddValue("_flowrate", _flowrate)
    info.AddValue("_fractionOpen", _fractionOpen)
  End Sub

#End Region

#Region "Reporting and Console Support"

  Public Overridable Sub LoadWaterLinkPropertyEntries(pe As PropertyEntry, flowrateUnits As Common.Units.Managed.Unit)
    ' One style is shared by the three flow entries so they show the same number format and
    ' unit.
    Dim myStyle = PropertyEntry.MakeStyle("", "#,##0.##", flowrateUnits)
    ' Flowrate must have been set before this is called, since its members are read directly.
    With Flowrate
      pe.AddSubProperty("Min", .Min, "Flow Rate",
                        $"The minimum flow rate that occurred during any {OutageOrDeployment()}.",
                        myStyle)
      pe.AddSubProperty("Max", .Max, "Flow Rate",
                        $"The maximum flow rate that occurred during any {OutageOrDeployment()}.",
                        myStyle)
      pe.AddSubProperty("Average", .WeightedMean, "Flow Rate",
                        $"The time-weighted average flow rate over all {OutageOrDeployment()}s.",
                        myStyle)
    End With
    With FractionOpen
      ' Fraction open must also be set; its values use the two-decimal percent style.
      pe.AddSubProperty("Min", .Min, "Time Open",
                        $"The minimum percentage of time that the link was open during any {OutageOrDeployment()}.",
                        PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Max", .Max, "Time Open",
                        $"The maximum percentage of time that the link was open during any {OutageOrDeployment()}.",
                        PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Average", .WeightedMean, "Time Open",
                        $"The time-weighted average of time the link was open over all {OutageOrDeployment()}s.",
                        PropertyEntry.PCT2_STYLE)
    End With
  End Sub

  ''' <summary>
  '''       Default indexer giving a pre-defined report on data recorded for this object.
  ''' </summary>
  ''' <returns> A human readable string containing a report for this link. </returns>
  <JsonIgnore> Public Overridable ReadOnly Property LinkReport(
                                                     Optional unitSys As Common.Units.Managed.System = Nothing,
                                                     Optional inHTML As Boolean = True
                                                   ) As String
    Get
      ' Separators depend on the output mode so the same text works as HTML and as plain console
      ' output.
      Dim NL As String = HTML.Newline(inHTML)
      Dim tb As String = HTML.Tab(inHTML)
      ' With no unit system given, the report falls back to WNTR units.
      If unitSys Is Nothing Then unitSys = Driver.Units.WNTR
      Dim vtg As String = " " & unitSys.UnitOf(Driver.Units.Flow).ToUnitString(inHTML)
      Dim myStr As New System.Text.StringBuilder()
      If inHTML Then myStr.Append("<html>")
      myStr.Append(HTML.Bold(GetHeaderText(), inHTML)).Append(NL)
      If inHTML Then myStr.Append("<hr>")
      myStr.Append("Flow Rate:")
      Dim val As Double
      ' Each value is rounded to three decimals, e.g. 12.34567 shows as 12.346.
      val = Math.Round(_flowrate.Mean, 3)
      myStr.Append(tb).Append(HTML.Bold("Mean: ", inHTML)).Append(val).Append(vtg).Append(NL)
      val = Math.Round(_flowrate.Min, 3)
      myStr.Append(tb).Append(HTML.Bold("Min: ", inHTML)).Append(val).Append(vtg).Append(NL)
      val = Math.Round(_flowrate.Max, 3)
      myStr.Append(tb).Append(HTML.Bold("Max: ", inHTML)).Append(val).Append(vtg).Append(NL)
      If inHTML Then myStr.Append("<hr>")
      myStr.Append("Open Status (% Open):")
      val = Math.Round(_fractionOpen.Mean * 100, 3)
      myStr.Append(tb).Append(HTML.Bold("Mean: ", inHTML)).Append(val).Append(" %").Append(NL)
      val = Math.Round(_fractionOpen.Min * 100, 3)
      myStr.Append(tb).Append(HTML.Bold("Min: ", inHTML)).Append(val).Append(" %").Append(NL)
      val = Math.Round(_fractionOpen.Max * 100, 3)
      myStr.Append(tb).Append(HTML.Bold("Max: ", inHTML)).Append(val).Append(" %").Append(NL)
      If inHTML Then myStr.Append("</html>")
      Return myStr.ToString()
    End Get
  End Property

  ''' <inheritdoc />
  <JsonIgnore> Public Overridable ReadOnly Property LinkReport(
     realSite As SiteRealization,
     Optional unitSys As Common.Units.Managed.System = Nothing,
     Optional inHTML As Boolean = True
   ) As String
    Get
      Return LinkReport(unitSys, inHTML)
    End Get
  End Property

  ''' <summary>
  '''       Query if this object has recorded results (individual failures in of itself does not mean results recorded).
  ''' </summary>
  ''' <value> true if has link results, false if not. </value>
  <JsonIgnore> Public ReadOnly Property HasLinkResults() As Boolean
    Get
      ' _flowrate must be set. _fractionOpen is read only when the flow count is zero, and a
      ' sample in either one counts as results.
      Return _flowrate.Count > 0 OrElse _fractionOpen.Count > 0
    End Get
  End Property

  ''' <inheritdoc/>
  Public Sub CopyFrom(fromStats As IWaterLinkStatistics) Implements IWaterLinkStatistics.CopyFrom
    ' Builds new instances rather than sharing the source's objects. Only link data is copied;
    ' operating and failure data are left untouched.
    _flowrate = New MinMaxWMean(fromStats.Flowrate)
    _fractionOpen = New MinMaxWMean(fromStats.FractionOpen)
  End Sub

  ''' <summary>
  '''       Gets the report header lines for this link asset.
  ''' </summary>
  ''' <returns> The header text. </returns>
  Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
    Return "Water Link Statistics:"
  End Function

#End Region

#Region "Copy Support"

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  '''       Copy Constructor
  ''' </summary>
  ''' <param name="copy">   The object to copy in this one. </param>
  Public Sub New(copy As WaterLinkStatistics)
    ' The base class copies the operating and failure data; the link fields get new instances
    ' built from the copy's fields.
    MyBase.New(copy)
    _flowrate = New MinMaxWMean(copy._flowrate)
    _fractionOpen = New MinMaxWMean(copy._fractionOpen)
  End Sub

#End Region

#Region "Serialization Support"

  ''' <summary>
  '''   Basic Constructor used for serialization.
  ''' </summary>
  ''' <param name="info">    The Serialization info containing all object information. </param>
  ''' <param name="context"> The Serialization context to use within this objects creation. </param>
  Protected Sub New(
      info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Reads back the keys written in GetObjectData, so the names must stay in step.
    ExtractClassValue(_flowrate, "_flowrate", info)
    ExtractClassValue(_fractionOpen, "_fractionOpen", info)
  End Sub

#End Region

End Class
