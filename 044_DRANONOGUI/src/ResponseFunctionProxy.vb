' Presents one set of response-function entities as a single editable object, so a property grid
' or form can show and change all of them at once. Each property getter returns the shared value
' when every entity agrees, and a "varied" marker (DBNull.Value or the Varied enum member) when
' they differ, using the Are...Varied checks. Each setter passes the current value, the varied
' flag, the new value and a shared setter routine to the inherited ExecuteSet, along with the
' shared _chngInfo field and the proxy's three events for that property. Handlers attached to
' every entity then read _chngInfo to raise property-changed notices or to count and log failed
' changes.
Imports Common.Undoing
Imports Common.Events
Imports System.ComponentModel.DataAnnotations
Imports Common.Util

Public Class ResponseFunctionProxy(Of RespFuncT As ResponseFunction)
    Inherits EntityProxy(Of RespFuncT)

    ''' <summary>
    ''' Pipe-separated list of the evaluation mode names, without Varied, built once in the shared
    ''' constructor for use as combo-box choices.
    ''' </summary>
    Public Shared ReadOnly EVAL_MODE_COMBO_STR As String
    Public Shared ReadOnly LIMIT_STIFF_COMBO_STR As String
    Public Shared ReadOnly VAL_BEYOND_OBJ_COMBO_STR As String

    ''' <summary>
    ''' Change state shared by every setter and every entity handler: the handlers check its
    ''' EventsSuspended flag, merge rejection logs into its Log, and add to its FailCount, so a
    ''' setter and the handlers it triggers see the same record.
    ''' </summary>
    Private _chngInfo As ProxyBase.ChangeInfo

    ''' <summary>
    ''' Builds the three combo strings from the enum values in ascending numeric order, not
    ''' declaration order, dropping the last (largest) value. For EvaluationModeEnum the sorted
    ''' values are Internal=0, Indirect=1, Direct=2, Varied=3, so the loop yields
    ''' "Internal|Indirect|Direct|", with a trailing pipe and no Varied entry.
    ''' </summary>
    Shared Sub New()
        Dim vals As Array = [Enum].GetValues(GetType(EvaluationModeEnum))

        ' Stopping at Length - 2 leaves out the highest value, which in each of these enums is
        ' Varied=3; adding a member above 3 would drop that member instead and leave Varied in the
        ' list.
        For i As Integer = 0 To vals.Length - 2
            ' The shared string starts as Nothing, which VB concatenation treats as an empty
            ' string, so the first pass needs no separate setup.
            EVAL_MODE_COMBO_STR &= vals.GetValue(i).ToString() & "|"
        Next

        vals = [Enum].GetValues(GetType(LimitStiffnessEnum))
        For i As Integer = 0 To vals.Length - 2
            LIMIT_STIFF_COMBO_STR &= vals.GetValue(i).ToString() & "|"
        Next

        ' High=0, Medium=1, Low=2 sort ascending by value, so this string reads
        ' "High|Medium|Low|", the reverse of the declaration order.
        vals = [Enum].GetValues(GetType(ValueBeyondObjectiveEnum))
        For i As Integer = 0 To vals.Length - 2
            VAL_BEYOND_OBJ_COMBO_STR &= vals.GetValue(i).ToString() & "|"
        Next
    End Sub

    ''' <summary>
    ''' The getter converts the entity's own evaluation mode by its numeric value, so these numbers,
    ''' not the names, decide which member is shown; Direct and Indirect are declared out of numeric
    ''' order on purpose to keep that numeric mapping.
    ''' </summary>
    Public Enum EvaluationModeEnum
        <Display(Name:="Internal")>
        Internal = 0
        <Display(Name:="Direct")>
        Direct = 2
        <Display(Name:="Indirect")>
        Indirect = 1
        <Display(Name:="Varied")>
        Varied = 3
    End Enum

    ''' <summary>
    ''' Varied=3 is returned only by the proxy getter when the entities disagree or there are none;
    ''' it is a display state, not a setting an entity holds.
    ''' </summary>
    Public Enum ImprovementTypeEnum
        <Display(Name:="Minimize")>
        Minimize = 0
        <Display(Name:="Maximize")>
        Maximize = 1
        <Display(Name:="Seek Value")>
        SeekValue = 2
        <Display(Name:="Varied")>
        Varied = 3
    End Enum

    Public Enum ValueBeyondObjectiveEnum
        <Display(Name:="Low")>
        Low = 2
        <Display(Name:="Medium")>
        Medium = 1
        <Display(Name:="High")>
        High = 0
        <Display(Name:="Varied")>
        Varied = 3
    End Enum

    Public Enum LimitStiffnessEnum
        <Display(Name:="Soft")>
        Soft = 0
        <Display(Name:="Medium")>
        Medium = 1
        <Display(Name:="Hard")>
        Hard = 2
        <Display(Name:="Varied")>
        Varied = 3
    End Enum

