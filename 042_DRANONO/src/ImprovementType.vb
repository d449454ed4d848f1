Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Enum for specifying an Optimal Approximation (i.e. some kind of approximate minimum)
'''  for the given function.
''' </summary>
Public Enum ImprovementType As Byte
    ''' <summary> Represents a minimization state </summary>
    <Display(Name:="Minimize")> MINIMIZE
    ''' <summary> Represents a maximization state </summary>
    <Display(Name:="Maximize")> MAXIMIZE
    ''' <summary> Represents a seek-a-specific-resulting-value state </summary>
    <Display(Name:="Seek Value")> SEEK_VALUE
End Enum
