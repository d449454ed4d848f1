''' <summary>
''' An interface for any object that contains and implements a Taboo Filter for any SiteRealization
''' </summary>
Public Interface IRealizationTabooFilter

    ''' <summary>
    ''' Human-readable text for this filter.
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    ''' True when <paramref name="real"/> is to be marked taboo. Default, as callers write
    ''' filter(realization).
    ''' </summary>
    Default ReadOnly Property Test(real As IComplexOptionRealization) As Boolean

End Interface
