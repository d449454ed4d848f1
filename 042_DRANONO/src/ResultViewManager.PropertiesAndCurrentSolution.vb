' Holds the filter lists, the selection accessors, per-solution and per-run-info display metadata,
' and the current-solution state of the result view manager. Metadata lookups fall back from a
' solution's own entry to its run info's entry and then to a default. Metadata setters raise
' per-item events unless they run between BeginMetadataUpdate and EndMetadataUpdate, which then
' raises one bulk event. Every current-solution setter funnels into CurrentSolutionInfo, which
' raises CurrentSolutionChanged and defers sets made by its handlers until the notification
' returns. The parameterized getters pick the result of FindHighestValueSolution when nothing is
' current.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Math.Optimization
Imports Common.UI

Partial Public Class ResultViewManager : Inherits Common.Entities.Entity

#Region " Events "

    ''' <summary>
    ''' WithEvents lets methods of this class handle the list's events through Handles clauses; the
    ''' color filter list below is declared the same way.
    ''' </summary>
    <CopyIgnore>
    Private WithEvents myHilFilters As New UIDObservableKeyedBindingListWithUndo(Of ISolutionFilter)

    <CopyIgnore>
    Private WithEvents myColorFilters As New UIDObservableKeyedBindingListWithUndo(Of IColorFilter)

#End Region

#Region " Properties "

#Region " Common "

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ResultViewManager)(Me, "Name")
        End Get
    End Property

    ''' <summary>Calls <see cref="MainSystemOfSystems"/>.</summary>
    Public ReadOnly Property SystemOfSystems As SystemOfSystems
        Get
            Return MainSystemOfSystems
        End Get
    End Property

    Public ReadOnly Property MainSystemOfSystems As SystemOfSystems
        Get
            ' Takes the system of systems from the first run info; the Count guard returns Nothing
            ' for an empty list instead of indexing out of range.
            Return If(mySRIs.Count = 0, Nothing, mySRIs(0).SystemOfSystems)
        End Get
    End Property

    Public ReadOnly Property SelectedTimePeriods As IListWithUndo(Of DateRange)
        Get
            Return mySelTimePers
        End Get
    End Property

    Public ReadOnly Property SelectedRunInfos As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo)
        Get
            Return mySelSRIs
        End Get
    End Property

    ''' <summary>The structures (systems of systems, echelons, models) whose solutions are shown.</summary>
    Public ReadOnly Property SelectedStructures As IKeyedCollectionWithUndo(Of Guid, IEntity)
        Get
            Return mySelStructures
        End Get
    End Property

    Public ReadOnly Property MainSolverRunInfo As SolverRunInfo
        Get
            ' FirstOrDefault yields Nothing when there are no run infos, matching
            ' MainSystemOfSystems.
            Return mySRIs.FirstOrDefault()
        End Get
    End Property

#End Region

