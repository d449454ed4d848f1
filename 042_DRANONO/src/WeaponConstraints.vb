' Defines event arguments that tag metric value changes with a region of concern and an option,
' and a family of weakest-condition constraints that score an upgrade configuration per asset and
' venue. WCConstraint chains its steps in a fixed order: gather the options present in a date
' range, build venue maps, apply the baseline step, take maxima, then apply two thresholded
' squares giving a focused and a broader score. Evaluated series live in a cache shared by all
' instances, keyed by configuration and guarded by one reader-writer lock. WCFocusedConstraint and
' WCBroaderConstraint differ only in which series of the cached pair their Evaluate reports.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel
Imports System.Threading


#Region "Event args classes"

''' <summary>
''' Passed before a metric value for a region of concern and option changes; it carries the current
''' and proposed values and can start out canceled through initCanceled.
''' </summary>
Public Class ChangingROCMetricDataEventArgs
    Inherits Common.Events.ModifyingValueEventArgs(Of Double)

#Region "Properties"
    Public ReadOnly Property ROC As RegionOfConcern
    Public ReadOnly Property [Option] As IIsPresentInSolution

#End Region 'Properties

#Region "Constructors"

    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal currVal As Double, ByVal newVal As Double, Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
        MyBase.New(currVal, newVal, context, initCanceled)
        _ROC = roc
        _Option = o
    End Sub
    ''' <summary>
    ''' The overload taking a Log hands it to the base arguments with the values; region and option
    ''' are stored the same way in every constructor.
    ''' </summary>
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal l As Log, ByVal currVal As Double, ByVal newVal As Double, Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
        MyBase.New(l, currVal, newVal, context, initCanceled)
        _ROC = roc
        _Option = o
    End Sub
    ''' <summary>
    ''' Copies the region and option from the source along with the base value data.
    ''' </summary>
    Public Sub New(ByVal copy As ChangingROCMetricDataEventArgs)
        MyBase.New(copy)
        _ROC = copy.ROC
        _Option = copy.Option
    End Sub

#End Region 'Constructors

End Class

''' <summary>
''' Passed after a metric value changed; besides the old and new values it holds either an undo
''' description or an undo pack for reversing the change.
''' </summary>
Public Class ChangedROCMetricDataEventArgs
    Inherits Common.Events.ModifiedValueWithUndoEventArgs(Of Double)

#Region "Properties"
    Public ReadOnly Property ROC As RegionOfConcern
    Public ReadOnly Property [Option] As IIsPresentInSolution

#End Region 'Properties

#Region "Constructors"
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal oldVal As Double, ByVal newVal As Double, Optional ByVal undoDesc As String = "")
        MyBase.New(oldVal, newVal, undoDesc)
        _ROC = roc
        _Option = o
    End Sub
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal oldVal As Double, ByVal newVal As Double, ByVal undos As IUndoPack)
        MyBase.New(oldVal, newVal, undos)
        _ROC = roc
        _Option = o
    End Sub

    ''' <summary>
    ''' Old and new values come from modingArgs, while region and option are supplied separately and
    ''' need not match any carried by modingArgs.
    ''' </summary>
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal modingArgs As ModifyingValueEventArgs(Of Double), Optional ByVal undoDesc As String = "")
        MyBase.new(modingArgs, undoDesc)
        _ROC = roc
        _Option = o
    End Sub
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal modingArgs As ModifyingValueEventArgs(Of Double), ByVal undos As IUndoPack)
        MyBase.new(modingArgs, undos)
        _ROC = roc
        _Option = o
    End Sub
    ''' <summary>
    ''' Here region and option are taken from the changing arguments, keeping both events tagged
    ''' alike.
    ''' </summary>
    Public Sub New(ByVal copy As ChangingROCMetricDataEventArgs, ByVal undos As IUndoPack)
        MyBase.New(copy, undos)
        _ROC = copy.ROC
        _Option = copy.Option
    End Sub
    Public Sub New(ByVal copy As ChangedROCMetricDataEventArgs)
        MyBase.New(copy)
        _ROC = copy.ROC
        _Option = copy.Option
    End Sub

#End Region 'Constructors

End Class

''' <summary>
''' Reports a rejected change: the value kept and the value refused, with the same region and option
''' tags as the other two argument classes.
''' </summary>
Public Class ChangeROCMetricValueCanceledEventArgs
    Inherits Common.Events.ModifyValueCanceledEventArgs(Of Double)

#Region "Properties"
    Public ReadOnly Property ROC As RegionOfConcern
    Public ReadOnly Property [Option] As IIsPresentInSolution

#End Region 'Properties

#Region "Constructors"
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal currVal As Double, ByVal rejected As Double, Optional ByVal context As String = "")
        MyBase.New(currVal, rejected, context)
        _ROC = roc
        _Option = o
    End Sub
    Public Sub New(ByVal roc As RegionOfConcern, ByVal o As IIsPresentInSolution, ByVal l As Log, ByVal currVal As Double, ByVal rejected As Double, Optional ByVal context As String = "")
        MyBase.New(l, currVal, rejected, context)
        _ROC = roc
        _Option = o
    End Sub
    ''' <summary>
    ''' Turns canceled changing arguments into this form, reusing their region and option.
    ''' </summary>
    Public Sub New(ByVal canceledArgs As ChangingROCMetricDataEventArgs)
        MyBase.New(canceledArgs)
        _ROC = canceledArgs.ROC
        _Option = canceledArgs.Option
    End Sub
    Public Sub New(ByVal copy As ChangeROCMetricValueCanceledEventArgs)
        MyBase.New(copy)
        _ROC = copy.ROC
        _Option = copy.Option
    End Sub
