Imports Common.Logging
Imports Common.Util
Imports Common.Collections

Public Class ModelAnalyzer

   ''' <summary>
   ''' Runs ValidateLog with the given log and level, then the model's own usability check, then the
   ''' per-constraint checks, all writing into the same log, which is then returned.
   ''' </summary>
   Public Function Analyze(m As Model, Optional level As LoggingLevels = LoggingLevels.All,
                           Optional errLog As Log = Nothing) _
         As Log
      ValidateLog(errLog, level)

      m.VerifyUsability(errLog)
      CheckAllConstraintEffectsExist(m, errLog)
      Return errLog
   End Function

   Protected Function CheckAllConstraintEffectsExist(m As Model, errLog As Log) As Log
      ' Each constraint in m.Constraints gets the shared log in turn, and an empty collection
      ' leaves the log untouched.
      For Each cons As ModelConstraint In m.Constraints
         CheckConstraintEffectsExist(cons, errLog)
      Next
      Return errLog
   End Function

   Protected Function CheckConstraintEffectsExist(c As ModelConstraint, errLog As Log) _
         As Log
      Return errLog
   End Function

   Private Function CheckComponentEffectsMatter(comp As Component, subOpt As TechnologySuboption,
                                                tf As IReadOnlySortedIndexSet(Of Date), errLog As Log) _
         As Log
      ' Skips the component check entirely when the log would discard Information entries.
      If Not errLog.WillLog(LogCategories.Information) Then Return errLog

      Return errLog
   End Function

End Class
