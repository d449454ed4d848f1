''' <summary>
''' Defines two fixed reliability measures for a model: one for downtime per failure and one for
''' downtime per year, both in hours. Both are ModelReliabilityMeasure subclasses that start with
''' minimize as the improvement type and internal evaluation mode. Their name and units are pinned
''' in three places: the constructors pass the constants, change handlers cancel any rename or unit
''' change, and Deserialize puts loaded values back with a warning. Evaluate builds a Response from
''' a new DateRangeMap sized to the model's interval count, with a zero baseline, and can store it
''' in the owning model's upgrade configuration. Switching to internal evaluation warns first, then
''' clears the cumulative and single-value flags through the change's undo pack.
''' </summary>
<Common.Util.TypeName("mean downtime model reliability measure")>
Public Class MeanDowntimeModelReliabilityMeasure
    Inherits ModelReliabilityMeasure
    'This measure is not scaleable


#Region "Private Decls"


#End Region

#Region "Constants"
    ''' <summary>
    ''' The only units this measure accepts: the constructor passes it, Deserialize resets to it and
    ''' the ChangingUnits handler rejects any other value.
    ''' </summary>
    Public Const UNITS_FIXED As String = "Hours/Failure"
    ''' <summary>
    ''' The fixed StringID: the ChangingStringID handler cancels every rename, and Deserialize
    ''' restores this value after loading.
    ''' </summary>
    Public Const NAME As String = "Mean Downtime"
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Resolved from this instance through GetTypeName; the Deserialize warnings and the
            ' rename error embed it.
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            ' Two decimals with thousands separators, then the units, so 1234.5 shows as "1,234.50
            ' Hours/Failure".
            Return "#,##0.00 " & Units
        End Get
    End Property

    ''' <summary>
    ''' Always zero rather than taken from an objective; Evaluate builds its Response with the same
    ''' zero.
    ''' </summary>
    Public Overrides ReadOnly Property Baseline As Double
        Get
            'Provide Constant Baselines for certain response functions instead of using Objective. 
            Return 0.0
        End Get
    End Property

    ''' <summary>
    ''' Maximize is only warned about, never refused here; the base class gives the verdict, and the
    ''' warning stays in the same log it returns.
    ''' </summary>
    Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If potential = DRANONO.ImprovementType.maximize Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "An improvement type of Maximize for " & GetTypeAndIDString() & " is generally not desirable.", Nothing)
        End If
        Return MyBase.TestImprovementType(potential, errLog)

    End Function

    ''' <summary>
    ''' Copies without linking an owning function; copyUID defaults to False here, while the
    ''' function-linked copy constructor defaults to True.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New MeanDowntimeModelReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' Copies and links the copy to forFunc so it is attached to its new environment right away.
    ''' </summary>
    Public Overloads Overrides Function Clone(forFunc As ModelFunction, Optional copyUID As Boolean = False) As ModelReliabilityMeasure
        Return New MeanDowntimeModelReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    'set the reliability measure 
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response

        '  Mean Downtime can not be evaluated internally
        Dim data As New DateRangeMap(Of Double)(myModel.NumTimeIntervals, True)
        ' Matches the Baseline property, so a stored response and the measure agree on zero.
        Dim baseline As Double = 0.0
        Dim tr As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = myModel.EnumerateTimeframeRanges
        ' The response wraps the interval map and the zero baseline; its first argument is left
        ' Nothing.
        Dim r As New Response(Nothing, data, baseline)

        ' Both conditions must hold: with config Nothing, the response is returned but stored
        ' nowhere, even when installResp is True.
        If installResp AndAlso config IsNot Nothing Then
            ' Stored under this measure in the entry for the owning model, which is where the
            ' other measures of that model keep their responses.
            config.ModelUpgradeConfigs(myModel).Response(Me) = r
        End If
        Return r
    End Function

#End Region

