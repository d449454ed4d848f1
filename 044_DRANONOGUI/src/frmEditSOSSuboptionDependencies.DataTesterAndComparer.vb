' Validation and ordering helpers nested in the suboption-dependency editor form.
' MySOSDataTester's shared Test and TestFull overloads run check methods on a dependency term, a
' dependency or a whole SystemOfSystems, and every finding is added to one Logging.Log that is
' passed down and returned. The typed overloads run the base-typed checks first and then add
' checks for their own dependency kind. TargetOptionComparer orders dependencies by the option of
' their target suboption and can sort in either direction.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Common
Imports DRANONO

Partial Public Class frmEditSOSSuboptionDependencies
  Inherits TMOSOSForm

  Private Class MySOSDataTester
    Inherits SOSDataTester
    Public Overrides Function TestEntry(ByVal entry As Wizard.GUI.WizardTreeEntry, ByVal mgr As Wizard.GUI.WizardTreeManager) As Logging.Log
      ' The entry and mgr arguments are not used; the result comes from validating the tester's
      ' whole SystemOfSystems.
      Return Test(Me.SystemOfSystems)
    End Function

#Region " Tests "
    Public Shared Shadows Function Test(ByVal dt As SuboptionDependencyTerm) As Logging.Log
      Return Test(dt, New Logging.Log)
    End Function
    ''' <summary>
    ''' Checks the term itself first, then asks its owning dependency to judge the term against that
    ''' dependency's other terms.
    ''' </summary>
    Public Shared Shadows Function Test(ByVal dt As SuboptionDependencyTerm, ByVal errLog As Logging.Log) As Logging.Log
      Logging.UtilFuncs.ValidateLog(errLog)

      Dim sd = dt.SuboptionDependency

      errLog.AddEntry(dt.CheckNotes())
      errLog.AddEntry(dt.CheckStringID())
      dt.CheckHasSuboptions(errLog)
      dt.CheckAllSuboptsUsable(errLog)
      sd.CheckForSelfReference(dt, errLog)
      sd.CheckForSameOptionReference(dt, errLog)
      sd.CheckForDuplicateTerms(dt, errLog)

      ' TryCast gives Nothing for any other dependency kind, so the uselessness check runs only
      ' for obviation dependencies.
      Dim od = TryCast(sd, ObviationSOSSuboptionDependency)
      If (od IsNot Nothing) Then
        od.CheckForUselessness(dt, errLog)
      End If

      Return errLog
    End Function

    Public Shared Shadows Function Test(ByVal res As SOSSuboptionDependency) As Logging.Log
      Return Test(res, New Logging.Log)
    End Function
    ''' <summary>
    ''' Checks only the dependency's own fields and overall structure, not individual terms, so that
    ''' Test and TestFull can share it and differ only in how they report term problems.
    ''' </summary>
    Public Shared Function TestAllButTerms(ByVal sod As SOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      Logging.UtilFuncs.ValidateLog(errLog)

      errLog.AddEntry(sod.CheckStringID())
      errLog.AddEntry(sod.CheckNotes())

      sod.CheckHasTarget(errLog)
      sod.CheckTargetIsSelected(errLog)
      sod.CheckForSelfReferences(errLog)
      sod.CheckForSameOptionReferences(errLog)
      sod.CheckForDuplicateTerms(errLog)
      sod.CheckHasTerms(errLog)
      sod.CheckHasApplicableTimes(errLog)

      Return errLog
    End Function
    Public Shared Shadows Function Test(ByVal sod As SOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      errLog = TestAllButTerms(sod, errLog)

      ' Term findings go into a separate log. They reach errLog only as one summary entry.
      Dim tsl = sod.CheckTerms()
      Dim od = TryCast(sod, ObviationSOSSuboptionDependency)
      If (od IsNot Nothing) Then
        ' Useless-term findings go into the same separate log, so they count toward the summary's
        ' severity.
        od.CheckForUselessTerms(tsl)
      End If

      If (Not tsl.IsEmpty) Then
        ' The summary takes the most serious category found among the terms. For example, if the
        ' terms produced one warning and one error, one error-level entry is added.
        errLog.AddEntry(tsl.MostSeriousEntryCategory, "Terms of this dependency require attention.", Nothing)
      End If

      Return errLog
    End Function
    ''' <summary>
    ''' Unlike Test, this writes term findings straight into errLog, so each one appears separately.
    ''' The overload is chosen by the argument's static type at compile time.
    ''' </summary>
    Public Shared Function TestFull(ByVal sod As ObviationSOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      errLog = TestAllButTerms(sod, errLog)
      sod.SystemOfSystems.CheckNotObviatingAllSuboptionsOfOption(sod, errLog)
      sod.CheckTerms(errLog)
      Return errLog
    End Function
    Public Shared Function TestFull(ByVal sod As NecessitationSOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      errLog = TestAllButTerms(sod, errLog)
      sod.SystemOfSystems.CheckNotNecessitatingMultipleSuboptionsOfOption(sod, errLog)
      sod.CheckTerms(errLog)
      Return errLog
    End Function
    Public Shared Function TestFull(ByVal sod As SOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      errLog = TestAllButTerms(sod, errLog)
      sod.CheckTerms(errLog)
      Return errLog
    End Function

    Public Shared Shadows Function Test(ByVal res As ObviationSOSSuboptionDependency) As Logging.Log
      Return Test(res, New Logging.Log)
    End Function
    Public Shared Shadows Function Test(ByVal sod As ObviationSOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      ' The cast makes this call resolve to the base-typed overload instead of calling itself
      ' again.
      Test(CType(sod, SOSSuboptionDependency), errLog)
      sod.CheckNotObviatingAllOfAnOption(errLog)
      sod.SystemOfSystems.CheckNotObviatingAllSuboptionsOfOption(sod, errLog)
      Return errLog
    End Function

    Public Shared Shadows Function Test(ByVal res As NecessitationSOSSuboptionDependency) As Logging.Log
      Return Test(res, New Logging.Log)
    End Function
    Public Shared Shadows Function Test(ByVal sod As NecessitationSOSSuboptionDependency, ByVal errLog As Logging.Log) As Logging.Log
      Test(CType(sod, SOSSuboptionDependency), errLog)
      sod.CheckForSameOptionRequires(errLog)
      sod.CheckForImpossibleTerms(errLog)
      sod.SystemOfSystems.CheckNotNecessitatingMultipleSuboptionsOfOption(sod, errLog)
      Return errLog
    End Function

    ''' <summary>
    ''' Starts with a fresh log and checks every necessitation dependency and then every obviation
    ''' dependency, each with TestFull plus its kind-specific checks.
    ''' </summary>
    Public Shared Shadows Function Test(ByVal sos As SystemOfSystems) As Logging.Log
      Dim Log As New Logging.Log
      sos.CheckHasResponseFunctions(Log)
      For Each necSOSSuboptionDependency In sos.NecessitationSuboptionDependencies
        TestFull(necSOSSuboptionDependency, Log)
        necSOSSuboptionDependency.CheckForSameOptionRequires(Log)
        necSOSSuboptionDependency.CheckForImpossibleTerms(Log)
      Next necSOSSuboptionDependency
      For Each obvSOSSuboptionDependency In sos.ObviationSuboptionDependencies
        TestFull(obvSOSSuboptionDependency, Log)
        obvSOSSuboptionDependency.CheckNotObviatingAllOfAnOption(Log)
        obvSOSSuboptionDependency.CheckForUselessTerms(Log)
      Next obvSOSSuboptionDependency
      Return Log
    End Function
#End Region

    Public Sub New(ByVal sos As SystemOfSystems)
      MyBase.New(sos)
    End Sub
  End Class

#Region " Sorting "

  ''' <summary>
  ''' Generic over the dependency type, so a single comparer class can sort a list of either
  ''' dependency kind.
  ''' </summary>
  Private Class TargetOptionComparer(Of DepT As SOSSuboptionDependency)
    Implements Common.Collections.IDirectionAwareComparer(Of DepT)

#Region " Fields "
    Protected _sortDir As SortFlags
#End Region

#Region " Properties "
    Public ReadOnly Property Direction() As ComponentModel.ListSortDirection Implements Common.Collections.IDirectionAwareComparer(Of DepT).Direction
      Get
        If (Me._sortDir <> SortFlags.Descending) Then
          Return ComponentModel.ListSortDirection.Ascending
        Else
          Return ComponentModel.ListSortDirection.Descending
        End If
      End Get
    End Property
#End Region

#Region " Methods "
    Public Function Compare(ByVal x As DepT, ByVal y As DepT) As Integer Implements IComparer(Of DepT).Compare
      ' Any SortFlags value other than Descending is treated as ascending.
      Dim sortDirMult = If((Me._sortDir <> SortFlags.Descending), 1, -1)
      ' Assumes each dependency has a TargetSuboption; only its Option may be Nothing.
      Dim x_op = x.TargetSuboption.Option
      Dim y_op = y.TargetSuboption.Option
      ' Two missing options compare equal. When ascending (multiplier 1), a missing x option gives
      ' -1, so dependencies without an option come first; when descending, they come last.
      If (x_op Is Nothing) Then _
        Return If(y_op Is Nothing, 0, -sortDirMult)
      If (y_op Is Nothing) Then Return sortDirMult
      ' Options that are present are compared by their string identifiers, and the multiplier
      ' reverses the result for descending order.
      Return sortDirMult * Common.Identified.StringIdentifiedComparer(Of TechnologyOption).INSTANCE.Compare(x_op, y_op)
    End Function
#End Region

#Region " Constructor(s) "
    Public Sub New(ByVal sortDir As SortFlags)
      _sortDir = sortDir
    End Sub
#End Region

  End Class

#End Region

End Class
