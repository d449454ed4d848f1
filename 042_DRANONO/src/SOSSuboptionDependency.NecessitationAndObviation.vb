Imports Common
Imports Common.Logging
Imports Common.Entities
Imports Common.Databinding
Imports Common.Identified
Imports Common.Collections
Imports Common.Time
Imports Common.Util

''' <summary>
''' Class for representing a necessitation requirement.  An necessiation requirement is violated if oj(Dk) != tj(Tz[j]) and tj(Tz[j]) can be implemented.
''' </summary>
''' <remarks>
''' Added in version 1.0 06/05/17 as part of distribution statement update revision project
''' </remarks>
<TypeNameAttribute("necessitation system of systems suboption dependency")>
Public Class NecessitationSOSSuboptionDependency
  Inherits SOSSuboptionDependency

  Public Overrides ReadOnly Property TypeName As System.String
    Get
      Return Util.UtilFuncs.GetTypeName(Of NecessitationSOSSuboptionDependency)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Checks to make sure the two suboption dependency terms do not require suboptions of the same option.  Effectively, this function checks to 
  ''' make sure that for terms j,k the two suboption dependency terms do not require suboptions of technology option i.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckForSameOptionRequires(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Check for required suboptions of the same option.
    Dim terms As IKeyedCollectionWithUndo(Of Guid, SuboptionDependencyTerm) = SuboptionTerms
    ' j starts at k + 1, so each unordered pair is checked once. With 3 terms the pairs are
    ' (0,1), (0,2) and (1,2). Fewer than 2 terms log nothing.
    For k As Integer = 0 To terms.Count - 1
      For j As Integer = k + 1 To terms.Count - 1
        Dim requiredOpt As TechnologyOption = UseSameOptions(terms(k), terms(j))
        ' Pairs whose suboption sets hold the same GUIDs are skipped. Any other pair of terms
        ' that are each confined to the same single option is logged.
        If Not requiredOpt Is Nothing AndAlso Not KeyOnlyEquality(terms(k).Suboptions, terms(j).Suboptions, AddressOf UtilFuncs.GuidExtractor(Of TechnologySuboption)) Then _
          errLog.AddEntry(LogCategories.Error, FirstCharUpper(terms(k).GetTypeAndIDString()) & " and " & terms(j).GetTypeAndIDString() & " of " & GetTypeAndIDString() & " both require suboptions of " _
                          & requiredOpt.GetTypeAndIDString() & ".  Since the suboptions of an option are mutually exclusive, this is an impossible requirement.")
      Next j
    Next k
    Return errLog
  End Function

  ''' <summary>
  ''' Checks that term is satisfiable.  That is, it has at least one suboption that can be used in any period where the target suboption
  ''' can be used when the dependency is applicable.
  ''' </summary>
  ''' <param name="term"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckForImpossibleTerm(term As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' With no target, or with the target or its option deselected, nothing is checked and the
    ' log comes back unchanged.
    If TargetSuboption Is Nothing OrElse Not TargetSuboption.IsSelected OrElse Not TargetSuboption.Option.IsSelected Then Return errLog ' Cannot do anything w/o a target.

    ' Get the set of date ranges of the time frame.
    Dim dateRanges As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges()
    ' Holds only the ranges in which the term cannot be met. Each range of the time frame is
    ' visited once, so each is recorded at most once.
    Dim impossiblePeriods As New DateRangeMap(Of Object)(dateRanges.Count, True)

    ' For each time period, check that the required term is satisfianble.
    For Each dateRange As DateRange In dateRanges
        ' Only need to check if target points have a usability probability > 0.
        If TargetSuboption.UsabilityProbability(dateRange.Lower) <> 0 Then

        ' See if at least one suboption in term is usable in the dataRange while theOspTarget is usable.
        Dim satisfiable As Boolean = True ' Default to term being unsatisfiable, and thus impossible to satisfy.
        ' The flag starts True and is cleared by the first suboption that is selected, has
        ' selected owners and has nonzero usability in the range. If it is still True after the
        ' loop, no suboption of the term can be used there and the range is recorded as
        ' impossible.
        For Each suboption In term.Suboptions
          ' Usability is read only at each range's lower bound, for the target as well as for
          ' the term's suboptions, so a value that changes inside a range is judged by its
          ' start.
          If suboption.UsabilityProbability(dateRange.Lower) > 0 AndAlso suboption.IsSelected AndAlso AreOwnersSelected(suboption) Then
            satisfiable = False
            Exit For
          End If
        Next suboption

        ' If satisfiable is still true, then no options in the term were usable in the date range where the target was usable.  Thus this coupling is impossible to
        ' satisfy in this date range.
        If satisfiable Then impossiblePeriods.AddLastNoConflict(dateRange, Nothing, False)
      End If
    Next dateRange

    ' If any impossible date ranges exist, log them.
    For Each impossiblePeriod As DateRange In impossiblePeriods.Keys
      ' Logged as a warning rather than a logic error, with one entry per impossible range. Hard
      ' stiffness only adds a sentence to the message.
      errLog.AddEntry(LogCategories.Warning, FirstCharUpper(term.GetTypeAndIDString()) & " of " & FirstCharUpper(GetTypeAndIDString) & " cannot be satisfied in the period " _
                      & impossiblePeriod.ToString() & " because all referenced suboptions have 0% use probability or are deselected.  The target suboption should therefore also " _
                      & "have 0% use probability or be deselected in that period." & If(Stiffness = ResponseFunction.StiffnessLevel.Hard, "  This is especially true since this dependency is a strict one (Stiffness = Hard)", String.Empty))
    Next impossiblePeriod
    Return errLog
  End Function

  Public Overridable Function CheckForImpossibleTerms(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Check for each term i if there is a suboption in Sup[t(Tz),epsilon](Di) that can be installed w/o also installing t(Tz).
    For Each term As SuboptionDependencyTerm In SuboptionTerms
      ' Each term is checked on its own, and all findings go into the one log.
      CheckForImpossibleTerm(term, errLog)
    Next term
    Return errLog
  End Function

  ''' <summary>
  ''' Checks elements are selected, and if they're not logs that they can't be selected.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function CheckElementsAreSelected(forTerm As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
    ' Check Basic things.
    errLog = MyBase.CheckElementsAreSelected(forTerm, errLog)

    ' If we are not selected, then neither the target and its technologies nor the required term can be selected.  If the target is deselected, then everything
    ' is deselected since the target is a member of each terms suboptions.  Thus if a term has at least one selected element, then the term is implementable.
    If Not IsSelected OrElse TargetSuboption Is Nothing OrElse Not TargetSuboption.IsSelected OrElse Not AreOwnersSelected(TargetSuboption) Then Return errLog
    ' One selected suboption whose owners are also selected is enough for the term to be
    ' implementable, so the check returns at the first one.
    For Each suboption In forTerm.Suboptions
      If suboption.IsSelected AndAlso AreOwnersSelected(suboption) Then Return errLog
    Next suboption

    ' If we make it here then we did not find any selected terms, so this is a logical error if and only if myself and my target are selected.
    errLog.AddEntry(LogCategories.Error, FirstCharUpper(forTerm.GetTypeAndIDString()) & " of " & GetTypeAndIDString() _
                                      & " contains only unselected elements. Because it is a necessitation dependency, it is thus unsatisfiable.")
    Return errLog
  End Function


  ''' <summary>
  ''' Verifies that Me is a usable suboption dependency, and logs any warnings or errors that would make this compliance dependency unusable.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' A deselected dependency skips every check, including the base ones.
    ValidateLog(errLog)

    ' Only check for usability if selected.
    If Not IsSelected Then Return errLog

    ' Check all dependency terms.
    CheckForSameOptionRequires(errLog)
    ' Both term checks add their entries to errLog itself, so their return values are not used.
    ' The base checks then run on the same log.
    CheckForImpossibleTerms(errLog)

    ' Run basic checks.
    Return MyBase.VerifyUsability(errLog)
  End Function

#Region "Analysis"
  ''' <summary>
  ''' For an SOS Necessitation suboption dependency.
  ''' </summary>
  ''' <returns>Returns Nothing if Me is not selected or its target is not selected.</returns>
  ''' <remarks>
  ''' Msg[oj(Di)_c,warning] oj(Di) = presense of suboption dependency
  '''For each suboption dependency oj(Di) in deployed systems x do
  '''	if not Me.IsSelected 
  '''	  continue
  '''	end if
  '''	if not oj(Di).IsSatisfied(x) 
  '''	  if x.tj(Tz) <> Nothing // only if new technology is in system of systems design
  '''		Msg[The current system of systems design violates suboption dependency oj(Di).  This can be fixed by deploying technology x.tj(Tz).]
  '''		if oj(Di).Stiffness = hard
  '''		  H_x = 1 //hard constraint violated
  '''		end if
  '''		for each member Tij of OspTarget do //Only one target now...add all deployments required
  '''		  if not x.t(ij).Installed and x.Reserve_t(ij) > 0
  '''			DeploymentDamage_oj(Di)_c[x] = deploymentData(x) * x.t(ij).TotalArea
  '''		  end if
  '''		end for each
  '''	  else
  '''		Msg[This suboption dependency cannot be fixed because technology x.tj(Tz) is not in the system of systems design.]
  '''	end if
  '''    Msg[Deployment damage for suboption dependency oj(Di): " + DeploymentDamageStr + " ]
  '''  end if
  '''end for each
  ''' </remarks>
  Public Overrides Function Analyze(config As SOSUpgradeConfiguration) As SuboptionDependency.ViolationAnalysis
    ' A necessitation is violated when a required suboption is missing, the reverse of the
    ' obviation class, which checks for IncorrectlyPresent.
    Return Analyze(config, ViolationType.Missing)
  End Function
#End Region  ' Analysis

#Region "IEntity functions"
  ''' <summary>
  ''' Returns an exact copy of Me.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' copyUID defaults to False, so a clone gets a new GUID unless one is asked for.
    Return New NecessitationSOSSuboptionDependency(Me, copyUID)
  End Function

#End Region  ' IEntity functions

#Region "ISOSEntity Functions"
  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    ' copyUID defaults to False, so a clone placed in another system of systems gets a new GUID
    ' unless one is asked for.
    Return New NecessitationSOSSuboptionDependency(Me, forSOS, copyUID)
  End Function
#End Region '  ISOSEntity Functions

  ''' <summary>
  ''' Evaluates the dependency and installs the response if installResp is True.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
    ' Without a configuration nothing is evaluated or installed.
    If config Is Nothing Then Return Nothing
    ' The second argument is True here and False in the obviation class. Apart from that
    ' argument the two Evaluate bodies are the same.
    Dim newResp As Response = MyBase.EvaluateOnly(config, True)
    ' With installResp False the configuration is left untouched and the response is only
    ' returned.
    If installResp Then config.Response(Me) = newResp
    Return newResp
  End Function

#Region "System.object Override Functions"
  ''' <summary>
  ''' Returns true iff other is a deep copy of Me or referes to the same instance as Me.
  ''' </summary>
  ''' <param name="obj"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    ' Nothing and objects of any other type fail TryCast and compare unequal.
    Dim tmp = TryCast(obj, NecessitationSOSSuboptionDependency)
    Return Not tmp Is Nothing AndAlso Me = tmp
  End Function

#End Region  ' System.object Override Functions

#Region "IEntity Override Functions"
  ''' <summary>
  ''' Returns true iff other is a deep copy of Me or referes to the same instance as Me.
  ''' If this returns true, then NonGUIDEquals should also return true.
  ''' </summary>
  ''' <param name="other"></param>
  ''' <param name="idMap"> </param>
  ''' <returns> </returns>
  ''' <remarks></remarks>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim tmp = TryCast(other, NecessitationSOSSuboptionDependency)
    ' The type test runs first, so only dependencies of this kind reach the base comparison.
    Return Not tmp Is Nothing AndAlso MyBase.Equals(other, idMap)
  End Function

#End Region  ' IEntity Override Functions

#Region "Identified class functions"
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim tmp = TryCast(other, NecessitationSOSSuboptionDependency)
    Return Not tmp Is Nothing AndAlso MyBase.NonGUIDEquals(other)
  End Function

#End Region  ' Identified class functions

#Region "SuboptionDependency Overrides"
  Protected Overrides ReadOnly Property SuboptRequirement As String
    Get
      Return "presence"
    End Get
  End Property
#End Region

#Region "Helper functions"
  ''' <summary>
  ''' Gives the technology option for which all terms of dt1 and dt2 require suboptions.
  ''' </summary>
  ''' <param name="dt1"></param>
  ''' <param name="dt2"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function UseSameOptions(dt1 As SuboptionDependencyTerm, dt2 As SuboptionDependencyTerm) As TechnologyOption
    ' Returns Nothing when either term is empty or spans more than one option, so such a pair is
    ' never reported.
    Dim opt1 As TechnologyOption = AllSameOption(dt1)
    If opt1 Is Nothing Then Return Nothing
    Dim opt2 As TechnologyOption = AllSameOption(dt2)
    If opt2 Is Nothing Then Return Nothing

    ' If the two options are the same, then return it as the semi-impossible becauser option.
    If opt1.GUIDEquals(opt2) Then Return opt1
    ' Terms confined to two different options can be met together, so no option is returned.
    Return Nothing
  End Function

  ''' <summary>
  ''' Gives the technology option for which all suboptions in dt requirs suboptions.  If all the suboptions
  ''' in dt are not from the same option, then Nothing will be returned.
  ''' </summary>
  ''' <param name="dt"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function AllSameOption(dt As SuboptionDependencyTerm) As TechnologyOption
    ' An empty term has no option, so it never takes part in the same-option check.
    If dt.Suboptions.Count = 0 Then Return Nothing
    Dim opt As TechnologyOption = dt.Suboptions.First.Option
    With dt.Suboptions
      For j As Integer = 1 To .Count - 1
        ' Compared by GUID, so distinct instances of one option still match.
        If Not .Item(j).Option.GUIDEquals(opt) Then Return Nothing
      Next j
      Return opt
    End With
  End Function

#End Region  ' Helper functions

#Region "Constructors"
  ''' <summary>
  ''' Constructor.
  ''' </summary>
  ''' <param name="forSOS"></param>
  ''' <remarks></remarks>
  Public Sub New(forSOS As SystemOfSystems)
    Me.New(forSOS, String.Empty)
  End Sub

  ''' <summary>
  ''' Constructor.
  ''' </summary>
  ''' <param name="forSOS"></param>
  ''' <param name="name"></param>
  ''' <remarks></remarks>
  Public Sub New(forSOS As SystemOfSystems, name As String)
    MyBase.New(forSOS, name, Nothing, True, False, False, Nothing)
  End Sub

  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forSOS"></param>
  ''' <param name="copyUID"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As NecessitationSOSSuboptionDependency, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    ' This overload copies the GUID by default. The single-argument copy constructor and Clone
    ' default to a new GUID instead.
    MyBase.New(copy, forSOS, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As NecessitationSOSSuboptionDependency, Optional copyUID As Boolean = False)
    ' The copy stays with the source's system of systems.
    Me.New(copy, copy.mySOS, copyUID)
  End Sub

#End Region 'Constructors

End Class ' NecessitationSOSSuboptionDependency

#Region "Obviation suboption dependencies"

''' <summary>
''' Class for representing an obviation system of systems suboption dependency. A violation occurs when tij(Tz[j,i]) is improved but oj_k(Di) = complimentary suboption = 1
''' </summary>
''' <remarks>
''' Revision 1.0 - 20170930 - See ChangeLog-SOS.txt for details.
''' </remarks>
<TypeNameAttribute("obviation system of systems suboption dependency")>
Public Class ObviationSOSSuboptionDependency
  Inherits SOSSuboptionDependency

#Region "System Properties"
  Public Overrides ReadOnly Property TypeName As System.String
    Get
      Return Util.UtilFuncs.GetTypeName(Of ObviationSOSSuboptionDependency)(Me, "Name")
    End Get
  End Property
#End Region

#Region "Violation Analysis"
  ''' <summary>
  ''' For an obviation system of systems.suboption dependency
  ''' </summary>
  ''' <returns>Returns Nothing if Me is not selected or its target is not selected.</returns>
  ''' <remarks>
  ''' </remarks>
  Public Overrides Function Analyze(config As SOSUpgradeConfiguration) As SuboptionDependency.ViolationAnalysis
    ' An obviation is violated when a suboption is present, the reverse of the necessitation
    ' class, which checks for Missing.
    Return Analyze(config, ViolationType.IncorrectlyPresent)
  End Function

#End Region  ' Violation analysis

#Region "Analysis"

  ''' <summary>
  ''' Checks that term does not obviate both suboptions of term i.  Done at compile time.  On the highest level, this dependency is useless if term i like osp(Dk) = {oj(Dmin),oj2(Dmin2)} because both suboptions are from the same option t(Ty), so they cannot both be improved.
  ''' </summary>
  ''' <param name="term"></param>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckForUselessness(term As SuboptionDependencyTerm, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    'This dependency is useless if term i like osp(Dk) = {oj(Dmin),oj2(Dmin2)} because both suboptions are from the same option t(Ty), so they cannot both be improved.

    ' This can only happen if the term is composed of more than one suboption.
    If term.Suboptions.Count < 2 Then Return errLog

    ' Check each suboption against every earlier one for the same option.
    For i As Integer = 0 To term.Suboptions.Count - 2
      Dim firstOpt As TechnologyOption = term.Suboptions.Item(i).Option
      For j As Integer = i + 1 To term.Suboptions.Count - 1
        Dim nxtOpt As TechnologyOption = term.Suboptions.Item(j).Option
        ' Options are compared by reference here. A term {x, y, z} whose three suboptions share
        ' one option logs three warnings, one per pair.
        If firstOpt Is nxtOpt Then
          errLog.AddEntry(LogCategories.Warning, FirstCharUpper(term.GetTypeAndIDString()) & " of " & GetTypeAndIDString() & " contains " _
                          & term.Suboptions.Item(i).GetTypeAndIDString() & " and " _
                          & term.Suboptions.Item(j).GetTypeAndIDString() & " which are both from " _
                          & firstOpt.GetTypeAndIDString() & ".  Because the suboptions of a technology option are mutually exclusive, this term will always be satisfied because one or the other will always be absent.")
        End If
      Next j
    Next i
    Return errLog
  End Function

  Public Overridable Function CheckForUselessTerms(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' This can only happen if the term is composed of more than one suboption and all suboptions are from the same option.
    For Each term As SuboptionDependencyTerm In SuboptionTerms
      ' Each term is checked on its own, and all findings go into the one log.
      CheckForUselessness(term, errLog)
    Next term
    Return errLog
  End Function


  ''' <summary>
  ''' Check that the dependency does not obviate all the suboptions of a technology option.  That would make the dependency impossible, and means that any design will
  ''' either have a target improved or have suboption dependency violated.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckNotObviatingAllOfAnOption(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' To check if obviating all suboptions of a option, make a collection of unique suboptions for each option, then check at the end to see if
    ' the number of unique terms for an option is equal to the number of suboptions.
    Dim usedSuboptions As New UIDHashSet(Of TechnologySuboption)(10)
    Dim usedOptions As New UIDHashSet(Of TechnologyOption)(mySOS.TechnologyOptions.Count)

    ' Check each term for the unique option/suboption.
    For k As Integer = 0 To SuboptionTerms.Count - 1
      ' This is only possible if the term is composed of a single suboption.
      If SuboptionTerms.Item(k).Suboptions.Count <> 1 Then Continue For
      Dim baseSub As TechnologySuboption = SuboptionTerms.Item(k).Suboptions.Item(0)
      Dim baseOpt As TechnologyOption = baseSub.Option

      ' If we have dealt with the current option already, then there's nothing more to do with it.
      If usedOptions.Contains(baseOpt) Then Continue For

      ' Check if we have used the suboption before, so just keep only unique suboptions.
      usedSuboptions.Clear()
      ' The base suboption is counted before the scan, and the inner loop starts after k, so it
      ' is never counted twice.
      usedSuboptions.Add(baseSub)
      ' Scanning only later terms is enough. The first single-suboption term of an option scans
      ' all the terms after it, and the option is then marked used, so later terms of that
      ' option are skipped.
      For j As Integer = k + 1 To SuboptionTerms.Count - 1
        ' This is only possible if the term is composed of a single suboption.
        If SuboptionTerms.Item(j).Suboptions.Count <> 1 Then Continue For
        Dim subopt As TechnologySuboption = SuboptionTerms.Item(j).Suboptions.Item(0)

        ' Add the suboption if not already added and its option matches.
        If subopt.Option.GUIDEquals(baseOpt) AndAlso Not usedSuboptions.Contains(subopt) Then _
          usedSuboptions.Add(subopt)
      Next j

      ' Only distinct single-suboption terms count, so a duplicate term adds nothing. Example:
      ' an option with 3 suboptions and terms {a}, {b}, {a}, {c} gives 3 distinct suboptions,
      ' equal to 3, and is logged. With {a}, {b}, {a} the count is 2 and nothing is logged.
      If usedSuboptions.Count = baseOpt.Suboptions.Count Then
        errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString()) & " obviates all suboptions of " & baseOpt.GetTypeAndIDString() & " and so is an impossible requirement.")
      End If

      ' Log the option as used to no re-check it.
      usedOptions.Add(baseOpt)
    Next k
    Return errLog
  End Function

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If Not IsSelected Then Return errLog ' Only check for usability if selected.

    ' This is a fatal flaw if the dependcy obviates all suboptions of an option.
    CheckNotObviatingAllOfAnOption(errLog)

    ' Check that there is no logical flaw in terms that could make the suboption dependency impossible to violate.
    CheckForUselessTerms(errLog)

    Return MyBase.VerifyUsability(errLog)
  End Function
#End Region ' Analysis

#Region "Evaluate"
  ''' <summary>
  ''' Default method for evaluating the compliance change and installing it into the accumulated event record. 
  ''' </summary>
  ''' <param name="config">
  ''' The configuration needed to determine the compliance.  
  ''' </param>
  ''' <returns> </returns>
  ''' <remarks>This also sets the response through the configuration's Response property.  Any derived client 
  ''' should not have to override this function, but its signature can be changed and then this function called.  
  ''' However, this is the only evaluation method available to derived clients since it installs the response into
  ''' the correct response dictionary.
  ''' </remarks>
  Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
    ' Without a configuration nothing is evaluated or installed.
    If config Is Nothing Then Return Nothing
    Dim newResp As Response = MyBase.EvaluateOnly(config, False)
    ' With installResp False the configuration is left untouched and the response is only
    ' returned.
    If installResp Then config.Response(Me) = newResp
    Return newResp
  End Function
#End Region ' Evaluate


  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' Uses a copy constructor for a deep copy and if a new GUID is desired it will not be copied
    Return New ObviationSOSSuboptionDependency(Me, copyUID)
  End Function

  ''' <summary>
  ''' Makes a "deep copy" of the suboption dependency used when more than one sos has a suboption dependency (i.e. what sos does this suboption dependency apply to?)
  ''' </summary>
  ''' <returns></returns>
  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    Return New ObviationSOSSuboptionDependency(Me, forSOS, copyUID)
  End Function

#Region "BasicStringAndUniquelyIdentified Functions"
  Public Overrides Function Equals(obj As Object) As Boolean
    Dim tmp As ObviationSOSSuboptionDependency

    If obj Is Me Then Return True

    tmp = TryCast(obj, ObviationSOSSuboptionDependency)
    If tmp Is Nothing Then Return False
    Return Me = tmp
  End Function

  Public Overloads Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The type test runs first, so only dependencies of this kind reach the base comparison.
    If TryCast(other, ObviationSOSSuboptionDependency) Is Nothing Then Return False

    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If TryCast(other, ObviationSOSSuboptionDependency) Is Nothing Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function


#End Region ' BasicStringAndUniquelyIdentified Functions

#Region "SuboptionDependency Overrides"
  Protected Overrides ReadOnly Property SuboptRequirement As String
    Get
      Return "absence"
    End Get
  End Property
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Constructor for an obviation suboption dependency.
  ''' </summary>
  ''' <param name="forSOS">SOS that the suboption dependency belongs to</param>
  Public Sub New(forSOS As SystemOfSystems)
    Me.New(forSOS, String.Empty)
  End Sub

  Public Sub New(forSOS As SystemOfSystems, name As String)
    MyBase.New(forSOS, name, Nothing, True, False, False, Nothing)
  End Sub

  ''' <summary>
  ''' This overload copies the GUID by default. The single-argument copy constructor and Clone
  ''' default to a new GUID instead.
  ''' </summary>
  Public Sub New(copy As ObviationSOSSuboptionDependency, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSOS, copyUID)

  End Sub

  Public Sub New(copy As ObviationSOSSuboptionDependency, Optional copyUID As Boolean = False)
    ' The copy stays with the source's system of systems.
    Me.New(copy, copy.mySOS, copyUID)
  End Sub

#End Region ' Constructors

End Class
#End Region  'Obviation suboption dependencies
