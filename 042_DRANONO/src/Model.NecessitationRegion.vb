Partial Public Class Model
    Inherits Common.Entities.Entity
    Implements ISOSEntity, ITimeframeProvider, System.IDisposable

#Region "Methods"

#Region "Notwendigkeitsabhängigkeiten von Modellsuboptionen"

#Region "Events"




#End Region

#End Region

#End Region

End Class
