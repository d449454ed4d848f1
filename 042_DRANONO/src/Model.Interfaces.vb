Imports Common.Entities
Imports Common.Events
Imports Common.Databinding

Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity, ITimeframeProvider, IDisposable





End Class
