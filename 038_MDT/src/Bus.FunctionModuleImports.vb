Imports Common.Events.UtilFuncs
Imports Common.Time.TimeGlobals
Imports Common.Reflection.ReflectionFuncs
Imports Common.Entities.EntitiesFuncs
Imports Common.Collections.CollectionsFuncs
Imports Common.Math.Interpolation
Imports Common.Time.TimeFuncs
Imports Common.Numeric
Imports Common.Numeric.NumericFuncs
Imports Common.Collections
Imports Common.Util.UpdatableFuncs
Imports Common.Util.DisposableFuncs
Imports Common.Util.DeepCloneableFuncs
Imports Common.Util.IdentifiedFuntions
Imports Common.Util
Imports Common.Exceptions
Imports Common.Databinding
Imports Common.Events

Partial Public Class Bus
    Inherits Node

#Region " Events "



#End Region

End Class