#Region "Events and Event Handlers"
    ''' <summary>
    ''' Each edited property has three events: Partial...Change takes the proxy, the undo pack and a
    ''' cancel args, Changed... carries the applied value with undo data, and Change...Canceled
    ''' reports a rejected change. Setters pass these events' hidden backing delegate fields to
    ''' ExecuteSet; such a field is Nothing while no handler is attached.
    ''' </summary>
    Public Event PartialIsSelectedChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of Boolean))

    Public Event PartialUnitsChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of String))
    Public Event ChangedUnits As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of String))
    Public Event ChangeUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of String))

    Public Event PartialEvaluationModeChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of EvaluationModeEnum))
    Public Event ChangedEvaluationMode As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum))
    Public Event ChangeEvaluationModeCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of EvaluationModeEnum))

    Public Event PartialImprovementTypeChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of ImprovementTypeEnum))
    Public Event ChangedImprovementType As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of ImprovementTypeEnum))
    Public Event ChangeImprovementTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of ImprovementTypeEnum))

    Public Event PartialUseSingleValueResponseChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedUseSingleValueResponse As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUseSingleValueResponseCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of Boolean))

    Public Event PartialUsePerPeriodResponsesChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedUsePerPeriodResponses As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUsePerPeriodResponsesCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of Boolean))

    Public Event PartialUseCumulativeResponsesChange As Common.Util.UtilFuncs.TernarySub(Of ResponseFunctionProxy(Of RespFuncT), IUndoPack, ModifyValueCanceledEventArgs(Of Boolean))
    Public Event ChangedUseCumulativeResponses As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUseCumulativeResponsesCanceled As Common.Events.UtilFuncs.EventHandler(Of ResponseFunctionProxy(Of RespFuncT), ModifyValueCanceledEventArgs(Of Boolean))
#End Region 'Events and Event Handlers

