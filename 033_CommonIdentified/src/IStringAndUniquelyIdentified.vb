''' <summary>
''' An object that has both a (changeable) StringID and a (changeless) GUID.
''' </summary>
Public Interface IStringAndUniquelyIdentified
    Inherits IStringIdentified, IUniquelyIdentified
End Interface
