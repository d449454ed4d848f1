Imports System.Text.Json.Serialization
Imports Common.Util

''' <summary>
'''       Statistics assembled across the network for a given realization.
''' </summary>
<Serializable> Public Class WaterNetworkStatistics
  Inherits DemandStatistics

#Region "Reporting and Console Support"

  ''' <summary>
  '''       Default indexer giving a pre-defined report on data recorded for this object.
  ''' </summary>
  ''' <returns> A human readable string containing a report for this network. </returns>
  <JsonIgnore> Public Overrides ReadOnly Property DemandReport(
                                                     Optional unitSys As Common.Units.Managed.System = Nothing,
                                                     Optional inHTML As Boolean = True
                                                   ) As String
    Get
      Dim NL As String = HTML.Newline(inHTML)
      ' The initial capacity of 256 characters covers this short report without regrowth.
      Dim myStr As New System.Text.StringBuilder(256)
      ' The html tags wrap the report only in HTML mode, so plain text output stays free of
      ' markup.
      If inHTML Then myStr.Append("<html>")
      myStr.Append(HTML.Bold("Load Service Statistics:", inHTML)).Append(NL)
      If inHTML Then myStr.Append("<hr>")

      If inHTML Then myStr.Append("</html>")
      Return myStr.ToString()
    End Get
  End Property

  ''' <inheritdoc />
  <JsonIgnore> Public Overrides ReadOnly Property DemandReport(
     realSite As SiteRealization,
     Optional unitSys As Common.Units.Managed.System = Nothing,
     Optional inHTML As Boolean = True
   ) As String
    Get
      Return ""
    End Get
  End Property

#End Region

#Region "Copy Support"

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' There are no fields of its own, so the base copy is complete.
  ''' </summary>
  Public Sub New(copy As WaterNetworkStatistics)
    MyBase.New(copy)
  End Sub

#End Region

#Region "Serialization Support"

  Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                    context As Runtime.Serialization.StreamingContext)
    ' Everything stored belongs to the base class.
    MyBase.New(info, context)
  End Sub

#End Region

End Class
