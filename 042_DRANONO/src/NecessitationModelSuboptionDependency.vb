Imports Common.Collections
Imports Common.Logging
Imports Common.Databinding
Imports Common.Util
Imports Common.Entities
Imports Common.Identified

''' <summary>
''' a dependency that says that if a given suboption or group of suboptions (whose owners don't have negative use probabiilty
''' at any time) is selected in the roadmap
''' then some other suboption (whose owner doesn't have 0 use probability at any point)
''' must be selected whenever that option is also selected
''' </summary>
<TypeName("necessitation model suboption dependency")>
Public Class NecessitationModelSuboptionDependency

    Inherits ModelSuboptionDependency

    ''' <summary>
    ''' Keys of this class's log prototypes. Each value gets its prototype in the shared
    ''' constructor before any entry is written.
    ''' </summary>
    Private Enum ERRS
        SAME_OPT_REQUIRES
        UNSATISFIABLE_PERIODS
    End Enum
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(NecessitationModelSuboptionDependency), False)

    Shared Sub New()
        ' The placeholders {0}..{4} match, in order, the descriptions in the array below.
        ' Callers must pass arguments in that order.
        LOGENTMGR.Prototype(ERRS.SAME_OPT_REQUIRES) = MakePrototype(LogCategories.Error,
            "{0} and {1} of {2} of {3} both require suboptions of {4}.  Since the suboptions of an option are mutually exclusive, this is an impossible requirement.",
            "The input indicates that 2 suboptions from the same option must be on the roadmap at the same time.  That cannot happen because the formulation of the problem is to enforce mutual exclusivity between suboptions of an option.  Therefore this requirement could never be satisfied.  To fix it, either remove one of the offending terms or move one of the suboptions into a different option and rebuild this dependency.",
            New String() {"The type and name of the first offending term.",
                          "The type and name of the second offending term.",
                          "The type and name of the suboption dependency.",
                          "The type and name of the owner of the dependency.",
                          "The type and name of the option owning the suboptions of the offending terms."})
        ' The five descriptions match placeholders {0}..{4}. {4} is the extra note about hard
        ' stiffness.
        LOGENTMGR.Prototype(ERRS.UNSATISFIABLE_PERIODS) = MakePrototype(LogCategories.Warning,
            "{0} of {1} of {2} cannot be satisfied at time {3} because all referenced suboptions have 0% use probability or are deselected at that time.  The target suboption should therefore also have 0% use probability or be deselected in that period.{4}",
            "This warning is telling of an input situation that will lead to less efficient solution times.  This dependency is requiring the presence of suboptions that cannot be present either because they have 0 use probability or because they have been deselected.  If the relationship indicated is indeed desired, then the target suboption should be given a 0% use probability in the offending periods as well.  That way, TMO will not have to ""learn"" not to try putting it on the map only to find that doing so leads to application of an impossible to satisfy requirement.",
            New String() {"The type and name of the offending term.",
                          "The type and name of the suboption dependency.",
                          "The type and name of the owner of the suboption dependency.",
                          "The period in which it cannot be satisfied.",
                          "A note about the fact that this being a hard requirement makes matters that much worse.  This note only appears if the stiffness of this dependency is hard."})
        LOGENTMGR.AssertEntityType(GetType(ModelSuboptionDependency))
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' Base prototypes come first and this class's are appended, so the list holds both
        ' sets.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Base entries are registered before this class's own, as with the prototypes.
        SuboptionDependency.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' determines if this dependency is currently met.
    ''' </summary>
    ''' <param name="config">the upgrade configuration recording the selection status of various improvements</param>
    ''' <param name="installResp">flag specificyng whether to install the repsonse in the input configuration or simply return it
    ''' it defaults to true meaning it will be installed</param>
    ''' <returns></returns>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
' Without a configuration there is nothing to evaluate or store into, so Nothing is
' returned and nothing is installed.
if config is nothing then return nothing
' The flag passed here is True, and the obviation class passes False. It is the only
' difference between the two Evaluate methods.
Dim rfVal As Response = EvaluateOnly(config, True)
' The response is stored under this dependency in the configuration of its own model,
' replacing any earlier one.
if InstallResp Then config.ModelUpgradeConfigs(myModel).Response(Me) = rfVal
return rfVal
    End Function

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of NecessitationModelSuboptionDependency)()
        End Get
    End Property

    ''' <summary>
    ''' verifies that no two suboptions of the same option must be present in a given term
    ''' </summary>
    ''' <param name="errLog">the error log to which to write any errors</param>
    ''' <returns>the log written to</returns>
    Public Overridable Function CheckForSameOptionRequires(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The terms are read by position below, though the collection is keyed by Guid.
        Dim terms As IKeyedCollectionWithUndo(Of Guid, SuboptionDependencyTerm) = SuboptionTerms
        Dim lastIndex As Integer = terms.Count - 1
        For t1Index = 0 To lastIndex
            ' Starting at t1Index + 1 visits each unordered pair once: 4 terms give 6
            ' comparisons. A term is never compared with itself.
            For t2Index = t1Index + 1 To lastIndex
                ' Nothing unless every suboption of both terms lies in one common option. A
                ' term spanning two options, or an empty one, never produces this error.
                Dim inOpt As TechnologyOption = UseSameOptions(terms(t1Index), terms(t2Index))
                If inOpt IsNot Nothing Then
                    ' Two terms naming the same suboptions, compared by the key GuidExtractor
                    ' takes, do not conflict and are not reported. The arguments follow the
                    ' {0}..{4} order of the SAME_OPT_REQUIRES prototype.
                    If Not KeyOnlyEquality(terms(t1Index).Suboptions, terms(t2Index).Suboptions, AddressOf UtilFuncs.GuidExtractor) _
                    Then LOGENTMGR.AddEntryIf(ERRS.SAME_OPT_REQUIRES, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(terms(t1Index).GetTypeAndIDString()),
                                              terms(t2Index).GetTypeAndIDString(), GetTypeAndIDString(), Owner.GetTypeAndIDString(), inOpt.GetTypeAndIDString())
                End If
            Next
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' checks if a given term in some time range must never be satisfiable due to suboption 
    ''' use probability bounds or deselections
    ''' </summary>
    ''' <param name="term">the term to check</param>
    ''' <param name="errLog">the log to write messages to</param>
    ''' <returns>the log</returns>
    Public Overridable Function CheckForImpossibleTerm(term As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        'if no suboptions then there is no problem
        'if target suboption UP=0 over the entire time range or is deselected then there is no problem
        'or if the dependency is deselected then there cannot be a problem
        If TargetSuboption Is Nothing OrElse Not TargetSuboption.IsSelected OrElse Not TargetSuboption.Option.IsSelected Then Return errLog
        Dim range As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges()
        ' Sized to the number of timeframe ranges, the most that can be flagged.
        Dim badRanges As New DateRangeMap(Of Object)((range.Count), True)
        For Each subrange As DateRange In range
            'if the target suboption is not usable in this range, return no violation.  It cannot be present.
            If TargetSuboption.UsabilityProbability(subrange.Lower) = 0 Then Continue For
            Dim foundOne As Boolean = True
            For Each s As TechnologySuboption In term.Suboptions
                ' One suboption that is usable, selected and has selected owners is enough to
                ' clear the range, so the scan stops at the first one.
                If s.UsabilityProbability(subrange.Lower) > 0 AndAlso s.IsSelected AndAlso AreOwnersSelected(s) Then _
                    foundOne = False : Exit For
            Next
            ' An empty term leaves foundOne True, so every range in which the target is usable
            ' is flagged. foundOne stays True only when no suboption of the term is usable,
            ' selected and has selected owners in this range.
            If foundOne Then badRanges.AddLastNoConflict(subrange, Nothing)
        Next
        For Each around As DateRange In badRanges.Keys
            ' One warning per key of badRanges. A hard stiffness adds a sentence saying the
            ' impossible term is worse for a strict dependency.
            errLog.AddEntry(LogCategories.Warning, $"{ FirstCharUpper(term.GetTypeAndIDString()) } of {FirstCharUpper(GetTypeAndIDString())} cannot be satisfied in the period { around.ToString() } because all referenced suboptions have 0% use probability or are deselected.  The target suboption should therefore also have 0% use probability or be deselected in that period.{If(Stiffness = ResponseFunction.StiffnessLevel.Hard, "  This is especially true since this dependency is a strict one (Stiffness = Hard)", String.Empty)}")
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' checks for impossible terms in requirement
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckForImpossibleTerms(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each term As SuboptionDependencyTerm In SuboptionTerms
            CheckForImpossibleTerm(term, errLog)
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' verifies that if some suboption is present, then its owner for the dependency is present
    ''' </summary>
    ''' <param name="errLog">the error log to which to write messages</param>
    ''' <returns>the error log</returns>
    Public Overrides Function CheckElementsAreSelected(forTerm As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
        ' Reassigned so that the log the base check returns is the one handed back on every
        ' path below.
        errLog = MyBase.CheckElementsAreSelected(forTerm, errLog)
        're-write this function to look at only the necessity that the target suboption's owners are selected
        'if the target suboption is selected but its owners are not SELECTED, this dependency is violated
        'and nothing else need be checked because if the target suboption is selected then it must be selected so an impossible term is detected anyway
        If Not (IsSelected AndAlso TargetSuboption IsNot Nothing AndAlso TargetSuboption.IsSelected) OrElse Not AreOwnersSelected(TargetSuboption) _
        Then Return errLog
        'at this point, checking all the terms until a violating one is found is actually what we want to do
        'If none of the elements of the term are selected, then there is a viaolation
        For Each [sub] As TechnologySuboption In forTerm.Suboptions
            'if the suboption is selected and both it and its owner are selected, there is no violation
            If [sub].IsSelected AndAlso AreOwnersSelected([sub]) Then Return errLog
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' verifies that a necessitation dependency is usable
    ''' </summary>
    ''' <param name="errLog">the log ot verify writing to</param>
    ''' <returns>the log written to</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A deselected dependency is not verified at all, neither by these checks nor by the
        ' base ones.
        If Not IsSelected Then Return errLog
        'for a necessitation dependency, check each group individually as another suboption from the group could satisfy it
        CheckForSameOptionRequires(errLog)
        'second, check if any terms are impossible
        'third, check that none of the terms' suboptions have 0 use probability at some point that the dependency is active
        'fourth, check that if the term suboption is selected, one of its necessitating suboptions must be selected
        CheckForImpossibleTerms(errLog)
        ' Base checks run after the class-specific ones, so their entries follow in the log.
        Return MyBase.VerifyUsability(errLog)
    End Function

    ''' <summary>
    ''' analyzes if the option is respected by the input configuration
    ''' </summary>
    ''' <param name="sosConfig"></param>
    ''' <returns></returns>
    Public Overrides Function Analyze(sosConfig As SOSUpgradeConfiguration) As ViolationAnalysis
        ' Necessitation is broken when a required suboption is missing, so violations are
        ' analysed as Missing.
        Return Analyze(sosConfig, ViolationType.Missing)
    End Function

    ''' <summary>
    ''' clones this entity with new ID
    ''' </summary>
    ''' <param name="copyUID">flag specifying whether or not to copy the GUID of the item</param>
    ''' <returns></returns>
    Public Overrides Function Clone(Optional copyUid As Boolean = False) As IEntity
        Return New NecessitationModelSuboptionDependency(Me, copyUid)
    End Function

    ''' <summary>
    ''' clone this for a new model
    ''' </summary>
    ''' <param name="forModel">the model for which to clone this</param>
    ''' <param name="copyUID">specifies whether or not to copy the GUID of the option</param>
    ''' <returns>the cloned option</returns>
    Public Overrides Function Clone(forModel As Model, Optional copyUid As Boolean = False) As IModelEntity
        ' Clone passes its own copyUid, default False, so the constructor default of True
        ' applies only to direct constructor calls.
        Return New NecessitationModelSuboptionDependency(Me, forModel, copyUid)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim go As NecessitationModelSuboptionDependency = TryCast(obj, NecessitationModelSuboptionDependency)
        ' The TryCast means an obviation dependency with the same data is never equal to this
        ' one. Only then is the shared = operator applied.
        Return go IsNot Nothing AndAlso Me = go
    End Function

    Public Overrides Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim realOther As NecessitationModelSuboptionDependency = TryCast(other, NecessitationModelSuboptionDependency)
        ' The type test runs before the base comparison, so a different dependency subclass is
        ' rejected even if the base would call it equal.
        Return realOther IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim realOther As NecessitationModelSuboptionDependency = TryCast(other, NecessitationModelSuboptionDependency)
        ' Same type gate as Equals: only a necessitation dependency is compared field by
        ' field.
        Return realOther IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    Protected Overrides ReadOnly Property SuboptRequirement As String
        Get
            ' The word used for what this dependency's terms require of their suboptions.
            Return "presence"
        End Get
    End Property

    Private Function UseSameOptions(dt1 As SuboptionDependencyTerm, dt2 As SuboptionDependencyTerm) As TechnologyOption
        Dim inOpt1 As TechnologyOption = AllSameOption(dt1)
        If inOpt1 Is Nothing Then Return Nothing
        Dim inOpt2 As TechnologyOption = AllSameOption(dt2)
        If inOpt2 Is Nothing Then Return Nothing
        ' Options are matched by GUID here, not by reference.
        Return If(inOpt1.GUIDEquals(inOpt2), inOpt1, Nothing)
    End Function

    Private Shared Function AllSameOption(dt As SuboptionDependencyTerm) As TechnologyOption
        ' An empty term has no option, so callers treat it as not confined to one option.
        If dt.Suboptions.Count = 0 Then Return Nothing
        Dim firstOpt As TechnologySuboption = dt.Suboptions.First()
        Dim optOption As TechnologyOption = firstOpt.Option
        With dt.Suboptions
            Dim lastIndex As Integer = .Count - 1
            For i = 1 To lastIndex
                If Not .Item(i).Option.GUIDEquals(optOption) Then Return Nothing
            Next
        End With
        Return optOption
    End Function

    Public Sub New(ByVal forModel As Model)
        ' An empty name is passed on, and the dependency starts with no terms.
        Me.New(forModel, String.Empty)
    End Sub

    ''' <summary>
    ''' creates a new suboption dependency with an empty dependency function and no terms
    ''' </summary>
    Public Sub New(ByVal forModel As Model, ByVal name As String)
        MyBase.New(forModel, name, ImprovementType.MINIMIZE, True, False, False, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' creates a new spo suboption dependency as a copy of the old one, with a possibly new ID
    ''' </summary>
    ''' <param name="copy">the option from which to copy the data</param>
    ''' <param name="forModel">the model for which to copy the dependency</param>
    ''' <param name="copyUID">optional parameter specifying whether to copy the uid or use a new one.  It defaults to 
    ''' making a new UID</param>
    ''' <remarks></remarks>
    Public Sub New(copy As NecessitationModelSuboptionDependency,
                   forModel As Model, Optional copyUid As Boolean = True)
        MyBase.New(copy, forModel, copyUid)
    End Sub

    ''' <summary>
    ''' creates a new spo suboption dependency as a copy of an old one, with a possibly new ID
    ''' </summary>
    ''' <param name="copy">the option from which to copy the data</param>
    ''' <param name="copyUID">optional parameter specifying whether to copy the uid or use a new one.  It defaults to not copying the uid</param>
    ''' <remarks></remarks>
    Public Sub New(copy As NecessitationModelSuboptionDependency,
                   Optional copyUid As Boolean = False)
        ' Copies into the source's own model.
        Me.New(copy, copy.myModel, copyUid) 'do not use copyGuid as this is not a deep clone, just allocating memory for a clone
    End Sub

End Class

''' <summary>
''' a dependency that says that if a given suboption or group of suboptions is selected in the roadmap
''' then some other suboption from the same group must NOT be selected
''' </summary>
<TypeName("obviation model suboption dependency")>
Public Class ObviationModelSuboptionDependency

    Inherits ModelSuboptionDependency

    ''' <summary>
    ''' Keys of the obviation prototypes. Each value gets its prototype in the shared
    ''' constructor.
    ''' </summary>
    Private Enum ERRS
        USELESS_TERM
        ALL_SUBOPTS_OBVIATED
    End Enum
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(ObviationModelSuboptionDependency), False)

    Shared Sub New()
        ' The placeholders {0}..{5} match the six descriptions in order.
        LOGENTMGR.Prototype(ERRS.USELESS_TERM) = MakePrototype(LogCategories.Warning,
            "{0} of {1} of {2} contains {3} and {4} which are both from {5}.  Because the suboptions of an option are mutually exclusive, this term will always be satisfied because one or the other will always be absent.",
            "The input indicates that at least 1 of two suboptions in the same option must be absent from any given roadmap.  Because the suboptions within an option are mutually exclusive by design, this is always the case.  There will never be a time when both are on a roadmap and so there will never be a case where this term will be unsatisfied.  Thus it will never have any affect.",
            New String() {"The type and name of the offending term.",
                          "The type and name of the suboption dependency.",
                          "The type and name of the owner of the dependency.",
                          "The type and name of the first offending suboption.",
                          "The type and name of the second offending suboption.",
                          "The type and name of the option owning the suboptions of the offending terms."})
        LOGENTMGR.Prototype(ERRS.ALL_SUBOPTS_OBVIATED) = MakePrototype(LogCategories.Error,
            "{0} of {1} of {2} obviates all suboptions of {3} and so is an impossible requirement.",
            "The input indicates that every suboption of an option must be absent from the map at the same time.  TMO must put 1 and only 1 suboption on the map for every option at all times.  Therefore, it is impossible to satisfy the requirement that they all be absent.",
            New String() {"The type and name of the offending term.",
                          "The type and name of the suboption dependency.",
                          "The type and name of the owner of the dependency.",
                          "The type and name of the option owning the suboptions of the offending terms."})
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Base entries are registered before the obviation entries.
        SuboptionDependency.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' determines if this dependency is currently met.
    ''' </summary>
    ''' <param name="config">the upgrade configuration recording the selection status of various improvements</param>
    ''' <param name="installResp">flag specifying whether to install the repsonse in the input configuration or simply return it
    ''' it defaults to true meaning it will be installed</param>
    ''' <returns></returns>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        If config Is Nothing Then Return Nothing
        ' False here, where the necessitation dependency passes True. Otherwise the evaluation
        ' is the same.
        Dim rfVal As Response = EvaluateOnly(config, False)
        If InstallResp Then config.ModelUpgradeConfigs(myModel).Response(Me) = rfVal
        Return rfVal
    End Function

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of ObviationModelSuboptionDependency)()
        End Get
    End Property

    ''' <summary>
    ''' analyzes if the option is respected by the input configuration
    ''' </summary>
    ''' <param name="sosConfig"></param>
    ''' <returns></returns>
    Public Overrides Function Analyze(sosConfig As SOSUpgradeConfiguration) As ViolationAnalysis
        ' Obviation is broken when a forbidden suboption is on the map, so violations are
        ' analysed as IncorrectlyPresent.
        Return Analyze(sosConfig, ViolationType.IncorrectlyPresent)
    End Function

    ''' <summary>
    ''' summons a term to determine whether the term is useless.  A term is useless if it contains more than one suboption from the same option
    ''' because a suboption is always unusable if it shares an option with another suboption and the other suboption is present.
    ''' </summary>
    ''' <param name="term">the term to check for uselessness</param>
    ''' <param name="errLog">the error log to which problems will be written</param>
    ''' <returns>the error log to which it wrote</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckForUselessness(term As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        'with fewer than two suboptions in the term, no two of them can share an option
        If term.Suboptions.Count < 2 Then Return errLog
        'if there are 2 or more suboption then check them all
        Dim lastOpt As TechnologyOption = term.Suboptions(0).Option
        For firstIndex = 0 To term.Suboptions.Count - 2
            lastOpt = term.Suboptions(firstIndex).Option
            For subIndex = firstIndex + 1 To term.Suboptions.Count - 1
                Dim curOpt As TechnologyOption = term.Suboptions(subIndex).Option
                ' Each later suboption is compared with the option of every earlier one, by
                ' reference. Example: options A, A, A give three entries, for index pairs 0-1,
                ' 0-2 and 1-2. The arguments follow the {0}..{5} order of the USELESS_TERM prototype.
                If lastOpt Is curOpt Then LOGENTMGR.AddEntryIf(ERRS.USELESS_TERM, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(term.GetTypeAndIDString()),
                                                               GetTypeAndIDString(), Owner.GetTypeAndIDString(), term.Suboptions(firstIndex).GetTypeAndIDString(), term.Suboptions(subIndex).GetTypeAndIDString(), lastOpt.GetTypeAndIDString())
            Next
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' checks for useless terms in requirement
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckForUselessTerms(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each term As SuboptionDependencyTerm In SuboptionTerms
            CheckForUselessness(term, errLog)
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' checks if this dependency nullifies every suboption of any option (indicating a hidden requirement that all suboptions from a given option
    ''' must be deselected - which is impossible)
    ''' </summary>
    ''' <param name="errLog">the log to which to write errors</param>
    ''' <returns>the log to which errors were written</returns>
    Public Overridable Function CheckNotObviatingAllOfAnOption(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        'First find options that are obviated by the dependency
        Dim optionSubs As New UIDHashSet(Of TechnologySuboption)(10), dbdOptions As New UIDHashSet(Of TechnologyOption)(myModel.LocalTechnologyOptions.Count)
        For termIndex = 0 To SuboptionTerms.Count - 1
            Dim term As SuboptionDependencyTerm = SuboptionTerms(termIndex)
            'only check if option has been obviated by this one suboption
            If term.Suboptions.Count <> 1 Then Continue For
            Dim [sub] As TechnologySuboption = term.Suboptions(0), nullifiedOption As TechnologyOption = [sub].Option
            'if this term has been checked already then continue
            If dbdOptions.Contains(nullifiedOption) Then Continue For
            ' A deselected option is marked as done without a check, so no error is raised for
            ' it.
            If Not nullifiedOption.IsSelected Then dbdOptions.Add(nullifiedOption) : Continue For
            'else clear, add the nullified suboption and check the other terms
            optionSubs.Clear() : optionSubs.Add([sub])
            ' Starting after termIndex is enough. Any earlier single-suboption term of this
            ' option would already have put the option in dbdOptions.
            For otherTermIndex = termIndex + 1 To SuboptionTerms.Count - 1
                Dim otherTerm As SuboptionDependencyTerm = SuboptionTerms(otherTermIndex)
                'if the other term is not a this and has one suboption continue
                If otherTerm.Suboptions.Count <> 1 Then Continue For
                Dim otherSub As TechnologySuboption = otherTerm.Suboptions(0)
                'if the other term is an suboption that has not been accounted for yet, then add it
                If otherSub.Option.GUIDEquals(nullifiedOption) AndAlso Not optionSubs.Contains(otherSub) Then optionSubs.Add(otherSub)
            Next
            'if the nullified term is all of the suboptions of the option, this is an issue
            If optionSubs.Count = nullifiedOption.Suboptions.Count Then LOGENTMGR.AddEntryIf(ERRS.ALL_SUBOPTS_OBVIATED, errLog, Me, TMODriver.LogEntryRegistry,
                                                                                             FirstCharUpper(term.GetTypeAndIDString()), GetTypeAndIDString(), Owner.GetTypeAndIDString(), nullifiedOption.GetTypeAndIDString())
            'add the word dependeny to prevent this from being run twice if crossing is present
            dbdOptions.Add(nullifiedOption)
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' verifies that an ovbiation dependency is usable
    ''' </summary>
    ''' <param name="errLog">the log ot verify writing to</param>
    ''' <returns>the log written to</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' As with necessitation, nothing is verified while the dependency is deselected.
        If Not IsSelected Then Return errLog
        'check that if every suboption obviated means none of the suboptions can be used
        CheckNotObviatingAllOfAnOption(errLog)
        'check that the dependency has no useless terms, i.e. terms with two suboptions of the same option,
        'which are always satisfied because the suboptions of an option are mutually exclusive
        CheckForUselessTerms(errLog)
        ' Base verification runs last, after the obviation-specific checks.
        Return MyBase.VerifyUsability(errLog)
    End Function

    ''' <summary>
    ''' clones this entity with new ID
    ''' </summary>
    ''' <param name="copyUID">flag specifying whether or not to copy the GUID of the item</param>
    ''' <returns></returns>
    Public Overrides Function Clone(Optional copyUid As Boolean = False) As IEntity
        Return New ObviationModelSuboptionDependency(Me, copyUid)
    End Function

    ''' <summary>
    ''' clone this for a new model
    ''' </summary>
    ''' <param name="forModel">the model for which to clone this</param>
    ''' <param name="copyUID">specifies whether or not to copy the GUID of the option</param>
    ''' <returns>the cloned option</returns>
    Public Overrides Function Clone(forModel As Model, Optional copyUid As Boolean = False) As IModelEntity
        ' Clone passes its own copyUid, default False, so the constructor default of True
        ' applies only to direct constructor calls.
        Return New ObviationModelSuboptionDependency(Me, forModel, copyUid)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim go As ObviationModelSuboptionDependency = TryCast(obj, ObviationModelSuboptionDependency)
        ' A necessitation dependency with the same data is never equal to this one.
        Return go IsNot Nothing AndAlso Me = go
    End Function

    Public Overrides Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim realOther As ObviationModelSuboptionDependency = TryCast(other, ObviationModelSuboptionDependency)
        Return realOther IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim realOther As ObviationModelSuboptionDependency = TryCast(other, ObviationModelSuboptionDependency)
        Return realOther IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    Protected Overrides ReadOnly Property SuboptRequirement As String
        Get
            ' The word used for what this dependency's terms require of their suboptions.
            Return "absence"
        End Get
    End Property

    Public Sub New(ByVal forModel As Model)
        Me.New(forModel, String.Empty)
    End Sub

    ''' <summary>
    ''' creates a new suboption dependency with an empty dependency function and no terms
    ''' </summary>
    Public Sub New(ByVal forModel As Model, ByVal name As String)
        MyBase.New(forModel, name, ImprovementType.MINIMIZE, True, False, False, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' creates a new spo suboption dependency as a copy of the old one, with a possibly new ID
    ''' </summary>
    ''' <param name="copy">the option from which to copy the data</param>
    ''' <param name="forModel">the model for which to copy the dependency</param>
    ''' <param name="copyUID">optional parameter specifying whether to copy the uid or use a new one.  It defaults to 
    ''' making a new UID</param>
    ''' <remarks></remarks>
    Public Sub New(copy As ObviationModelSuboptionDependency,
                   forModel As Model, Optional copyUid As Boolean = True)
        MyBase.New(copy, forModel, copyUid)
    End Sub

    ''' <summary>
    ''' creates a new spo suboption dependency as a copy of an old one, with a possibly new ID
    ''' </summary>
    ''' <param name="copy">the option from which to copy the data</param>
    ''' <param name="copyUID">optional parameter specifying whether to copy the uid or use a new one.  It defaults to not copying the uid</param>
    ''' <remarks></remarks>
    Public Sub New(copy As ObviationModelSuboptionDependency,
                   Optional copyUid As Boolean = False)
        ' Copies into the source's own model, keeping the UID only when asked.
        Me.New(copy, copy.myModel, copyUid) 'do not use copyGuid as this is not a deep clone, just allocating memory for a clone
    End Sub

End Class
