' A member of one SystemOfSystems that holds a settable fitness assessor and evaluator used in
' solving.
Imports Common.Entities

Public Interface ISOSSolver
    Inherits ISOSEntity


#Region "Solving"

    Property FitnessAssessor As SOSFitnessAssessor
    Property Evaluator As SOSEvaluator

#End Region

End Interface
