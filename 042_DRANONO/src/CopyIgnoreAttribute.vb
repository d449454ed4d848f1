''' <summary>
''' Marks a field or property that a field-by-field copy of its object must leave out (for example a
''' list of listeners that belongs to the original only).
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class CopyIgnoreAttribute
    Inherits Attribute
End Class
