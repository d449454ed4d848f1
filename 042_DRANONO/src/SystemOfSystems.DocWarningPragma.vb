Option Strict On
Option Explicit On
Option Infer On

Imports Common.Events
Imports Common.Databinding

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Disable Warning BC42355 'This Support element is missing a documentation comment.

#Enable Warning BC42355 'This Support element is missing a documentation comment.

End Class