#End Region 'Constructors


End Class


#End Region 'Event args classes



''' <summary>
''' Holds the shared scoring steps; subclasses supply Evaluate and choose which series of the cached
''' pair to report.
''' </summary>
Public Class WCConstraint
    Inherits SOSConstraint

    Public Const UNITS_FIXED As String = ""

#Region "Constructors"

    Public Sub New(ByVal sos As SystemOfSystems)
        Me.New(sos, String.Empty)
    End Sub
    ''' <summary>
    ''' The prototype supplies name, units, improvement direction and response flags; no evaluation
    ''' mode is passed from it.
    ''' </summary>
    Public Sub New(ByVal proto As SystemOfSystems.ConstraintPrototype, ByVal forSOS As SystemOfSystems)
        MyBase.New(forSOS, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse)
    End Sub
    ''' <summary>
    ''' The defaults describe a constraint to be minimized that reports period and cumulative
    ''' responses but no single value, evaluated internally.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal name As String, Optional ByVal units As String = "",
                   Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                   Optional ByVal usePeriodResps As Boolean = True,
                   Optional ByVal useCumulativeResps As Boolean = True,
                   Optional ByVal useSingleValResps As Boolean = False,
                   Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        MyBase.New(sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    End Sub

    ''' <summary>
    ''' copyUID defaults to True when copying into a given system of systems and to False in the
    ''' overload below.
    ''' </summary>
    Public Sub New(ByVal copy As WCConstraint, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.new(copy, forSOS, copyUID)
    End Sub
    Public Sub New(ByVal copy As WCConstraint, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region 'Constructors
    ''' <summary>
    ''' Guards VAL_CACHE; readers may share it, and the writer lock is needed before the cache may
    ''' change.
    ''' </summary>
    Private Shared VC_LOCK As New ReaderWriterLock
    ''' <summary>
    ''' Shared by every WCConstraint instance, including both subclasses, so one entry per
    ''' configuration holds both series: First is read as the focused series and Second as the
    ''' broader one by GetEvaluatedValues.
    ''' </summary>
    Protected Shared ReadOnly VAL_CACHE As New UIDDictionary(Of SOSUpgradeConfiguration, Pair(Of DateRangeMap(Of Double), DateRangeMap(Of Double)))
    ''' <summary>
    ''' Gives per-asset, per-venue scores for one date range, returned as focused then broader; each
    ''' step consumes the result of the step before it, so the order of the calls cannot change.
    ''' </summary>
    Public Function ComputeIndividualWCValues(ByVal config As SOSUpgradeConfiguration, ByVal dp As DateRange) As (Dictionary(Of Asset, Dictionary(Of Venue, Double)), Dictionary(Of Asset, Dictionary(Of Venue, Double)))

        'find all chosen upgrades OR if this metric is associated with an SOSOption, go find that if it is present
        Dim allSelections As HashSet(Of IIsPresentInSolution) = GatherAllSelections(config, dp)

        'Load all WC matrices for all chosen upgrades/options
        Dim wMaps As Dictionary(Of Asset, Dictionary(Of Venue, Double)) = LoadAllVenueMaps(allSelections)

        'calculate baseline only values & update the venue maps
        wMaps = AccountBaselineValues(wMaps)

        'Compute maximum weakest conditions per venue WC per asset so we can compute the response later
        Dim maxs As Dictionary(Of Asset, Dictionary(Of Venue, Double)) = FindIndividualVenueMaxes(wMaps)

        'apply max function and accumulate the result
        Return ComputeIndividualWCValues(maxs)
    End Function

    Protected Function ComputeResponseValues(Optional ByVal config As SOSUpgradeConfiguration = Nothing) As Pair(Of DateRangeMap(Of Double), DateRangeMap(Of Double))
        Dim tfp As ITimeframeProvider = config.TimeframeProvider
        Dim focused As New DateRangeMap(Of Double)(tfp.NumTimeIntervals, True)
        Dim broader As New DateRangeMap(Of Double)(tfp.NumTimeIntervals, True)

        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same steps as the public per-asset method, but reduces the maps to one maximum
    ''' per venue across assets and then to a single focused and a single broader number.
    ''' </summary>
    Private Function CalculateWCValues(ByVal config As SOSUpgradeConfiguration, ByVal dp As DateRange) As (Double, Double)

        'find all chosen upgrades OR if this metric is associated with an SOSOption, go find that if it is present
        Dim allSelections As HashSet(Of IIsPresentInSolution) = GatherAllSelections(config, dp)

        'Load all WC matrices for all chosen upgrades/options
        Dim wMaps As Dictionary(Of Asset, Dictionary(Of Venue, Double)) = LoadAllVenueMaps(allSelections)

        'calculate baseline only values & update the venue maps
        wMaps = AccountBaselineValues(wMaps)

        'Compute maximum weakest conditions per venue WC per asset so we can compute the response later
        Dim maxs As Dictionary(Of Venue, Double) = FindVenueMaxes(wMaps)

        'apply max function and accumulate the result
        Return ComputeWCValues(maxs)

    End Function

    Private Function AccountBaselineValues(ByVal wMap As Dictionary(Of Asset, Dictionary(Of Venue, Double))) As Dictionary(Of Asset, Dictionary(Of Venue, Double))
        Dim r As New Dictionary(Of Asset, Dictionary(Of Venue, Double))(wMap.Count)
        Return r
    End Function

    Private Function LoadAllVenueMaps(ByVal choices As HashSet(Of IIsPresentInSolution)) As Dictionary(Of Asset, Dictionary(Of Venue, Double))
        Return Nothing
    End Function


    ''' <summary>
    ''' Scores how far each maximum exceeds a threshold, 0.45 for focused and 0.25 for broader,
    ''' squaring the excess; anything at or below the threshold scores 0. Example: a maximum of 0.6
    ''' gives (0.15)^2 = 0.0225 focused and (0.35)^2 = 0.1225 broader, while 0.3 gives 0 and 0.0025.
    ''' With the lower threshold the broader score is never below the focused one for the same
    ''' input.
    ''' </summary>
    Private Function ComputeIndividualWCValues(ByVal maxs As Dictionary(Of Asset, Dictionary(Of Venue, Double))) As (Dictionary(Of Asset, Dictionary(Of Venue, Double)), Dictionary(Of Asset, Dictionary(Of Venue, Double)))
        ' Capacities match the input sizes, and since keys come from existing dictionaries the Add
        ' calls below never meet a duplicate.
        Dim focused As New UIDDictionary(Of Asset, Dictionary(Of Venue, Double))(maxs.Count)
        Dim broader As New UIDDictionary(Of Asset, Dictionary(Of Venue, Double))(maxs.Count)
        For Each kvPair In maxs
            Dim fMap As New UIDDictionary(Of Venue, Double)(kvPair.Value.Count)
            Dim bMap As New UIDDictionary(Of Venue, Double)(kvPair.Value.Count)
            For Each vw In kvPair.Value
                fMap.Add(vw.Key, (Math.Max(vw.Value - 0.45, 0) ^ 2))
                bMap.Add(vw.Key, (Math.Max(vw.Value - 0.25, 0) ^ 2))
            Next
            focused.Add(kvPair.Key, fMap)
            broader.Add(kvPair.Key, bMap)
        Next
        Return (focused, broader)
    End Function

    Private Function ComputeWCValues(ByVal maxs As Dictionary(Of Venue, Double)) As (Double, Double)
        Return (0, 0)
    End Function

    ''' <summary>
    ''' Returns the focused series when focused is True and the broader one otherwise, looking the
    ''' configuration up in the shared cache first.
    ''' </summary>
    Protected Function GetEvaluatedValues(ByVal config As SOSUpgradeConfiguration, ByVal focused As Boolean) As DateRangeMap(Of Double)
        Dim val As Pair(Of DateRangeMap(Of Double), DateRangeMap(Of Double)) = Nothing

        '1. check if we've computed the responses for this SOSUpgradeConfiguration yet
        Dim hasEvalValues As Boolean
        Try
            ' Timeout.Infinite makes the call wait for any writer instead of failing.
            VC_LOCK.AcquireReaderLock(Timeout.Infinite)
            hasEvalValues = VAL_CACHE.TryGetValue(config, val)
            If (Not hasEvalValues) Then
                ' The cookie records the reader state so DowngradeFromWriterLock can restore it
                ' afterwards.
                Dim coo As LockCookie = VC_LOCK.UpgradeToWriterLock(Timeout.Infinite)
                Try
                    'does not exist in cache, calculate it
                    val = ComputeResponseValues(config)
                Finally
                    ' Downgrading in Finally returns to reader state even if the computation
                    ' throws, so the single ReleaseReaderLock below stays balanced.
                    VC_LOCK.DowngradeFromWriterLock(coo)
                End Try
            End If
        Finally
            VC_LOCK.ReleaseReaderLock()
        End Try

        Return If(focused, val.First, val.Second)
    End Function



    ''' <summary>
    ''' Collects what is present in the configuration for one date range: for each SOS-level
    ''' technology option the suboption mapped to forDR, each SOS compound option whose IsPresent
    ''' holds, then the same two kinds for every model configuration. The comparer keeps each
    ''' uniquely identified choice once even if it is reached twice.
    ''' </summary>
    Protected Function GatherAllSelections(ByVal inConfig As SOSUpgradeConfiguration, ByVal forDR As DateRange) As HashSet(Of IIsPresentInSolution)
        ' 24 is only the initial capacity; the set grows as needed.
        Dim choices As New HashSet(Of IIsPresentInSolution)(24, UniquelyIdentifiedComparer(Of IIsPresentInSolution).INSTANCE)

        For Each kvPair As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In inConfig.Upgrades
            choices.Add(kvPair.Value(forDR))
        Next

        For Each co As SOSCompoundOption In inConfig.SystemOfSystems.CompoundOptions
            If co.IsPresent(inConfig, forDR) Then choices.Add(co)
        Next

        For Each mc As ModelUpgradeConfiguration In inConfig.ModelUpgradeConfigs.Values
            For Each kvPair As KeyValuePair(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) In mc.Upgrades
                choices.Add(kvPair.Value(forDR))
            Next
            ' Model compound options are tested against the whole SOS configuration, not against
            ' mc.
            For Each co As ModelCompoundOption In mc.Model.CompoundOptions
                If co.IsPresent(inConfig, forDR) Then choices.Add(co)
            Next
        Next

        Return choices
    End Function

    ''' <summary>
    ''' Scales each venue value by the weakest-condition factor of every choice, so factors combine
    ''' by product: a venue starting at 1 with factors 0.8 and 0.5 ends at 0.4. Every venue the
    ''' matrix returns must already be a key of venueMap, since reading a missing Dictionary key
    ''' throws.
    ''' </summary>
    Private Shared Sub MultiplyInVenueValues(ByVal choices As HashSet(Of IIsPresentInSolution), ByVal wcMat As WeakestConditionMatrix, ByVal venueMap As Dictionary(Of Venue, Double))
        For Each opt In choices
            Dim vals As IReadOnlyDictionary(Of Venue, Double) = wcMat.WeakestConditions(opt)
            For Each kvPair In vals
                venueMap(kvPair.Key) *= kvPair.Value
            Next
        Next
    End Sub

    Private Function GetVenueMap(ByVal wMap As Dictionary(Of Asset, Dictionary(Of Venue, Double)), ByVal wcMat As WeakestConditionMatrix) As Dictionary(Of Venue, Double)
        Dim a As Asset = wcMat.Asset


        Dim vm As Dictionary(Of Venue, Double) = Nothing

        Return vm
    End Function

#Region "Maxing&Accumulating"

    Private Function FindIndividualVenueMaxes(ByVal wMap As Dictionary(Of Asset, Dictionary(Of Venue, Double))) As Dictionary(Of Asset, Dictionary(Of Venue, Double))
        Dim r As New UIDDictionary(Of Asset, Dictionary(Of Venue, Double))(wMap.Count)

        Return r
    End Function

    Private Function FindVenueMaxes(ByVal wMap As Dictionary(Of Asset, Dictionary(Of Venue, Double))) As UIDDictionary(Of Venue, Double)
        Dim r As New UIDDictionary(Of Venue, Double)(16)

        Return r
    End Function

#End Region 'Maxing&Accumulating

End Class


''' <summary>
''' Reports the first series of the cached pair for a configuration.
''' </summary>
Public Class WCFocusedConstraint
    Inherits WCConstraint

