' Written for this build from its callers (DirectEvaluationHelper.MappingsAndEvaluation.vb): the keys name the
' prototype numbers that DirectEvaluationHelper registers in its shared constructor.
Partial Public Class TMODriver

  ''' <summary>Names for the log entry numbers of the direct evaluation checks.</summary>
  Public Enum LogEntryKeys As Integer
    NoEvaluationAssemblies = 0
    AssemblyFileNotFound = 1
    NoEvaluatorsInAssembly = 2
    AssemblyLoadFailed = 3
    AssemblyNotFound = 4
    NoEvaluationAssemblyAssigned = 5
    NoEvaluatorClassAssigned = 6
    MappedEvaluatorDoesntImplementITMODirectEvaluator = 7
    MappedEvaluatorDoesntHaveDefaultConstructor = 8
    MappedEvaluatorIsAbstract = 9
    MappedEvaluatorIgnoresParams = 10
    AttemptToMapEvalTypeButNoAssmMapped = 11
    AttemptToMapEvalTypeNotInAssmMapped = 12
  End Enum

End Class
