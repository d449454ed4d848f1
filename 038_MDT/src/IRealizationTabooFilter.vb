''' <summary>
''' An interface for any object that contains and implements a Taboo Filter for any SiteRealization
''' </summary>
Public Interface IRealizationTabooFilter

    ''' <summary>
    ''' Human-readable text for this filter.
    ''' </summary>
    ReadOnly Property Description As String

End Interface
