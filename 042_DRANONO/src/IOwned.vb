' Lets an object expose the IEntity that owns it, read-only.
Imports Common.Entities

Public Interface IOwned
    ReadOnly Property Owner As IEntity

End Interface