#Region "Properties"
    ''' <summary>
    ''' Typed Object so that it can return DBNull.Value for a mixed selection; with no entities it
    ''' returns False, with entities that disagree DBNull.Value, otherwise the first entity's value.
    ''' </summary>
    Public Property IsSelected As Object
        Get
            If Entities.Count = 0 Then
                Return False
            ElseIf AreIsSelectedsVaried() Then
                Return DBNull.Value
            Else
                Return Entities.First().IsSelected
            End If
        End Get
        Set(ByVal value As Object)
            ' Only a real Boolean is accepted here; DBNull is a display state from the getter and
            ' cannot be written back, so it is rejected as well as Nothing.
            If value Is Nothing OrElse DBNull.Value.Equals(value) Then Throw New ApplicationException("The set portion of the ResponseFunctionProxy(Of RespFuncT).IsSelected method cannot accept a value of Nothing.  The value provided must be True or False.")
            Dim vlu As Boolean = value
            Dim currArrowSelected As Object = IsSelected
            ' The current value is collapsed to a Boolean for ExecuteSet: DBNull (mixed) becomes
            ' False, and the separate varied flag passed next carries the fact that values differ.
            ' Example: entities True and False give DBNull, so selected is False and the varied
            ' flag is True.
            Dim selected = Not DBNull.Value.Equals(currArrowSelected) AndAlso CBool(currArrowSelected)
            ' "Selected" is the display label and SetIsSelected the routine run on each entity
            ' with the undo pack.
            ExecuteSet(Me, selected, AreIsSelectedsVaried(), vlu, NameOf(IsSelected), "Selected", AddressOf SetIsSelected, _chngInfo, ChangedIsSelectedEvent, PartialIsSelectedChangeEvent, ChangeIsSelectedCanceledEvent)
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing both when there are no entities and when units differ, so a caller cannot
    ''' tell those two cases apart from this value alone.
    ''' </summary>
    Public Property Units As String
        Get
            If Entities.Count = 0 Then
                Return Nothing
            Else
                Return If(AreUnitsVaried(), Nothing, Entities.First().Units)
            End If
        End Get
        Set(ByVal value As String)
            ExecuteSet(Me, Units, AreUnitsVaried(), value, NameOf(Units), "Units", AddressOf SetUnits, _chngInfo, ChangedUnitsEvent, PartialUnitsChangeEvent, ChangeUnitsCanceledEvent)
        End Set
    End Property

    Public Property EvaluationMode As EvaluationModeEnum
        Get
            If Entities.Count = 0 Then
                Return EvaluationModeEnum.Varied
            Else
                ' CType maps the entity's mode to this proxy's enum by its numeric value; the
                ' first entity stands for all of them once the varied check says they match.
                Return If(AreEvaluationModesVaried(), EvaluationModeEnum.Varied, CType(Entities.First().EvaluationMode, EvaluationModeEnum))
            End If
        End Get
        Set(ByVal value As EvaluationModeEnum)
            ' The getter is read again here so ExecuteSet receives the current combined value,
            ' which is Varied if the entities disagree.
            ExecuteSet(Me, EvaluationMode, AreEvaluationModesVaried(), value, NameOf(EvaluationMode), "Evaluation Mode", AddressOf SetEvaluationMode, _chngInfo, ChangedEvaluationModeEvent, PartialEvaluationModeChangeEvent, ChangeEvaluationModeCanceledEvent)
        End Set
    End Property

    Public Property ImprovementType As ImprovementTypeEnum
        Get
            If Entities.Count = 0 Then
                Return ImprovementTypeEnum.Varied
            Else
                Return If(AreImprovementTypesVaried(), ImprovementTypeEnum.Varied, CType(Entities.First().ImprovementType, ImprovementTypeEnum))
            End If
        End Get
        Set(ByVal value As ImprovementTypeEnum)
            ExecuteSet(Me, ImprovementType, AreImprovementTypesVaried(), value, NameOf(ImprovementType), "Improvement Type", AddressOf SetImprovementType, _chngInfo, ChangedImprovementTypeEvent, PartialImprovementTypeChangeEvent, ChangeImprovementTypeCanceledEvent)
        End Set
    End Property


    ''' <summary>
    ''' Follows the same three-way pattern as IsSelected: False when empty, DBNull.Value when mixed,
    ''' otherwise the first entity's flag.
    ''' </summary>
    Public Property UseSingleValueResponse As Object
        Get
            If Entities.Count = 0 Then
                Return False
            ElseIf AreUseSingleValueResponsesVaried() Then
                Return DBNull.Value
            Else
                Return Entities.First().UseSingleValueResponse
            End If
        End Get
        Set(ByVal value As Object)
            If value Is Nothing OrElse DBNull.Value.Equals(value) Then Throw New ApplicationException("The set portion of the ResponseFunctionProxy.UseSingleValueResponse method cannot accept a value of Nothing.  The value provided must be True or False.")
            Dim vlu As Boolean = value
            Dim currUseSingleValueResponse As Object = UseSingleValueResponse
            ' As in IsSelected, a mixed state is passed on as False together with a True varied
            ' flag.
            Dim selected = Not DBNull.Value.Equals(currUseSingleValueResponse) AndAlso CBool(currUseSingleValueResponse)
            ExecuteSet(Me, selected, AreUseSingleValueResponsesVaried(), vlu, NameOf(UseSingleValueResponse), "Use Single Value Response", AddressOf SetUseSingleValueResponse, _chngInfo, ChangedUseSingleValueResponseEvent, PartialUseSingleValueResponseChangeEvent, ChangeUseSingleValueResponseCanceledEvent)
        End Set
    End Property
    ''' <summary>
    ''' Reads the entity's UsePeriodResponses member; the proxy's property name differs, and the
    ''' name sent in PropertyChanged and to ExecuteSet is the proxy's.
    ''' </summary>
    Public Property UsePerPeriodResponse As Object
        Get
            If Entities.Count = 0 Then
                Return False
            ElseIf AreUsePerPeriodResponsesVaried() Then
                Return DBNull.Value
            Else
                Return Entities.First().UsePeriodResponses
            End If
        End Get
        Set(ByVal value As Object)
            If value Is Nothing OrElse DBNull.Value.Equals(value) Then Throw New ApplicationException("The set portion of the ResponseFunctionProxy.UsePerPeriodResponse method cannot accept a value of Nothing.  The value provided must be True or False.")
            Dim vlu As Boolean = value
            Dim currUsePerPeriodResponse As Object = UsePerPeriodResponse
            Dim selected = Not DBNull.Value.Equals(currUsePerPeriodResponse) AndAlso CBool(currUsePerPeriodResponse)
            ExecuteSet(Me, selected, AreUsePerPeriodResponsesVaried(), vlu, NameOf(UsePerPeriodResponse), "Use Per Period Responses", AddressOf SetUsePeriodResponse, _chngInfo, ChangedUsePerPeriodResponsesEvent, PartialUsePerPeriodResponsesChangeEvent, ChangeUsePerPeriodResponsesCanceledEvent)
        End Set
    End Property

    ''' <summary>
    ''' Reads the entity's UseCumulativeResponses; same empty, mixed and uniform cases as the other
    ''' Boolean properties.
    ''' </summary>
    Public Property UseCumulativeResponse As Object
        Get
            If Entities.Count = 0 Then
                Return False
            ElseIf AreUseCumulativeResponsesVaried() Then
                Return DBNull.Value
            Else
                Return Entities.First().UseCumulativeResponses
            End If
        End Get
        Set(ByVal value As Object)
            If value Is Nothing OrElse DBNull.Value.Equals(value) Then Throw New ApplicationException("The set portion of the ResponseFunctionProxy.UseCumulativeResponse method cannot accept a value of Nothing.  The value provided must be True or False.")
            Dim vlu As Boolean = value
            Dim currUseCumulativeResponse As Object = UseCumulativeResponse
            Dim selected = Not DBNull.Value.Equals(currUseCumulativeResponse) AndAlso CBool(currUseCumulativeResponse)
            ExecuteSet(Me, selected, AreUseCumulativeResponsesVaried(), vlu, NameOf(UseCumulativeResponse), "Use Cumulative Responses", AddressOf SetUseCumulativeResponse, _chngInfo, ChangedUseCumulativeResponsesEvent, PartialUseCumulativeResponsesChangeEvent, ChangeUseCumulativeResponsesCanceledEvent)
        End Set
    End Property

