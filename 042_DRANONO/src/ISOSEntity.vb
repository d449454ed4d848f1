Imports Common.Identified
Imports Common.Entities

''' <summary>
''' Represents a member object of a <see cref="TMO.SystemOfSystems">SystemOfSystems</see>.
''' </summary>
Public Interface ISOSEntity
    Inherits IStringAndUniquelyIdentified

#Region "Parent SOS"

    'Each SOSEntity must belong to one and only one SOS
    ReadOnly Property SystemOfSystems As SystemOfSystems

#End Region

#Region "Cloning"

    'Variation of ICloneable to allow for deep cloning outside of SOS context without breaking links
    '  to any other entities outside of the deep cloned tree.
    ' (It is impossible for another SOS to "need" something inside of another SOS!  So, just clear them.)
    Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity

#End Region

End Interface