#Region "Constants"
    Public Const NAME As String = "WC Focused"
#End Region

#Region "Evaluate methods"

    ''' <summary>
    ''' Builds a response whose period values are the focused series and whose cumulative map comes
    ''' from Response.MakeDefaultCumulativeMap, with Double.NegativeInfinity as the remaining
    ''' argument; when installResp is True the response is also stored on config under this
    ''' constraint, which needs config to be set.
    ''' </summary>
    Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
        Dim evaledVals As DateRangeMap(Of Double) = GetEvaluatedValues(config, True)

        Dim res As New Response(Response.MakeDefaultCumulativeMap(evaledVals), evaledVals, Double.NegativeInfinity)
        If installResp Then config.Response(Me) = res
        Return res

    End Function

#End Region 'Evaluate methods

#Region "Clone"
    ''' <summary>
    ''' Clone keeps copyUID False by default, even on the overload whose copy constructor would
    ''' default to True.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New WCFocusedConstraint(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        Return New WCFocusedConstraint(Me, forSOS, copyUID)
    End Function

#End Region 'Clone

#Region "Constructors"
    Public Sub New(ByVal sos As SystemOfSystems)
        Me.New(sos, String.Empty)
    End Sub

    Public Sub New(ByVal proto As SystemOfSystems.ConstraintPrototype, ByVal forSOS As SystemOfSystems)
        MyBase.New(forSOS, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse)
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal name As String, Optional ByVal units As String = "",
                       Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                       Optional ByVal usePeriodResps As Boolean = True,
                       Optional ByVal useCumulativeResps As Boolean = True,
                       Optional ByVal useSingleValResps As Boolean = False,
                       Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        MyBase.New(sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    Public Sub New(ByVal copy As WCFocusedConstraint, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.new(copy, forSOS, copyUID)
    End Sub

    Public Sub New(ByVal copy As WCFocusedConstraint, Optional ByVal copyUID As Boolean = False)
        MyBase.new(copy, copyUID)
    End Sub

#End Region 'Constructors

End Class


''' <summary>
''' Matches the focused constraint apart from reading the second series of the cached pair.
''' </summary>
Public Class WCBroaderConstraint
    Inherits WCConstraint

    Public Const NAME As String = "WC Broader"