#End Region

#Region "Varied Property Checker Functions"
    ''' <summary>
    ''' The first entity seeds the comparison and any later entity that differs returns True at
    ''' once; no entities or a single entity give False. Example: True, True, False stops at the
    ''' third entity and returns True.
    ''' </summary>
    Public Function AreIsSelectedsVaried() As Boolean
        Dim val As Boolean?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.IsSelected
            ElseIf val <> mat.IsSelected Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Nothing serves as the "not yet seeded" marker, so an entity whose Units is Nothing is
    ''' skipped for seeding and the next one seeds instead. Example: Nothing, "m", "kg" seeds "m"
    ''' and returns True at "kg"; Nothing, "m" returns False. VB string comparison treats Nothing as
    ''' "", so "m" followed by Nothing returns True.
    ''' </summary>
    Public Function AreUnitsVaried() As Boolean
        Dim val As String = Nothing

        For Each mat As RespFuncT In Entities
            If val Is Nothing Then
                val = mat.Units
            ElseIf val <> mat.Units Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Modes are compared through CByte, i.e. by numeric value, the same basis the getter uses to
    ''' convert them to the proxy's enum.
    ''' </summary>
    Public Function AreEvaluationModesVaried() As Boolean
        Dim val As ResponseFunction.EvaluationModeEnum?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.EvaluationMode
            ElseIf CByte(val) <> CByte(mat.EvaluationMode) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Same seed-then-compare loop as above; the nullable holds the first entity's improvement type
    ''' and any numeric mismatch ends the scan.
    ''' </summary>
    Public Function AreImprovementTypesVaried() As Boolean
        Dim val As ImprovementType?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.ImprovementType
            ElseIf CByte(val) <> CByte(mat.ImprovementType) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Boolean? stays empty until the first entity is read, so an empty entity list returns False.
    ''' </summary>
    Public Function AreUseSingleValueResponsesVaried() As Boolean
        Dim val As Boolean?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.UseSingleValueResponse
            ElseIf val <> mat.UseSingleValueResponse Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Compares the entity's UsePeriodResponses flag, the same member the UsePerPeriodResponse
    ''' getter reads.
    ''' </summary>
    Public Function AreUsePerPeriodResponsesVaried() As Boolean
        Dim val As Boolean?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.UsePeriodResponses
            ElseIf val <> mat.UsePeriodResponses Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Compares the entity's UseCumulativeResponses flag; one mismatch anywhere makes
    ''' UseCumulativeResponse read as DBNull.Value.
    ''' </summary>
    Public Function AreUseCumulativeResponsesVaried() As Boolean
        Dim val As Boolean?

        For Each mat As RespFuncT In Entities
            If Not val.HasValue Then
                val = mat.UseCumulativeResponses
            ElseIf val <> mat.UseCumulativeResponses Then
                Return True
            End If
        Next

        Return False
    End Function
