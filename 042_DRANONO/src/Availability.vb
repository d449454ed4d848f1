Imports Common
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Base class for model reliability measures
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("model reliability measure")> _
Public MustInherit Class ModelReliabilityMeasure
    Inherits ReliabilityMeasure
    Implements IModelEntity

#Region "IModelEntity"

    ''' <summary>
    ''' The model to which this entity belongs
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents myModel As Model

    ''' <summary>
    ''' The system of systems to which this entity belongs
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>
    ''' The model to which this entity belongs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Model() As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property

    ''' <summary>
    ''' The system of systems to which this entity belongs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SystemOfSystems() As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

#End Region 'IModelEntity

    ''' <summary>
    ''' The model function to which this reliability measure belongs
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents myModelFunc As ModelFunction

    ''' <summary>
    ''' The model function to which this reliability measure belongs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ModelFunction() As ModelFunction
        Get
            Return myModelFunc
        End Get
    End Property

    ''' <summary>
    ''' Creates a clone of this model reliability measure
    ''' </summary>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <param name="forFunc">The function to which the clone will belong</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overloads MustOverride Function Clone(ByVal forFunc As ModelFunction, Optional ByVal copyUID As Boolean = False) As ModelReliabilityMeasure

    ''' <summary>
    ''' Creates a clone of this entity.  Note that this entity should belong to a model function, as this ModelReliabilityMeasure
    ''' is not aware of its function (and thus cannot find its model).  Thus, the only way to get a clone of a ModelReliabilityMeasure
    ''' is to use the Clone(ModelFunction) overload.
    ''' </summary>
    ''' <param name="forModel">ignored for this class (see remarks for explanation)</param>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overloads Overridable Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        ' Always throws. Generic model cloning cannot produce one of these; the owner must
        ' call Clone(ModelFunction).
        Throw New NotSupportedException("Model reliability measures cannot be cloned using the Clone(Model) method because they require knowledge of their owning ModelFunction.  Please use the overload Clone(ModelFunction)")
    End Function

    ''' <summary>
    ''' Creates a clone of this function measure
    ''' </summary>
    ''' <param name="forFunc">The function to which the clone will belong.  This should be a ModelFunction for this class.</param>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(ByVal forFunc As [Function], Optional ByVal copyUID As Boolean = False) As FunctionMeasure
        Dim mFunc As ModelFunction = TryCast(forFunc, ModelFunction)
        If (mFunc Is Nothing) Then
            Throw New ApplicationError("A model reliability measure can only be cloned if supplied a ModelFunction parent.  Received a """ & _
                                       forFunc.GetType().Name & """.")
        Else
            ' This dispatches to the MustOverride overload, so the concrete subclass decides
            ' the clone's type. A parent of any other Function type is rejected above with its
            ' type name in the message.
            Return Clone(mFunc, copyUID)
        End If
    End Function

    ''' <summary>
    ''' Delinks this reliability measure from its function and changes (if allowed) as necessary
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Detach()
        'Delink
        myModel = Nothing
        ' After Detach, Model, SystemOfSystems and ModelFunction all return Nothing. Evaluate
        ' reads myModel, so it cannot run on a detached measure.
        myModelFunc = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Compares this measure to the supplied object for equality
    ''' </summary>
    ''' <param name="obj">The object to compare with</param>
    ''' <returns>A boolean that is True if the obj refers to this object or is a _
    ''' content-wise (not UID) equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' ModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Reference identity short-circuits before any response data is compared.
        If (obj Is Me) Then
            Return True
        Else
            Dim rMeas As ModelReliabilityMeasure = TryCast(obj, ModelReliabilityMeasure)
            ' The cast to ResponseFunction selects the content comparison operator that
            ' ResponseFunction defines, so this is not a reference comparison and the UID is
            ' not compared.
            Return (Not rMeas Is Nothing) AndAlso DirectCast(Me, ResponseFunction) = DirectCast(rMeas, ResponseFunction)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied ModelReliabilityMeasure for equality
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>True if the same object or a content-wise (not UID) equivalent</returns>
    ''' <remarks>
    ''' <em>Preconditions: None (No explicit null check is done, so a null argument will produce a null _
    ''' reference exception.)</em>
    ''' 
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' ModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As ModelReliabilityMeasure = TryCast(other, ModelReliabilityMeasure)
            ' rMeas only gates the type. The base comparison receives the original argument
            ' and uses idMap to match related GUIDs.
            Return (Not rMeas Is Nothing) AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied object for equality excepting GUIDs
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>A boolean that is True if the other refers to this object or _
    ''' is any content-wise equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' ModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As ModelReliabilityMeasure = TryCast(other, ModelReliabilityMeasure)
            ' rMeas only gates the type, so a measure of another class returns False without
            ' running the base comparison.
            Return (Not rMeas Is Nothing) AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

#Region "Construction"

    'this constructor overload is ONLY to be used in deserialization
    Protected Sub New(ByVal forFunc As ModelFunction)
        ' Name and units start empty here. Deserialize in each subclass replaces a
        ' non-matching loaded name or units with its fixed NAME and UNITS_FIXED and logs a
        ' warning.
        Me.New(forFunc, String.Empty, "")
    End Sub

    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="forFunc">The model function to which this measure belongs</param>
    ''' <param name="name">The name of the measure</param>
    ''' <param name="units">The units of the measure</param>
    ''' <param name="impType">Optional; Specifies the potential improvement type with 
    ''' default value of <see cref="ImprovementType.MINIMIZE">MINIMIZE</see></param>
    ''' <param name="usePeriodResps">Specifies if the response will contain period data</param>
    ''' <param name="useCumulativeResps">Specifies if the response will contain cumulative data</param>
    ''' <param name="useSingleValResps">Specifies if the response will contain single-value data</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal forFunc As ModelFunction, ByVal name As String, Optional ByVal units As String = "", _
                      Optional ByVal impType As ImprovementType = ImprovementType.MINIMIZE, _
                      Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True, _
                      Optional ByVal useSingleValResps As Boolean = True, _
                      Optional ByVal evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
        ' Base construction runs before any field below is set, so while MyBase.New executes,
        ' myModelFunc, myModel and mySOS are still Nothing. forFunc.Model is read here as an
        ' argument, so a Nothing forFunc fails before any state is built.
        MyBase.New(forFunc, forFunc.Model, name, units, impType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)

        'Track the function due to domain implications
        myModelFunc = forFunc

        'Assign ModelEntity attributes
        myModel = myModelFunc.Model
        ' myModel must not be Nothing here, because the system of systems is taken from it.
        mySOS = myModel.SystemOfSystems

        'Data must be installed AFTER model is assigned
        InstallAllDefaultResponseData()
    End Sub

    'A copy constructor
    Protected Sub New(ByVal copy As ModelReliabilityMeasure, ByVal forFunc As ModelFunction, _
                      Optional ByVal copyUID As Boolean = True)
        ' No default response data is installed here, unlike the standard constructor. The
        ' copy keeps whatever data the base copies from the source.
        MyBase.New(copy, forFunc, forFunc.Model, copyUID)

        'Track the function due to domain implications
        myModelFunc = forFunc

        'Assign ModelEntity attributes
        myModel = myModelFunc.Model
        mySOS = myModel.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The measure to copy</param>
    ''' <param name="copyUID">Optional; specifies if the UID should be copied, by deflt the UID is not copied</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal copy As ModelReliabilityMeasure, Optional ByVal copyUID As Boolean = False)
        ' The clone stays on the same function as the source. If the source has been detached,
        ' its myModelFunc is Nothing and the chained constructor fails on forFunc.Model.
        Me.New(copy, copy.myModelFunc, copyUID)
    End Sub

#End Region 'Construction

End Class

''' <summary>
''' The mean time between failures reliability measure
''' </summary>
''' <remarks> <em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
<TypeNameAttribute("mean time between failures (MTBF) model reliability measure")> _
Public Class MTBFModelReliabilityMeasure
    Inherits ModelReliabilityMeasure

    ''' <summary>
    ''' The fixed units of measure
    ''' </summary>
    ''' <remarks></remarks>
    Public Const UNITS_FIXED As String = "Hours"

    ''' <summary>
    ''' The fixed name of this measure
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NAME As String = "Mean Time Between Failures (MTBF)"

    ''' <summary>
    ''' Gets a string that represents the type of this entity ("...Reliability Measure")
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of MTBFModelReliabilityMeasure)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Gets the preferred format to display the response value for this measure
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property PreferredFormat() As String
        Get
            ' Units is always UNITS_FIXED, so 1234.5 displays as "1,234.50 Hours".
            Return "#,##0.00 " & Units
        End Get
    End Property

    ''' <summary>
    ''' Gets the baseline value of this measure; the value of the measure which indicates _
    ''' that the function has no effect on the specific model.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>This version returns zero for MTBF.  Assuming a cycle time greater _
    ''' than zero, (eg we assume TMO will not ever handle an #instantaneous# calculation)</remarks>
    Public Overrides ReadOnly Property Baseline() As Double
        Get
            ' Zero is the no-effect value. It also satisfies the [0, Inf) range that the limit
            ' and objective handler enforces.
            Return 0.0
        End Get
    End Property

    ''' <summary>
    ''' Tests if the potential <see cref="ImprovementType">ImprovementType</see> is acceptable 
    ''' to this measure
    ''' </summary>
    ''' <param name="potential">The improvement type to test</param>
    ''' <param name="errLog">An optional log to record the reasons why the potential 
    ''' improvement type would not be appropriate (if it was false)</param>
    ''' <returns>True if the improvement type was appropriate, false if it was not</returns>
    ''' <remarks></remarks>
    Public Overrides Function TestImprovementType(ByVal potential As ImprovementType, _
                                                        Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' MINIMIZE only adds a warning and is not rejected here. Whether the type is
        ' acceptable is left to the base test, which receives the same log.
        If (potential = ImprovementType.MINIMIZE) Then
            errLog.AddEntry(LogCategories.Warning, "An improvement type of Minimize for " & GetTypeAndIDString() & " is generally not desirable.")
        End If

        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    ''' <summary>
    ''' Creates a clone of this measure
    ''' </summary>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <returns>The copy</returns>
    ''' <param name="forFunc">The function to which the copy will be assigned</param>
    ''' <remarks></remarks>
    Public Overrides Function Clone(ByVal forFunc As ModelFunction, Optional ByVal copyUID As Boolean = False) As ModelReliabilityMeasure
        Return New MTBFModelReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    ''' <summary>
    ''' Creates a clone of this measure
    ''' </summary>
    ''' <param name="copyUID">Optional; specifies if the UID should be copied, by default the UID is not copied</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New MTBFModelReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' Evaluate this MTBF reliability measurre
    ''' </summary>
    ''' <param name="config"> The configuration on which to evaluate this Response Attribute</param>
    ''' <param name="installResp">A flag if the computed response should be installed within the configuration</param>
    ''' <returns>The computed response; a object response value, all time periods equal to zero</returns>
    ''' <remarks>If the config is nothing or does not have an entry for this model, a default response will be _
    ''' computed (default = no configuration</remarks>
    Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, _
                                            Optional ByVal installResp As Boolean = True) As Response
        'Create a return response object
        Dim vals As New DateRangeMap(Of Double)(myModel.NumTimeIntervals, True)

        ' Every period value and the single value are zero for any config. config is only a
        ' place to store the result and is never read. For a model with 5 time intervals, the
        ' response holds 5 zeros.
        Dim singleVal As Double = 0
        Dim objVals As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = myModel.EnumerateTimeframeRanges()
        ' The response is stored only when installResp is True and a config is given. It is
        ' stored under this model's entry in config, keyed by this measure.
        Dim computedResp As New Response(Nothing, vals, singleVal)

        'install if required to do so, 
        If (installResp AndAlso Not config Is Nothing) Then _
            config.ModelUpgradeConfigs(myModel).Response(Me) = computedResp

        'Finished!
        Return computedResp
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied object for equality
    ''' </summary>
    ''' <param name="obj">The object to compare with</param>
    ''' <returns>A boolean that is True if the obj refers to this object or is a _
    ''' content-wise (not UID) equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' MTBFModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Reference identity short-circuits before any response data is compared.
        If (obj Is Me) Then
            Return True
        Else
            ' The cast is to this exact type or a subclass, so an MTBF measure is never equal
            ' to an availability measure, even when their response data match.
            Dim rMeas As MTBFModelReliabilityMeasure = TryCast(obj, MTBFModelReliabilityMeasure)
            Return (Not rMeas Is Nothing) AndAlso DirectCast(Me, ResponseFunction) = DirectCast(rMeas, ResponseFunction)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied MTBFModelReliabilityMeasure for equality
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>True if the same object or a content-wise (not UID) equivalent</returns>
    ''' <remarks>
    ''' <em>Preconditions: None (No explicit null check is done, so a null argument will produce a null _
    ''' reference exception.)</em>
    ''' 
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' MTBFModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As MTBFModelReliabilityMeasure = TryCast(other, MTBFModelReliabilityMeasure)
            ' rMeas only gates the type. The base comparison receives the original argument
            ' and uses idMap to match related GUIDs.
            Return (Not rMeas Is Nothing) AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied object for equality excepting GUIDs
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>A boolean that is True if the other refers to this object or _
    ''' is any content-wise equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' MTBFModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As MTBFModelReliabilityMeasure = TryCast(other, MTBFModelReliabilityMeasure)
            ' rMeas only gates the type, so a measure of another class returns False without
            ' running the base comparison.
            Return (Not rMeas Is Nothing) AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    ''' <summary>
    ''' Completes the de-serialization process by initializing non-serialized components to appropriate values
    ''' </summary>
    ''' <param name="from">The <see cref="IInputArchiveNode">stream</see> to read from</param>
    ''' <param name="errLog">A <see cref="Log">log</see> for recording errors</param>
    ''' <returns>The log containing the errors found (Same as errLog if it was supplied)</returns>
    ''' <remarks> <em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base restores every archived value first, so the checks below see what was
        ' saved, not the constructor's defaults. Each repair is logged as a warning and goes
        ' through a Reset method, because the ChangingStringID and ChangingUnits handlers
        ' below cancel ordinary changes to the name and units.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Check the units (prior to v1.1.2198.16023, all system effect measures had the option of 
        'muliple units (even though they were all essentially the same))
        If (Units <> UNITS_FIXED) Then _
            errLog.AddEntry(LogCategories.Warning, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.") : ResetUnits(UNITS_FIXED)

        'Check the name
        If (StringID <> NAME) Then _
      errLog.AddEntry(LogCategories.Warning, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.") : ResetStringID(NAME)

        'Check if we are using cumulative responses
        If (UseCumulativeResponses) Then _
              errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of cumulative responses for the " & _
                              TypeName & " was true.  This flag is required to be false and so has been reset.") : ResetUseCumulativeResponses(False)

        'and using period responses
        If (Not UsePeriodResponses) Then _
              errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of period responses for the " & TypeName & _
                              " was false.  This flag is required to be true and so has been reset.") : ResetUsePeriodResponses(True)

        'Check if we are using the single value response
        If (UseSingleValueResponse) Then _
              errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of the single value response for the " & TypeName & _
                              " was true.  This flag is required to be false and so has been reset.") : ResetUseSingleValueResponse(False)

        Return errLog
    End Function

#Region "Private Interface"

    ''' <summary>
    ''' Installs the default cumulative response data for evaluation if needed
    ''' </summary>
    ''' <param name="undos">The pack which will hold any change events generated by this method</param>
    ''' <remarks><em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
    Protected Overrides Sub InstallDefaultCumulativeResponseData(ByVal undos As IUndoPack)
        'MTBF is a period measure, so we do not install cumulative response data
        ClearCumulativeResponseData(undos)
    End Sub

    ''' <summary>
    ''' Installs the default single-value response data for evaluation if needed
    ''' </summary>
    ''' <param name="undos">The pack which will hold any change events generated by this method</param>
    ''' <remarks><em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
    Protected Overrides Sub InstallDefaultSingleValueResponseData(ByVal undos As IUndoPack)
        'MTBF is a period measure, so we do not install single-value response data
        ClearSingleValueResponseData(undos)
    End Sub

    'prevents changing to evaluation mode to internal with cum or sgl val
    'Do not allow cumulative or single value data, as keeps this internal
    Private Sub me_ChangingEvaluationMode(ByVal sender As ResponseFunction, ByVal args As Events.ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' This handler only warns and never cancels. The cumulative and single-value flags are
        ' actually cleared afterwards in me_ChangedEvaluationMode.
        If (args.NewValue = EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse)) Then
            args.Log.AddEntry(LogCategories.Warning, "Use of cumulative and single value responses is not supported for " & _
                              "an internally evaluated MTBF reliability measure.  If you accept this change, cumulative and single " & _
                              "value response data will be removed.")
        End If
    End Sub

    'prevents changing to evaluation mode to internal with cum or sgl val
    Private Sub me_ChangedEvaluationMode(ByVal sender As ResponseFunction, ByVal args As Events.ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        ' Both flags are switched off inside the same undo pack as the mode change, so undoing
        ' the mode change also restores them.
        If (args.NewValue = EvaluationModeEnum.Internal) Then
            'these changes are safe (cannot be cancelled)
            SetUseCumulativeResponses(False, args.UndoPack)
            SetUseSingleValueResponse(False, args.UndoPack)
        End If
    End Sub

    'prevents from changing the name of one of these
    Private Sub me_ChangingStringID(ByVal who As Common.Identified.IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' The cancel is unconditional, so even re-setting the current name is refused. Only
        ' ResetStringID, as used in Deserialize, can change it.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    'ensures units stay same
    Private Sub me_ChangingUnits(ByVal who As ResponseFunction, ByVal args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Setting the units to their current value is allowed. Any other value is cancelled,
        ' so Units stays UNITS_FIXED after construction and load.
        If (args.NewValue <> Units) Then _
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", LogCategories.Error)
    End Sub

    'ensures the limit and objective values are within [0,Inf)
    Private Sub me_ChangingLimObj(ByVal who As ResponseFunction, ByVal args As Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) _
        Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        ' A Nothing new value is never cancelled, so removing period or cumulative data always
        ' passes this handler. Single-value data is not covered, because only period and
        ' cumulative change events are handled.
        If (Not args.NewValue Is Nothing) Then
            ' Only internally evaluated measures are checked. In any other evaluation mode,
            ' negative limits and objectives are accepted. There is no upper bound in either
            ' case.
            If (Me.EvaluationMode = EvaluationModeEnum.Internal AndAlso _
                (args.NewValue.Limit < 0 OrElse args.NewValue.Objective < 0)) Then _
                args.CancelWithReason("Mean Time Between Failures (MTBF) limit and objective values must be greater than or equal to 0.", LogCategories.Error)
        End If
    End Sub

#End Region 'Private Interface

#Region "Construction"

    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="forFunc">The model function  which owns this measure</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forFunc As ModelFunction)
        ' MTBF is fixed as a period-only measure: period data on, cumulative and single-value
        ' data off, improvement type MAXIMIZE, internal evaluation by default. Deserialize
        ' enforces the same flags on load.
        MyBase.New(forFunc, NAME, UNITS_FIXED, ImprovementType.MAXIMIZE, True, False, False)

        'Complete any response data installation not completed by the base class
        '(It would be called in this object's constructor if the type was not virtual)
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Construct from prototype for repeated use
    ''' </summary>
    ''' <param name="proto">The prototype to construct from</param>
    ''' <param name="forFunc">The model function which owns this measure</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal proto As Model.ReliabilityMeasurePrototype, ByVal forFunc As ModelFunction)
        Me.New(forFunc)
        ' The prototype's improvement type is applied after full construction through the
        ' property, replacing the MAXIMIZE set by the standard constructor.
        ImprovementType = proto.ImprovementType
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="copy">The MTBF Reliability to copy from</param>
    ''' <param name="forFunc">The model function to copy to</param>
    ''' <param name="copyUID">Flag if the UID should be copied</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As MTBFModelReliabilityMeasure, ByVal forFunc As ModelFunction, _
                   Optional ByVal copyUID As Boolean = True)
        ' In this overload copyUID defaults to True, while the overload without forFunc
        ' defaults to False.
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="copy">The reliability to copy from</param>
    ''' <param name="copyUID">Optional; specifies if the UID should be copied, by default the UID is not copied</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As MTBFModelReliabilityMeasure, Optional ByVal copyUID As Boolean = False)
        ' The clone stays on the same function as the source, so the source must still be
        ' attached.
        MyBase.New(copy, copyUID)
    End Sub

#End Region '#Construction

End Class

''' <summary>
''' The availability reliability measure
''' </summary>
''' <remarks> <em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
<TypeNameAttribute("availability model reliability measure")> _
Public Class AvailabilityModelReliabilityMeasure
    Inherits ModelReliabilityMeasure

#Region "Constants"

    ''' <summary>
    ''' The fixed units of measure
    ''' </summary>
    ''' <remarks></remarks>
    Public Const UNITS_FIXED As String = "%"

    ''' <summary>
    ''' The fixed name of this measure
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NAME As String = "Availability"

#End Region 'Constants

    ''' <summary>
    ''' Gets a string that represents the type of this entity ("...Reliability Measure")
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of AvailabilityModelReliabilityMeasure)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Gets the preferred format to display the response value for this measure
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property PreferredFormat() As String
        Get
            '% uses the P format (converts from 0 -> 1 to %-age)
            '2 decimals  is sufficient
            Return "P2"
        End Get
    End Property

    ''' <summary>
    ''' Gets the baseline value of this measure; the value of the measure which indicates _
    ''' that the function has no effect on the specific model.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>The baseline is 0, as the availability (up time percentage) is zero if the model has a down _
    ''' time for the entire model timeline.  Since we are reporting the value as a percentage, 0% is completely _
    ''' appropriate.</remarks>
    Public Overrides ReadOnly Property Baseline() As Double
        Get
            ' Zero is the no-effect value. It lies at the lower end of the [0, 1] range that
            ' the limit and objective handler enforces.
            Return 0.0
        End Get
    End Property

    ''' <summary>
    ''' Tests if the potential <see cref="ImprovementType">ImprovementType</see> is acceptable 
    ''' to this measure
    ''' </summary>
    ''' <param name="potential">The improvement type to test</param>
    ''' <param name="errLog">An optional log to record the reasons why the potential 
    ''' improvement type would not be appropriate (if it was false)</param>
    ''' <returns>True if the improvement type was appropriate, false if it was not</returns>
    ''' <remarks></remarks>
    Public Overrides Function TestImprovementType(ByVal potential As ImprovementType, _
                                                    Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' MINIMIZE only adds a warning and is not rejected here. Whether the type is
        ' acceptable is left to the base test, which receives the same log.
        If (potential = ImprovementType.MINIMIZE) Then
            errLog.AddEntry(LogCategories.Warning, "An improvement type of Minimize for " & GetTypeAndIDString() & " is generally not desirable.")
        End If

        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    ''' <summary>
    ''' Creates a clone of this measure
    ''' </summary>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
        Return New AvailabilityModelReliabilityMeasure(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a clone of this measure
    ''' </summary>
    ''' <param name="copyUID">Flag to indicate if the original UID should be copied ( =True - yes, =False do not)</param>
    ''' <param name="forFunc">The function to which the copy will belong</param>
    ''' <returns>The copy</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(ByVal forFunc As ModelFunction, Optional ByVal copyUID As Boolean = False) As ModelReliabilityMeasure
        Return New AvailabilityModelReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    ''' <summary>
    ''' Evaluate this availability reliability measurre
    ''' </summary>
    ''' <param name="config"> The configuration on which to evaluate this Response Attribute</param>
    ''' <param name="installResp">A flag if the computed response should be installed within the configuration</param>
    ''' <returns>The computed response; a percent, all time periods equal to zero</returns>
    ''' <remarks>If the config is nothing or does not have an entry for this model, a default response will be _
    ''' computed (default = no configuration</remarks>
    Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
        'Create a return response object
        Dim vals As New DateRangeMap(Of Double)(myModel.NumTimeIntervals, True)

        ' Every period value and the single value are zero for any config. config is only a
        ' place to store the result and is never read. For a model with 5 time intervals, the
        ' response holds 5 zeros.
        Dim singleVal As Double = 0
        Dim objVals As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = myModel.EnumerateTimeframeRanges()
        ' The response is stored only when installResp is True and a config is given. It is
        ' stored under this model's entry in config, keyed by this measure.
        Dim computedResp As New Response(Nothing, vals, singleVal)

        'install if required to do so, 
        If (installResp AndAlso Not config Is Nothing) Then _
            config.ModelUpgradeConfigs(myModel).Response(Me) = computedResp

        'Finished!
        Return computedResp
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied object for equality
    ''' </summary>
    ''' <param name="obj">The object to compare with</param>
    ''' <returns>A boolean that is True if the obj refers to this object or is a _
    ''' content-wise (not UID) equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' AvailabilityModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then
            Return True
        Else
            ' The cast is to this exact type or a subclass, so an availability measure is
            ' never equal to an MTBF measure, even when their response data match.
            Dim rMeas As AvailabilityModelReliabilityMeasure = TryCast(obj, AvailabilityModelReliabilityMeasure)
            Return (Not rMeas Is Nothing) AndAlso DirectCast(Me, ResponseFunction) = DirectCast(rMeas, ResponseFunction)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied AvailabilityModelReliabilityMeasure for equality
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>True if the same object or a content-wise (not UID) equivalent</returns>
    ''' <remarks>
    ''' <em>Preconditions: None (No explicit null check is done, so a null argument will produce a null _
    ''' reference exception.)</em>
    ''' 
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' AvailabilityModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As AvailabilityModelReliabilityMeasure = TryCast(other, AvailabilityModelReliabilityMeasure)
            ' rMeas only gates the type. The base comparison receives the original argument
            ' and uses idMap to match related GUIDs.
            Return (Not rMeas Is Nothing) AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    ''' <summary>
    ''' Compares this measure to the supplied object for equality excepting GUIDs
    ''' </summary>
    ''' <param name="other">The object to compare with</param>
    ''' <returns>A boolean that is True if the other refers to this object or _
    ''' is any content-wise equivalent _
    ''' </returns>
    ''' <remarks>
    ''' <em>Performance</em>
    ''' <para>Equality with other object types will not validate, so it is O(1), though equality with other _
    ''' AvailabilityModelReliabilityMeasure objects will have linear or greater performance depending on the _
    ''' comparison of the response data</para>
    ''' </remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If (other Is Me) Then
            Return True
        Else
            Dim rMeas As AvailabilityModelReliabilityMeasure = TryCast(other, AvailabilityModelReliabilityMeasure)
            ' rMeas only gates the type, so a measure of another class returns False without
            ' running the base comparison.
            Return (Not rMeas Is Nothing) AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    ''' <summary>
    ''' Completes the de-serialization process by initializing non-serialized components to appropriate values
    ''' </summary>
    ''' <param name="from">The <see cref="IInputArchiveNode">stream</see> to read from</param>
    ''' <param name="errLog">A <see cref="Log">log</see> for recording errors</param>
    ''' <returns>The log containing the errors found (Same as errLog if it was supplied)</returns>
    ''' <remarks> <em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base restores every archived value first, so the checks below see what was
        ' saved, not the constructor's defaults. Each repair is logged as a warning and goes
        ' through a Reset method, because the ChangingStringID and ChangingUnits handlers
        ' below cancel ordinary changes to the name and units.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Check the units (prior to v1.1.2198.16023, all system effect measures had the option of 
        'muliple units (even though they were all essentially the same))
        If (Units <> UNITS_FIXED) Then _
            errLog.AddEntry(LogCategories.Warning, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.") : ResetUnits(UNITS_FIXED)

        'Check the name
        If (StringID <> NAME) Then _
      errLog.AddEntry(LogCategories.Warning, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.") : ResetStringID(NAME)

        'Check if we are using cumulative responses
        If (UseCumulativeResponses) Then _
            errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of cumulative responses for the " & TypeName & _
                            " was true.  This flag is required to be false and so has been reset.") : ResetUseCumulativeResponses(False)

        'and using period responses
        If (Not UsePeriodResponses) Then _
              errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of period responses for the " & TypeName & _
                              " was false.  This flag is required to be true and so has been reset.") : ResetUsePeriodResponses(True)

        'Check if we are using the single value response
        If (UseSingleValueResponse) Then _
            errLog.AddEntry(LogCategories.Warning, "The loaded flag for use of the single value response for the " & TypeName & _
                            " was true.  This flag is required to be false and so has been reset.") : ResetUseSingleValueResponse(False)

        Return errLog
    End Function

#Region "Private Interface"

    ''' <summary>
    ''' These defaults are fractions within the [0, 1] range that this class uses elsewhere: a
    ''' limit of 0.9 displays as 90.00%, below an objective of 1 (100.00%), as for Maximize.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSingleValueResponseData() As ResponseData
        Get
            '(The parameter list here is:
            'Relative importance, Limit, Objective, Stiffness, VBO)
            Return New ResponseDataImpl(1, 0.9, 1, StiffnessLevel.Hard, ValueBeyondObjective.Medium)
        End Get
    End Property

    ''' <summary>
    ''' Installs the default cumulative response data for evaluation if needed
    ''' </summary>
    ''' <param name="undos">The pack which will hold any change events generated by this method</param>
    ''' <remarks><em> Expected To Support Auto-Generated Archive-restore </em> </remarks>
    Protected Overrides Sub InstallDefaultCumulativeResponseData(ByVal undos As IUndoPack)
        'A useful, default assignment of cumulative data
        If (UseCumulativeResponses) Then
            Dim threshold As Double = 0.95 'assume threshold is objective, in cases where we reset
            Dim yrNum As Double = 1.0

            ' One cumulative entry is written for each timeframe range, in the order the time
            ' provider enumerates them. yrNum is 1 for the first range.
            For Each y As DateRange In myTimeProvider.EnumerateTimeframeRanges()
                CumulativeResponseData(y, undos) = New ResponseDataImpl(1, threshold, yrNum, StiffnessLevel.Hard, ValueBeyondObjective.Medium)
                threshold += 0.95
                yrNum += 1
            Next y

        Else
            'we are not using it, so remove it
            ClearCumulativeResponseData(undos)
        End If

    End Sub

    'prevents changing to evaluation mode to internal with cum or sgl val
    'Do not allow cumulative or single value data, as keeps this internal
    Private Sub me_ChangingEvaluationMode(ByVal sender As ResponseFunction, ByVal args As Events.ModifyingValueEventArgs(Of EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' This handler only warns and never cancels. The cumulative and single-value flags are
        ' actually cleared afterwards in me_ChangedEvaluationMode.
        If (args.NewValue = EvaluationModeEnum.Internal AndAlso (UseCumulativeResponses OrElse UseSingleValueResponse)) Then _
            args.Log.AddEntry(LogCategories.Warning, "Use of cumulative and single value responses is not supported for " & _
                                      "an internally evaluated Availability reliability measure.  If you accept this change, cumulative and single " & _
                                      "value response data will be removed.")
    End Sub

    'prevents changing to evaluation mode to internal with cum or sgl val
    Private Sub me_ChangedEvaluationMode(ByVal sender As ResponseFunction, ByVal args As Events.ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        ' Both flags are switched off inside the same undo pack as the mode change, so undoing
        ' the mode change also restores them.
        If (args.NewValue = EvaluationModeEnum.Internal) Then
            'these changes are safe (cannot be cancelled)
            SetUseCumulativeResponses(False, args.UndoPack)
            SetUseSingleValueResponse(False, args.UndoPack)
        End If
    End Sub

    'prevents from changing the name of one of these
    Private Sub me_ChangingStringID(ByVal who As Common.Identified.IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' The cancel is unconditional, so even re-setting the current name is refused. Only
        ' ResetStringID, as used in Deserialize, can change it.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    'ensures units stay same
    Private Sub me_ChangingUnits(ByVal who As ResponseFunction, ByVal args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Setting the units to their current value is allowed. Any other value is cancelled,
        ' so Units stays UNITS_FIXED after construction and load.
        If (args.NewValue <> Units) Then _
            args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", LogCategories.Error)
    End Sub

    'ensures the limit and objective values are in [0, 1]
    Private Sub me_ChangingLimObj(ByVal who As ResponseFunction, ByVal args As Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) _
        Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        ' A Nothing new value is never cancelled, so removing period or cumulative data always
        ' passes this handler. Single-value data is not covered, because only period and
        ' cumulative change events are handled.
        If (Not args.NewValue Is Nothing) Then
            ' Unlike MTBF, this range check applies in every evaluation mode. Values are
            ' fractions, not percentages: 0.95 is accepted and shown as 95.00% by the P2
            ' format, while 95 is rejected. Both ends are inclusive, so 0 and 1 pass.
            If ((args.NewValue.Limit > 1 OrElse args.NewValue.Limit < 0 OrElse _
                args.NewValue.Objective > 1) OrElse args.NewValue.Objective < 0) Then _
                args.CancelWithReason("Availability limit and objective values must be in the range [0, 1].", LogCategories.Error)
        End If
    End Sub

#End Region 'Private Interface

#Region "Construction"

    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="forFunc">The model function which owns this measure</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forFunc As ModelFunction)
        ' Availability is fixed as a period-only measure: period data on, cumulative and
        ' single-value data off, improvement type MAXIMIZE, internal evaluation by default.
        ' Deserialize enforces the same flags on load.
        MyBase.New(forFunc, NAME, UNITS_FIXED, ImprovementType.MAXIMIZE, True, False, False)

        'Complete any response data installation not completed by the base class
        '(It would be called in this object's constructor if the type was not virtual)
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Construct from prototype for repeated use
    ''' </summary>
    ''' <param name="proto">The prototype to construct from</param>
    ''' <param name="forFunc">The model function which owns this measure</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal proto As Model.ReliabilityMeasurePrototype, ByVal forFunc As ModelFunction)
        Me.New(forFunc)
        ' The prototype's improvement type is applied after full construction through the
        ' property, replacing the MAXIMIZE set by the standard constructor.
        ImprovementType = proto.ImprovementType
    End Sub

    ''' <summary>
    ''' Copy Constructor for a model version
    ''' </summary>
    ''' <param name="copy">The copy entity</param>
    ''' <param name="forFunc">The model function to copy to</param>
    ''' <param name="copyUID">Flag if the UID should be copied</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As AvailabilityModelReliabilityMeasure, ByVal forFunc As ModelFunction, _
                   Optional ByVal copyUID As Boolean = True)
        ' In this overload copyUID defaults to True, while the overload without forFunc
        ' defaults to False.
        MyBase.New(copy, forFunc, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The measure to copy</param>
    ''' <param name="copyUID">Optional; specifies if the UID should be copied, by deflt the UID is not copied</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As AvailabilityModelReliabilityMeasure, Optional ByVal copyUID As Boolean = False)
        ' The clone stays on the same function as the source. If the source has been detached,
        ' its myModelFunc is Nothing and the chained constructor fails on forFunc.Model.
        MyBase.New(copy, copyUID)
    End Sub

#End Region '#Construction

End Class
