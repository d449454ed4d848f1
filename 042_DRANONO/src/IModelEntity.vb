Imports Common.Identified

''' <summary>
''' Represents a member object of a <see cref="TMO.Model">Model</see>.
''' </summary>
Public Interface IModelEntity
    Inherits IStringAndUniquelyIdentified

    ReadOnly Property Model As Model

    ReadOnly Property SystemOfSystems As SystemOfSystems

    ''' <summary>
    ''' copyUID defaults to False, so callers must opt in to keeping the UID on the clone.
    ''' </summary>
    Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity

End Interface
