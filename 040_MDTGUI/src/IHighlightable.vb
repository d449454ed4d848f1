''' <summary>
''' Describes an object that can be highlighted, with a settable on/off flag and a color.
''' </summary>
Public Interface IHighlightable

    Property HighlightColor As Color
    Property IsHighlighted As Boolean

End Interface
