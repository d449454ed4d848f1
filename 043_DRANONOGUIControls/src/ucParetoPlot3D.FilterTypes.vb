' Nested helper types for the 3D Pareto plot: a display wrapper for response function groups, two
' duplicate-removing solution filters and a preset feasibility color filter. Both duplicate
' filters take every configuration from every solver run when they are constructed. They wrap each
' configuration with one shared comparer and keep a single configuration per equivalence class,
' the one with the highest transformed "Overall Fitness". After that, their Filter indexer answers
' by membership in the kept set. DuplicateFilter compares only the technology each option holds in
' the last timeframe range, while DuplicateFilterAll compares the sequence of suboption changes
' across all ranges.
Imports System.Collections.Generic
Imports DRANONO.Graphing
Imports DRANONO.Parallel
Imports DRANONO
Imports DRANONO.GUI.Logging
Imports System.Drawing
Imports DRANONO.UI
Imports DRANONO.Undoing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports C1.Win.C1Chart.Extended
Imports System.Linq
Imports DRANONO.UnitConversion
Imports DRANONO.Collections
Imports Common.Util
Imports Common.Databinding


Partial Public Class ucParetoPlot3D
  Inherits ucViewManaged

#Region " Data Structures "

  ''' <summary>
  ''' Wraps a response function group for display in a list. Equality is reference identity of the
  ''' wrapped group, so two wrappers around the same group match. A wrapper around Nothing displays
  ''' as "&lt;None&gt;".
  ''' </summary>
  Private Class RFGroupComboWrap
    Private _rfGroup As ResponseFunctionGroup
    Public ReadOnly Property ResponseFunctionGroup() As ResponseFunctionGroup
      Get
        Return _rfGroup
      End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      Dim rfgw As RFGroupComboWrap = TryCast(obj, RFGroupComboWrap)

      If rfgw Is Nothing Then Return False Else Return rfgw._rfGroup Is Me._rfGroup
    End Function

    Public Overrides Function ToString() As String
      If _rfGroup Is Nothing Then Return "<None>" Else Return _rfGroup.StringID
    End Function

    Public Sub New(ByVal rfGp As ResponseFunctionGroup)
      _rfGroup = rfGp
    End Sub
  End Class

  ''' <summary>
  ''' Hides every configuration that duplicates a fitter one. Duplicates are judged only by the
  ''' technology each option ends on in the last timeframe range, so two solutions reaching the same
  ''' end state by different upgrade paths collapse into one.
  ''' </summary>
  Private Class DuplicateFilter
    Inherits ResultViewManager.BasicSolutionFilter
    ''' <summary>
    ''' Dictionary key that pairs a solution with the shared Hasher, so the Hasher's equality and
    ''' hash drive an ordinary dictionary lookup.
    ''' </summary>
    Private Class SolWrap
      Implements IEquatable(Of SolWrap)

      Public Sol As ResultViewManager.SolutionInfo
      Public HashFunc As Hasher
      ''' <summary>
      ''' First records whether Second already holds a computed hash. The constructor clears it.
      ''' </summary>
      Public HashVal As Pair(Of Boolean, Integer)

      Public Overrides Function GetHashCode() As Integer
        ' The hash is computed on first request and then reused, so changes made to the wrapped
        ' solution afterwards are not reflected.
        If HashVal.First = False Then ComputeHashValue()
        Return HashVal.Second
      End Function

      Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim asSolWrap As SolWrap = TryCast(obj, SolWrap)
        If asSolWrap Is Nothing Then Return False
        Return Equals(asSolWrap)
      End Function

      Public Overloads Function Equals(ByVal other As SolWrap) As Boolean Implements IEquatable(Of SolWrap).Equals
        ' The other wrapper's solution is passed as x, so the comparison walks that solution's
        ' options and models and looks for counterparts in this one.
        Return HashFunc.Equals(other.Sol, Sol)
      End Function

      Private Sub ComputeHashValue()
        HashVal.First = True
        HashVal.Second = HashFunc.GetHashCode(Sol)
      End Sub

      Public Sub New(ByVal solution As ResultViewManager.SolutionInfo, ByVal h As Hasher)
        Sol = solution
        HashFunc = h
        HashVal.First = False
        HashVal.Second = 0
      End Sub
    End Class

    ''' <summary>
    ''' Compares solutions that may come from different solver runs. Options and models are matched
    ''' by NonGUIDEquals rather than identity, and each match is cached per searched object and run
    ''' so repeated comparisons skip the linear scans.
    ''' </summary>
    Private Class Hasher
      Implements IEqualityComparer(Of ResultViewManager.SolutionInfo)
      ''' <summary>
      ''' Outer key is the option being searched for, inner key is the run, and the value is the
      ''' matching option found in that run.
      ''' </summary>
      Private _optionCache As UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))
      Private _modCache As UIDDictionary(Of Model, Common.Collections.Dictionary(Of SolverRunInfo, Model))

      Public Sub New()
        _optionCache = New UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))(10)
        _modCache = New UIDDictionary(Of Model, Common.Collections.Dictionary(Of SolverRunInfo, Model))(10)
      End Sub
      Public Function Equals(ByVal x As ResultViewManager.SolutionInfo, ByVal y As ResultViewManager.SolutionInfo) As Boolean Implements IEqualityComparer(Of ResultViewManager.SolutionInfo).Equals

        Dim sos = x.Solution.SystemOfSystems
        ' Only the technology in force at x's final timeframe range is compared; earlier ranges
        ' are ignored.
        Dim lastDR = sos.EnumerateTimeframeRanges.Last()
        For Each baseOption In x.Solution.GetAllBaseOptions()
          Dim xMap = x.Solution.GetBaseUpgradeMap(baseOption)
          ' A base option of x with no counterpart in y's run makes the two solutions unequal.
          Dim yOption = FindOption(baseOption, y.RunInfo, y.Solution)
          If yOption Is Nothing Then Return False
          Dim yMap = y.Solution.GetBaseUpgradeMap(yOption)
          Dim xt As TechnologySuboption = xMap(lastDR)
          Dim yt As TechnologySuboption = yMap(lastDR)
          If xt.IsSameTechnology(yt) = False Then Return False
        Next

        ' Same end-state check for options local to each model, using that model's own last range.
        ' A model with no counterpart in y's run, or with no upgrade config in y, makes them
        ' unequal.
        For Each udConfig In x.Solution.ModelUpgradeConfigs.Values
          Dim mod1 = udConfig.Model
          Dim mod2 = FindModel(mod1, y.RunInfo)
          Dim modLastDR = mod1.EnumerateTimeframeRanges.Last()
          If mod2 Is Nothing Then Return False
          Dim ydConfig = y.Solution.ModelUpgradeConfig(mod2)
          If ydConfig Is Nothing Then Return False
          For Each baseOption In udConfig.GetAllBaseOptions
            Dim xMap = udConfig.GetBaseUpgradeMap(baseOption)
            Dim yOption = FindOption(baseOption, y.RunInfo, ydConfig)
            If yOption Is Nothing Then Return False
            Dim yMap = ydConfig.GetBaseUpgradeMap(yOption)
            Dim xtt As TechnologySuboption = xMap(modLastDR)
            Dim ytt As TechnologySuboption = yMap(modLastDR)
            If xtt.IsSameTechnology(ytt) = False Then Return False
          Next
        Next

        ' Only x's options and models are walked, so options or models present only in y do not
        ' affect the result.
        Return True
      End Function

      ''' <summary>
      ''' Folds the StringID of the last-range suboption for each selected system option that has a
      ''' map, then for each selected local option of each selected model that has a config. Using
      ''' StringIDs rather than object identity lets equivalent solutions from different runs
      ''' produce the same hash.
      ''' </summary>
      Public Function GetHashCode(ByVal obj As ResultViewManager.SolutionInfo) As Integer Implements IEqualityComparer(Of ResultViewManager.SolutionInfo).GetHashCode

        Dim h As Integer = 0
        Dim sos = obj.Solution.SystemOfSystems
        ' The last range is taken by index; with 4 intervals this is element 3.
        Dim lastDR = sos.EnumerateTimeframeRanges()(sos.NumTimeIntervals - 1)

        For Each op In sos.TechnologyOptions
          If Not op.IsSelected Then Continue For
          Dim omap = obj.Solution.GetBaseUpgradeMap(op)
          If omap Is Nothing Then Continue For
          Dim ts = omap(lastDR)
          h = Common.Util.UtilFuncs.HashCombine(Of Integer, String)(h, ts.StringID())
        Next

        For Each m In sos.Models
          If Not m.IsSelected Then Continue For
          Dim umc = obj.Solution.ModelUpgradeConfig(m)
          If umc Is Nothing Then Continue For
          ' Reassigned per model so local options are read at that model's own final range.
          lastDR = m.EnumerateTimeframeRanges.Last()
          For Each mop In m.LocalTechnologyOptions
            If Not mop.IsSelected Then Continue For
            Dim omap = umc.GetBaseUpgradeMap(mop)
            If omap Is Nothing Then Continue For
            Dim ts = omap(lastDR)
            h = Common.Util.UtilFuncs.HashCombine(Of Integer, String)(h, ts.StringID())
          Next
        Next

        Return h
      End Function

      ''' <summary>
      ''' Returns the model in the run's system that NonGUIDEquals searchMod, or Nothing. Only hits
      ''' are cached, so a miss rescans the run's models on every call.
      ''' </summary>
      Protected Function FindModel(ByVal searchMod As Model, ByVal sri As SolverRunInfo) As Model
        Dim sriCache As Common.Collections.Dictionary(Of SolverRunInfo, Model) = Nothing
        If _modCache.TryGetValue(searchMod, sriCache) = False Then
          sriCache = New UIDDictionary(Of SolverRunInfo, Model)(10)
          _modCache.Add(searchMod, sriCache)
        End If
        Dim foundMod As Model = Nothing
        If sriCache.TryGetValue(sri, foundMod) Then Return foundMod

        For Each modd In sri.SystemOfSystems.Models
          If modd.NonGUIDEquals(searchMod) Then
            sriCache.Add(sri, modd)
            Return modd
          End If
        Next

        Return Nothing
      End Function

      ''' <summary>
      ''' Searches the system-level options first, then each model configuration in turn, and
      ''' returns the first match.
      ''' </summary>
      Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal upgConfig As SOSUpgradeConfiguration) As TechnologyOption
        Dim foundOpt As TechnologyOption = FindOption(searchOpt, sri, DirectCast(upgConfig, IUpgradeMapProvider))
        If foundOpt IsNot Nothing Then Return foundOpt

        For Each modCfg As ModelUpgradeConfiguration In upgConfig.ModelUpgradeConfigs.Values
          foundOpt = FindOption(searchOpt, sri, DirectCast(modCfg, IUpgradeMapProvider))
          If foundOpt IsNot Nothing Then Return foundOpt
        Next

        Return Nothing
      End Function

      ''' <summary>
      ''' An option matches only when both it and its owner are NonGUIDEquals to the search option.
      ''' The cache is keyed by option and run, not by provider, so a match found once for a run is
      ''' returned later without scanning ump. Misses are not cached.
      ''' </summary>
      Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal ump As IUpgradeMapProvider) As TechnologyOption
        If ump Is Nothing Then Return Nothing
        Dim sriCache As Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
        If _optionCache.TryGetValue(searchOpt, sriCache) = False Then
          sriCache = New UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
          _optionCache.Add(searchOpt, sriCache)
        End If
        Dim foundOpt As TechnologyOption = Nothing
        If sriCache.TryGetValue(sri, foundOpt) Then Return foundOpt
        For Each opt In ump.GetAllBaseOptions()
          If opt.NonGUIDEquals(searchOpt) AndAlso opt.Owner.NonGUIDEquals(searchOpt.Owner) Then
            sriCache.Add(sri, opt)
            Return opt
          End If
        Next

        Return Nothing

      End Function
    End Class

    ''' <summary>
    ''' Configurations kept after duplicate removal; it is filled only by the constructor.
    ''' </summary>
    Private _visible As Common.Collections.HashSet(Of SOSUpgradeConfiguration)
    <System.Runtime.CompilerServices.IndexerName("Filter")> _
    Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
      Get
        ' Any configuration not passed to the constructor, or not the best of its class, reads as
        ' False.
        Return _visible.Contains(config)
      End Get
    End Property

    ''' <summary>
    ''' totalCount only sizes the set and dictionary so they don't need to grow while every
    ''' configuration is added.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal allPts As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)))
      MyBase.New(name, "")
      Dim totalCount As Integer = 0
      For Each v In allPts.Values
        totalCount += v.Count
      Next
      _visible = New UIDHashSet(Of SOSUpgradeConfiguration)(totalCount)
      Dim bestConfigs As New Common.Collections.Dictionary(Of SolWrap, SolWrap)(totalCount)
      ' One Hasher is shared by every wrapper, so its lookup caches persist across all comparisons
      ' in this pass.
      Dim comparer As New Hasher()
      For Each kvp In allPts
        For Each config In kvp.Value
          Dim newSol As New ResultViewManager.SolutionInfo(config, kvp.Key, 0)
          Dim newSolWrap As New SolWrap(newSol, comparer)
          Dim currBest As SolWrap = Nothing
          ' The lookup hashes newSolWrap and then calls Equals against stored keys with the same
          ' hash.
          bestConfigs.TryGetValue(newSolWrap, currBest)
          If currBest IsNot Nothing Then
            Dim newResp = newSol.Solution.TransformedResponse("Overall Fitness")
            Dim oldResp = currBest.Sol.Solution.TransformedResponse("Overall Fitness")
            ' A strictly greater fitness is needed to replace the stored one, so ties keep the
            ' first seen. For example, fitnesses 0.4, 0.7, 0.7 in that order leave only the second
            ' configuration.
            If newResp > oldResp Then
              ' Remove then Add makes both the key and the value the new wrapper, so later lookups
              ' compare against the current best.
              bestConfigs.Remove(currBest)
              bestConfigs.Add(newSolWrap, newSolWrap)
            End If
          Else
            bestConfigs.Add(newSolWrap, newSolWrap)
          End If
        Next
      Next

      ' Each surviving wrapper contributes exactly one visible configuration.
      For Each bestWrap In bestConfigs.Values
        _visible.Add(bestWrap.Sol.Solution)
      Next
    End Sub
  End Class

  Partial Private Class DuplicateFilterAll
    Inherits ResultViewManager.BasicSolutionFilter
    ''' <summary>
    ''' Same lazily hashed key wrapper as in DuplicateFilter, bound to this class's Hasher.
    ''' </summary>
    Private Class SolWrap
      Implements IEquatable(Of SolWrap)

      Public Sol As ResultViewManager.SolutionInfo
      Public HashFunc As Hasher
      Public HashVal As Pair(Of Boolean, Integer)

      Public Overrides Function GetHashCode() As Integer
        If HashVal.First = False Then ComputeHashValue()
        Return HashVal.Second
      End Function

      Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim asSolWrap As SolWrap = TryCast(obj, SolWrap)
        If asSolWrap Is Nothing Then Return False
        Return Equals(asSolWrap)
      End Function

      Public Overloads Function Equals(ByVal other As SolWrap) As Boolean Implements IEquatable(Of SolWrap).Equals
        Return HashFunc.Equals(other.Sol, Sol)
      End Function

      Private Sub ComputeHashValue()
        HashVal.First = True
        HashVal.Second = HashFunc.GetHashCode(Sol)
      End Sub

      Public Sub New(ByVal solution As ResultViewManager.SolutionInfo, ByVal h As Hasher)
        Sol = solution
        HashFunc = h
        HashVal.First = False
        HashVal.Second = 0
      End Sub
    End Class

    Partial Private Class Hasher
      Implements IEqualityComparer(Of ResultViewManager.SolutionInfo)
      ''' <summary>
      ''' These caches play the same role as in DuplicateFilter's Hasher: search object, then run,
      ''' then the match found.
      ''' </summary>
      Private _optionCache As Common.Collections.Dictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))
      Private _varCache As Common.Collections.Dictionary(Of TechnologyVariable, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyVariable))
      Private _modCache As Common.Collections.Dictionary(Of Model, Common.Collections.Dictionary(Of SolverRunInfo, Model))

      Public Sub New()
        _optionCache = New Common.Collections.Dictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))(10)
        _varCache = New Common.Collections.Dictionary(Of TechnologyVariable, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyVariable))(10)
        _modCache = New Common.Collections.Dictionary(Of Model, Common.Collections.Dictionary(Of SolverRunInfo, Model))(10)
      End Sub
      ''' <summary>
      ''' Compares whole upgrade histories rather than end states. For each option, the GUID of the
      ''' suboption is folded into a running hash only when it differs from the previous range's
      ''' GUID. Runs of the same suboption therefore count once, and only the order of changes
      ''' matters, not when they happen.
      ''' </summary>
      Public Function Equals(ByVal x As ResultViewManager.SolutionInfo,
                             ByVal y As ResultViewManager.SolutionInfo) As Boolean Implements IEqualityComparer(Of ResultViewManager.SolutionInfo).Equals

        Dim xHash As Integer = 0
        Dim yHash As Integer = 0

        Dim xPreviousTech As System.Guid = System.Guid.Empty
        Dim yPreviousTech As System.Guid = System.Guid.Empty

        ' Ranges come from x's system and are used to index both x's and y's maps.
        Dim sos = x.Solution.SystemOfSystems
        For Each baseOption In x.Solution.GetAllBaseOptions()
          Dim xMap = x.Solution.GetBaseUpgradeMap(baseOption)
          Dim yOption = FindOption(baseOption, y.RunInfo, y.Solution)
          If yOption Is Nothing Then Return False
          Dim yMap = y.Solution.GetBaseUpgradeMap(yOption)

          ' The trackers are reset for each option, so the first range of every option always
          ' contributes to its hash.
          xPreviousTech = System.Guid.Empty
          yPreviousTech = System.Guid.Empty
          ' With suboptions A, A, B over three ranges, A then B is folded in; A, B, B folds the
          ' same two values, so the two solutions compare equal.
          For Each dr In sos.EnumerateTimeframeRanges
            Dim xTechSubOpt As TechnologySuboption = xMap(dr)
            Dim yTechSubOpt As TechnologySuboption = yMap(dr)

            If xTechSubOpt.GUID <> xPreviousTech Then
              xHash = Common.Util.UtilFuncs.HashCombine(Of Integer, System.Guid)(xHash, xTechSubOpt.GUID())
              xPreviousTech = xTechSubOpt.GUID
            End If
            If yTechSubOpt.GUID <> yPreviousTech Then
              yHash = Common.Util.UtilFuncs.HashCombine(Of Integer, System.Guid)(yHash, yTechSubOpt.GUID())
              yPreviousTech = yTechSubOpt.GUID
            End If

          Next
        Next

        For Each udConfig In x.Solution.ModelUpgradeConfigs.Values
          Dim mod1 = udConfig.Model
          Dim mod2 = FindModel(mod1, y.RunInfo)
          If mod2 Is Nothing Then Return False
          Dim ydConfig = y.Solution.ModelUpgradeConfig(mod2)
          If ydConfig Is Nothing Then Return False
          For Each baseOption In udConfig.GetAllBaseOptions
            Dim xMap = udConfig.GetBaseUpgradeMap(baseOption)
            ' The cast selects the provider overload, so only ydConfig's own options are scanned.
            Dim yOption = FindOption(baseOption, y.RunInfo, DirectCast(ydConfig, IUpgradeMapProvider))
            If yOption Is Nothing Then Return False
            Dim yMap = ydConfig.GetBaseUpgradeMap(yOption)

            xPreviousTech = System.Guid.Empty
            yPreviousTech = System.Guid.Empty
            ' Local options follow their model's own timeframe ranges.
            For Each dr In mod1.EnumerateTimeframeRanges
              Dim xt As TechnologySuboption = xMap(dr)
              Dim yt As TechnologySuboption = yMap(dr)
              If xt.GUID <> xPreviousTech Then
                xHash = Common.Util.UtilFuncs.HashCombine(Of Integer, System.Guid)(xHash, xt.GUID())
                xPreviousTech = xt.GUID
              End If
              If yt.GUID <> yPreviousTech Then
                yHash = Common.Util.UtilFuncs.HashCombine(Of Integer, System.Guid)(yHash, yt.GUID())
                yPreviousTech = yt.GUID
              End If
            Next
          Next
        Next

        ' Equality is decided by whether the two folded values match. Because options and models
        ' are folded in sequence, order affects the result.
        Return (xHash = yHash)
      End Function
    End Class

    Private _visible As Common.Collections.HashSet(Of SOSUpgradeConfiguration)
    <System.Runtime.CompilerServices.IndexerName("Filter")> _
    Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
      Get
        Return _visible.Contains(config)
      End Get
    End Property

    ''' <summary>
    ''' Uses the same selection as DuplicateFilter: the first configuration of a class is stored,
    ''' and a later one replaces it only with strictly higher "Overall Fitness".
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal allPts As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)))
      MyBase.New(name, "")
      Dim totalCount As Integer = 0
      For Each v In allPts.Values
        totalCount += v.Count
      Next
      _visible = New UIDHashSet(Of SOSUpgradeConfiguration)(totalCount)
      Dim bestConfigs As New Common.Collections.Dictionary(Of SolWrap, SolWrap)(totalCount)
      Dim comparer As New Hasher()
      For Each kvp In allPts
        For Each config In kvp.Value
          Dim newSol As New ResultViewManager.SolutionInfo(config, kvp.Key, 0)
          Dim newSolWrap As New SolWrap(newSol, comparer)
          Dim currBest As SolWrap = Nothing
          bestConfigs.TryGetValue(newSolWrap, currBest)
          If currBest IsNot Nothing Then
            Dim newResp = newSol.Solution.TransformedResponse("Overall Fitness")
            Dim oldResp = currBest.Sol.Solution.TransformedResponse("Overall Fitness")
            If newResp > oldResp Then
              bestConfigs.Remove(currBest)
              bestConfigs.Add(newSolWrap, newSolWrap)
            End If
          Else
            bestConfigs.Add(newSolWrap, newSolWrap)
          End If
        Next
      Next

      For Each bestWrap In bestConfigs.Values
        _visible.Add(bestWrap.Sol.Solution)
      Next

    End Sub
  End Class

  ''' <summary>
  ''' Feasibility color filter preset with the given name and a fixed description, and bound to one
  ''' system of systems at construction.
  ''' </summary>
  Private Class FeasibilityColorFilter
    Inherits ResultViewManager.FeasibilityColorFilter
    Public Sub New(ByVal name As String, ByVal sos As SystemOfSystems)
      MyBase.New(name, Nothing, False, True, "Applies the color green to any solution without relevant limit violations and red to any others.")
      ' The base constructor receives Nothing for its second argument, so the system is supplied
      ' here afterwards through ResetSOS.
      ResetSOS(sos)
    End Sub

  End Class

#End Region

End Class
