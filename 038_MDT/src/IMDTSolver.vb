''' <summary>
''' An interface for Solvers which are used within the MDT_AC model to extend existing TMO.Solver functionality for creating an MDT_AC-specific solver
''' </summary>
''' <remarks></remarks>
Public Interface IMDTSolver
    ''' <summary>
    ''' Both loaders write into the Site passed in and return nothing.
    ''' </summary>
    Sub LoadTechnologyOptions(intoSite As Site)
    Sub LoadDependencies(intoSite As Site)
End Interface
