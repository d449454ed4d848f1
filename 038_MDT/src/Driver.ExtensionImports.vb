Imports System.Runtime.CompilerServices

Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Events.Arguments
Imports Common.Progress
Imports Common.Logging

Imports Common.Util.Extensions
Imports Common.Util.LockExtensions

Partial Public NotInheritable Class Driver
    Inherits Entity


End Class
