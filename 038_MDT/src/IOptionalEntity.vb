''' <summary>
''' An Interface for any object that can be defined as a ModelTechnologyOption
''' </summary>
''' <remarks></remarks>
Public Interface IOptionalEntity
    ''' <summary>
    ''' Returns this entity expressed as a ModelTechnologyOption.
    ''' </summary>
    Function MakeTechnologyOption() As ModelTechnologyOption
End Interface
