' Holds one candidate solution for upgrading a system of systems: its own responses through the
' ResponseSet base, a shared upgrade configuration that maps each technology option to a
' date-range map of suboptions, and optional per-model and per-echelon child response sets keyed
' by Model and Echelon. Upgrade-map queries are forwarded unchanged to the shared configuration.
' Violation checks, evaluation numbers, reference resolution, text output, copying and
' serialization are applied to this object first and then passed on to each model and echelon
' child. The two child dictionaries stay Nothing until first written, so every reader treats
' Nothing as empty. CopyAllData and Deserialize set up the shared configuration before they create
' model children on it.
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Xml.Serialization
Imports TMO.Serialization
Imports TMO.Ellalin.Data
Imports TMO.Ellalin.Util
Imports TMO.UnitConversion
Imports Common.Structures
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
''' <summary>
''' Captures the full range of changes proposed within a solution to upgrade an entire system of systems,
'''   including all subordinate systems/structural elements down to the end items as well as all subordinate
'''   model instantiations.
''' </summary>
Partial Public Class SOSUpgradeConfiguration
    Inherits DRANONO.ResponseSet
    Implements DRANONO.IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable)
    'This class provides all the data and functionality to serve any system of systems (of courese)


    '***************************************************************************************************
    '***************************************************************************************************
    '*** Begin Properties
    '***************************************************************************************************
    '***************************************************************************************************

    'The system of systems of which we are finding an optimal technology system
    Public Property SystemOfSystems As SystemOfSystems

    ''' <summary>
    ''' Forwarded to the shared configuration, which owns the upgrade date ranges and how they are
    ''' grouped.
    ''' </summary>
    Public Function GetGroupedTimePeriods() As IReadOnlyDateRangeMap(Of DateRange()) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetGroupedTimePeriods
        Return _sharedUpgs.GetGroupedTimePeriods()
    End Function

    ''' <summary>
    ''' The system of systems is the owning entity; it is set by every constructor, so it is Nothing
    ''' only if a caller later assigns Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Owner As IEntity
        Get
            Return SystemOfSystems
        End Get
    End Property

    ''' <summary>
    ''' The system of systems also serves as the timeframe provider for the upgrade maps, so
    ''' timeframe questions go to the same object that Owner returns.
    ''' </summary>
    Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider Implements IUpgradeMapProvider.TimeframeProvider
        Get
            Return Me.SystemOfSystems
        End Get
    End Property

    ''' <summary>
    ''' The setter pushes the new number down to every model and echelon child present at that
    ''' moment, so the whole tree reports the same evaluation; a child added afterwards keeps
    ''' whatever number it already had until the next assignment.
    ''' </summary>
    Public Overrides Property EvaluationNumber As Integer
        Get
            Return MyBase.EvaluationNumber
        End Get
        Set(value As Integer)
            MyBase.EvaluationNumber = value
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    modSol.EvaluationNumber = value
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    echSol.EvaluationNumber = value
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives out the instance held in _sharedUpgs itself, so changes made through it are seen by
    ''' this solution and by any model child built on it.
    ''' </summary>
    Public ReadOnly Property SharedUpgrades As SharedUpgradeConfiguration
        Get
            Return _sharedUpgs
        End Get
    End Property


    ''' <summary>
    ''' Sums this object's own violation with the violation of every child when includeSubsets is
    ''' True. Each child gets the same flags, so deeper levels add their own subsets as well. For
    ''' example, a base of 0.5, two models at 0.2 each and one echelon at 0.1 give 1.0, while
    ''' includeSubsets = False returns just 0.5.
    ''' </summary>
    Public Overrides Function CumulativeViolation(
                                                  hardCalc As ResponseFunction.HardnessCalcEnum,
                                                  checkRelImp As Boolean,
                                                  includeSubsets As Boolean
                                                 ) As Double
        'Start with the base response set's cumulative violation (doesn't depend upon subsystem)
        Dim totViol As Double = MyBase.CumulativeViolation(hardCalc, checkRelImp, includeSubsets)

        'If we aren't including subsets, then just return the violation for this object alone
        If Not includeSubsets Then Return totViol

        'Add the cumulative violation for any models for which that's required
        If _modelSols IsNot Nothing Then
            For Each modSol In _modelSols.Values
                totViol += modSol.CumulativeViolation(hardCalc, checkRelImp, includeSubsets)
            Next
        End If
        If _echelonSols IsNot Nothing Then
            For Each echSol In _echelonSols.Values
                totViol += echSol.CumulativeViolation(hardCalc, checkRelImp, includeSubsets)
            Next
        End If

        Return totViol

    End Function


    ''' <summary>
    ''' The result is memoized per (hardOnly, includeSubsets) pair in LimitViolCacheVal, and both
    ''' True and False are cached. Order: cache, then this object's own limits, then models, then
    ''' echelons. The first violation found stops the search, and True is stored for that flag pair.
    ''' </summary>
    Public Overrides Function HasAnyLimitViolations(Optional hardOnly As Boolean = False,
                                                    Optional includeSubsets As Boolean = True) As Boolean
        ' Nothing means this flag pair has not been evaluated yet; any stored value is returned
        ' without checking children again.
        Dim checkVal As Boolean? = Me.LimitViolCacheVal(hardOnly, includeSubsets)
        If checkVal IsNot Nothing Then
            Return checkVal.Value
        ElseIf MyBase.HasAnyLimitViolations(hardOnly, includeSubsets, False) Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
            Return True
        ElseIf Not includeSubsets Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = False
            Return False
        Else
            ' Children are asked with the same flags, so each one applies its own cache and its
            ' own subsets recursively.
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    If modSol.HasAnyLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    If echSol.HasAnyLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            ' Reached only when the base and every model and echelon child report no violation, so
            ' False is cached for this flag pair.
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the same cache slot as HasAnyLimitViolations. A cached False means no violation of any
    ''' kind, so it also answers this narrower question. A cached True is not trusted, because it
    ''' may come from a different kind of limit, so the constraint check runs again. A constraint
    ''' violation is also an "any" violation, so True is written back. False is never written, since
    ''' other kinds of limits may still be violated.
    ''' </summary>
    Public Overrides Function HasConstraintLimitViolations(Optional hardOnly As Boolean = False,
                                                           Optional includeSubsets As Boolean = True) As Boolean
        Dim checkVal As Boolean? = Me.LimitViolCacheVal(hardOnly, includeSubsets)
        ' Not on the nullable value is only evaluated after the IsNot Nothing test, so this is
        ' True only for a stored False.
        If checkVal IsNot Nothing AndAlso Not checkVal Then
            Return False
        ElseIf MyBase.HasConstraintLimitViolations(hardOnly, includeSubsets) Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
            Return True
        ElseIf Not includeSubsets Then
            Return False
        Else
            ' Models are searched before echelons; the first child with a constraint violation
            ' ends the search and marks the shared slot True.
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    If modSol.HasConstraintLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    If echSol.HasConstraintLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            ' No False is cached here, so a later HasAnyLimitViolations call still performs its
            ' full check for this flag pair.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the same cache rules as HasConstraintLimitViolations, applied to performance limits:
    ''' only a stored False short-circuits, only True is written back.
    ''' </summary>
    Public Overrides Function HasPerformanceLimitViolations(Optional hardOnly As Boolean = False,
                                                            Optional includeSubsets As Boolean = True) As Boolean
        Dim checkVal As Boolean? = Me.LimitViolCacheVal(hardOnly, includeSubsets)
        If checkVal IsNot Nothing AndAlso Not checkVal Then
            Return False
        ElseIf MyBase.HasPerformanceLimitViolations(hardOnly, includeSubsets) Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
            Return True
        ElseIf Not includeSubsets Then
            Return False
        Else
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    If modSol.HasPerformanceLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    If echSol.HasPerformanceLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the same cache rules as HasConstraintLimitViolations, applied to reliability limits,
    ''' and asks models first and echelons second.
    ''' </summary>
    Public Overrides Function HasReliabilityLimitViolations(Optional hardOnly As Boolean = False,
                                                            Optional includeSubsets As Boolean = True) As Boolean
        Dim checkVal As Boolean? = Me.LimitViolCacheVal(hardOnly, includeSubsets)
        If checkVal IsNot Nothing AndAlso Not checkVal Then
            Return False
        ElseIf MyBase.HasReliabilityLimitViolations(hardOnly, includeSubsets) Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
            Return True
        ElseIf Not includeSubsets Then
            Return False
        Else
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    If modSol.HasReliabilityLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    If echSol.HasReliabilityLimitViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the same cache rules as HasConstraintLimitViolations, applied to suboption
    ''' dependency rules, so a cached False from any earlier check returns at once.
    ''' </summary>
    Public Overrides Function HasSuboptionDependencyViolations(Optional hardOnly As Boolean = False, Optional includeSubsets As Boolean = True) As Boolean
        Dim checkVal As Boolean? = Me.LimitViolCacheVal(hardOnly, includeSubsets)
        If checkVal IsNot Nothing AndAlso Not checkVal Then
            Return False
        ElseIf MyBase.HasSuboptionDependencyViolations(hardOnly, includeSubsets) Then
            Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
            Return True
        ElseIf Not includeSubsets Then
            Return False
        Else
            If _modelSols IsNot Nothing Then
                For Each modSol In _modelSols.Values
                    If modSol.HasSuboptionDependencyViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            If _echelonSols IsNot Nothing Then
                For Each echSol In _echelonSols.Values
                    If echSol.HasSuboptionDependencyViolations(hardOnly, includeSubsets) Then
                        Me.LimitViolCacheVal(hardOnly, includeSubsets) = True
                        Return True
                    End If
                Next
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the system of systems' own area list rather than anything from the shared
    ''' configuration.
    ''' </summary>
    Public Function GetAllAreas() As IReadOnlyList(Of SOSTechnologyArea) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllAreas
        Return Me.SystemOfSystems.TechnologyAreas
    End Function

    ''' <summary>
    ''' Wraps the same area list in a ListBaseView so it can be returned typed as base
    ''' TechnologyArea for the non-generic interface member; a new wrapper is made on each call.
    ''' </summary>
    Public Function GetAllBaseAreas() As IReadOnlyList(Of TechnologyArea) Implements IUpgradeMapProvider.GetAllBaseAreas
        Return New ListBaseView(Of SOSTechnologyArea, TechnologyArea)(SystemOfSystems.TechnologyAreas)
    End Function

    ''' <summary>
    ''' Read returns Nothing when no dictionary exists yet or when the model has no entry. Write
    ''' creates the dictionary on first use and replaces any entry already stored for that model.
    ''' </summary>
    Public Property ModelUpgradeConfig(ofModel As Model) As ModelUpgradeConfiguration
        Get
            If _modelSols Is Nothing Then Return Nothing
            Dim output As ModelUpgradeConfiguration = Nothing
            _modelSols.TryGetValue(ofModel, output)
            Return output
        End Get
        Set(value As ModelUpgradeConfiguration)
            ' The initial capacity is the number of models the system of systems has selected, the
            ' expected upper count of model children.
            If _modelSols Is Nothing Then _modelSols = New Common.Databinding.UIDDictionary(Of Model, ModelUpgradeConfiguration)(Me.SystemOfSystems.SelectedModels.Count)
            _modelSols(ofModel) = value
        End Set
    End Property

    ''' <summary>Same as <see cref="ModelUpgradeConfig"/>; the name its callers in this assembly use.</summary>
    Default Public Overloads Property Item(ofModel As Model) As ModelUpgradeConfiguration
        Get
            ' Delegates to ModelUpgradeConfig, so reads and writes through the indexer follow the
            ' same Nothing and replacement rules.
            Return ModelUpgradeConfig(ofModel)
        End Get
        Set(value As ModelUpgradeConfiguration)
            ModelUpgradeConfig(ofModel) = value
        End Set
    End Property

    ''' <summary>The transformed response of <see cref="ResponseSet.TransformedResponse"/>, which stays default here.</summary>
    Default Public Overloads Property Item(key As String) As Double
        Get
            ' Reads and writes pass straight through to the base class's transformed response for
            ' that key.
            Return TransformedResponse(key)
        End Get
        Set(value As Double)
            TransformedResponse(key) = value
        End Set
    End Property

    Public ReadOnly Property ModelUpgradeConfigs As IReadOnlyDictionary(Of Model, ModelUpgradeConfiguration)
        Get
            ' Returns one shared empty dictionary instead of creating a new one, so callers always
            ' get a non-Nothing result they can enumerate.
            If _modelSols Is Nothing Then Return EMPTY_MOD_UPGS
            Return _modelSols
        End Get
    End Property

    ''' <summary>
    ''' Read returns Nothing when no dictionary exists or the echelon has no entry. Write creates
    ''' the dictionary with default capacity and replaces any existing entry for that echelon.
    ''' </summary>
    Public Property EchelonResponse(ofEchelon As Echelon) As EchelonResponseSet
        Get
            If _echelonSols Is Nothing Then Return Nothing
            Dim output As EchelonResponseSet = Nothing
            _echelonSols.TryGetValue(ofEchelon, output)
            Return output
        End Get
        Set(value As EchelonResponseSet)
            If _echelonSols Is Nothing Then _echelonSols = New Common.Databinding.UIDDictionary(Of Echelon, EchelonResponseSet)()
            _echelonSols(ofEchelon) = value
        End Set
    End Property

    Public ReadOnly Property EchelonResponses As IReadOnlyDictionary(Of Echelon, EchelonResponseSet)
        Get
            ' Same empty-fallback rule as ModelUpgradeConfigs, written with If so the shared empty
            ' dictionary stands in for a Nothing field.
            Return If(_echelonSols, EMPTY_ECH_UPGS)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the models that have a child configuration by wrapping the dictionary's Keys, or
    ''' returns the shared empty list when none were added.
    ''' </summary>
    Public ReadOnly Property Models As IReadOnlyCollection(Of Model)
        Get
            If _modelSols Is Nothing Then Return EMPTY_MODS
            Return New CollectionWrapper(Of Model)(_modelSols.Keys)
        End Get
    End Property


    ''' <summary>
    ''' Exposes the echelons that have a child response set by wrapping the dictionary's Keys, or
    ''' returns the shared empty list when none were added.
    ''' </summary>
    Public ReadOnly Property Echelons As IReadOnlyCollection(Of Echelon)
        Get
            If _echelonSols Is Nothing Then Return EMPTY_ECHS
            Return New CollectionWrapper(Of Echelon)(_echelonSols.Keys)
        End Get
    End Property
    '***************************************************************************************************
    '***************************************************************************************************
    '*** End Properties
    '***************************************************************************************************
    '***************************************************************************************************


    Public Sub AddUpgrade(tecOpt As SOSTechnologyOption, improv As IReadOnlyDateRangeMap(Of SOSTechnologySuboption))
        ' The upgrade goes into the shared configuration, the same instance that CopyAllData and
        ' Deserialize hand to the model children they create.
        _sharedUpgs.AddUpgrade(tecOpt, improv)
    End Sub

    ''' <summary>
    ''' The dictionary comes from the shared configuration, so it reflects every AddUpgrade made
    ''' through this object or through anything else holding that configuration.
    ''' </summary>
    Public ReadOnly Property Upgrades As IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).Upgrades
        Get
            Return _sharedUpgs.Upgrades
        End Get
    End Property

    ''' <summary>
    ''' Looks up the base upgrade map of the suboption's option and finds the entry around aroundDR.
    ''' It returns that entry's full date range only when the suboption in force there is the same
    ''' object as subOpt. Example: with periods 1–6 mapped to A and 7–12 mapped to B, asking for A
    ''' around period 3 returns 1–6, while asking for B around period 3 throws.
    ''' </summary>
    Public Overridable Function GetFullDateRange(subOpt As TechnologySuboption, aroundDR As DateRange) As DateRange Implements IUpgradeMapProvider.GetFullDateRange
        Dim upgMap = Me.GetBaseUpgradeMap(subOpt.Option)
        Dim drPair = upgMap.FindItem(aroundDR, False)
        ' The test compares references, so an equal but separate suboption instance also raises
        ' the ApplicationError.
        If drPair.Value IsNot subOpt Then Throw New ApplicationError("Attempt to get full date range for a suboption in a date range for which the supplied suboption is not in use.")
        Return drPair.Key
    End Function


    '***************************************************************************************************
    '***************************************************************************************************
    '*** Begin Methods -- Public
    '***************************************************************************************************
    '***************************************************************************************************

    Public Overrides Sub CopyAllData(from As ResponseSet)
        ' Any argument that is not an SOSUpgradeConfiguration is rejected with ArgumentException
        ' before any data is copied.
        Dim fromSOS As SOSUpgradeConfiguration = TryCast(from, SOSUpgradeConfiguration)
        If fromSOS Is Nothing Then Throw New ArgumentException("An argument of type """ & from.GetType().Name & """ was passed into the SOSUpgradeConfiguration CopyAllData method.  An SOSUpgradeConfiguration is expected.")

        'First copy the base response set's data
        MyBase.CopyAllData(from)

        'Copy the shared upgrade configuration data
        _sharedUpgs.CopyAllData(fromSOS.SharedUpgrades)

        'Copy all the model upgrade solutions
        If fromSOS IsNot Nothing Then
            ' Copying adds or replaces entries by model and by echelon, so children already
            ' present here that the source lacks are kept.
            For Each fromModUpg In fromSOS.ModelUpgradeConfigs.Values
                ' Each model copy is built on this solution's shared config and then filled from the
                ' source model config.
                Dim newModUpg As New ModelUpgradeConfiguration(fromModUpg.Model, _sharedUpgs)
                newModUpg.CopyAllData(fromModUpg)
                Me.ModelUpgradeConfig(newModUpg.Model) = newModUpg
            Next
            ' Each echelon copy is a new EchelonResponseSet for the same echelon, filled from the
            ' source and stored under its Echelon key.
            For Each fromEchRes In fromSOS.EchelonResponses.Values
                Dim newEchRes As New EchelonResponseSet(fromEchRes.Echelon)
                newEchRes.CopyAllData(fromEchRes)
                Me.EchelonResponse(newEchRes.Echelon) = newEchRes
            Next
        End If
    End Sub

    ''' <summary>
    ''' This and the following upgrade-map queries pass straight to the shared configuration, so the
    ''' answers match what its own members return.
    ''' </summary>
    Public Function GetUpgradeMap(forTecOpt As SOSTechnologyOption) As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetUpgradeMap
        Return _sharedUpgs.GetUpgradeMap(forTecOpt)
    End Function

    ''' <summary>
    ''' The base form serves the non-generic interface and takes any TechnologyOption rather than
    ''' only SOSTechnologyOption.
    ''' </summary>
    Public Function GetBaseUpgradeMap(forTecOpt As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption) Implements IUpgradeMapProvider.GetBaseUpgradeMap
        Return _sharedUpgs.GetBaseUpgradeMap(forTecOpt)
    End Function

    Public Function GetUpgradeMaps() As IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetUpgradeMaps
        Return _sharedUpgs.GetUpgradeMaps()
    End Function

    Public Function GetBaseUpgradeMaps() As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) Implements IUpgradeMapProvider.GetBaseUpgradeMaps
        Return _sharedUpgs.GetBaseUpgradeMaps()
    End Function

    Public Function GetAllOptions() As IReadOnlyList(Of SOSTechnologyOption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllOptions
        Return _sharedUpgs.GetAllOptions()
    End Function

    ''' <summary>
    ''' Like GetAllOptions but typed by the base TechnologyOption, as the non-generic interface
    ''' requires.
    ''' </summary>
    Public Function GetAllBaseOptions() As IReadOnlyList(Of TechnologyOption) Implements IUpgradeMapProvider.GetAllBaseOptions
        Return _sharedUpgs.GetAllBaseOptions()
    End Function

    Public ReadOnly Property Roadmap(ofOpt As SOSTechnologyOption) As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).Roadmap
        Get
            ' Uses the shared configuration's default indexer, keyed by option, to return that
            ' option's date-range map of suboptions.
            Return _sharedUpgs(ofOpt)
        End Get
    End Property

    ''' <summary>
    ''' Resolves references in a fixed order: this object's constraint references first, then the
    ''' shared configuration, then every echelon child, then every model child.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        'First, resolve any direct references 
        'N.B.:  All child-parent relationships should be set when those child entities are deserialized
        Dim idRes = Function(id As Guid) Me.SystemOfSystems.ResolveID(id)
        ResolveConReferences(Me.SystemOfSystems.Constraints, idRes)

        'Shared upgrade configuration
        _sharedUpgs.ResolveAllReferences()

        'Resolve references within the echelon upgrade configurations
        If _echelonSols IsNot Nothing Then
            For Each eRS In _echelonSols.Values
                eRS.ResolveAllReferences()
            Next
        End If

        'Resolve references within the model upgrade configurations
        If _modelSols IsNot Nothing Then
            For Each modelSln In _modelSols.Values
                modelSln.ResolveAllReferences()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends a banner, the system-level upgrade section, and one line per date range of each
    ''' option. Each model's and echelon's upgrades follow, indented one level deeper. A new
    ''' 2000-character builder is made when none is supplied, and the same builder is returned for
    ''' chaining.
    ''' </summary>
    Public Overridable Function WriteUpgrades(Optional leadTabs As Integer = 1,
                                              Optional bufWdth As Integer = 100,
                                              Optional outTxt As StringBuilder = Nothing) As StringBuilder
        If outTxt Is Nothing Then outTxt = New StringBuilder(2000)
        ' The banner line is built from '=' characters by ComputeBuffer, using the indent depth
        ' and the width bufWdth.
        Dim buff As String = ComputeBuffer("", "", leadTabs, "="c, bufWdth)
        outTxt.AppendLine().
               AppendLine().
               AppendLine(buff).
               AppendLine("= Begin Upgrades").
               AppendLine(buff).
               AppendLine()
        outTxt.Append(TAB_LIST(leadTabs)).
               Append("SOS Level Upgrades:")
        ' With no upgrades, ComputeBuffer pads between the label and "None" so the word lines up
        ' with the value column at width bufWdth.
        If SharedUpgrades.Upgrades.Count = 0 Then
            outTxt.Append(ComputeBuffer("SOS Level Upgrades:", "None", leadTabs, " "c, bufWdth)).
                   AppendLine("None")
        Else
            outTxt.AppendLine()
            _sharedUpgs.WriteText(leadTabs, bufWdth, outTxt)
        End If
        ' Each option gets a heading line, then one line per date range, with the range's ToString
        ' on the left and the suboption's StringID on the right.
        For Each imp In _sharedUpgs.Upgrades
            outTxt.Append(TAB_LIST(leadTabs + 1)).
               Append(TypeNameUpper(imp.Key, "{0} ""{1}""")).
               AppendLine(":")
            For Each subPr In imp.Value
                WriteLine(outTxt, leadTabs + 2, subPr.Key.ToString(), subPr.Value.StringID, " "c, bufWdth)
            Next
        Next

        outTxt.AppendLine()

        ' Models are written before echelons, each with leadTabs + 1, so their sections nest under
        ' the system-level section.
        If _modelSols IsNot Nothing Then
            For Each modSol In _modelSols.Values
                modSol.WriteUpgrades(leadTabs + 1, bufWdth, outTxt)
            Next
        End If

        If _echelonSols IsNot Nothing Then
            For Each echSol In _echelonSols.Values
                echSol.WriteUpgrades(leadTabs + 1, bufWdth, outTxt)
            Next
        End If

        Return outTxt
    End Function


    ''' <summary>
    ''' Builds the same banner and system-level upgrade section as WriteUpgrades, but headed "Begin
    ''' Solution". The base response text follows, then the full text of every model and echelon
    ''' child.
    ''' </summary>
    Public Overrides Function WriteText(Optional leadTabs As Integer = 1,
                                        Optional bufWdth As Integer = 100,
                                        Optional outTxt As StringBuilder = Nothing) As StringBuilder
        If outTxt Is Nothing Then outTxt = New StringBuilder(2000)
        Dim buff As String = ComputeBuffer("", "", leadTabs, "="c, bufWdth)
        outTxt.AppendLine().
               AppendLine().
               AppendLine(buff).
               AppendLine("= Begin Solution").
               AppendLine(buff).
               AppendLine()
        outTxt.Append(TAB_LIST(leadTabs)).
               Append("SOS Level Upgrades:")
        If SharedUpgrades.Upgrades.Count = 0 Then
            outTxt.Append(ComputeBuffer("SOS Level Upgrades:", "None", leadTabs, " "c, bufWdth)).
                   AppendLine("None")
        Else
            outTxt.AppendLine()
            _sharedUpgs.WriteText(leadTabs, bufWdth, outTxt)
        End If


        ' The base class appends its own response text into the same builder after the
        ' system-level upgrade section.
        MyBase.WriteText(leadTabs, bufWdth, outTxt)
        If _modelSols IsNot Nothing Then
            For Each modSol In _modelSols.Values
                modSol.WriteText(leadTabs + 1, bufWdth, outTxt)
            Next
        End If

        If _echelonSols IsNot Nothing Then
            For Each echSol In _echelonSols.Values
                echSol.WriteText(leadTabs + 1, bufWdth, outTxt)
            Next
        End If

        Return outTxt
    End Function


    '***************************************************************************************************
    '***************************************************************************************************
    '*** Begin Methods -- Cloneable
    '***************************************************************************************************
    '***************************************************************************************************

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As ResponseSet
        ' Delegates to the copy constructor, so a clone gets a cloned shared configuration and
        ' cloned children rather than references to this object's.
        Return New SOSUpgradeConfiguration(Me, copyUID)
    End Function


    '***************************************************************************************************
    '***************************************************************************************************
    '*** Begin Methods -- Serialization
    '***************************************************************************************************
    '***************************************************************************************************

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' The base data is written first. The shared configuration is added as a child node keyed
        ' by its GUID only when the system of systems cannot share configurations; otherwise it is
        ' not written here. Model children are written next, then echelon children.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        'Serialize the shared upgrade information if required (i.e., if this is an old version solution that is not shared)
        If Not Me.SystemOfSystems.CanShareSharedConfig Then into.AddChild(_sharedUpgs, typeTag, _sharedUpgs.GUID.ToString(), errLog)

        'Serialize any model-specific upgrade lists
        If _modelSols IsNot Nothing Then SerializeEntities(Of ModelUpgradeConfiguration)(into, _modelSols.Values, typeTag, errLog)

        'Serialize any echelon-specific upgrade lists
        If _echelonSols IsNot Nothing Then SerializeEntities(Of EchelonResponseSet)(into, _echelonSols.Values, typeTag, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Reads the base data first, then the shared configuration, then the model and echelon
    ''' children. The shared configuration must be in place before the model children, because each
    ''' model configuration is deserialized with _sharedUpgs.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Configure a Guid resolver
        Dim idRes = Function(id As Guid) Me.SystemOfSystems.ResolveID(id)

        'Get the shared upgrade information.  This is only likely to be present in older solutions that are not sharing configurations.
        'We will do this first in case there is a shared upgrade config object already present in newly loaded solutions (this shouldn't happen).
        Dim recResp = from.FirstChildOfType(GetType(SharedUpgradeConfiguration), True)
        ' With no shared node in the input, the system of systems supplies the configuration for a
        ' new solution.
        If recResp Is Nothing Then
            _sharedUpgs = Me.SystemOfSystems.GetSharedConfigForNewSolution()
        Else
            ' Only the first deserialized object is used as this solution's shared configuration.
            _sharedUpgs = recResp.Deserialize(Of SharedUpgradeConfiguration)(typeTag, errLog, Me.SystemOfSystems).First
        End If


        'Get a collection of any model-specific upgrade configurations present
        '  N.B.:  There should only be ModelUpgradeConfiguration objects present in solutions that are completely solved
        Dim recModSols As IReadOnlyCollection(Of IInputArchiveNode)
        recModSols = from.ChildrenOfType(GetType(ModelUpgradeConfiguration), True)
        For Each modRS As IInputArchiveNode In recModSols
            ' Each model node carries the GUID of its model under "ModelID", and that GUID is
            ' mapped through ResolveID before the lookup.
            Dim modID As Guid = Common.Serialization.UtilFuncs.ExtractGuid(modRS, "ModelID", "SOS Upgrade Configuration")
            Dim toMod As Model = Nothing
            ' A node naming a model that is not in the system of systems is logged as Information
            ' and skipped, so loading goes on with the remaining nodes.
            If Not Me.SystemOfSystems.Models.TryGetItem(idRes(modID), toMod) Then
                errLog.AddEntry(LogCategories.Information, "A model upgrade configuration node makes reference to a model with GUID = " & idRes(modID).ToString() & " for which there is no record in the input.  This solution will be skipped.", Nothing)
            Else
                Dim newRes = modRS.Deserialize(Of ModelUpgradeConfiguration)(typeTag, errLog, toMod, _sharedUpgs)
                ' The dictionary is created only when the first valid node arrives, sized by the
                ' total number of model nodes found.
                If _modelSols Is Nothing Then _modelSols = New Common.Databinding.UIDDictionary(Of Model, ModelUpgradeConfiguration)(recModSols.Count)
                _modelSols.Add(toMod, newRes.First)
            End If
        Next

        'Get a collection of all echelon responses present
        Dim recEchSols As IReadOnlyCollection(Of IInputArchiveNode)
        recEchSols = from.ChildrenOfType(GetType(EchelonResponseSet), True)
        For Each seRs As IInputArchiveNode In recEchSols
            ' Each echelon node carries the GUID of its echelon under "EchelonID".
            Dim ezID As Guid = Common.Serialization.UtilFuncs.ExtractGuid(seRs, "EchelonID", "SOS Upgrade Configuration")
            ' The echelon is looked up among the system of systems' subechelons using the GUID as
            ' read, and Nothing means no match.
            Dim ezSS As Echelon = Me.SystemOfSystems.FindSubechelon(ezID, False, True)
            If ezSS Is Nothing Then
                ' A missing echelon is logged as Information and its node is skipped, leaving the
                ' other echelon responses to load.
                errLog.AddEntry(LogCategories.Information, "An echelon response node makes reference to an echelon with GUID = " & idRes(ezID).ToString() & " for which there is no record in the input.  This solution will be skipped.", Nothing)
            Else
                Dim newRes = seRs.Deserialize(Of EchelonResponseSet)(typeTag, errLog, ezSS)
                ' Created on the first matching echelon node, with capacity for every echelon node
                ' found.
                If _echelonSols Is Nothing Then _echelonSols = New Common.Databinding.UIDDictionary(Of Echelon, EchelonResponseSet)(recEchSols.Count)
                _echelonSols.Add(ezSS, newRes.First)
            End If
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' A new solution takes its shared configuration from the system of systems rather than
    ''' building one itself.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems)
        Me.SystemOfSystems = sos
        _sharedUpgs = Me.SystemOfSystems.GetSharedConfigForNewSolution()
    End Sub

    ''' <summary>
    ''' The shared configuration must have been built for this exact system of systems; the test
    ''' compares references and throws ApplicationError on a mismatch.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems, sharedUpgrades As SharedUpgradeConfiguration)
        If sos IsNot sharedUpgrades.SystemOfSystems Then Throw New ApplicationError("Shared Upgrade Configuration received that was not built for the system of systems received.")
        Me.SystemOfSystems = sos
        _sharedUpgs = sharedUpgrades
    End Sub

    ''' <summary>
    ''' The base data is copied first. The shared configuration is cloned through the system of
    ''' systems, and each model and echelon child is cloned with the same copyUID flag and stored
    ''' under its own Model or Echelon key.
    ''' </summary>
    Public Sub New(copy As SOSUpgradeConfiguration, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        Me.SystemOfSystems = copy.SystemOfSystems

        ' CloneSharedConfig on the system of systems decides how the source's shared configuration
        ' is carried over into this copy.
        _sharedUpgs = Me.SystemOfSystems.CloneSharedConfig(copy._sharedUpgs, copyUID)

        'Clone any model-specific upgrade configs
        If copy._modelSols IsNot Nothing Then
            _modelSols = New Common.Databinding.UIDDictionary(Of Model, ModelUpgradeConfiguration)(copy._modelSols.Count)
            For Each modUpg In copy._modelSols.Values
                _modelSols.Add(modUpg.Model, DirectCast(modUpg.Clone(copyUID), ModelUpgradeConfiguration))
            Next
        End If

        'Clone any echelon-specific upgrade configs too
        If copy._echelonSols IsNot Nothing Then
            _echelonSols = New Common.Databinding.UIDDictionary(Of Echelon, EchelonResponseSet)(copy._echelonSols.Count)
            For Each eRS In copy._echelonSols.Values
                _echelonSols.Add(eRS.Echelon, DirectCast(eRS.Clone(copyUID), EchelonResponseSet))
            Next
        End If
    End Sub

    Private Function gk(id As Guid) As Guid
        Return SystemOfSystems.ResolveID(id)
    End Function


    '***************************************************************************************************
    '***************************************************************************************************
    '*** Begin Variables -- Private
    '***************************************************************************************************
    '***************************************************************************************************

    Private Shared ReadOnly EMPTY_MOD_UPGS As New Common.Databinding.UIDDictionary(Of Model, ModelUpgradeConfiguration)
    ''' <summary>
    ''' These shared empty collections are what the read-only accessors return when no child exists,
    ''' so one instance serves every solution.
    ''' </summary>
    Private Shared ReadOnly EMPTY_ECH_UPGS As New Common.Databinding.UIDDictionary(Of Echelon, EchelonResponseSet)
    Private Shared ReadOnly EMPTY_MODS As New Common.Collections.List(Of Model)
    Private Shared ReadOnly EMPTY_ECHS As New Common.Collections.List(Of Echelon)


    'Dictionary allowing solution selection/modification at the level of individual models
    Private _modelSols As Common.Collections.Dictionary(Of Model, ModelUpgradeConfiguration)

    'Dictionary allowing solution selection/modification at the level of individual echelons
    Private _echelonSols As Common.Collections.Dictionary(Of Echelon, EchelonResponseSet)

    'holds technology upgrades/improvements
    Private _sharedUpgs As SharedUpgradeConfiguration
    '***************************************************************************************************
    '***************************************************************************************************
    '*** End Variables -- Private
    '***************************************************************************************************
    '***************************************************************************************************
End Class
