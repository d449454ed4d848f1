Imports System.Text.Json.Serialization
Imports ICSharpCode.SharpZipLib
Imports Common

''' <summary>
'''       Statistics specifically for Junctions across the site. As a result, no operational information exists here.
''' </summary>
<Serializable> Public Class WaterJunctionStatistics
  Inherits DemandStatistics

#Region "Reporting and Console Support"

  ''' <summary>
  '''       Default indexer giving a pre-defined report on data recorded for this object.
  ''' </summary>
  ''' <returns> A human readable string containing a report for this junction. </returns>
  <JsonIgnore> Public Overridable ReadOnly Property JunctionReport(
                                                     unitSys As Common.Units.Managed.System,
                                                     Optional inHTML As Boolean = True
                                                   ) As String
    Get
      ' Delegates to the demand report, so a junction report holds only demand data; junctions
      ' carry no operating statistics of their own.
      Return DemandReport(unitSys, inHTML)
    End Get
  End Property

  ''' <inheritdoc />
  <JsonIgnore> Public Overridable ReadOnly Property JunctionReport(
                                         realSite As SiteRealization,
                                         unitSys As Common.Units.Managed.System,
                                         Optional inHTML As Boolean = True
                                       ) As String
    Get
      ' Site-aware form passes the realization straight through to the demand report.
      Return DemandReport(realSite, unitSys, inHTML)
    End Get
  End Property

#End Region

#Region "Copy Support"

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' All state lives in the base class, so the base copy is the whole copy.
  ''' </summary>
  Public Sub New(copy As WaterJunctionStatistics)
    MyBase.New(copy)
  End Sub

#End Region

#Region "Serialization Support"

  ''' <summary>
  '''   Basic Constructor used for serialization.
  ''' </summary>
  ''' <param name="info">    The Serialization info containing all object information. </param>
  ''' <param name="context"> The Serialization context to use within this objects creation. </param>
  Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                    context As Runtime.Serialization.StreamingContext)
    ' There are no fields of its own to restore; the base class reads every stored value.
    MyBase.New(info, context)
  End Sub

#End Region

End Class
