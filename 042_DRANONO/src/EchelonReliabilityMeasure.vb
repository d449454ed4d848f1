Imports Common
Imports Common.Entities
Imports Common.UtilFuncs
Imports Common.Util
Imports Common.Collections
Imports Common.Logging
Imports Common.Identified
Imports Common.Serialization
Imports Common.Events
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Time

''' <summary>
''' Defines a <see cref="ReliabilityMeasure"/> specific to a particular <see cref="Echelon"/>.  This object is specific because it is required to know its
''' <see cref="EchelonFunction"/> container and its <see cref="Echelon"/>.  Cloning EchelonReliabilityMeasures thus cannot be done in the same way as
''' other reliability measures.
''' </summary>
Public MustInherit Class EchelonReliabilityMeasure
    Inherits ReliabilityMeasure
    Implements IEchelonEntity
    ''' <summary>
    ''' Derived types build their duplicate here, attached to forEchFunc. The other Clone
    ''' overloads either route here or throw.
    ''' </summary>
    Public MustOverride Overloads Function Clone(forEchFunc As EchelonFunction,
                                    Optional copyUID As Boolean = False) As EchelonReliabilityMeasure
    ''' <summary>
    ''' These WithEvents links are set by every constructor and cleared by Detach. While
    ''' attached, myEchelon is always myEchFunc.Echelon and mySOS is myEchelon.SystemOfSystems.
    ''' </summary>
    Protected WithEvents myEchelon As Echelon
    Protected WithEvents mySOS As SystemOfSystems
    Protected WithEvents myEchFunc As EchelonFunction

    Public ReadOnly Property Echelon As Echelon Implements IEchelonEntity.Echelon
        Get
            Return myEchelon
        End Get
    End Property

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IEchelonEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public ReadOnly Property EchelonFunction As EchelonFunction
        Get
            Return myEchFunc
        End Get
    End Property

    Public Overloads Function Clone(forEchelon As Echelon,
                       Optional copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone
        ' Always throws. A measure cannot be rebuilt from an Echelon alone because it must
        ' know its EchelonFunction.
        Throw New ApplicationError("Echelon reliability measures cannot be cloned using the Clone(Echelon) method because they require knowledge of their owning EchelonFunction.  Please use the overload Clone(EchelonFunction)")
    End Function

    Public Overloads Overrides Function Clone(forFunc As [Function],
                                    Optional copyUID As Boolean = False) As FunctionMeasure
        ' A Nothing forFunc also fails this type test. Building the message then calls GetType
        ' on Nothing, which throws NullReferenceException instead of ApplicationError.
        If TypeOf (forFunc) IsNot EchelonFunction Then Throw New ApplicationError("A model performance measure can only be cloned if supplied a EchelonFunction parent.  Received a """ & forFunc.GetType().Name & """.")
        Return Clone(DirectCast(forFunc, EchelonFunction), copyUID)
    End Function
    ''' <summary>
    ''' The three links are cleared before the base detaches. Afterwards Echelon,
    ''' SystemOfSystems and EchelonFunction return Nothing. Setting a WithEvents field to
    ''' Nothing also unhooks its event handlers.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        myEchelon = Nothing
        myEchFunc = Nothing
        MyBase.Detach()
    End Sub
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim o As EchelonReliabilityMeasure = TryCast(obj, EchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' The type test comes first, so a measure of another type is never equal. The final
        ' comparison uses the ResponseFunction = operator instead of the base Equals.
        Return DirectCast(Me, ResponseFunction) = DirectCast(o, ResponseFunction)
    End Function
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim o As EchelonReliabilityMeasure = TryCast(other, EchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' The type is checked before the base comparison, so an echelon measure never matches
        ' a reliability measure of another kind with the same data.
        Return MyBase.Equals(other, idMap)
    End Function
    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim o As EchelonReliabilityMeasure = TryCast(other, EchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function
    ''' <summary>
    ''' Constructor that specifies the <see cref="EchelonFunction"/> parent and all other properties set to their default values.
    ''' </summary>
    ''' <param name="echFunc">The <see cref="EchelonFunction"/> that will own the returned <see cref="EchelonReliabilityMeasure"/></param>
    ''' <exception cref="NullReferenceException">If <paramref name="echFunc"/> is <c>Nothing</c>.</exception>
    Protected Sub New(echFunc As EchelonFunction)
        Me.New(echFunc, String.Empty)
    End Sub
    ''' <summary>
    ''' Constructor that specifies the <see cref="EchelonFunction"/> parent and all other properties.
    ''' </summary>
    ''' <param name="forEchFunc">The <see cref="EchelonFunction"/> that will own this <see cref="EchelonReliabilityMeasure"/></param>
    ''' <param name="name">The name of this <see cref="EchelonReliabilityMeasure"/></param>
    ''' <param name="units">The string units of this <see cref="EchelonReliabilityMeasure"/></param>
    ''' <param name="impType">The <see cref="ImprovementType"/> for this <see cref="EchelonReliabilityMeasure"/></param>
    ''' <param name="usePeriodResps">Flag specifying the use of period-based <see cref="ResponseData"/></param>
    ''' <param name="useCumulativeResps">Flag specifying the use of cumulative <see cref="ResponseData"/></param>
    ''' <param name="useSingleValResps">Flag specifying the use of a single-valued <see cref="ResponseData"/></param>
    ''' <param name="evalMode">The <see cref="ResponseFunction.EvaluationModeEnum"/> specifying how this <see cref="EchelonReliabilityMeasure"/> should be evaluated</param>
    ''' <exception cref="NullReferenceException">If <paramref name="forEchFunc"/> is <c>Nothing</c>.</exception>
    Protected Sub New(forEchFunc As EchelonFunction, name As String,
                      Optional units As String = "",
                      Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                      Optional usePeriodResps As Boolean = True,
                      Optional useCumulativeResps As Boolean = True,
                      Optional useSingleValResps As Boolean = True,
                      Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        ' forEchFunc is dereferenced while the base arguments are evaluated, so a Nothing
        ' function throws NullReferenceException before any field is set.
        MyBase.New(forEchFunc, forEchFunc.SystemOfSystems, name, units, impType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
        ' Order matters here. The echelon is taken from the function and the system of systems
        ' from the echelon, so each step depends on the one before.
        myEchFunc = forEchFunc
        myEchelon = myEchFunc.Echelon
        mySOS = myEchelon.SystemOfSystems
        ' This runs after the three links are set, so overrides that read myEchelon, mySOS or
        ' myTimeProvider see populated fields.
        InstallAllDefaultResponseData()
    End Sub
    ''' <summary>
    ''' The 1 of 2 protected duplication constructors.  This is called by derived classes when Clone is called.  It allows specification of which 
    ''' <see cref="EchelonFunction">EchelonFunction</see> the duplicated object should belong to.
    ''' </summary>
    ''' <param name="copy">The <see cref="EchelonReliabilityMeasure"/> being duplicated</param>
    ''' <param name="copyUID">Flag specifying if the UID is to be copied or not</param>
    ''' <param name="forEchFunc">The <see cref="EchelonFunction"/> to which the duplicated <see cref="EchelonReliabilityMeasure"/> will belong</param>
    ''' <exception cref="NullReferenceException">If <paramref name="forEchFunc"/> is nothing.</exception>
    Protected Sub New(copy As EchelonReliabilityMeasure, forEchFunc As EchelonFunction, Optional copyUID As Boolean = True)
        ' The copy takes its links from forEchFunc, not from copy, so a clone can move to a
        ' different function and echelon.
        MyBase.New(copy, forEchFunc, forEchFunc.SystemOfSystems, copyUID)
        myEchFunc = forEchFunc
        myEchelon = myEchFunc.Echelon
        mySOS = myEchelon.SystemOfSystems
    End Sub
    ''' <summary>
    ''' The 2 of 2 Protected duplication constructors.  The duplicate belongs to the same <see cref="EchelonFunction"/> as the <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="EchelonReliabilityMeasure"/> to be duplicated</param>
    ''' <param name="copyUID">Flag specifying whether the duplicate should copy the UID or if it should generate a new one</param>
    ''' <exception cref="NullReferenceException">If <paramref name="copy"/> is nothing.</exception>
    Protected Sub New(copy As EchelonReliabilityMeasure, Optional copyUID As Boolean = False)
        ' copy must not have been detached. Detach sets myEchFunc to Nothing, and the chained
        ' constructor then throws NullReferenceException on forEchFunc.SystemOfSystems.
        Me.New(copy, copy.myEchFunc, copyUID)
    End Sub
End Class


''' <summary>
''' An <see cref="EchelonReliabilityMeasure"/> for Mean Time Between Failures (MTBF)
''' </summary>
<TypeNameAttribute("mean time between failures (MTBF) echelon reliability measure")>
Public Class MTBFEchelonReliabilityMeasure
    Inherits EchelonReliabilityMeasure

#Region "Constants"
    ''' <summary>
    ''' Fixed units. me_ChangingUnits refuses any other value, and Deserialize restores this
    ''' one.
    ''' </summary>
    Public Const UNITS_FIXED = "Hours"
    Public Const NAME = "Mean Time Between Failures (MTBF)"
#End Region

#Region "EchelonReliabilityMeasure Overrides"
    ''' <summary>
    ''' Gets the string name of this type.
    ''' </summary>
    ''' <returns>The string name of this type as advertised by the <see cref="TypeNameAttribute"/> attribute</returns>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property


    ''' <summary>
    ''' Gets the smallest value that is considered useable information by the 
    ''' Maximizing Improvement Using Past Information (MI-UPI)
    ''' approach to conducting
    ''' <see href ="https://en.wikipedia.org/wiki/Design_of_experiments">Design of Experiments (DoE)</see> studies specifically for evaluating worth.  This is the 
    ''' baseline for evaluating the worth of a test article.
    ''' </summary>
    ''' <returns>Zero since all MTBF's cannot be less than zero</returns>
    Public Overrides ReadOnly Property Baseline As Double
        Get
            ' No MTBF value lies below 0, so 0 serves as the baseline.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Tests a potential <see cref="ImprovementType"/> for this <see cref="MTBFEchelonReliabilityMeasure"/>, logging any issues
    ''' </summary>
    ''' <param name="potential">The potential <see cref="ImprovementType"/> to be tested</param>
    ''' <param name="errLog">An optional <see cref="Log"/> to which entries should be made specifying any errors encountered</param>
    ''' <returns><paramref name="errLog"/> or a new <see cref="Log"/> if errLog is nothing, containing any entries made as a result of this operation</returns>
    ''' <remarks>A <see cref="ImprovementType.MINIMIZE">minimized</see> <paramref name="potential"/> is logged as a warning</remarks>
    Public Overrides Function TestImprovementType(potential As ImprovementType,
                                                  Optional errLog As Log = Nothing) As Log
        ' ValidateLog runs first so AddEntry has a log even when the caller passes Nothing.
        ValidateLog(errLog)
        ' Minimize only adds a warning. Validity is still decided by the base class.
        If potential = ImprovementType.MINIMIZE Then errLog.AddEntry(LogCategories.WARNING, "An improvement type of Minimize for " & GetTypeAndIDString() & " is generally not desirable.", Nothing)
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    ''' <summary>
    ''' Duplicates this measure for the specified <see cref="EchelonFunction"/>.
    ''' </summary>
    ''' <param name="forFunc">The <see cref="EchelonFunction"/> to which the duplicate belongs</param>
    ''' <param name="copyUID">Flag specifying whether the UID should be copied or not.</param>
    ''' <returns>The <see cref="MTBFEchelonReliabilityMeasure"/> which is duplicated.</returns>
    Public Overrides Overloads Function Clone(forFunc As EchelonFunction,
                                              Optional copyUID As Boolean = False) As EchelonReliabilityMeasure
        ' This clone belongs to forFunc. copyUID defaults to False here, while the chained
        ' constructor's own default is True.
        Return New MTBFEchelonReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    Public Overrides Overloads Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' The copy stays in the same EchelonFunction as this measure, so this measure must
        ' still be attached.
        Return New MTBFEchelonReliabilityMeasure(Me, copyUID)
    End Function

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing,
                                                  Optional installResp As Boolean = True) As Response
        ' The map holds one slot per time interval of myTimeProvider.
        Dim dResp As New DateRangeMap(Of Double)(myTimeProvider.NumTimeIntervals, True)
        Dim limVal As Double = 0
        Dim rng As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()
        Dim fullRangeRet As New Response(dResp, Nothing, limVal)
        ' The result is stored in the configuration only when installResp is set and a config
        ' is given. Otherwise it is just returned. Storing it uses myEchelon, which a detached
        ' measure no longer has.
        If installResp AndAlso config IsNot Nothing Then config.EchelonResponse(myEchelon).Response(Me) = fullRangeRet
        Return fullRangeRet
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim o As MTBFEchelonReliabilityMeasure = TryCast(obj, MTBFEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' Only another MTBF measure can be equal, even if an availability measure has the same
        ' response data.
        Return DirectCast(Me, ResponseFunction) = DirectCast(o, ResponseFunction)
    End Function
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim o As MTBFEchelonReliabilityMeasure = TryCast(other, MTBFEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' The type check keeps an MTBF measure from matching an availability measure that has
        ' equal base data.
        Return MyBase.Equals(other, idMap)
    End Function
    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim o As MTBFEchelonReliabilityMeasure = TryCast(other, MTBFEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' Overrides ReliabilityMeasure.Deserialize() to reset this' units and its string name to the static, fixed values since those cannot be changed.
    ''' </summary>
    ''' <param name="typeTag">The serialized typetag</param>
    ''' <param name="from">The <see cref="IInputArchiveNode"/> holding serialized data</param>
    ''' <param name="forAppVersion">The version of the application which requested deserialization.</param>
    ''' <param name="errLog">The <see cref="Log"/> to which error messages should be recorded</param>
    ''' <returns>errLog or if errLog is nothing a new Log containing entries recording any errors encountered</returns>
    Public Overrides Function Deserialize(typeTag As Object,
                                          [from] As Serialization.IInputArchiveNode,
                                          forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        ' The base class loads first so the checks below compare against the saved values. The
        ' log it returns is used for the warnings that follow.
        errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
        ' Bad saved units are repaired and logged as a warning instead of failing the load.
        ' me_ChangingUnits would cancel any change through the normal path, so ResetUnits is
        ' used here.
        If Not Units = UNITS_FIXED Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.", Nothing)
            ResetUnits(UNITS_FIXED)
        End If
        ' Every rename through the normal path is cancelled by me_ChangingStringID, so a wrong
        ' saved name is restored through ResetStringID.
        If Not StringID = NAME Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
            ResetStringID(NAME)
        End If
        ' The three flag checks enforce the layout that Public Sub New sets: period responses
        ' on, cumulative and single value off. A loaded measure therefore ends up like a new
        ' one.
        If UseCumulativeResponses Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            ResetUseCumulativeResponses(False)
        End If
        If UsePeriodResponses = False Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.", Nothing)
            ResetUsePeriodResponses(True)
        End If
        If UseSingleValueResponse Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            ResetUseSingleValueResponse(False)
        End If
        Return errLog
    End Function
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction,
                                          args As ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' A warning is logged when switching to Internal while cumulative or single value
        ' responses are on. The handler only warns and never cancels. The flags themselves are
        ' cleared afterwards by me_ChangedEvaluationMode.
        If args.NewValue <> ResponseFunction.EvaluationModeEnum.Internal OrElse
            (UseCumulativeResponses = False AndAlso Not UseSingleValueResponse) Then
            'nothing to check
        Else
            args.Log.AddEntry(LogCategories.WARNING, "Use of cumulative and single value responses is not supported for an internally evaluated MTBF reliability measure.  If you accept this change, cumulative and single value response data will be removed.", Nothing)
        End If
    End Sub
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction,
                                         args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue <> ResponseFunction.EvaluationModeEnum.Internal Then
            'do nothing
        Else
            ' Both flags are turned off in the same undo pack as the mode change, so undoing
            ' the change to Internal also restores them.
            SetUseCumulativeResponses(False, args.UndoPack, False)
            SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub
#End Region

#Region "XMLComparable Overrides"

#End Region

#Region "IRevertable Overrides"
#End Region

#Region "IStringIdentified Overrides"
    Private Sub me_ChangingStringID(who As IStringIdentified,
                                    args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' The rename is cancelled unconditionally, even when the new name equals the current
        ' one.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.ERROR)
    End Sub
#End Region

#Region "ResponseFunction Overrides"
    Private Sub me_ChangingUnits(who As ResponseFunction,
                                 args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Only a real change is cancelled. Assigning "Hours" again passes.
        If Not args.NewValue = Units Then args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", LogCategories.ERROR)
    End Sub
#End Region

#Region "Properties"

#End Region

#Region "Initializations"
    ''' <summary>
    ''' Constructor which associates this <see cref="MTBFEchelonReliabilityMeasure"/> with the passed <paramref name="forFunc"/> and sets all other parameters to their default values.
    ''' </summary>
    ''' <param name="forFunc">The <see cref="EchelonFunction"/> to which this <see cref="MTBFEchelonReliabilityMeasure"/> belongs.</param>
    ''' <exception cref="NullReferenceException">Thrown if <paramref name="forFunc"/> is <c>Nothing</c></exception>
    Public Sub New(forFunc As EchelonFunction)
        ' These settings are the same ones Deserialize enforces: fixed name and "Hours",
        ' period responses only, internal evaluation and Maximize.
        MyBase.New(forEchFunc:=forFunc, name:=NAME, units:=UNITS_FIXED, impType:=ImprovementType.MAXIMIZE, usePeriodResps:=True, useCumulativeResps:=False, useSingleValResps:=False, evalMode:=ResponseFunction.EvaluationModeEnum.Internal)
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Copy constructor that specifies the <see cref="EchelonFunction"/> to which the copy belongs.
    ''' </summary>
    ''' <param name="copy">The <see cref="MTBFEchelonReliabilityMeasure"/> to be copied</param>
    ''' <param name="forFunc">The <see cref="EchelonFunction"/> to which the new copy should belong</param>
    ''' <param name="copyUID">Flag specifying whether to copy the UID or not.</param>
    ''' <exception cref="NullReferenceException">If <paramref name="forFunc"/> is <c>Nothing</c></exception>
    Public Sub New(copy As MTBFEchelonReliabilityMeasure, forFunc As EchelonFunction,
                   Optional copyUID As Boolean = True)
        ' copyUID defaults to True here, unlike Clone and the same-function copy constructor,
        ' which default to False.
        MyBase.New(copy, forFunc, copyUID)
    End Sub
    ''' <summary>
    ''' Copy constructor for <see cref="MTBFEchelonReliabilityMeasure"/>.  The copy belongs to the same <see cref="EchelonFunction"/> as <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="MTBFEchelonReliabilityMeasure"/> to be copied</param>
    ''' <param name="copyUID">Flag specifying whether the UID should be copied or not.</param>
    ''' <exception cref="NullReferenceException">If <paramref name="copy"/> is <c>Nothing</c>.</exception>
    Public Sub New(copy As MTBFEchelonReliabilityMeasure, Optional copyUID As Boolean = False)
        ' The copy reuses copy's function, so copy must not be detached.
        MyBase.New(copy, copyUID)
    End Sub
#End Region

End Class

''' <summary>
''' <see cref="EchelonReliabilityMeasure"/> for Availability
''' </summary>
<TypeNameAttribute("availability echelon reliability measure")>
Public Class AvailabilityEchelonReliabilityMeasure
    Inherits EchelonReliabilityMeasure

#Region "Constants"
    ''' <summary>
    ''' The unit label is "%", but limits and objectives are stored as fractions in [0, 1], as
    ''' enforced by me_ChangingLimObj.
    ''' </summary>
    Public Const UNITS_FIXED = "%"
    Public Const NAME = "Availability"
#End Region

#Region "EchelonReliabilityMeasure Overrides"

    ''' <summary>
    ''' Gets the string name of this type.
    ''' </summary>
    ''' <returns>The string name of this type as advertised by the <see cref="TypeNameAttribute"/> attribute</returns>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property


    ''' <summary>
    ''' Gets the smallest value that is considered useable information by the 
    ''' Maximizing Improvement Using Past Information (MI-UPI)
    ''' approach to conducting
    ''' <see href ="https://en.wikipedia.org/wiki/Design_of_experiments">Design of Experiments (DoE)</see> studies specifically for evaluating worth.  This is the 
    ''' baseline for evaluating the worth of a test article.
    ''' </summary>
    ''' <returns>Zero since availabilities cannot be less than zero</returns>
    Public Overrides ReadOnly Property Baseline As Double
        Get
            ' An availability cannot fall below 0, so 0 is the baseline.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Tests a potential <see cref="ImprovementType"/> for this <see cref="AvailabilityEchelonReliabilityMeasure"/>, logging any issues
    ''' </summary>
    ''' <param name="potential">The potential <see cref="ImprovementType"/> to be tested</param>
    ''' <param name="errLog">An optional <see cref="Log"/> to which entries should be made specifying any errors encountered</param>
    ''' <returns><paramref name="errLog"/> or a new <see cref="Log"/> if errLog is nothing, containing any entries made as a result of this operation</returns>
    ''' <remarks>A <see cref="ImprovementType.MINIMIZE">minimized</see> <paramref name="potential"/> is logged as a warning</remarks>
    Public Overrides Function TestImprovementType(potential As ImprovementType,
                                                  Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The warning does not reject Minimize. The base class still makes the final decision.
        If potential = ImprovementType.MINIMIZE Then errLog.AddEntry(LogCategories.WARNING, "An improvement type of Minimize for " & GetTypeAndIDString() & " is generally not desirable.", Nothing)
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    Public Overrides Overloads Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' The copy keeps this measure's EchelonFunction, which fails if this measure has been
        ' detached.
        Return New AvailabilityEchelonReliabilityMeasure(Me, copyUID)
    End Function
    Public Overrides Overloads Function Clone(forFunc As EchelonFunction,
                                              Optional copyUID As Boolean = False) As EchelonReliabilityMeasure
        ' The duplicate is attached to forFunc and takes its echelon and system of systems
        ' from it.
        Return New AvailabilityEchelonReliabilityMeasure(Me, forFunc, copyUID)
    End Function

    ''' <summary>
    ''' Evaluates the value of this <see cref="AvailabilityEchelonReliabilityMeasure"/> for the supplied <paramref name="config"/>.
    ''' </summary>
    ''' <param name="config">The <see cref="SOSUpgradeConfiguration"/> for which this measure is to be evaluated.</param>
    ''' <param name="installResp">Flag specifying to install the results as the response.</param>
    ''' <returns>A <see cref="Response"/> container holding the evaluation values and the limit value.</returns>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing,
                                       Optional installResp As Boolean = True) As Response
        Dim dResp As New DateRangeMap(Of Double)(myTimeProvider.NumTimeIntervals, True)
        Dim limVal As Double = 0
        Dim rng As IReadOnlySortedIndexSet(Of DateRange) = mySOS.EnumerateTimeframeRanges()
        Dim fullRangeRet As New Response(dResp, Nothing, limVal)
        ' The result is stored under this measure in the echelon's response only when
        ' installResp is True and config is not Nothing. It needs myEchelon, so the measure
        ' must not be detached.
        If installResp AndAlso config IsNot Nothing Then config.EchelonResponse(myEchelon).Response(Me) = fullRangeRet
        Return fullRangeRet
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim o As AvailabilityEchelonReliabilityMeasure = TryCast(obj, AvailabilityEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' Only another availability measure can be equal, even when an MTBF measure has the
        ' same response data.
        Return DirectCast(Me, ResponseFunction) = DirectCast(o, ResponseFunction)
    End Function
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim o As AvailabilityEchelonReliabilityMeasure = TryCast(other, AvailabilityEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        ' The type test stops an availability measure from matching an MTBF measure with equal
        ' base data.
        Return MyBase.Equals(other, idMap)
    End Function
    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim o As AvailabilityEchelonReliabilityMeasure = TryCast(other, AvailabilityEchelonReliabilityMeasure)
        If o Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' Overrides ReliabilityMeasure.Deserialize() to reset this' units and its string name to the static, fixed values since those cannot be changed.
    ''' </summary>
    ''' <param name="typeTag">The serialized typetag</param>
    ''' <param name="from">The <see cref="IInputArchiveNode"/> holding serialized data</param>
    ''' <param name="forAppVersion">The version of the application which requested deserialization.</param>
    ''' <param name="errLog">The <see cref="Log"/> to which error messages should be recorded</param>
    ''' <returns>errLog or if errLog is nothing a new Log containing entries recording any errors encountered</returns>
    Public Overrides Function Deserialize(typeTag As Object,
                                          [from] As Serialization.IInputArchiveNode,
                                          forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        ' The base class loads first so the checks below see the saved values. Each mismatch
        ' is logged as a warning and repaired, never rejected.
        errLog = MyBase.Deserialize(typeTag, [from], forAppVersion, errLog)
        ' me_ChangingUnits cancels any real units change, so the fixed "%" is restored through
        ' ResetUnits.
        If Not Units = UNITS_FIXED Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded units for the " & TypeName & " was """ & Units & """.  The units are now required to be """ & UNITS_FIXED & """ and so have been reset.", Nothing)
            ResetUnits(UNITS_FIXED)
        End If
        ' me_ChangingStringID cancels every rename, so the fixed name is restored through
        ' ResetStringID.
        If Not StringID = NAME Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded name for the " & TypeName & " was """ & StringID & """.  The name is now required to be """ & NAME & """ and so has been reset.", Nothing)
            ResetStringID(NAME)
        End If
        ' These flag checks match the constructor defaults of period on, cumulative off and
        ' single value off.
        If UseCumulativeResponses Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of cumulative responses for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            ResetUseCumulativeResponses(False)
        End If
        If UsePeriodResponses = False Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of period responses for the " & TypeName & " was false.  This flag is required to be true and so has been reset.", Nothing)
            ResetUsePeriodResponses(True)
        End If
        If UseSingleValueResponse Then
            errLog.AddEntry(LogCategories.WARNING, "The loaded flag for use of the single value response for the " & TypeName & " was true.  This flag is required to be false and so has been reset.", Nothing)
            ResetUseSingleValueResponse(False)
        End If
        Return errLog
    End Function


    ''' <summary>
    ''' Gets the default <see cref="ResponseData"/> that defines the single-valued response for this performance measure.
    ''' </summary>
    ''' <returns>A <see cref="ResponseData"/> with limit 0.9 and objective 1</returns>
    Protected Overrides ReadOnly Property DefaultSingleValueResponseData As ResponseData
        Get
            ' The limit (second argument) sits below the objective (third), as this measure is
            ' maximized by default.
            Return New ResponseFunction.ResponseDataImpl(1, 0.9, 1, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
        End Get
    End Property

    ''' <summary>
    ''' Installs the default <see cref="ResponseData"/> for all defined cumulative timeframes, or clears them if cumulative responses are not used.
    ''' </summary>
    Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
        ' Data is only installed while cumulative responses are in use. Otherwise any existing
        ' cumulative data is cleared in the same undo pack, so it cannot outlive the flag.
        If UseCumulativeResponses Then
            Dim worth As Double = 0.95
            Dim obj As Double = 1
            ' Each successive timeframe raises the second argument by 0.95 and the third by 1,
            ' while the first stays 1. For three timeframes this gives (1, 0.95, 1), (1, 1.9,
            ' 2) and (1, 2.85, 3).
            For Each rng As DateRange In myTimeProvider.EnumerateTimeframeRanges
                CumulativeResponseData(rng, undos) = New ResponseFunction.ResponseDataImpl(1, worth, obj, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
                worth += 0.95
                obj += 1
            Next
        Else
            'else don't try to set
            ClearCumulativeResponseData(undos)
        End If
    End Sub
#End Region

#Region "XMLComparable Overrides"

#End Region

#Region "IRevertable Overrides"
#End Region

#Region "ResponseFunction Overrides"
    Private Sub me_ChangingEvaluationMode(sender As ResponseFunction,
                                          args As ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
        ' Same rule as for MTBF. The warning appears if cumulative or single value responses
        ' are on when moving to Internal. The change is never cancelled here.
        If args.NewValue <> ResponseFunction.EvaluationModeEnum.Internal OrElse
            (UseCumulativeResponses = False AndAlso Not UseSingleValueResponse) Then
            'nothing to check
        Else
            args.Log.AddEntry(LogCategories.WARNING, "Use of cumulative and single value responses is not supported for an internally evaluated Availability reliability measure.  If you accept this change, cumulative and single value response data will be removed.", Nothing)
        End If
    End Sub
    Private Sub me_ChangedEvaluationMode(sender As ResponseFunction,
                                         args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
        If args.NewValue <> ResponseFunction.EvaluationModeEnum.Internal Then
            'do nothing
        Else
            ' Clearing both flags in the mode change's undo pack keeps the two steps undoable
            ' together.
            SetUseCumulativeResponses(False, args.UndoPack, False)
            SetUseSingleValueResponse(False, args.UndoPack, False)
        End If
    End Sub
#End Region

#Region "IStringIdentified Overrides"
    Private Sub me_ChangingStringID(who As IStringIdentified,
                                    args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Every rename is cancelled, including one to the same name.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.ERROR)
    End Sub
#End Region

#Region "IUnitsIdentified Overrides"
    Private Sub me_ChangingUnits(who As ResponseFunction,
                                 args As ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
        ' Only a different value is cancelled. Reassigning "%" is allowed.
        If Not args.NewValue = Units Then args.CancelWithReason("The units of the " & GetTypeAndIDString() & " cannot be changed.", LogCategories.ERROR)
    End Sub
#End Region

#Region "Properties"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Guards the availability period and cumulative response data. Limit and objective are
    ''' fractions even though the units are "%": a limit of 0.95 passes, while 95 is cancelled.
    ''' Both bounds are inclusive, so 0 and 1 are accepted.
    ''' </summary>
    Private Sub me_ChangingLimObj(who As ResponseFunction,
                                  args As ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingPeriodResponseData, Me.ChangingCumulativeResponseData
        ' A Nothing value means the defaults are being restored, which is always allowed. This
        ' test must come before the range check below, which reads NewValue.Limit.
        If args.NewValue Is Nothing Then 'the defaults were set.  This is always allowed
            Return
        ElseIf EvaluationMode <> ResponseFunction.EvaluationModeEnum.Internal Then
            Return 'not evaluated internally
        End If
        If args.NewValue.Limit > 1 OrElse
           args.NewValue.Limit < 0 OrElse
           args.NewValue.Objective > 1 OrElse
           args.NewValue.Objective < 0 Then args.CancelWithReason("Availability limit and objective values must be in the range [0, 1].", LogCategories.ERROR)
    End Sub
#End Region

#Region "Initializations"

    ''' <summary>
    ''' Constructor which associates this <see cref="AvailabilityEchelonReliabilityMeasure"/> with the passed <paramref name="forFunc"/> and sets all other parameters to their default values.
    ''' </summary>
    ''' <param name="forFunc">The <see cref="EchelonFunction"/> to which this <see cref="AvailabilityEchelonReliabilityMeasure"/> belongs.</param>
    ''' <exception cref="NullReferenceException">Thrown if <paramref name="forFunc"/> is <c>Nothing</c></exception>
    Public Sub New(forFunc As EchelonFunction)
        ' The name, "%", the period-only flags and internal evaluation set here are the values
        ' that Deserialize restores on load.
        MyBase.New(forEchFunc:=forFunc, name:=NAME, units:=UNITS_FIXED, impType:=ImprovementType.MAXIMIZE, usePeriodResps:=True, useCumulativeResps:=False, useSingleValResps:=False, evalMode:=ResponseFunction.EvaluationModeEnum.Internal)
        InstallAllDefaultResponseData()
    End Sub


    ''' <summary>
    ''' Copy constructor that specifies the <see cref="EchelonFunction"/> to which the copy belongs.
    ''' </summary>
    ''' <param name="copy">The <see cref="AvailabilityEchelonReliabilityMeasure"/> to be copied</param>
    ''' <param name="forFunc">The <see cref="EchelonFunction"/> to which the new copy should belong</param>
    ''' <param name="copyUID">Flag specifying whether to copy the UID or not.</param>
    ''' <exception cref="NullReferenceException">If <paramref name="forFunc"/> is <c>Nothing</c></exception>
    Public Sub New(copy As AvailabilityEchelonReliabilityMeasure, forFunc As EchelonFunction,
                   Optional copyUID As Boolean = True)
        ' copyUID defaults to True when called directly. Clone passes False unless told
        ' otherwise.
        MyBase.New(copy, forFunc, copyUID)
    End Sub
    ''' <summary>
    ''' Copy constructor for <see cref="AvailabilityEchelonReliabilityMeasure"/>.  The copy belongs to the same <see cref="EchelonFunction"/> as <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="AvailabilityEchelonReliabilityMeasure"/> to be copied</param>
    ''' <param name="copyUID">Flag specifying whether the UID should be copied or not.</param>
    ''' <exception cref="NullReferenceException">If <paramref name="copy"/> is <c>Nothing</c>.</exception>
    Public Sub New(copy As AvailabilityEchelonReliabilityMeasure, Optional copyUID As Boolean = False)
        ' copy must still be attached, because its function becomes the new measure's owner.
        MyBase.New(copy, copyUID)
    End Sub
#End Region

End Class
