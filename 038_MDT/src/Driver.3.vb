Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Entities
Imports Common.Events
Imports Common.Util
Partial Public NotInheritable Class Driver
    Inherits Entity

End Class
