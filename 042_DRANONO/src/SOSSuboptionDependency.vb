' Abstract suboption dependency tied to a system of systems that writes out its requirement as
' plain text or HTML and keeps event handlers on the technology options its target and terms
' reference. ResolveAllReferences resolves term IDs against the system's options and each model's
' options, then calls AddAllListeners; Detach removes those handlers before clearing the system.
' The _listeningTo set records which options and models already carry handlers. Removal events
' from the system, models, options and terms all funnel into OnSuboptionRemoved or OnOptionRemoved
' along with the undo pack.
Imports System.Text
Imports Common
Imports Common.Identified
Imports Common.Entities
Imports Common.Util
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding

<TypeNameAttribute("system of systems suboption dependency")>
Public MustInherit Class SOSSuboptionDependency
    Inherits SuboptionDependency
    Implements ISOSEntity

#Region "Properties"

  ''' <summary>
  ''' WithEvents lets the Handles mySOS methods below attach automatically when a constructor
  ''' assigns this field and detach when Detach sets it to Nothing.
  ''' </summary>
  Protected WithEvents mySOS As SystemOfSystems

  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
    Get
      Return Me.mySOS
    End Get
  End Property

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SOSSuboptionDependency)(Me, "Name")
    End Get
  End Property

#End Region

