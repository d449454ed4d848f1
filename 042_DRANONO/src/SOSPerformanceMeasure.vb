Imports Common.Exceptions
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
''' <summary>
''' A system of systems <see cref="PerformanceMeasure">PerformanceMeasure</see>.
''' </summary>
''' <remarks>
''' Note that each <c>SOSPerformanceMeasure</c> is associated with a 
''' <see cref="SOSFunction">SOSFunction</see>.</remarks>
<TypeNameAttribute("system of systems performance measure")>
Public MustInherit Class SOSPerformanceMeasure
    Inherits PerformanceMeasure
    Implements ISOSEntity

#Region "Fields & Auto-Properties"

    ''' <summary>
    ''' The <c>SystemOfSystems</c> containing <c>Me</c>
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>
    ''' The <c>SOSFunction</c> for which <c>Me</c> is a <c>PerformanceMeasure</c>.
    ''' </summary>
    Protected WithEvents mySOSFunc As SOSFunction

    ''' <inheritdoc cref="ISOSEntity.Clone(SystemOfSystems, Boolean)"/>
    Public MustOverride Overloads Function Clone(forSOSFunc As SOSFunction,
                                        Optional copyUID As Boolean = False) As SOSPerformanceMeasure

#End Region

#Region "Properties"

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            ' Set from the function's SOS at construction, not tracked later if the function
            ' changes SOS.
            Return mySOS
        End Get
    End Property

    Public ReadOnly Property SOSFunction As SOSFunction
        Get
            Return mySOSFunc
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of SOSPerformanceMeasure)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Always throws, because a measure cannot be placed without its SOSFunction. Code that
    ''' clones through ISOSEntity must route measures to Clone(SOSFunction).
    ''' </summary>
    Public Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        Throw New ApplicationError("System of systems performance measures cannot be cloned using the Clone(SystemOfSystems) method " &
                                   "because they require knowledge of their owning SOSFunction.  " &
                                   "Please use the overload Clone(SOSFunction)")
    End Function

    Public Overrides Overloads Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
        ' Any parent other than an SOSFunction is rejected with an ApplicationError naming the
        ' received type.
        If TryCast(forFunc, SOSFunction) Is Nothing Then _
        Throw New ApplicationError("A system of systems performance measure can only be cloned if supplied an " &
                                   "SOSFunction parent.  Received a """ & forFunc.GetType().Name & """.")
        ' Delegates to the MustOverride Clone(SOSFunction), so each subclass builds its own
        ' copy.
        Return Me.Clone(CType(forFunc, SOSFunction), copyUID)

    End Function

    ''' <summary>
    ''' Clears both the SOS and the function link before the base detach.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        mySOSFunc = Nothing
        MyBase.Detach()
    End Sub

#Region "Equality Members"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tObj As SOSPerformanceMeasure = TryCast(obj, SOSPerformanceMeasure)
        If tObj Is Nothing Then Return False
        ' The casts make the comparison use the equality operator declared for
        ' ResponseFunction.
        Return CType(Me, ResponseFunction) = CType(tObj, ResponseFunction)
    End Function

    ''' <summary>
    ''' The type check comes before the base comparison, so only SOS performance measures can
    ''' match.
    ''' </summary>
    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim asSOSPM As SOSPerformanceMeasure = TryCast(other, SOSPerformanceMeasure)
        If asSOSPM Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return True
    End Function

    Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim asSOSPM As SOSPerformanceMeasure = TryCast(other, SOSPerformanceMeasure)
        If asSOSPM Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return True
    End Function

#End Region

#End Region

#Region "Construction & Cloning"
    ''' <summary>
    ''' Makes a new system of systems performance measure with a default <c>Name</c> for use
    ''' within the system of systems specified by the parent
    ''' <paramref name="sosFunc"/>.
    ''' </summary>
    Protected Sub New(sosFunc As SOSFunction)
        ' Defaults are an empty name, empty units, MINIMIZE, period, cumulative and
        ' single-value responses all on, and Internal evaluation mode.
        Me.New(sosFunc, String.Empty,, ImprovementType.MINIMIZE,,,,
               ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' Makes a new system of systems performance measure for use in the system of systems.
    ''' named <paramref name="name"/> in the context of the
    ''' system of systems specified by <paramref name="forSOSFunc"/>. Its
    ''' <paramref name="units"/> are set to the specified value. Its
    ''' <paramref name="impType"/> are set to the given value, and 
    ''' the period, cumulative, and option response domains are 
    ''' set as specified.
    ''' </summary>
    Protected Sub New(forSOSFunc As SOSFunction,
                      name As String,
                      Optional units As String = "",
                      Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                      Optional usePeriodResps As Boolean = True,
                      Optional useCumulativeResps As Boolean = True,
                      Optional useSingleValResps As Boolean = True,
                      Optional evalMode As ResponseFunction.EvaluationModeEnum =
                       ResponseFunction.EvaluationModeEnum.Internal)
        ' forSOSFunc is dereferenced here before anything else, so Nothing throws a
        ' NullReferenceException.
        MyBase.New(forSOSFunc, forSOSFunc.SystemOfSystems, name, units, impType, usePeriodResps, useCumulativeResps,
                   useSingleValResps, evalMode)
        mySOSFunc = forSOSFunc
        ' The SOS is always taken from the function, so a new measure and its function share
        ' one SOS.
        mySOS = mySOSFunc.SystemOfSystems
        ' Runs after both links are set, so anything it calls can use mySOS and mySOSFunc. The
        ' copy constructors do not call it.
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/>. Sets its <c>UID</c> to match <paramref name="copy"/> if
    ''' <paramref name="copyUID"/> is <c>True</c> and generates a new one if <paramref name="copyUID"/> is
    ''' <c>False</c>. Its parent is <paramref name="forSOSFunc"/>.
    ''' </summary>
    Protected Sub New(copy As SOSPerformanceMeasure, forSOSFunc As SOSFunction, Optional copyUID As Boolean = True)
        ' The SOS again comes from the target function rather than from the copy.
        MyBase.New(copy, forSOSFunc, forSOSFunc.SystemOfSystems, copyUID)
        mySOSFunc = forSOSFunc
        mySOS = mySOSFunc.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/>. Sets its <c>UID</c> to match <paramref name="copy"/> if
    ''' <paramref name="copyUID"/> is <c>True</c> and generates a new one if <paramref name="copyUID"/> is
    ''' <c>False</c>. Both have the same <c>SOSFunction</c> parent.
    ''' </summary>
    Protected Sub New(copy As SOSPerformanceMeasure, Optional copyUID As Boolean = False)
        ' Keeps the copy's function. A detached copy has no function, and the constructor
        ' above then throws.
        Me.New(copy, copy.mySOSFunc, copyUID)
    End Sub

#End Region

End Class
