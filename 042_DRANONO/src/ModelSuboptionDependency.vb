' Represents a suboption dependency owned by one Model, carrying that model and its
' SystemOfSystems alongside the base SuboptionDependency state. Describe builds a plain-text or
' HTML sentence that names the target suboption, the grouped terms and the time periods where the
' dependency applies. ResolveAllReferences looks up term references across every model and the
' system-level options, then subscribes to removal events. The _listeningTo set lets each option
' or model be subscribed once, and handlers pass removals on to OnSuboptionRemoved and
' OnOptionRemoved with the event's undo pack. Subclasses supply Clone, SuboptRequirement and a
' copy constructor.
Imports System.Text
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Util
Imports Common.Logging
Imports Common.Time

''' <summary>
''' An abstraction of suboption dependencies for Models that implements the <see cref="IModelEntity"></see> interface.
''' </summary>
''' <remarks>NOTE: All inheritors must implement a copy constructor.</remarks>
<TypeName("model suboption dependency")>
Public MustInherit Class ModelSuboptionDependency : Inherits SuboptionDependency
  Implements IModelEntity

#Region "Constructors"
  ''' <summary>
  ''' Creates a new blank ModelSuboptionDependency and assigns a forModel to be the entity that owns this entry
  ''' </summary>
  Protected Sub New(forModel As Model)
    ' Uses an empty name, so the optional defaults apply: MINIMIZE improvement, period responses
    ' only, and internal evaluation.
    Me.New(forModel, String.Empty)
  End Sub
  ''' <summary>
  ''' Creates a new blank ModelSuboptionDependency with a blank or specified name and assigns a forModel to 
  ''' be the entity that owns this entry
  ''' </summary>
  Protected Sub New(forModel As Model, name As String, Optional improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                    Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = False,
                    Optional useSingleValResps As Boolean = False, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    MyBase.New(forModel, forModel, name, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    _listeningTo = New UIDHashSet(Of IEntity)(50)
    Me.myModel = forModel
    ' Assigning the WithEvents field hooks mySOS_RemovedModel to the owning model's system of
    ' systems.
    Me.mySOS = myModel.SystemOfSystems

    ' Only this constructor installs default response data; the copy constructors skip this step.
    Me.InstallAllDefaultResponseData() 'installs this ResponseData built for ModelSuboptionDependencies
  End Sub


  ''' <summary>
  ''' Copies properties into a new ModelSuboptionDependency that is owned by forModel.
  ''' </summary>
  Protected Sub New(copy As ModelSuboptionDependency, forModel As Model,
                    Optional copyUID As Boolean = True)
    ' No listeners are added here; they are attached later, when ResolveAllReferences runs or when
    ' the target or terms change.
    MyBase.New(copy, forModel, forModel, copyUID)
    _listeningTo = New UIDHashSet(Of IEntity)(50)
    Me.myModel = forModel
    Me.mySOS = myModel.SystemOfSystems
  End Sub
  ''' <summary>
  ''' Copies properties into a new ModelSuboptionDependency that is owned by the model of copy.
  ''' </summary>
  Protected Sub New(copy As ModelSuboptionDependency, Optional copyUID As Boolean = False)
    ' copyUID defaults to False here but to True in the two-model overload, so a copy into the
    ' same model does not take the UID unless asked.
    Me.New(copy, copy.myModel, copyUID)
  End Sub
#End Region

#Region "IModelEntity implementation"
  ''' <summary>
  ''' Subclasses build the copy for the given model, normally through their own copy constructor.
  ''' </summary>
  Public MustOverride Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone

  ''' <summary>
  ''' Phrase that Describe puts between "requires the" and "of".
  ''' </summary>
  Protected MustOverride ReadOnly Property SuboptRequirement As String

  Public ReadOnly Property Model As Model Implements IModelEntity.Model
    Get
      Return Me.myModel
    End Get
  End Property
  ''' <summary>
  ''' Because these are WithEvents, setting them to Nothing in Detach also unhooks their
  ''' Handles-bound event handlers.
  ''' </summary>
  Protected WithEvents myModel As Model
  Protected WithEvents mySOS As SystemOfSystems
  ''' <summary>
  ''' The <see cref="SystemOfSystems"/> that <see cref="Model"/> belongs to.
  ''' </summary>
  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
    Get
      Return Me.mySOS
    End Get
  End Property