#Region "Functions"

  ''' <summary>
  ''' Overloads the base Analyze with a form that also takes the violation type. The work is done
  ''' by AnalyzeOnly.
  ''' </summary>
  Public Overloads Function Analyze(
    sosConfig As SOSUpgradeConfiguration,
    violType As ViolationType) As ViolationAnalysis

    Return MyBase.AnalyzeOnly(sosConfig, violType)
  End Function

  Public Overrides Function Describe(Optional ByVal inHTML As Boolean = False) As String
    Dim description As New StringBuilder(255)

    ' The multi-tiered layout applies unless there is exactly one term holding exactly one
    ' suboption, so two terms, or one term with two suboptions, gives the bracketed, tab-indented
    ' form. With no terms the first test is already True, so SuboptionTerms(0) is never read.
    Dim multitiered As Boolean = SuboptionTerms.Count <> 1 OrElse SuboptionTerms(0).Suboptions.Count <> 1

    Dim improveType As String = "Unspecified Suboption"
    If TargetSuboption IsNot Nothing Then
      improveType = Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString(Me.TargetSuboption, inHTML))
    End If

    description.Append(improveType).Append(" requires the ")
    If inHTML Then
      description.Append("<B><I>")
    End If
    ' The subclass supplies the requirement wording through SuboptRequirement.
    description.Append(SuboptRequirement)
    If inHTML Then
      description.Append("</B></I>")
    End If
    description.Append(" of")
    If multitiered Then
      description.Append(":").Append(LineBreak(inHTML))
    Else
      description.Append(" "c)
    End If

    ' For terms [A, B] and [C] the output is "(", A, " or ", B, ")", then " and ", then "(", C,
    ' ")", with line breaks between pieces and a tab before each suboption. The time text that
    ' follows always starts after a line break.
    With Me.SuboptionTerms
      For ctr As Integer = 0 To .Count - 1
        With .Item(ctr).Suboptions
          If multitiered Then description.Append("("c).Append(LineBreak(inHTML))
          For ctr2 As Integer = 0 To .Count - 1
            If multitiered Then description.Append(Tab(inHTML))
            description.Append(GetTypeAndIDString(.Item(ctr2), inHTML))

            If ctr2 <> .Count - 1 Then
              description.Append([Or](inHTML))
              description.Append(LineBreak(inHTML))
            End If
          Next
          If multitiered Then description.Append(LineBreak(inHTML)).Append(")"c)
        End With

        ' Between multi-tiered terms an "and" line is inserted; after the last term, and in the
        ' single-suboption layout, only a line break is added.
        If multitiered AndAlso ctr <> .Count - 1 Then
          description.Append(LineBreak(inHTML))
          description.Append([And](inHTML))
          description.Append(LineBreak(inHTML))
        Else
          description.Append(LineBreak(inHTML))
        End If
      Next
    End With

    ' Each timeframe range from the time provider is tested with IsApplicable, and applicable
    ' ranges are collected in enumeration order. Only the map's keys are read later; the integer
    ' values are placeholders.
    Dim overallRange As IReadOnlySortedIndexSet(Of DateRange) =
      myTimeProvider.EnumerateTimeframeRanges()

    Dim applicablePeriods As New DateRangeMap(Of Integer)(overallRange.Count, True)
    ' everTrue stays True only if no range fails, so an empty timeframe list also yields "through
    ' all time".
    Dim everTrue As Boolean = True
    For Each range As DateRange In overallRange
      If Me.IsApplicable(range) Then
        applicablePeriods.AddLastNoConflict(range, 0, False)
      Else
        everTrue = False
      End If
    Next

    If everTrue Then
      description.Append(" through all time")
    Else
      If applicablePeriods.Count = 0 Then
        description.Append(" but is not applicable in any time period.")
      Else
        description.Append(" in ")
        description.Append(Common.Util.UtilFuncs.PluralizeIf("period", applicablePeriods.Count, False, True))
        description.Append(" [")
        ' All but the last range are written in "d" date format, each followed by ", ", and the
        ' last closes the bracket, so three ranges give "[r1, r2, r3]".
        For ctr As Integer = 0 To applicablePeriods.Count - 2
          Dim range As DateRange = applicablePeriods.Item(ctr).Key
          description.Append(range.ToString("d", "d", "{0}-{1}"))
          description.Append(", ")
        Next
        Dim lastAppPeriod As Boolean = True

        Dim lastAppRange As DateRange = applicablePeriods.Last.Key
        description.Append(lastAppRange.ToString("d", "d", "{0}-{1}"))
        description.Append("]")
      End If
    End If

    description.Append("."c)

    Return description.ToString
  End Function

  ''' <summary>
  ''' Term IDs are resolved against the system's technology options first, then against each model's
  ''' local and shared options. If any call returns 0, the method returns at once and skips both the
  ''' remaining searches and AddAllListeners.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    For Each tec In mySOS.TechnologyOptions
      If ResolveTermReferences(Of TechnologySuboption)(tec.Suboptions, AddressOf tec.ResolveID) = 0 Then Return
    Next tec

    For Each m In mySOS.Models
      For Each tec In m.LocalTechnologyOptions
        If ResolveTermReferences(Of TechnologySuboption)(tec.Suboptions, AddressOf tec.ResolveID) = 0 Then Return
      Next tec

      For Each tec In m.SharedTechnologyOptions
        If ResolveTermReferences(Of TechnologySuboption)(tec.Suboptions, AddressOf tec.ResolveID) = 0 Then Return
      Next tec
    Next m

    ' Listeners are attached only after resolution, because AddTermListeners follows each
    ' suboption's Option to subscribe to it.
    Me.AddAllListeners()
  End Sub

  Public Overrides Sub Detach()
    ' Handlers come off before mySOS is cleared; clearing the WithEvents field then detaches the
    ' Handles mySOS methods.
    Me.RemoveAllListeners()
    mySOS = Nothing

    MyBase.Detach()
  End Sub

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim asSD As SOSSuboptionDependency = TryCast(obj, SOSSuboptionDependency)
    If asSD Is Nothing Then Return False

    ' The type test above rules out other classes, and the value comparison is then left to the =
    ' operator resolved for these types.
    Return If(Me = asSD, True, False)
  End Function

  Public Overloads Overrides Function Equals(
      ByVal other As Common.Entities.IEntity,
      ByVal idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True

    Dim otherRespFunc As SOSSuboptionDependency = TryCast(other, SOSSuboptionDependency)
    If otherRespFunc Is Nothing Then Return False

    ' Only objects of this class family reach the base comparison, which matches them through the
    ' GUID map.
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overloads Overrides Function NonGUIDEquals(
      ByVal other As Common.Identified.IUniquelyIdentified) As Boolean

    If other Is Me Then Return True
    Dim otherOpt As SOSSuboptionDependency = TryCast(other, SOSSuboptionDependency)
    If otherOpt Is Nothing Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function

#Region "Event handlers"

  Private Sub term_AddedSuboption(
      ByVal sender As SuboptionDependencyTerm,
      ByVal args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))

    ' A newly added suboption brings its option under watch; AddOptionListeners skips options
    ' already in _listeningTo.
    Me.AddOptionListeners(args.Item.Option)
  End Sub

  Private Sub term_RemovedSuboption(
      ByVal sender As SuboptionDependencyTerm,
      ByVal args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))

    Dim removedOpt As TechnologyOption = args.Item.Option

    ' The option stays watched while any remaining suboption in any term still belongs to it. For
    ' example, removing A1 from a term that still holds A2 of the same option leaves the handlers
    ' in place.
    For Each dep In SuboptionTerms
      For Each subopt In dep.Suboptions
        If subopt.Option Is removedOpt Then Return
      Next
    Next

    Me.RemoveOptionListeners(removedOpt)
  End Sub

  'This is only to listen to options from other models.
  Private Sub mySOS_AddedTechnologyOption(
      ByVal sender As SystemOfSystems,
      ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.AddedTechnologyOption

    ' Every newly added system option is subscribed to, whether or not a term refers to it yet.
    Me.AddOptionListeners(args.Item)

    'Don't need to consider TargetSuboption of suboption dependency here - just the terms.
  End Sub

  ''' <summary>
  ''' Holds the options and models that currently have handlers attached; it is checked before
  ''' adding so that no handler is attached twice.
  ''' </summary>
  Private ReadOnly _listeningTo As New UIDHashSet(Of IEntity)(50)

  Private Sub mySOS_RemovedModel(
      ByVal sender As SystemOfSystems,
      ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
    ' The model's own handler is dropped, and each of its local and shared options is then
    ' reported through OnOptionRemoved with the same undo pack.
    Dim mod_to_remove As Model = args.Item
    Me.RemoveModelListeners(mod_to_remove)
    For Each tec In mod_to_remove.LocalTechnologyOptions
      OnOptionRemoved(tec, args.UndoPack)
    Next tec

    For Each tec In mod_to_remove.SharedTechnologyOptions
      OnOptionRemoved(tec, args.UndoPack)
    Next tec
  End Sub

  Private Sub model_RemovedTechnologyOption(ByVal m As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    Dim removedTecOp As ModelTechnologyOption = args.Item
    ' The suboption-removed handler is detached from the departing option before each of its
    ' suboptions is reported as removed.
    RemoveHandler removedTecOp.RemovedSuboption, AddressOf modTecOpt_RemovedSuboption
    For Each subopt As TechnologySuboption In args.Item.Suboptions
      OnSuboptionRemoved(subopt, args.UndoPack)
    Next subopt
  End Sub

  'Only triggered when it's not a model removing the technology.
  Private Sub mySOS_RemovedTechnologyOption(
      ByVal sender As SystemOfSystems,
      ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption

    ' Handlers on the removed option are removed first, then each of its suboptions is passed to
    ' OnSuboptionRemoved with the undo pack.
    Me.RemoveOptionListeners(args.Item)

    For Each subopt As TechnologySuboption In args.Item.Suboptions
      Me.OnSuboptionRemoved(subopt, args.UndoPack)
    Next subopt
  End Sub

  ''' <summary>
  ''' System options and model options need separate handlers because their RemovedSuboption events
  ''' carry different suboption types; both forward to OnSuboptionRemoved.
  ''' </summary>
  Private Sub sosTecOpt_RemovedSuboption(
    ByVal sender As SOSTechnologyOption,
    ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))

    Me.OnSuboptionRemoved(args.Item, args.UndoPack)
  End Sub

  Private Sub modTecOpt_RemovedSuboption(
    ByVal sender As ModelTechnologyOption,
    ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))

    Me.OnSuboptionRemoved(args.Item, args.UndoPack)
  End Sub


  ''' <summary>
  ''' Builds "&lt;TypeName&gt; &lt;ID&gt; of &lt;option type and ID&gt;", wrapping the ID in
  ''' &lt;b&gt; tags only for HTML output.
  ''' </summary>
  Private Function GetTypeAndIDString(ByVal subOpt As TechnologySuboption, inHtml As Boolean) As String
    Dim description As New Text.StringBuilder(subOpt.TypeName, 128)

    description.Append(" "c)
    If inHtml Then description.Append("<b>")
    description.Append(subOpt.StringID)
    If inHtml Then description.Append("</b>")

    description.Append(" of ").Append(subOpt.Option.GetTypeAndIDString)

    Return description.ToString
  End Function

  ''' <summary>
  ''' These Handles Me handlers keep subscriptions in step with this dependency's own term list and
  ''' target suboption.
  ''' </summary>
  Private Sub me_AddedDependencyTerm(
    ByVal sender As SuboptionDependency,
    ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles Me.AddedDependencyTerm

    Me.AddTermListeners(args.Item)
  End Sub

  Private Sub me_ChangedTargetSuboption(
    ByVal sender As SuboptionDependency,
    ByVal args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption)) Handles Me.ChangedTargetSuboption

    If args.NewValue IsNot Nothing Then AddOptionListeners(args.NewValue.Option)
  End Sub

  Private Sub me_RemovedDependencyTerm(
  ByVal sender As SuboptionDependency,
  ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm)) Handles Me.RemovedDependencyTerm

    Me.RemoveTermListeners(args.Item)
  End Sub

#End Region

#End Region

#Region "Constructors"

  Protected Sub New(forSOS As SystemOfSystems)
    Me.New(forSOS, String.Empty)
  End Sub

  Protected Sub New(
      forSOS As SystemOfSystems,
      ByVal name As String,
      Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
      Optional ByVal usePeriodResps As Boolean = True,
      Optional ByVal useCumulativeResps As Boolean = False,
      Optional ByVal useSingleValResps As Boolean = False,
      Optional ByVal evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

    ' The system is passed to the base constructor in two argument positions. Default response
    ' data is installed only for new instances; the copy constructor below does not call
    ' InstallAllDefaultResponseData.
    MyBase.New(forSOS, forSOS, name,
               improvementType, usePeriodResps, useCumulativeResps,
               useSingleValResps, evalMode)
    mySOS = forSOS
    Me.InstallAllDefaultResponseData()
  End Sub

  Protected Sub New(copy As SOSSuboptionDependency, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSOS, forSOS, copyUID)
    mySOS = forSOS
  End Sub

  Public MustOverride Overloads Function Clone(sos As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone

  Protected Sub New(copy As SOSSuboptionDependency, Optional copyUID As Boolean = False)
    Me.New(copy, copy.mySOS, copyUID)
  End Sub

#End Region

  Protected MustOverride ReadOnly Property SuboptRequirement As String

  Protected Overrides ReadOnly Property DefaultPeriodResponseData() As ResponseData
    Get
      Return New ResponseFunction.ResponseDataImpl(
        1, 0, -1, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
    End Get
  End Property

#Region "Shared"

  Protected Shared ReadOnly Property LineBreak(inHTML As Boolean) As String
    Get
      Return If(inHTML, "<BR>", Environment.NewLine)
    End Get
  End Property

  Protected Shared ReadOnly Property Tab(inHTML As Boolean) As String
    Get
      Return If(inHTML, "&nbsp;&nbsp;&nbsp;&nbsp;", ControlChars.Tab)
    End Get
  End Property

  Protected Shared ReadOnly Property [Or](inHTML As Boolean) As String
    Get
      Return If(inHTML, " <FONT COLOR=#000099><I>or</I></FONT> ", " or ")
    End Get
  End Property

  Protected Shared ReadOnly Property [And](inHTML As Boolean) As String
    Get
      Return If(inHTML, " <FONT COLOR=#000099><I>and</I></FONT> ", " and ")
    End Get
  End Property

#End Region

#Region "Virtual methods"
  ''' <summary>
  ''' Subscribes to the term's add and remove events and to the option of each suboption it holds; a
  ''' Nothing term is ignored.
  ''' </summary>
  Protected Overridable Sub AddTermListeners(ByVal sdt As SuboptionDependencyTerm)
    If sdt Is Nothing Then Return
    AddHandler sdt.AddedSuboption, AddressOf term_AddedSuboption
    AddHandler sdt.RemovedSuboption, AddressOf term_RemovedSuboption
    For Each subopt In sdt.Suboptions
      AddOptionListeners(subopt.Option)
    Next
  End Sub

  Protected Overridable Sub RemoveTermListeners(ByVal sdt As SuboptionDependencyTerm)
    If sdt Is Nothing Then Return
    RemoveHandler sdt.RemovedSuboption, AddressOf term_RemovedSuboption
    RemoveHandler sdt.AddedSuboption, AddressOf term_AddedSuboption
    For Each subopt In sdt.Suboptions
      RemoveOptionListeners(subopt.Option)
    Next
  End Sub

  ''' <summary>
  ''' The target suboption's option is watched too, alongside the options referenced by the terms.
  ''' </summary>
  Protected Overridable Sub AddAllListeners()
    If TargetSuboption IsNot Nothing Then AddOptionListeners(TargetSuboption.Option)
    For Each term In SuboptionTerms
      AddTermListeners(term)
    Next
  End Sub

  Protected Overridable Sub RemoveAllListeners()
    If TargetSuboption IsNot Nothing Then RemoveOptionListeners(TargetSuboption.Option)
    For Each term In SuboptionTerms
      RemoveTermListeners(term)
    Next
  End Sub


  Protected Overridable Sub RemoveModelListeners(ByVal m As Model)
    If m Is Nothing Then Return

    RemoveHandler m.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
    Me._listeningTo.Remove(m)
  End Sub

  Protected Overridable Sub AddOptionListeners(tecOpt As TechnologyOption)
    ' A Nothing option, or one already tracked, is skipped, so each handler is attached at most
    ' once.
    If tecOpt Is Nothing OrElse Me._listeningTo.Contains(tecOpt) Then Return

    Dim asSOSOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
    If asSOSOpt IsNot Nothing Then
      AddHandler asSOSOpt.RemovedSuboption, AddressOf sosTecOpt_RemovedSuboption
    Else
      ' Any option that is not a system option is cast to ModelTechnologyOption, so any other type
      ' raises InvalidCastException. Its model is subscribed once, however many of that model's
      ' options are watched.
      Dim asLocalOpt As ModelTechnologyOption = CType(tecOpt, ModelTechnologyOption)
      AddHandler asLocalOpt.RemovedSuboption, AddressOf modTecOpt_RemovedSuboption
      If Not Me._listeningTo.Contains(asLocalOpt.Model) Then
        AddHandler asLocalOpt.Model.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
        Me._listeningTo.Add(asLocalOpt.Model)
      End If
    End If
    Me._listeningTo.Add(tecOpt)
  End Sub

  Protected Overridable Sub RemoveOptionListeners(tecOpt As TechnologyOption)
    If tecOpt Is Nothing Then Return

    Dim asSOSOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
    If asSOSOpt IsNot Nothing Then
      RemoveHandler asSOSOpt.RemovedSuboption, AddressOf sosTecOpt_RemovedSuboption
    Else
      Dim asLocalOpt As ModelTechnologyOption = CType(tecOpt, ModelTechnologyOption)
      RemoveHandler asLocalOpt.RemovedSuboption, AddressOf modTecOpt_RemovedSuboption
      ' The model's handler stays while another of its local or shared options is still tracked.
      ' For example, with L1 and L2 both watched, removing L1 keeps the model subscribed, and
      ' removing L2 afterwards drops it.
      If Not IsListeningToOtherOption(asLocalOpt.Model, tecOpt) Then
        RemoveHandler asLocalOpt.Model.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
        Me._listeningTo.Remove(asLocalOpt.Model)
      End If
    End If
    Me._listeningTo.Remove(tecOpt)
  End Sub

  ''' <summary>
  ''' Searches both the local and shared option lists of the model for a tracked option other than
  ''' exclude.
  ''' </summary>
  Private Function IsListeningToOtherOption(m As Model, exclude As TechnologyOption) As Boolean
    For Each tec In m.LocalTechnologyOptions
      If tec IsNot exclude AndAlso Me._listeningTo.Contains(tec) Then Return True
    Next tec
    For Each tec In m.SharedTechnologyOptions
      If tec IsNot exclude AndAlso Me._listeningTo.Contains(tec) Then Return True
    Next tec
    Return False
  End Function

#End Region
End Class
