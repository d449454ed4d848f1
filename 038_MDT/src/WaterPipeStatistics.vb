' Pipe statistics add no fields of their own: flow and time-open data come from the link base
' class, and the property tree gets link entries first, then failure and operating entries.
Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Util
Imports Common.Util.UtilFuncs

<Serializable> Public Class WaterPipeStatistics
  Inherits WaterLinkStatistics


  Public Overridable Sub LoadPropertyEntries(
        pipe As WaterPipe, spec As WaterPipeSpec, pe As PropertyEntry)
    ' Flow entries always carry the WNTR system's flow unit, whichever unit system the stored
    ' values are in.
    LoadWaterLinkPropertyEntries(pe, Driver.Units.WNTR.UnitOf(Driver.Units.Flow))
    LoadUnreliableOperablePropertyEntries(Of FailureMode)(pipe, spec, pe, "Failure Statistics", "Operating Statistics")
  End Sub


  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(copy As WaterPipeStatistics)
    MyBase.New(copy)
  End Sub

  Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                    context As Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class
