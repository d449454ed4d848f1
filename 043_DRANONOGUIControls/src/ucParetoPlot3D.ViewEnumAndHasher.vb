Imports DRANONO
Imports Common.Util.UtilFuncs
Imports Common
Imports DRANONO.GUI
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Chart3D
Imports Common.GUI
Imports Common.GUI.Chart3D
Imports Common.GUI.Chart3D.Adornments
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Microsoft.Win32

Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged

#Region "Data, Types, and Enums"

    Public Enum ViewEnum
        NorthEast
        SouthEast
        NorthWest
        SouthWest
        Top
        Bottom
        Front
        Back
        Left
        Right
        Custom
    End Enum

#End Region

#Region " Code "
    Partial Private Class DuplicateFilterAll
        Inherits ResultViewManager.BasicSolutionFilter

        Partial Private Class Hasher
            Implements IEqualityComparer(Of ResultViewManager.SolutionInfo)

            ''' <summary>
            ''' Two solutions hash alike when the same selected technologies take the same
            ''' suboptions in the same sequence of timeframes. SOS-level options are hashed
            ''' first, then each selected module's local options. The result depends on
            ''' enumeration order because HashCombine is order-sensitive.
            ''' </summary>
            Public Function GetHashCode(ByVal obj As ResultViewManager.SolutionInfo) As Integer Implements IEqualityComparer(Of ResultViewManager.SolutionInfo).GetHashCode
                Dim hash As Integer = 0

                Dim sos As SystemOfSystems = obj.Solution.SystemOfSystems

                Dim last As Guid
                Dim map As IReadOnlyDateRangeMap(Of TechnologySuboption)
                'exclude the base option (option zero)
                For Each topt As SOSTechnologyOption In sos.TechnologyOptions
                    'Don't consider unselected technologies for the association part of the hash.
                    If Not topt.IsSelected Then Continue For

                    map = obj.Solution.GetBaseUpgradeMap(topt)
                    ' Options without a base upgrade map add nothing to the hash.
                    If map Is Nothing Then Continue For

                    ' Reset per option so that a run of one suboption is counted again in the
                    ' next option. Consecutive repeats collapse into one. For example,
                    ' timeframes taking X, X, Y, X combine X, Y, X (three calls), not four.
                    last = Guid.Empty
                    For Each dr As DateRange In sos.EnumerateTimeframeRanges
                        Dim subopt As TechnologySuboption = map(dr)
                        If subopt.GUID <> last Then
                            hash = HashCombine(hash, subopt.GUID)
                            last = subopt.GUID
                        End If
                    Next
                Next
                ' Module options follow the same rules but walk the module's own timeframe
                ' ranges instead of the system's.
                For Each mod_ As Model In sos.Models
                    'Don't consider unselected modules for the association part of the hash.
                    If Not mod_.IsSelected Then Continue For

                    Dim mup As ModelUpgradeConfiguration = obj.Solution.ModelUpgradeConfig(mod_)
                    ' A module without an upgrade configuration contributes nothing, even when
                    ' it is selected.
                    If mup Is Nothing Then Continue For
                    For Each topt As ModelTechnologyOption In mod_.LocalTechnologyOptions
                        'Don't consider unselected technologies for the association part of the hash.
                        If Not topt.IsSelected Then Continue For

                        map = mup.GetBaseUpgradeMap(topt)
                        If map Is Nothing Then Continue For

                        last = Guid.Empty
                        For Each dr As DateRange In mod_.EnumerateTimeframeRanges
                            Dim subopt As TechnologySuboption = map(dr)
                            If subopt.GUID <> last Then
                                hash = HashCombine(hash, subopt.GUID)
                                last = subopt.GUID
                            End If
                        Next
                    Next
                Next

                Return hash
            End Function

            ''' <summary>
            ''' Matches by NonGUIDEquals, so a model from another run is found although its GUID
            ''' differs. The first match in enumeration order wins.
            ''' </summary>
            Protected Function FindModel(ByVal searchMod As Model, ByVal sri As SolverRunInfo) As Model
                Dim modCache As Common.Collections.Dictionary(Of SolverRunInfo, Model) = Nothing
                ' The inner per-run cache is created on first search for this model, with
                ' capacity 10.
                If Not _modCache.TryGetValue(searchMod, modCache) Then
                    modCache = New Common.Databinding.UIDDictionary(Of SolverRunInfo, Model)(10)
                    _modCache.Add(searchMod, modCache)
                End If

                Dim res As Model = Nothing
                If modCache.TryGetValue(sri, res) Then
                    Return res
                Else
                    'Model hasn't yet been found... look for it
                    For Each mod_ As Model In sri.SystemOfSystems.Models
                        If mod_.NonGUIDEquals(searchMod) Then
                            'found it... add it to the cache and return it
                            modCache.Add(sri, mod_)
                            Return mod_
                        End If
                    Next

                    ' Misses are not cached, so searching again for an absent model rescans
                    ' every model.
                    Return Nothing
                End If
            End Function

            ''' <summary>
            ''' Finds the effective option in the given upgrade configuration whose base option is the
            ''' same as the given option.
            ''' </summary>
            ''' <param name="searchOpt">The option for which to scan.  The option is expected to be a base option.</param>
            ''' <remarks></remarks>
            Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal upgConfig As SOSUpgradeConfiguration) As TechnologyOption
                'first look in the SOS map
                Dim res As TechnologyOption = FindOption(searchOpt, sri, DirectCast(upgConfig, IUpgradeMapProvider))
                ' The SOS-level map takes precedence. Module configurations are searched only
                ' after it, and the first one with a match wins.
                If res IsNot Nothing Then Return res
                'When not found in the SOS map, look in the module maps
                For Each mod_ As ModelUpgradeConfiguration In upgConfig.ModelUpgradeConfigs.Values
                    res = FindOption(searchOpt, sri, mod_)
                    If res IsNot Nothing Then Return res
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Finds the effective option in the given upgrade configuration whose base option is the
            ''' same as the given option.
            ''' </summary>
            ''' <param name="searchOpt">The option for which to scan.  The option is expected to be a base option.</param>
            ''' <remarks></remarks>
            Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal ump As IUpgradeMapProvider) As TechnologyOption
                ' Returns before touching the cache, so a missing provider leaves no cache
                ' entry behind.
                If ump Is Nothing Then Return Nothing

                Dim optCache As Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
                If Not _optionCache.TryGetValue(searchOpt, optCache) Then
                    optCache = New Common.Databinding.UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
                    _optionCache.Add(searchOpt, optCache)
                End If

                Dim res As TechnologyOption = Nothing
                If optCache.TryGetValue(sri, res) Then
                    Return res
                Else
                    'Option hasn't yet been found... look for it
                    For Each opt As TechnologyOption In ump.GetAllBaseOptions
                        ' Both the option and its owner must match. An equal option under a
                        ' different owner is not returned.
                        If opt.NonGUIDEquals(searchOpt) AndAlso opt.Owner.NonGUIDEquals(searchOpt.Owner) Then
                            'found it... add it to the cache and return it
                            optCache.Add(sri, opt)
                            Return opt
                        End If
                    Next

                    Return Nothing
                End If
            End Function

            ''' <summary>
            ''' Finds the effective variable in the given upgrade configuration whose base variable is the
            ''' same as the given variable.
            ''' </summary>
            ''' <param name="searchOpt">The variable for which to scan.  The variable is expected to be a base variable.</param>
            ''' <remarks></remarks>
            Private Function FindVariable(ByVal searchOpt As TechnologyVariable, ByVal sri As SolverRunInfo, ByVal upgConfig As SOSUpgradeConfiguration) As TechnologyVariable
                'first look in the SOS map
                Dim res As TechnologyVariable = FindVariable(searchOpt, sri, DirectCast(upgConfig, IUpgradeMapProvider))
                If res IsNot Nothing Then Return res
                'When not found in the SOS map, look in the module maps
                For Each mod_ As ModelUpgradeConfiguration In upgConfig.ModelUpgradeConfigs.Values
                    res = FindVariable(searchOpt, sri, mod_)
                    If res IsNot Nothing Then Return res
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Finds the effective variable in the given upgrade configuration whose base variable is the
            ''' same as the given variable.
            ''' </summary>
            ''' <param name="searchOpt">The variable for which to scan.  The variable is expected to be a base variable.</param>
            ''' <remarks></remarks>
            Private Function FindVariable(ByVal searchOpt As TechnologyVariable, ByVal sri As SolverRunInfo, ByVal ump As IUpgradeMapProvider) As TechnologyVariable
                If ump Is Nothing Then Return Nothing

                Dim optCache As Common.Collections.Dictionary(Of SolverRunInfo, TechnologyVariable) = Nothing
                If Not _varCache.TryGetValue(searchOpt, optCache) Then
                    optCache = New Common.Databinding.UIDDictionary(Of SolverRunInfo, TechnologyVariable)(10)
                    _varCache.Add(searchOpt, optCache)
                End If

                Return Nothing
            End Function
        End Class
    End Class

#End Region

End Class
