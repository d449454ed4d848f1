''' <summary>
''' Marks a property whose changes are recorded as undoable steps.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class UndoableAttribute
    Inherits Attribute
End Class

''' <summary>
''' Marks a property that must hold a value before its entity can be used; the description names
''' the value in messages.
''' </summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class ValueRequiredAttribute
    Inherits Attribute

    Public Sub New(description As String)
        Me.Description = description
    End Sub

    Public ReadOnly Property Description As String
End Class
