' Presents a group of ModelSuboptionDependency entities as one editable object, reporting a single
' relative importance or stiffness when all entities agree and a fallback value when they differ.
' Each setter captures the current aggregate value and its varied flag, then hands them to the
' inherited ExecuteSet along with a shared per-entity setter, the _chngInfo record and this
' class's event fields. Entity events flow back the other way: value changes become
' property-changed notifications, and cancellations merge their logs into _chngInfo and count a
' failure.
Imports DRANONO.Common
Imports Common.Events
Imports Common.Undoing
Imports DRANONO.DMD
Public Class ModelSuboptionDependencyProxy : Inherits ResponseFunctionProxy(Of ModelSuboptionDependency)

#Region "Event"
    ''' <summary>
    ''' Each edited property has three events: a partial change that carries the undo pack, a
    ''' completed change and a cancel.
    ''' </summary>
    Public Event PartialRelativeImportanceChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of ModelSuboptionDependency), IUndoPack, ModifyValueCanceledEventArgs(Of Double))
    Public Event ChangedRelativeImportance As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeRelativeImportanceCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifyValueCanceledEventArgs(Of Double))
    Public Event PartialStiffnessChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of ModelSuboptionDependency), IUndoPack, ModifyValueCanceledEventArgs(Of LimitStiffnessEnum))
    Public Event ChangedStiffness As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifiedValueWithUndoEventArgs(Of LimitStiffnessEnum))
    Public Event ChangeStiffnessCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifyValueCanceledEventArgs(Of LimitStiffnessEnum))
    Public Event PartialTargetSuboptionChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of ModelSuboptionDependency), IUndoPack, ModifyValueCanceledEventArgs(Of String))
    Public Event ChangedTargetSuboption As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifiedValueWithUndoEventArgs(Of String))
    Public Event ChangeTargetSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ModifyValueCanceledEventArgs(Of String))

#End Region

#Region "Change Info"
    ''' <summary>
    ''' Shared by both property setters and by the two cancel handlers below, which add entity
    ''' failure logs and counts to it while a change runs.
    ''' </summary>
    Private _chngInfo As ChangeInfo
#End Region