#End Region 'Varied Property Checker Functions

#Region "Overridden Methods"
    ''' <summary>
    ''' Runs the base class hookup first, then subscribes to each property's changed and canceled
    ''' events; a Nothing entity is ignored. Every handler added here must also be removed in
    ''' RemoveEntityHandlers, or a detached entity would keep notifying this proxy.
    ''' </summary>
    Protected Overrides Sub AddEntityHandlers(ent As RespFuncT)
        If ent IsNot Nothing Then
            MyBase.AddEntityHandlers(ent)
            AddHandler ent.ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
            AddHandler ent.ChangedIsSelected, AddressOf entity_ChangedIsSelected
            AddHandler ent.ChangeUnitsCanceled, AddressOf entity_ChangeUnitsCanceled
            AddHandler ent.ChangedUnits, AddressOf entity_ChangedUnits
            AddHandler ent.ChangeEvaluationModeCanceled, AddressOf entity_ChangeEvaluationModeCanceled
            AddHandler ent.ChangedEvaluationMode, AddressOf entity_ChangedEvaluationMode
            AddHandler ent.ChangeImprovementTypeCanceled, AddressOf entity_ChangeImprovementTypeCanceled
            AddHandler ent.ChangedImprovementType, AddressOf entity_ChangedImprovementType
            AddHandler ent.ChangeUseSingleValueResponseCanceled, AddressOf entity_ChangeUseSingleValueResponseCanceled
            AddHandler ent.ChangedUseSingleValueResponse, AddressOf entity_ChangedUseSingleValueResponse
            AddHandler ent.ChangeUsePeriodResponsesCanceled, AddressOf entity_ChangeUsePeriodResponsesCanceled
            AddHandler ent.ChangedUsePeriodResponses, AddressOf entity_ChangedUsePeriodResponses
            AddHandler ent.ChangeUseCumulativeResponsesCanceled, AddressOf entity_ChangeUseCumulativeResponsesCanceled
            AddHandler ent.ChangedUseCumulativeResponses, AddressOf entity_ChangedUseCumulativeResponses
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddEntityHandlers handler for handler, so an entity taken out of the proxy no longer
    ''' updates its notices or failure count.
    ''' </summary>
    Protected Overrides Sub RemoveEntityHandlers(ent As RespFuncT)
        If ent IsNot Nothing Then
            MyBase.RemoveEntityHandlers(ent)
            RemoveHandler ent.ChangeIsSelectedCanceled, AddressOf entity_ChangeIsSelectedCanceled
            RemoveHandler ent.ChangedIsSelected, AddressOf entity_ChangedIsSelected
            RemoveHandler ent.ChangeUnitsCanceled, AddressOf entity_ChangeUnitsCanceled
            RemoveHandler ent.ChangedUnits, AddressOf entity_ChangedUnits
            RemoveHandler ent.ChangeEvaluationModeCanceled, AddressOf entity_ChangeEvaluationModeCanceled
            RemoveHandler ent.ChangedEvaluationMode, AddressOf entity_ChangedEvaluationMode
            RemoveHandler ent.ChangeImprovementTypeCanceled, AddressOf entity_ChangeImprovementTypeCanceled
            RemoveHandler ent.ChangedImprovementType, AddressOf entity_ChangedImprovementType
            RemoveHandler ent.ChangeUseSingleValueResponseCanceled, AddressOf entity_ChangeUseSingleValueResponseCanceled
            RemoveHandler ent.ChangedUseSingleValueResponse, AddressOf entity_ChangedUseSingleValueResponse
            RemoveHandler ent.ChangeUsePeriodResponsesCanceled, AddressOf entity_ChangeUsePeriodResponsesCanceled
            RemoveHandler ent.ChangedUsePeriodResponses, AddressOf entity_ChangedUsePeriodResponses
            RemoveHandler ent.ChangeUseCumulativeResponsesCanceled, AddressOf entity_ChangeUseCumulativeResponsesCanceled
            RemoveHandler ent.ChangedUseCumulativeResponses, AddressOf entity_ChangedUseCumulativeResponses
        End If
    End Sub
#End Region

#Region "Set Method Callers"
    ''' <summary>
    ''' These shared routines give ExecuteSet a single (entity, value, undo pack) shape for each
    ''' property; writing through the indexed property hands the undo pack to the entity.
    ''' </summary>
    Protected Shared Sub SetIsSelected(ent As ResponseFunction, value As Boolean, undos As IUndoPack)
        ent.IsSelected(undos) = value
    End Sub

    Protected Shared Sub SetUnits(ent As ResponseFunction, value As String, undos As IUndoPack)
        ent.Units(undos) = value
    End Sub

    ''' <summary>
    ''' The proxy's EvaluationModeEnum value is assigned to the entity's property and passes across
    ''' by its numeric value, matching the CType in the getter.
    ''' </summary>
    Protected Shared Sub SetEvaluationMode(ent As ResponseFunction, value As EvaluationModeEnum, undos As IUndoPack)
        ent.EvaluationMode(undos) = value
    End Sub

    Protected Shared Sub SetImprovementType(ent As ResponseFunction, value As ImprovementTypeEnum, undos As IUndoPack)
        ent.ImprovementType(undos) = value
    End Sub

    Protected Shared Sub SetUseSingleValueResponse(ent As ResponseFunction, value As Boolean, undos As IUndoPack)
        ent.UseSingleValueResponse(undos) = value
    End Sub

    ''' <summary>
    ''' Writes the entity's UsePeriodResponses member behind the proxy's UsePerPeriodResponse
    ''' property.
    ''' </summary>
    Protected Shared Sub SetUsePeriodResponse(ent As ResponseFunction, value As Boolean, undos As IUndoPack)
        ent.UsePeriodResponses(undos) = value
    End Sub

    Protected Shared Sub SetUseCumulativeResponse(ent As ResponseFunction, value As Boolean, undos As IUndoPack)
        ent.UseCumulativeResponses(undos) = value
    End Sub

#End Region

#Region "Constructors"
    ''' <summary>
    ''' The tag is passed to the base class unchanged; entities are attached through the base class,
    ''' which calls AddEntityHandlers.
    ''' </summary>
    Public Sub New(tag As Object)
        MyBase.New(tag)
    End Sub
#End Region

#Region "Entity Event Handlers"
    ''' <summary>
    ''' While _chngInfo has events suspended, per-entity notices are dropped, so a change applied to
    ''' many entities does not raise one PropertyChanged for each entity from here.
    ''' </summary>
    Private Sub entity_ChangedIsSelected(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(IsSelected))
    End Sub

    ''' <summary>
    ''' A rejected entity change does not raise the proxy's own canceled event here; it merges the
    ''' entity's log into the shared log when one is present and counts one more failure in
    ''' _chngInfo.
    ''' </summary>
    Private Sub entity_ChangeIsSelectedCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of Boolean))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    Private Sub entity_ChangedUnits(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of String))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(Units))
    End Sub

    ''' <summary>
    ''' Same failure bookkeeping as for IsSelected: log merge only if _chngInfo.Log is set, then one
    ''' added to FailCount.
    ''' </summary>
    Private Sub entity_ChangeUnitsCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of String))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    ''' <summary>
    ''' The entity reports its own mode type, but the notice names the proxy property so bound
    ''' controls read the converted value again.
    ''' </summary>
    Private Sub entity_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(EvaluationMode))
    End Sub

    Private Sub entity_ChangeEvaluationModeCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of ResponseFunction.EvaluationModeEnum))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    Private Sub entity_ChangedImprovementType(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ImprovementType))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(ImprovementType))
    End Sub

    ''' <summary>
    ''' Improvement type rejections go into the same shared log and failure count as every other
    ''' property, so FailCount counts failures across properties, not per property.
    ''' </summary>
    Private Sub entity_ChangeImprovementTypeCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of ImprovementType))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    Private Sub entity_ChangedUseSingleValueResponse(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(UseSingleValueResponse))
    End Sub

    Private Sub entity_ChangeUseSingleValueResponseCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of Boolean))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    ''' <summary>
    ''' Raises the notice under the proxy's name UsePerPeriodResponse, not the entity event's name.
    ''' </summary>
    Private Sub entity_ChangedUsePeriodResponses(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(UsePerPeriodResponse))
    End Sub

    Private Sub entity_ChangeUsePeriodResponsesCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of Boolean))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

    Private Sub entity_ChangedUseCumulativeResponses(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not _chngInfo.EventsSuspended Then RaisePropertyChanged(NameOf(UseCumulativeResponse))
    End Sub

    ''' <summary>
    ''' Last of the canceled handlers; each one updates only _chngInfo and leaves entity values
    ''' untouched.
    ''' </summary>
    Private Sub entity_ChangeUseCumulativeResponsesCanceled(sender As ResponseFunction, args As ModifyValueCanceledEventArgs(Of Boolean))
        If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
        _chngInfo.FailCount += 1
    End Sub

#End Region 'Entity Event Handlers

End Class