#Region " Meta "

    ''' <summary>
    ''' While the flag is set, the indexer setters still store values but skip PointMetadataChanged
    ''' and RunInfoMetadataChanged. The flag is a single Boolean, so nested Begin/End pairs are not
    ''' counted and the first End clears it.
    ''' </summary>
    Public Sub BeginMetadataUpdate()
        _inMetaTransact = True
    End Sub

    ''' <summary>
    ''' Raises only BulkPointMetadataChange, even when run-info metadata was edited inside the
    ''' bracket.
    ''' </summary>
    Public Sub EndMetadataUpdate(Optional fireBulkEdit As Boolean = True)
        _inMetaTransact = False
        If fireBulkEdit Then RaiseEvent BulkPointMetadataChange(Me, EventArgs.Empty)
    End Sub

    Public Property DefaultPointMeta As Metadata
        Get
            Return _defaultPtMeta
        End Get
        Set(value As Metadata)
            ' Equals is called on the stored default, so _defaultPtMeta must stay non-null; the
            ' next line keeps it so by substituting a new Metadata for Nothing.
            If _defaultPtMeta.Equals(value) Then Return
            _defaultPtMeta = If(value, New Metadata())
            ' A bulk event fits here because every solution without its own entry shows the
            ' default.
            RaiseEvent BulkPointMetadataChange(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Lookup order is solution entry, then run-info entry, then _defaultSRIMeta, not
    ''' _defaultPtMeta. For example, a solution with no entry whose run info has one gets the run
    ''' info's metadata.
    ''' </summary>
    Default Public ReadOnly Property PointMeta(ofSol As SOSUpgradeConfiguration, fromSRI As SolverRunInfo) As Metadata
        Get
            Dim meta As Metadata = Nothing
            If Not _solMeta.TryGetValue(ofSol, meta) Then
                If Not _sriMeta.TryGetValue(fromSRI, meta) Then Return _defaultSRIMeta
            End If
            Return meta
        End Get
    End Property

    Default Public ReadOnly Property PointMeta(ofSol As SolutionInfo) As Metadata
        Get
            ' Splits the SolutionInfo into its solution and run info and uses the two-key lookup.
            Return Me.PointMeta(ofSol.Solution, ofSol.RunInfo)
        End Get
    End Property

    Default Public Property PointMeta(ofSol As SOSUpgradeConfiguration) As Metadata
        Get
            Dim meta As Metadata = Nothing
            ' Unlike the two-key indexer, this falls back to the point default.
            If Not _solMeta.TryGetValue(ofSol, meta) Then Return _defaultPtMeta Else Return meta
        End Get
        Set(value As Metadata)
            ' Setting Nothing or a value equal to the default removes the override, so _solMeta
            ' holds only non-default entries; the removal raises no event.
            If value Is Nothing OrElse value.Equals(_defaultPtMeta) Then
                _solMeta.Remove(ofSol)
            Else
                Dim oldMeta As Metadata = Nothing
                ' oldMeta becomes the previous override, or the default when there was none. An
                ' unchanged override returns early without an event.
                If _solMeta.TryGetValue(ofSol, oldMeta) Then
                    If oldMeta.Equals(value) Then Return
                Else
                    oldMeta = _defaultPtMeta
                End If
                _solMeta(ofSol) = value
                If Not _inMetaTransact Then
                    RaiseEvent PointMetadataChanged(Me, New ModifiedDependentValueEventArgs(Of SOSUpgradeConfiguration, Metadata)(oldMeta, value, ofSol))
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both point overloads delegate straight to Metadata.GetMeta, as do the run-info ones below.
    ''' </summary>
    Public Shared Function GetPointMeta(forProps As Common.Collections.IReadOnlyDictionary(Of String, Object)) As Metadata
        Return Metadata.GetMeta(forProps)
    End Function

    Public Shared Function GetPointMeta(forPropKey As String, forPropVal As Object) As Metadata
        Return Metadata.GetMeta(forPropKey, forPropVal)
    End Function

    ''' <summary>
    ''' Same non-null and bulk-event rules as DefaultPointMeta, but for run infos.
    ''' </summary>
    Public Property DefaultRunInfoMeta As Metadata
        Get
            Return _defaultSRIMeta
        End Get
        Set(value As Metadata)
            If _defaultSRIMeta.Equals(value) Then Return
            _defaultSRIMeta = If(value, New Metadata())
            RaiseEvent BulkRunInfoMetadataChange(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Mirrors the per-solution indexer, keyed by run info, with _defaultSRIMeta as the fallback
    ''' and the value that clears an entry.
    ''' </summary>
    Public Property RunInfoMeta(ofSRI As SolverRunInfo) As Metadata
        Get
            Dim meta As Metadata = Nothing
            If Not _sriMeta.TryGetValue(ofSRI, meta) Then Return _defaultSRIMeta Else Return meta
        End Get
        Set(value As Metadata)
            If value Is Nothing OrElse value.Equals(_defaultSRIMeta) Then
                _sriMeta.Remove(ofSRI)
            Else
                Dim oldMeta As Metadata = Nothing
                If _sriMeta.TryGetValue(ofSRI, oldMeta) Then
                    If oldMeta.Equals(value) Then Return
                Else
                    oldMeta = _defaultSRIMeta
                End If
                _sriMeta(ofSRI) = value
                If Not _inMetaTransact Then
                    RaiseEvent RunInfoMetadataChanged(Me, New ModifiedDependentValueEventArgs(Of SolverRunInfo, Metadata)(oldMeta, value, ofSRI))
                End If
            End If
        End Set
    End Property

    Public Shared Function GetRunInfoMeta(forProps As Common.Collections.IReadOnlyDictionary(Of String, Object)) As Metadata
        Return Metadata.GetMeta(forProps)
    End Function

    Public Shared Function GetRunInfoMeta(forPropKey As String, forPropVal As Object) As Metadata
        Return Metadata.GetMeta(forPropKey, forPropVal)
    End Function

#End Region

#Region " Common "

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' Delegates to the copy constructor; copyUID is passed through unchanged.
        Return New ResultViewManager(Me, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' After the base resolution, run-info references are rebound against the driver
        ' singleton's SolverRunInfos.
        Me.ResolveSRIReferences(Of SolverRunInfo)(DRANONODriver.INSTANCE.SolverRunInfos)
    End Sub

#End Region

#Region " Current Solution "

    ''' <summary>
    ''' Returns Nothing when nothing is current. The setter wraps the solution with FindSolutionInfo
    ''' and goes through CurrentSolutionInfo, so change events still fire.
    ''' </summary>
    Public Property CurrentSolution As SOSUpgradeConfiguration
        Get
            Return _currSol?.Solution
        End Get
        Set(value As SOSUpgradeConfiguration)
            Me.CurrentSolutionInfo = FindSolutionInfo(value)
        End Set
    End Property

    ''' <summary>
    ''' Reading this can change state: when nothing is current, the highest-value pick becomes
    ''' current and CurrentSolutionChanged is raised before the value is returned. The setter
    ''' ignores the extractors.
    ''' </summary>
    Public Property CurrentSolution(respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SOSUpgradeConfiguration
        Get
            If _currSol IsNot Nothing Then
                Return _currSol.Solution
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(respSetExtract, respValExtract)
                Return _currSol?.Solution
            End If
        End Get
        Set(value As SOSUpgradeConfiguration)
            Me.CurrentSolution = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy selection, with the search restricted to one run info.
    ''' </summary>
    Public Property CurrentSolution(inSRI As SolverRunInfo, respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SOSUpgradeConfiguration
        Get
            If _currSol IsNot Nothing Then
                Return _currSol.Solution
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(inSRI, respSetExtract, respValExtract)
                Return _currSol?.Solution
            End If
        End Get
        Set(value As SOSUpgradeConfiguration)
            Me.CurrentSolution = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy selection, with the search restricted to one run info and iteration.
    ''' </summary>
    Public Property CurrentSolution(inSRI As SolverRunInfo, inItNum As Integer, respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SOSUpgradeConfiguration
        Get
            If _currSol IsNot Nothing Then
                Return _currSol.Solution
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(inSRI, inItNum, respSetExtract, respValExtract)
                Return _currSol?.Solution
            End If
        End Get
        Set(value As SOSUpgradeConfiguration)
            Me.CurrentSolution = value
        End Set
    End Property

    Public Property CurrentSolutionInfo As SolutionInfo
        Get
            Return _currSol
        End Get
        Set(value As SolutionInfo)
            ' Two different SolutionInfo objects that wrap the same solution count as no change.
            ' Setting one that differs only in run info or iteration is therefore ignored.
            If _currSol Is value Then Return
            If _currSol IsNot Nothing AndAlso value IsNot Nothing AndAlso _currSol.Solution Is value.Solution Then Return
            ' A set made by a CurrentSolutionChanged handler is parked instead of applied, and
            ' later parked sets overwrite earlier ones. After the event returns, the parked value
            ' is applied through this setter, which raises a new event. A parked Nothing is
            ' indistinguishable from no parked value, so it is dropped.
            If _inCurrSolChngNotify Then
                _delaySetCurrSol = value
            Else
                Dim oldSol As SolutionInfo = _currSol
                _currSol = value
                ' The flag marks that notification is in progress; it is what routes nested sets
                ' into the parked slot.
                _inCurrSolChngNotify = True
                RaiseEvent CurrentSolutionChanged(Me, New ModifiedValueEventArgs(Of SolutionInfo)(oldSol, _currSol))
                _inCurrSolChngNotify = False
                If _delaySetCurrSol IsNot Nothing Then
                    Dim delayedSol As SolutionInfo = _delaySetCurrSol
                    _delaySetCurrSol = Nothing
                    Me.CurrentSolutionInfo = delayedSol
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' These overloads mirror the CurrentSolution ones but return the SolutionInfo itself, lazily
    ''' choosing one when none is current.
    ''' </summary>
    Public Property CurrentSolutionInfo(respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SolutionInfo
        Get
            If _currSol IsNot Nothing Then
                Return _currSol
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(respSetExtract, respValExtract)
                Return _currSol
            End If
        End Get
        Set(value As SolutionInfo)
            Me.CurrentSolutionInfo = value
        End Set
    End Property

    Public Property CurrentSolutionInfo(inSRI As SolverRunInfo, respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SolutionInfo
        Get
            If _currSol IsNot Nothing Then
                Return _currSol
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(inSRI, respSetExtract, respValExtract)
                Return _currSol
            End If
        End Get
        Set(value As SolutionInfo)
            Me.CurrentSolutionInfo = value
        End Set
    End Property

    Public Property CurrentSolutionInfo(inSRI As SolverRunInfo, inItNum As Integer, respSetExtract As IResponseSetExtractor, respValExtract As IResponseValueExtractor) As SolutionInfo
        Get
            If _currSol IsNot Nothing Then
                Return _currSol
            Else
                Me.CurrentSolutionInfo = FindHighestValueSolution(inSRI, inItNum, respSetExtract, respValExtract)
                Return _currSol
            End If
        End Get
        Set(value As SolutionInfo)
            Me.CurrentSolutionInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the SolutionInfo from an explicit run info. Without a run info, FindSolutionInfo is
    ''' used. A negative itNum, including the default -1, asks FindIterationNum. Otherwise the given
    ''' iteration is used as is.
    ''' </summary>
    Public WriteOnly Property CurrentSolution(fromSRI As SolverRunInfo, Optional itNum As Integer = -1) As SOSUpgradeConfiguration
        Set(value As SOSUpgradeConfiguration)
            If _currSol IsNot Nothing AndAlso _currSol.Solution Is value Then Return
            ' Assigning Nothing clears the current solution through newSol staying Nothing;
            ' clearing when nothing is current returns here without an event.
            If _currSol Is Nothing AndAlso value Is Nothing Then Return
            Dim newSol As SolutionInfo = Nothing
            If value IsNot Nothing Then
                If fromSRI Is Nothing Then
                    newSol = FindSolutionInfo(value)
                ElseIf itNum < 0 Then
                    newSol = New SolutionInfo(value, fromSRI, FindIterationNum(value, fromSRI))
                Else
                    newSol = New SolutionInfo(value, fromSRI, itNum)
                End If
            End If
            Me.CurrentSolutionInfo = newSol
        End Set
    End Property

#End Region

#End Region

End Class
