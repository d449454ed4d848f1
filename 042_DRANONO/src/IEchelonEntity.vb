Imports Common.Identified

''' <summary>
''' Represents a member object of an <see cref="TMO.Echelon">Echelon</see>.
''' </summary>
Public Interface IEchelonEntity
    Inherits IStringAndUniquelyIdentified

    ReadOnly Property Echelon As Echelon

    ReadOnly Property SystemOfSystems As SystemOfSystems

    ''' <summary>
    ''' Mirrors IModelEntity.Clone but targets an Echelon; keeping the UID is opt-in, defaulting
    ''' False.
    ''' </summary>
    Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity

End Interface