#Region "Properties"
    Public Property RelativeImportance As Double
        Get
            ' With no entities there is nothing to show, so 0 stands in for the value.
            If Entities.Count = 0 Then Return 0

            ' Mixed values also give 0, so a group whose entities all hold 0 reads the same as a
            ' mixed group; for example 2,2 gives 2 but 2,3 gives 0.
            If AreRelativeImportancesVaried() Then Return 0

            Dim ent As ModelSuboptionDependency = Entities.First
            Return ent.RelativeImportance
        End Get
        Set(ByVal value As Double)
            ' The old value and the varied flag are read before ExecuteSet runs, so they describe
            ' the group as it was before any entity is changed.
            Dim oldVal As Double = RelativeImportance
            Dim varied As Boolean = AreRelativeImportancesVaried()
            ExecuteSet(Me, oldVal, varied, value, "RelativeImportances", "RelativeImportances", AddressOf SetRelativeImportance _
                       , _chngInfo, ChangedRelativeImportanceEvent, PartialRelativeImportanceChangeEvent, ChangeRelativeImportanceCanceledEvent)
        End Set
    End Property

    Public Property Stiffness As LimitStiffnessEnum
        Get
            ' An empty group reports Varied, the same as a mixed group.
            If Entities.Count = 0 Then Return LimitStiffnessEnum.Varied

            ' The entity's StiffnessLevel is cast straight to LimitStiffnessEnum, so the two enums
            ' must keep matching numeric values.
            Return If(AreStiffnessesVaried(), LimitStiffnessEnum.Varied, CType(Entities.First().Stiffness, LimitStiffnessEnum))
        End Get
        Set(ByVal value As LimitStiffnessEnum)
            Dim oldVal As LimitStiffnessEnum = Stiffness
            Dim varied As Boolean = AreStiffnessesVaried()

            ExecuteSet(Me, oldVal, varied, value, NameOf(SuboptionDependency.Stiffness), NameOf(Stiffness), AddressOf SetStiffness _
                       , _chngInfo, ChangedStiffnessEvent, PartialStiffnessChangeEvent, ChangeStiffnessCanceledEvent)
        End Set
    End Property

    ''' <summary>
    ''' Compares every entity with the first one using exact Double equality, and returns at the
    ''' first mismatch; for example 1.0, 1.0, 1.5 returns True on the third entity. Zero or one
    ''' entity gives False.
    ''' </summary>
    Public Function AreRelativeImportancesVaried() As Boolean
        Dim firstval As Double? = Nothing
        For Each ent In Entities
            If (firstval Is Nothing) Then
                firstval = ent.RelativeImportance
                Continue For
            End If
            If (firstval <> ent.RelativeImportance) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same first-versus-rest scan as for relative importance, applied to the StiffnessLevel
    ''' values.
    ''' </summary>
    Public Function AreStiffnessesVaried() As Boolean
        Dim firstval As ResponseFunction.StiffnessLevel? = Nothing
        For Each ent In Entities
            If (firstval Is Nothing) Then
                firstval = ent.Stiffness
                Continue For
            End If
            If (firstval <> ent.Stiffness) Then Return True
        Next
        Return False
    End Function

#End Region

    Public Function AreTargetSuboptionsVaried() As Boolean
        Return True
    End Function

#Region "Entity Handlers"
    ''' <summary>
    ''' A Nothing entity is skipped before the base handlers are attached, and RemoveEntityHandlers
    ''' mirrors this list exactly so that every delegate attached here can be detached again.
    ''' </summary>
    Protected Overrides Sub AddEntityHandlers(ByVal ent As ModelSuboptionDependency)
        If ent Is Nothing Then Return
        MyBase.AddEntityHandlers(ent)
        AddHandler ent.ChangedPeriodResponseData, AddressOf entity_ChangedPeriodResponseData
        AddHandler ent.ChangePeriodResponseDataCanceled, AddressOf entity_ChangePeriodResponseDataCanceled
        AddHandler ent.ChangedTargetSuboption, AddressOf entity_ChangedTargetSuboption
        AddHandler ent.ChangeTargetSuboptionCanceled, AddressOf entity_ChangeTargetSuboptionCanceled
        AddHandler ent.AddedDependencyTerm, AddressOf entity_AddedDependencyTerm
        AddHandler ent.RemovedDependencyTerm, AddressOf entity_RemovedDependencyTerm
    End Sub

    Protected Overrides Sub RemoveEntityHandlers(ByVal ent As ModelSuboptionDependency)
        If ent Is Nothing Then Return
        MyBase.RemoveEntityHandlers(ent)
        RemoveHandler ent.ChangedPeriodResponseData, AddressOf entity_ChangedPeriodResponseData
        RemoveHandler ent.ChangePeriodResponseDataCanceled, AddressOf entity_ChangePeriodResponseDataCanceled
        RemoveHandler ent.ChangedTargetSuboption, AddressOf entity_ChangedTargetSuboption
        RemoveHandler ent.ChangeTargetSuboptionCanceled, AddressOf entity_ChangeTargetSuboptionCanceled
        RemoveHandler ent.AddedDependencyTerm, AddressOf entity_AddedDependencyTerm
        RemoveHandler ent.RemovedDependencyTerm, AddressOf entity_RemovedDependencyTerm
    End Sub

    ' GUI "Set" handlers, which may NOT assume entity is not Nothing.
    Protected Shared Sub SetStiffness(ByVal ent As SuboptionDependency, ByVal value As LimitStiffnessEnum, ByVal undos As IUndoPack)
        ' Converts through the byte value, the inverse of the cast in the Stiffness getter.
        ent.Stiffness(undos) = CType(CByte(value), ResponseFunction.StiffnessLevel)
    End Sub

    Protected Shared Sub SetRelativeImportance(ByVal ent As SuboptionDependency, ByVal value As Double, ByVal undos As IUndoPack)
        ent.RelativeImportance(undos) = value
    End Sub

    Protected Shared Sub SetTargetSuboption(ByVal ent As SuboptionDependency, ByVal value As String, ByVal undos As IUndoPack)
        Throw New NotImplementedException(NameOf(SetTargetSuboption))
    End Sub

#Region "events"
    ''' <summary>
    ''' Each period's old and new response data are compared, and only the aggregates that actually
    ''' changed are announced, so bindings re-read RelativeImportance or Stiffness only when needed.
    ''' </summary>
    Private Sub entity_ChangedPeriodResponseData(ByVal sender As ResponseFunction, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData))
        If args.OldValue.RelativeImportance <> args.NewValue.RelativeImportance Then
            RaisePropertyChanged(NameOf(RelativeImportance))
        End If
        If args.OldValue.LimitStiffness <> args.NewValue.LimitStiffness Then
            RaisePropertyChanged(NameOf(Stiffness))
        End If
    End Sub

    Private Sub entity_ChangePeriodResponseDataCanceled(ByVal sender As ResponseFunction, ByVal args As ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData))
        ' The entity's log is merged only when the current change has a log, but the failure is
        ' counted either way.
        If (_chngInfo.Log IsNot Nothing) Then
            _chngInfo.Log.Merge(args.Log)
        End If
        _chngInfo.FailCount += 1
    End Sub


    ' Suboption has a new target option
    Private Sub entity_ChangedTargetSuboption(ByVal sender As SuboptionDependency, ByVal args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
    End Sub

    ''' <summary>
    ''' Handled the same way as a cancelled period-response change: merge the log if one exists,
    ''' then count one failure.
    ''' </summary>
    Private Sub entity_ChangeTargetSuboptionCanceled(ByVal sender As SuboptionDependency, ByVal args As ModifyValueCanceledEventArgs(Of TechnologySuboption))
        If (_chngInfo.Log IsNot Nothing) Then
            _chngInfo.Log.Merge(args.Log)
        End If
        _chngInfo.FailCount += 1
    End Sub

    ''' <summary>
    ''' Adding and removing a term both raise the same SuboptionTerms notification, so anything
    ''' bound to the term list refreshes in either case.
    ''' </summary>
    Private Sub entity_AddedDependencyTerm(ByVal sender As SuboptionDependency, ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RaisePropertyChanged("SuboptionTerms")
    End Sub

    Private Sub entity_RemovedDependencyTerm(ByVal sender As SuboptionDependency, ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RaisePropertyChanged("SuboptionTerms")
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The tag is passed on unchanged to the base proxy.
    ''' </summary>
    Public Sub New(ByVal tag As Object)
        MyBase.New(tag)
    End Sub
End Class
