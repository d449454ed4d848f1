Imports MDT.DBTypes
Imports MDT.Reports
Imports Common
Imports Common.DB
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identified
Imports Common.Databinding
Imports Common.Reflection
Imports Common.Tuples
Imports Common.Units
Imports Common.Time
Imports Common.Logging
Imports Common.DB_TMO
Imports Common.Exceptions
Imports Common.Collections.UndoRedoLists
Imports Common.Extensions.LINQ
Imports Common.Extensions.XElementSource
Imports Common.Extensions.HashSetSource
Imports Common.Extensions.Lists
Imports Common.Math.Numerics

Imports MDT.Time
Imports MDT.Serialization

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

End Class
