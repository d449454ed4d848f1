''' <summary>
''' Interface for any object that can yield PropertyEntry information about itself
''' </summary>
Public Interface ISitePropertyProvider

    ''' <summary>
    ''' Loads itself into an MDT Site PropertyEntry
    ''' </summary>
    Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional sr As SiteRealization = Nothing)

End Interface
