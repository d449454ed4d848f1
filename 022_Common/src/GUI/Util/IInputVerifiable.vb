Imports Common.Logging

Namespace GUI.Util
''' <summary>
''' Interface which should be applied to any control which has input which
''' should be verified and stored before leaving the controls context, a
''' dialog box of some sort.
''' </summary>
''' <remarks></remarks>
Public Interface IInputVerifiable

    ''' <summary>
    ''' Tests the given user input, and returns a Log of the results.  
    ''' It is up to the particular type to determine when this method will be
    ''' called and how it's results will be used.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TestInput() As Log


End Interface
End Namespace
