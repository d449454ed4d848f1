' Lets an object expose an associated IEntity through a single accessor method.
Option Strict On
Option Explicit On

Imports Common.Entities

Public Interface IHasEntity

    Function GetEntity() As IEntity

End Interface
