Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Interface for <see cref="Model"/> components that 
''' perform a mathematical solve.
''' </summary>
Public Interface IModelSolver 

    Inherits IModelEntity

    'Will be used in fitness assessment
    Property FitnessAssessor As ModelFitnessAssessor
    ''' <summary>
    ''' Settable like FitnessAssessor, so a solver's evaluation can be swapped after creation.
    ''' </summary>
    Property Evaluator As ModelEvaluator

End Interface