#End Region

#Region "IPPXDataSet Overrides"
  ''' <summary>
  ''' This class is safe to cast to ModelSuboptionDependency.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of ModelSuboptionDependency)(Me, "Name")
    End Get
  End Property
#End Region

#Region "Describe"
  Public Overrides Function Describe(Optional inHTML As Boolean = False) As String
    Dim sb As New StringBuilder(255)
    ' Multi-line layout is chosen unless there is exactly one term holding exactly one suboption.
    ' An empty term list also counts as multi, so SuboptionTerms(0) is never read when there are
    ' no terms.
    Dim multiTerms As Boolean = (Me.SuboptionTerms.Count <> 1 OrElse Me.SuboptionTerms(0).Suboptions.Count <> 1)
    Dim targetSuboptDescription As String = "Unspecified Suboption"
    If Me.TargetSuboption IsNot Nothing Then targetSuboptDescription = FirstCharUpper(GetTypeAndIDString(Me.TargetSuboption, inHTML))
    sb.Append(targetSuboptDescription).Append(""" requires the ")
    If inHTML Then sb.Append("<B><I>")
    sb.Append(Me.SuboptRequirement)
    If inHTML Then sb.Append("</B></I>")
    sb.Append(" of")
    ' With a single suboption the text stays on one line, as in "X requires the R of Y".
    If multiTerms Then sb.Append(":"c).Append(LineBreak(inHTML)) Else sb.Append(" "c)
    With Me.SuboptionTerms
      ' Suboptions inside a term are joined by "or", and terms are joined by "and". In text mode,
      ' terms [A, B] and [C] give "(", tab A " or ", tab B, ")", " and ", "(", tab C, ")", with
      ' each piece on its own line.
      For termIndex As Integer = 0 To .Count - 1
        With .Item(termIndex).Suboptions
          If multiTerms Then sb.Append("("c).Append(LineBreak(inHTML))
          For subIndex As Integer = 0 To .Count - 1
            If multiTerms Then sb.Append(Tab(inHTML))
            sb.Append(GetTypeAndIDString(.Item(subIndex), inHTML))
            If subIndex <> .Count - 1 Then
              sb.Append([Or](inHTML))
              sb.Append(LineBreak(inHTML))
            End If
          Next
          If multiTerms Then sb.Append(LineBreak(inHTML)).Append(")")
        End With
        ' After the last term, or in single-line mode, only a line break is written before the
        ' time phrase.
        If multiTerms AndAlso termIndex <> .Count - 1 Then
          sb.Append(LineBreak(inHTML))
          sb.Append([And](inHTML))
          sb.Append(LineBreak(inHTML))
        Else
          sb.Append(LineBreak(inHTML))
        End If
      Next
    End With
    ' Each timeframe from the provider is tested. throughAll stays True only when every timeframe
    ' applies, which includes the case where there are no timeframes.
    Dim timeframes As IReadOnlySortedIndexSet(Of DateRange) = Me.myTimeProvider.EnumerateTimeframeRanges()
    Dim timeMap As New DateRangeMap(Of Integer)(timeframes.Count, True)
    Dim throughAll As Boolean = True
    For Each tf As DateRange In timeframes
      If Me.IsApplicable(tf) Then
        ' Applicable ranges are appended in provider order. Only the keys are read later.
        timeMap.AddLastNoConflict(tf, 0, False)
      Else
        throughAll = False
      End If
    Next
    ' Three outcomes: every timeframe applies, none applies, or a list such as "in periods [a-b,
    ' c-d]" with each range in short-date form.
    If throughAll Then
      sb.Append(" through all time")
    ElseIf timeMap.Count = 0 Then
      sb.Append(" but is not applicable in any time period.")
    Else
      sb.Append(" in ")
      sb.Append(PluralizeIf("period", timeMap.Count, False, True))
      sb.Append(" [")
      ' All ranges but the last get a trailing ", " and the last is written on its own, so no
      ' separator trails. This branch is reached only when timeMap holds at least one range.
      For i As Integer = 0 To timeMap.Count - 2
        Dim dateRange As DateRange = timeMap(i).Key
        sb.Append(dateRange.ToString("d", "d", "{0}-{1}"))
        sb.Append(", ")
      Next
      Dim prevDataName As Boolean = True
      Dim dr As DateRange = timeMap.Last().Key
      sb.Append(dr.ToString("d", "d", "{0}-{1}"))
      sb.Append("]")
    End If

    Return sb.Append("."c).ToString()
  End Function
#End Region

#Region "ResolveReferences"
  Public Overrides Sub ResolveAllReferences()
    Try
      ' Tries each model's local and shared options, then the system-level options, and stops at
      ' the first failed resolution.
      For Each mdl As Model In mySOS.Models
        For Each techOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
          If MyBase.ResolveTermReferences(techOpt.Suboptions, AddressOf techOpt.ResolveID) = False Then
            'something went wrong
            Return
          End If
        Next
        For Each techOpt As SharedModelTechnologyOption In mdl.SharedTechnologyOptions
          If MyBase.ResolveTermReferences(techOpt.Suboptions, AddressOf techOpt.ResolveID) = False Then
            'something went wrong
            Return
          End If
        Next
      Next

      For Each techOpt As SOSTechnologyOption In mySOS.TechnologyOptions
        If MyBase.ResolveTermReferences(techOpt.Suboptions, AddressOf techOpt.ResolveID) = False Then
          'something went wrong
          Return
        End If
      Next
    Finally
      ' The Finally block attaches listeners even after a failed resolution or early return, so
      ' whatever target and terms are present get subscribed.
      AddAllListeners()
    End Try
  End Sub
#End Region

#Region "Check Target Is Selected"
  Public Overrides Function CheckTargetIsSelected(Optional errLog As Log = Nothing) As Log
    ' While the owning model is not selected, the base target check is skipped and only the log is
    ' returned through ValidateLog.
    If Me.myModel.IsSelected = False Then
      Return ValidateLog(errLog)
    Else
      Return MyBase.CheckTargetIsSelected(errLog)
    End If
  End Function
#End Region

#Region "Detach"
  Public Overrides Sub Detach()
    ' Listeners are removed while the terms and model are still reachable, and only then are the
    ' WithEvents fields cleared, which also unhooks RemovedModel.
    RemoveAllListeners()
    myModel = Nothing
    mySOS = Nothing
    MyBase.Detach()
  End Sub
#End Region

#Region "Equals"
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim sd As ModelSuboptionDependency = TryCast(obj, ModelSuboptionDependency)
    Return (sd IsNot Nothing AndAlso Me = sd)
  End Function

  ''' <summary>
  ''' Both comparisons require the other object to be a ModelSuboptionDependency before deferring to
  ''' the base comparison.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim sd As ModelSuboptionDependency = TryCast(other, ModelSuboptionDependency)
    Return (sd IsNot Nothing AndAlso MyBase.Equals(other, idMap))
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim sd As ModelSuboptionDependency = TryCast(other, ModelSuboptionDependency)
    Return (sd IsNot Nothing AndAlso MyBase.NonGUIDEquals(other))
  End Function
#End Region

#Region "Terms and Target Suboption changed listeners"
  ''' <summary>
  ''' The entities whose events this dependency is listening to.
  ''' </summary>
  Private ReadOnly _listeningTo As UIDHashSet(Of IEntity)

  ''' <summary>
  ''' Subscribes to the target suboption's option and to each term's add and remove events and
  ''' suboption options. Duplicates are filtered in AddOptionListeners.
  ''' </summary>
  Protected Overridable Sub AddAllListeners()
    If Me.TargetSuboption IsNot Nothing Then AddOptionListeners(Me.TargetSuboption.Option)
    For Each term As SuboptionDependencyTerm In Me.SuboptionTerms
      AddTermListeners(term)
    Next
  End Sub

  'ASSUMES END OF OBJECT LIFE
  Protected Overridable Sub RemoveAllListeners()
    ' Every term is walked, so each option reached through a term has its handler removed.
    If Me.TargetSuboption IsNot Nothing Then RemoveOptionListeners(Me.TargetSuboption.Option)
    For Each term As SuboptionDependencyTerm In Me.SuboptionTerms
      RemoveTermListeners(term)
    Next
  End Sub
#End Region

#Region "Analyze"
  ''' <summary>
  ''' Overloads adds this two-argument form beside the base Analyze. A call through a SuboptionDependency
  ''' reference with one argument reaches the base member, not this one.
  ''' </summary>
  Public Overloads Function Analyze(sosConfig As SOSUpgradeConfiguration, violType As SuboptionDependency.ViolationType) As SuboptionDependency.ViolationAnalysis
    ' Only runs the base analysis with the given configuration and violation type.
    Return MyBase.AnalyzeOnly(sosConfig, violType)
  End Function
#End Region

#Region "Support Procedures"
  Protected Shared Function AreSame(tfp1 As ITimeframeProvider, tfp2 As ITimeframeProvider) As Boolean
    ' Same object, or same time units, interval count and start date.
    Return tfp1 Is tfp2 _
      OrElse (tfp1.TimeUnits = tfp2.TimeUnits AndAlso tfp1.NumTimeIntervals = tfp2.NumTimeIntervals AndAlso
              DateTime.Compare(tfp1.StartDate, tfp2.StartDate) = 0)
  End Function

  Protected Shared Function AreCompatible(baseline As ITimeframeProvider, toTest As ITimeframeProvider) As Boolean
    If baseline Is toTest Then Return True
    ' Ranges that do not overlap share no periods, so they are accepted without further checks.
    If Not baseline.DateRange.Overlaps(toTest.DateRange) Then Return True
    ' A toTest with a smaller TimeUnits value than the baseline is rejected, and so is a
    ' baseline using Undefined units.
    If toTest.TimeUnits < baseline.TimeUnits Then Return False
    If baseline.TimeUnits = TimeAccumulation.Units.Undefined Then Return False
    ' The start of toTest must map to a period of the baseline; a result of Integer.MinValue is
    ' treated as failure.
    Dim basePeriodNum As Integer = baseline.NumTimeIntervals(baseline.StartDate, toTest.StartDate, True)
    Return (basePeriodNum <> Integer.MinValue)
  End Function
#End Region

#Region "Term Listener Management"
  Protected Overridable Sub AddTermListeners(sdt As SuboptionDependencyTerm)
    ' A null term is ignored in both add and remove.
    If sdt Is Nothing Then Return

    AddHandler sdt.AddedSuboption, AddressOf term_AddedSuboption
    AddHandler sdt.RemovedSuboption, AddressOf term_RemovedSuboption
    For Each subOpt In sdt.Suboptions
      AddOptionListeners(subOpt.Option)
    Next
  End Sub

  Protected Overridable Sub RemoveTermListeners(sdt As SuboptionDependencyTerm)
    If sdt Is Nothing Then Return

    RemoveHandler sdt.AddedSuboption, AddressOf term_AddedSuboption
    RemoveHandler sdt.RemovedSuboption, AddressOf term_RemovedSuboption
    For Each subOpt In sdt.Suboptions
      RemoveOptionListeners(subOpt.Option)
    Next
  End Sub

  Protected Overridable Sub AddOptionListeners(tecOpt As TechnologyOption)
    ' The set keeps one subscription per option. An option reached through several suboptions or
    ' terms would otherwise get a handler for each, and its removal events would be handled more
    ' than once.
    If tecOpt Is Nothing OrElse _listeningTo.Contains(tecOpt) Then Return
    Dim sosTecOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
    If sosTecOpt IsNot Nothing Then
      AddHandler sosTecOpt.RemovedSuboption, AddressOf sosTecOpt_RemovedSuboption
    Else
      ' Any option that is not system-level must be a ModelTechnologyOption, or DirectCast throws.
      Dim modTecOpt As ModelTechnologyOption = DirectCast(tecOpt, ModelTechnologyOption)
      AddHandler modTecOpt.RemovedSuboption, AddressOf modTecOpt_RemovedSuboption
      ' Model-level options also subscribe to their model, so the model's removal of the option is
      ' noticed.
      AddModelListeners(modTecOpt.Model)
    End If
    _listeningTo.Add(tecOpt)
  End Sub

  Protected Overridable Sub RemoveOptionListeners(tecOpt As TechnologyOption)
    If tecOpt Is Nothing Then Return
    Dim sosTecOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
    ' The option leaves the set at once, but its model's subscription stays while any term still
    ' references another option of that model.
    _listeningTo.Remove(tecOpt)
    If sosTecOpt IsNot Nothing Then
      RemoveHandler sosTecOpt.RemovedSuboption, AddressOf sosTecOpt_RemovedSuboption
    Else
      Dim modTecOpt As ModelTechnologyOption = DirectCast(tecOpt, ModelTechnologyOption)
      Dim modelToRemove As Model = modTecOpt.Model
      RemoveHandler modTecOpt.RemovedSuboption, AddressOf modTecOpt_RemovedSuboption
      For Each sdt As SuboptionDependencyTerm In Me.SuboptionTerms
        For Each subOpt In sdt.Suboptions
          Dim modOpt As ModelTechnologyOption = TryCast(subOpt.Option, ModelTechnologyOption)
          ' For example, if terms reference options O1 and O2 of model M, removing O1 returns here
          ' and M stays subscribed.
          If modOpt IsNot Nothing AndAlso modOpt.Model Is modelToRemove Then Return
        Next
      Next
      'removing last dependency link to parent model
      RemoveModelListeners(modelToRemove)
    End If
  End Sub

  Protected Overridable Sub AddModelListeners(m As Model)
    ' Same one-subscription rule as for options; several options of one model share one model
    ' handler.
    If m Is Nothing OrElse _listeningTo.Contains(m) Then Return
    AddHandler m.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
    _listeningTo.Add(m)
  End Sub

  Protected Overridable Sub RemoveModelListeners(m As Model)
    If m Is Nothing Then Return
    RemoveHandler m.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
    _listeningTo.Remove(m)
  End Sub
#End Region

  Protected Overrides ReadOnly Property DefaultPeriodResponseData As ResponseData
    Get
      ' A new instance is built on every read, so no caller shares or changes another's default
      ' period data.
      Return New ResponseFunction.ResponseDataImpl(1, 0, -1, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Medium)
    End Get
  End Property

#Region "Static Strings"
  ''' <summary>
  ''' These helpers return the HTML or plain-text form of the pieces that Describe joins.
  ''' </summary>
  Protected Shared ReadOnly Property LineBreak(inHTML As Boolean) As String
    Get
      If inHTML Then
        Return "<BR>"
      Else
        Return Environment.NewLine
      End If
    End Get
  End Property

  Protected Shared ReadOnly Property Tab(inHTML As Boolean) As String
    Get
      If inHTML Then
        Return "&nbsp;&nbsp;&nbsp;&nbsp;"
      Else
        Return vbTab
      End If
    End Get
  End Property

  Protected Shared ReadOnly Property [Or](inHTML As Boolean) As String
    Get
      If inHTML Then
        Return " <FONT COLOR=#000099><I>or</I></FONT> "
      Else
        Return " or "
      End If
    End Get
  End Property

  Protected Shared ReadOnly Property [And](inHTML As Boolean) As String
    Get
      If inHTML Then
        Return " <FONT COLOR=#000099><I>and</I></FONT> "
      Else
        Return " and "
      End If
    End Get
  End Property
#End Region

#Region "Event Handling"
  Private Sub term_AddedSuboption(sender As SuboptionDependencyTerm, args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))
    ' Adding a suboption whose option is already tracked changes nothing, because of the
    ' _listeningTo check.
    AddOptionListeners(args.Item.Option)
  End Sub
  Private Sub term_RemovedSuboption(sender As SuboptionDependencyTerm, args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))
    ' The option stays subscribed if any suboption still in a term refers to it. For example, if a
    ' term holds two suboptions of option O, removing one keeps O's handler.
    Dim removedSand As TechnologyOption = args.Item.Option
    For Each sdt As SuboptionDependencyTerm In Me.SuboptionTerms
      For Each subOpt In sdt.Suboptions
        If subOpt.Option Is removedSand Then Return
      Next
    Next
    RemoveOptionListeners(removedSand)
  End Sub

  Private Sub sosTecOpt_RemovedSuboption(sender As SOSTechnologyOption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))
    ' Both kinds of suboption removal go to OnSuboptionRemoved with the event's undo pack.
    OnSuboptionRemoved(args.Item, args.UndoPack)
  End Sub
  Private Sub modTecOpt_RemovedSuboption(sender As ModelTechnologyOption, args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
    OnSuboptionRemoved(args.Item, args.UndoPack)
  End Sub
  Private Sub model_RemovedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    ' The subscriptions for the removed option are dropped before the base class is told of the
    ' removal.
    RemoveOptionListeners(args.Item)
    OnOptionRemoved(args.Item, args.UndoPack)
  End Sub
  Private Sub tecOpt_RemovedSuboption(sender As ModelTechnologyOption, args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
    OnSuboptionRemoved(args.Item, args.UndoPack)
  End Sub

  Private Function GetTypeAndIDString(subOpt As TechnologySuboption, inHtml As Boolean) As String
    ' Produces "TypeName ID of OptionTypeAndID", with the ID in bold for HTML.
    Dim sb As New StringBuilder(subOpt.TypeName, 128)
    sb.Append(" "c)
    If inHtml Then sb.Append("<b>")
    sb.Append(subOpt.StringID)
    If inHtml Then sb.Append("</b>")
    sb.Append(" of ").Append(subOpt.Option.GetTypeAndIDString())
    Return sb.ToString()
  End Function

  ''' <summary>
  ''' These base-event handlers keep subscriptions in step as terms are added or removed and as the
  ''' target changes.
  ''' </summary>
  Private Sub me_AddedDependencyTerm(sender As SuboptionDependency, args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles MyBase.AddedDependencyTerm
    AddTermListeners(args.Item)
  End Sub
  Private Sub me_ChangedTargetSuboption(sender As SuboptionDependency, args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption)) Handles MyBase.ChangedTargetSuboption
    ' Only the new target's option is subscribed; a Nothing target adds nothing.
    If args.NewValue IsNot Nothing Then AddOptionListeners(args.NewValue.Option)
  End Sub
  Private Sub me_RemovedDependencyTerm(sender As SuboptionDependency, args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles MyBase.RemovedDependencyTerm
    RemoveTermListeners(args.Item)
  End Sub
  Private Sub mySOS_RemovedModel(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
    ' The removed model's listener is always dropped. If it is the owning model, nothing more
    ' happens; otherwise each local and shared option of that model is reported removed with the
    ' same undo pack.
    RemoveModelListeners(args.Item)
    If args.Item Is Me.myModel Then Return
    For Each modTecOpt As ModelTechnologyOption In args.Item.LocalTechnologyOptions
      OnOptionRemoved(modTecOpt, args.UndoPack)
    Next
    For Each sharedTecOpt As SharedModelTechnologyOption In args.Item.SharedTechnologyOptions
      OnOptionRemoved(sharedTecOpt, args.UndoPack)
    Next
  End Sub

#End Region
End Class