#Region "Equals / Clone"

    ''' <summary>
    ''' A reference match short-circuits; otherwise the type must match before the = operator
    ''' compares the two.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As MeanDowntimeModelReliabilityMeasure = TryCast(obj, MeanDowntimeModelReliabilityMeasure)
        If other Is Nothing Then Return False
        Return Me = other
    End Function

    ''' <summary>
    ''' The type check comes first, so an object of another measure class never reaches the base
    ''' comparison, even with equal fields.
    ''' </summary>
    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim func As MeanDowntimeModelReliabilityMeasure = TryCast(other, MeanDowntimeModelReliabilityMeasure)
        If func Is Nothing Then Return False
        Return MyBase.Equals(other, idMap)
    End Function

    ''' <summary>
    ''' Same pattern as the GUID-mapped Equals, but the base compares without identifiers.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim func As MeanDowntimeModelReliabilityMeasure = TryCast(other, MeanDowntimeModelReliabilityMeasure)
        If func Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base loads all stored state first; the checks below then correct what was loaded and
        ' append their warnings to the log it returns.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Only used to change the units for this project
        If Me.Units <> UNITS_FIXED Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded units for the " & TypeName & " was """ & Me.Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.", Nothing)
            Me.ResetUnits(UNITS_FIXED)
        End If

        If Me.StringID <> NAME Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded name for the " & TypeName & " was """ & Me.StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
            Me.ResetStringID(NAME)
        End If

        ' This check and the two after it restore period responses on and cumulative and
        ' single-value responses off, whatever the file held.
        If UseCumulativeResponses Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            Me.ResetUseCumulativeResponses(False)
        End If

        If Not UsePeriodResponses Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.", Nothing)
            Me.ResetUsePeriodResponses(True)
        End If

        'Sensitivity of Reliability Measures should not have Single Value Response true/false
        If UseSingleValueResponse Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            Me.ResetUseSingleValueResponse(False)
        End If
        Return errLog
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Runs before the mode changes and only logs a warning, leaving the change allowed; the actual
    ''' clearing waits for the Changed handler.
    ''' </summary>
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As Common.Events.ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles MyBase.ChangingEvaluationMode

        'Change Non-Scalable second value errors into 1 warning message
        'Bad Cumulative / Single Value Responses should be warnings not errors, generate warning when changed to internal
        If args.NewValue = EvaluationModeEnum.Internal AndAlso (Me.UseCumulativeResponses OrElse Me.UseSingleValueResponse <> Nothing) Then
            args.Log.AddEntry(Common.Logging.LogCategories.warning, "Use of cumulative and single value responses is not supported for an internally evaluated Mean Downtime reliability measure.  If you accept this change, cumulative and single value response data will be removed.", Nothing)
            Exit Sub
        End If
    End Sub

    'Bad Cumulative / Single Value Responses should be warnings not errors, generate warning when changed to internal
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles MyBase.ChangedEvaluationMode
        ' The flags are cleared through args.UndoPack, so undoing the switch to Internal also
        ' restores them.
        If args.NewValue = EvaluationModeEnum.Internal Then
            'Check UseCumulativeResponses & UseSingleValueResponse.  If true, log a warning & corrective action.
            Me.SetUseCumulativeResponses(False, args.UndoPack, False)
            Me.SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Cancels without comparing values, so even setting the same name is refused with an
        ' error.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", Common.Logging.LogCategories.error)
    End Sub

    Private Sub me_ChangingUnits(who As ResponseFunction, args As Common.Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingUnits
        ' Setting the current units again passes; any different string is cancelled as an error.
        If args.NewValue <> Me.Units Then
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", Common.Logging.LogCategories.error)
        End If
    End Sub

    ''' <summary>
    ''' One handler guards both period and cumulative response data edits.
    ''' </summary>
    Private Sub me_ChangingLimObj(who As ResponseFunction, args As Common.Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles MyBase.ChangingPeriodResponseData, MyBase.ChangingCumulativeResponseData
        ' A Nothing value always passes, so entries can be removed without the range check.
        If args.NewValue Is Nothing Then Exit Sub
        ' Zero is allowed: limit 0 with objective 2.5 passes, but limit -1 or objective -0.1
        ' cancels the edit.
        If args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0 Then
            args.CancelWithReason("Mean Downtime limit and objective values must be greater than or equal to 0.", Common.Logging.LogCategories.error)
            Exit Sub
        End If
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(forFunc As ModelFunction)
        ' Fixed name and units, minimize and internal evaluation are set before the default
        ' response data is installed, so that data is created for the finished setup.
        MyBase.New(forFunc, NAME, UNITS_FIXED, DRANONO.ImprovementType.minimize, True, False, False, EvaluationModeEnum.Internal)

        InstallAllDefaultResponseData()
    End Sub

    Public Sub New(proto As Model.ReliabilityMeasurePrototype, forFunc As ModelFunction)
        Me.New(forFunc)
        ' Only the improvement type comes from the prototype; every other setting keeps the
        ' default from the forFunc constructor.
        ImprovementType = proto.ImprovementType
    End Sub

    'copy constructor with function to supply links to environment
    Public Sub New(copy As MeanDowntimeModelReliabilityMeasure, forFunc As ModelFunction, Optional copyUID As Boolean = True)
        ' Links the copy to forFunc; the UID is kept unless copyUID is False.
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    'copy constructor without function - only used when a copy is needed and then a link to the new owning function will be 
    'supplied with static LoadLink(). Otherwise use the overload with the owning function.
    Public Sub New(copy As MeanDowntimeModelReliabilityMeasure, Optional copyUID As Boolean = False)
        ' Leaves the copy without an owning function until one is linked separately.
        MyBase.New(copy, copyUID)

    End Sub

#End Region

End Class


''' <summary>
''' Same layout and rules as the class above, with its own type name, name, units and message text;
''' a change to one class usually needs the same change in the other.
''' </summary>
<Common.Util.TypeName("annual downtime model reliability measure")>
Public Class MeanAnnualDowntimeModelReliabilityMeasure
    Inherits ModelReliabilityMeasure

    'This measure is not scaleable


#Region "Private Decls"


#End Region

#Region "Constants"
    ''' <summary>
    ''' Units are per year here, not per failure, so Deserialize resets any project stored with
    ''' other units to this value.
    ''' </summary>
    Public Const UNITS_FIXED As String = "Hours/Year"
    ''' <summary>
    ''' The fixed StringID, enforced the same way as in the per-failure measure.
    ''' </summary>
    Public Const NAME As String = "Annual Downtime"

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property PreferredFormat As String
        Get
            Return "#,##0.00 " & Units
        End Get
    End Property

    ''' <summary>
    ''' Zero for the same reason as the per-failure measure; Evaluate passes the same zero to
    ''' Response.
    ''' </summary>
    Public Overrides ReadOnly Property Baseline As Double
        Get
            'Provide Constant Baselines for certain response functions instead of using Objective. 
            Return 0.0
        End Get
    End Property

    Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If potential = DRANONO.ImprovementType.maximize Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "An improvement type of Maximize for " & GetTypeAndIDString() & " is generally not desirable.", Nothing)
        End If
        Return MyBase.TestImprovementType(potential, errLog)

    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New MeanAnnualDowntimeModelReliabilityMeasure(Me, copyUID)
    End Function

    Public Overloads Overrides Function Clone(forFunc As ModelFunction, Optional copyUID As Boolean = False) As ModelReliabilityMeasure
        ' The function-linked clone; it keeps the UID only when copyUID is True.
        Return New MeanAnnualDowntimeModelReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    'set the reliability measure 
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response

        '  Mean Downtime can not be evaluated internally
        Dim data As New DateRangeMap(Of Double)(myModel.NumTimeIntervals, True)
        Dim baseline As Double = 0.0
        Dim tr As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = myModel.EnumerateTimeframeRanges
        Dim r As New Response(Nothing, data, baseline)

        ' Nothing is stored unless a configuration is given and installResp is True.
        If installResp AndAlso config IsNot Nothing Then
            config.ModelUpgradeConfigs(myModel).Response(Me) = r
        End If
        Return r
    End Function

#End Region

#Region "Equals / Clone"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As MeanAnnualDowntimeModelReliabilityMeasure = TryCast(obj, MeanAnnualDowntimeModelReliabilityMeasure)
        If other Is Nothing Then Return False
        ' Compares with the = operator only after TryCast confirms the same measure class.
        Return Me = other
    End Function

    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim func As MeanAnnualDowntimeModelReliabilityMeasure = TryCast(other, MeanAnnualDowntimeModelReliabilityMeasure)
        If func Is Nothing Then Return False
        Return MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim func As MeanAnnualDowntimeModelReliabilityMeasure = TryCast(other, MeanAnnualDowntimeModelReliabilityMeasure)
        If func Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The corrections below run on the state the base just loaded, and their warnings go into
        ' its log.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)


        'Only used to change the units for this project
        If Me.Units <> UNITS_FIXED Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded units for the " & TypeName & " was """ & Me.Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.", Nothing)
            Me.ResetUnits(UNITS_FIXED)
        End If

        If Me.StringID <> NAME Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded name for the " & TypeName & " was """ & Me.StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
            Me.ResetStringID(NAME)
        End If

        If UseCumulativeResponses Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            Me.ResetUseCumulativeResponses(False)
        End If

        If Not UsePeriodResponses Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.", Nothing)
            Me.ResetUsePeriodResponses(True)
        End If

        'Sensitivity of Reliability Measures should not have Single Value Response true/false
        If UseSingleValueResponse Then
            errLog.AddEntry(Common.Logging.LogCategories.warning, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            Me.ResetUseSingleValueResponse(False)
        End If

        Return errLog
    End Function

#End Region

#Region "Event Handlers"
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As Common.Events.ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles MyBase.ChangingEvaluationMode
        'Change Non-Scalable second value errors into 1 warning message
        'Bad Cumulative / Single Value Responses should be warnings not errors, generate warning when changed to internal
        If args.NewValue = EvaluationModeEnum.Internal AndAlso (Me.UseCumulativeResponses OrElse Me.UseSingleValueResponse <> Nothing) Then
            ' A warning only; the change goes ahead and me_ChangedEvaluationMode does the
            ' clearing.
            args.Log.AddEntry(Common.Logging.LogCategories.warning, "Use of cumulative and single value responses is not supported for an internally evaluated Mean Annual Downtime reliability measure.  If you accept this change, cumulative and single value response data will be removed.", Nothing)
            Exit Sub
        End If
    End Sub

    'Bad Cumulative / Single Value Responses should be warnings not errors, generate warning when changed to internal
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles MyBase.ChangedEvaluationMode
        If args.NewValue = EvaluationModeEnum.Internal Then
            'Check UseCumulativeResponses & UseSingleValueResponse.  If true, log a warning & corrective action.
            Me.SetUseCumulativeResponses(False, args.UndoPack, False)
            Me.SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub

    Private Sub me_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Every rename is refused, with no check of the new value.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", Common.Logging.LogCategories.error)
    End Sub

    Private Sub me_ChangingUnits(who As ResponseFunction, args As Common.Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingUnits
        If args.NewValue <> Me.Units Then
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", Common.Logging.LogCategories.error)
        End If
    End Sub

    Private Sub me_ChangingLimObj(who As ResponseFunction, args As Common.Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles MyBase.ChangingPeriodResponseData, MyBase.ChangingCumulativeResponseData
        If args.NewValue Is Nothing Then Exit Sub
        ' Negative limits or objectives cancel the edit, and zero passes, e.g. limit 0 and
        ' objective 1.0.
        If args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0 Then
            args.CancelWithReason("Annual Downtime limit and objective values must be greater than or equal to 0.", Common.Logging.LogCategories.error)
            Exit Sub
        End If
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(forFunc As ModelFunction)
        ' Starts minimized and internally evaluated, with the fixed name and units, before the
        ' defaults are installed.
        MyBase.New(forFunc, NAME, UNITS_FIXED, DRANONO.ImprovementType.minimize, True, False, False, EvaluationModeEnum.Internal)

        InstallAllDefaultResponseData()
    End Sub

    Public Sub New(proto As Model.ReliabilityMeasurePrototype, forFunc As ModelFunction)
        Me.New(forFunc)
        ' Copies only ImprovementType from the prototype after the full default construction.
        ImprovementType = proto.ImprovementType
    End Sub

    'copy constructor with function to supply links to environment
    Public Sub New(copy As MeanAnnualDowntimeModelReliabilityMeasure, forFunc As ModelFunction, Optional copyUID As Boolean = True)
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    'copy constructor without function - only used when a copy is needed and then a link to the new owning function will be 
    'supplied with static LoadLink(). Otherwise use the overload with the owning function.
    Public Sub New(copy As MeanAnnualDowntimeModelReliabilityMeasure, Optional copyUID As Boolean = False)
        ' Unlinked copy, with copyUID defaulting to False.
        MyBase.New(copy, copyUID)
    End Sub

#End Region

End Class