#Region "Evaluate methods"

    ''' <summary>
    ''' Same construction as the focused Evaluate, with False selecting the broader series.
    ''' </summary>
    Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
        Dim evaledVals As DateRangeMap(Of Double) = GetEvaluatedValues(config, False)

        Dim res As New Response(Response.MakeDefaultCumulativeMap(evaledVals), evaledVals, Double.NegativeInfinity)
        If installResp Then config.Response(Me) = res
        Return res

    End Function

#End Region 'Evaluate methods

#Region "Clone"
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New WCBroaderConstraint(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        Return New WCBroaderConstraint(Me, forSOS, copyUID)
    End Function

#End Region 'Clone

#Region "Constructors"
    Public Sub New(ByVal sos As SystemOfSystems)
        Me.New(sos, String.Empty)
    End Sub

    Public Sub New(ByVal proto As SystemOfSystems.ConstraintPrototype, ByVal forSOS As SystemOfSystems)
        MyBase.New(forSOS, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse)
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal name As String, Optional ByVal units As String = "",
                       Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                       Optional ByVal usePeriodResps As Boolean = True,
                       Optional ByVal useCumulativeResps As Boolean = True,
                       Optional ByVal useSingleValResps As Boolean = False,
                       Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        MyBase.New(sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    Public Sub New(ByVal copy As WCBroaderConstraint, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.new(copy, forSOS, copyUID)
    End Sub

    Public Sub New(ByVal copy As WCBroaderConstraint, Optional ByVal copyUID As Boolean = False)
        MyBase.new(copy, copyUID)
    End Sub

#End Region 'Constructors

End Class
