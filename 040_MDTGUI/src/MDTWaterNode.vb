Option Explicit On

Imports Common
Imports Common.Entities

''' <summary>
''' MustInherit, so only derived node classes can be created.
''' </summary>
Public MustInherit Class MDTWaterNode
    Inherits MDT.GUI.MDTGoNode

    ''' <summary>
    ''' Constructor with arguments for a given view and entity.
    ''' </summary>
    Public Sub New(ByVal forEnt As Entity, ByVal onView As MDT.GUI.MDTGoView, ByVal [readOnly] As Boolean)
        ' Forwards all three arguments unchanged to MDTGoNode.
        MyBase.New(forEnt, onView, [readOnly])
    End Sub

End Class
