Imports System.Drawing
Imports DRANONO

''' <summary>
''' An interface for any MDT constraint which needs to implement a PropertyEntry during Decision Variable selection
''' </summary>
''' <remarks></remarks>
Public Interface IMDTConstraint
    ''' <summary>
    ''' Callers that omit the colours get LightGreen for feasible entries and MistyRose for
    ''' infeasible ones.
    ''' </summary>
    Sub LoadPropertyEntries(upgConfig As ResponseSet, pe As PropertyEntry, Optional category As String = "", Optional inHTML As Boolean = True, Optional feasColor As KnownColor = KnownColor.LightGreen, Optional infeasColor As KnownColor = KnownColor.MistyRose)
End Interface
