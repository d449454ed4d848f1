Imports System.Linq

Imports TMO.EchelonConstraint

Imports Common
Imports Common.Collections
Imports Common.Collections.Extensions
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Represents a cost constraint for a particular Echelon. 
''' </summary>
<TypeNameAttribute("echelon cost constraint")>
Public Class EchelonCostConstraint
    Inherits EchelonConstraint

    ''' <summary>
    ''' Fixed constraint name. Deserialize resets any other loaded name to this, and
    ''' me_ChangingStringID cancels every rename.
    ''' </summary>
    Public Const NAME As String = "Cost"

    ' An enumeration of all the errors this class can generate.
    Private Enum ERRS
        ''' <summary>
        ''' Enum values are used as integer keys into LOGENTMGR; each needs a prototype in the
        ''' shared constructor.
        ''' </summary>
        BAD_IMP_TYPE
        BAD_NAME
    End Enum

    ''' <summary>
    ''' Shared by all instances. The prototypes are filled once by the shared constructor, before
    ''' any instance can log.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(EchelonCostConstraint), False)
    ''' <summary>
    ''' Each ERRS value gets its prototype here. An entry added without one would have no message to
    ''' format.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.BAD_IMP_TYPE) = MakePrototype(LogCategories.WARNING, "An improvement type of Maximize for {0} is generally not desirable.",
                                                               "While there is no algorithmic problem with attempting to maximize a cost value, since it is so unusual in practice, this warning is generated.  " &
                                                                   "If this is the intent, then this warning can be safely ignored.",
                                                               "The type and name of the constraint.")
        LOGENTMGR.Prototype(ERRS.BAD_NAME) = MakePrototype(LogCategories.WARNING, "The loaded name for the {0} were ""{1}"".  The name is now required to be ""{2}"" and so has been reset.",
                                                           "The cost constraint name cannot be changed.  An attempt to modify the input file directly (outside of TMO) will generate this warning.",
                                                           "The type of the constraint.", "The read in name.", "The required name that will be used instead of the read in one.")
    End Sub

    ''' <summary>
    ''' Gets the type name of this type from its TypeNameAttribute.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of EchelonCostConstraint)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Appends to the given list prototypes for every type of log entry this class uses.
    ''' </summary>
    ''' <param name="into">The list to which the prototypes will be appended.</param>
    ''' <remarks>This method is for documentation/resource generation only and has no impact on the run-time behavior of the entity.</remarks>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' Base prototypes come first, then this class's own, so the list follows the inheritance
        ' order.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all log entry types used by this class and its superclasses.
    ''' </summary>
    ''' <param name="reg">The registry with which the log entries are to be registered.</param>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Constraint's entries are registered before this class's own.
        Constraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Maximize is allowed. It only adds a warning, and the base check still decides the result.
    ''' </summary>
    Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The message has a single placeholder, filled with the type-and-ID string.
        If potential = ImprovementType.MAXIMIZE Then LOGENTMGR.AddEntryIf(ERRS.BAD_IMP_TYPE, errLog, Me, TMODriver.LogEntryRegistry, GetTypeAndIDString())
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    ''' <summary>
    ''' Creates a new echelon cost constraint that is independent of the original but is identical to the original in every way 
    ''' except however it differs as a result of the ID being copied or not.
    ''' </summary>
    ''' <param name="copyUID">True if the UID should be copied and false otherwise.</param>
    ''' <returns>the clone.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' By default the clone gets a new UID and stays on this constraint's echelon.
        Return New EchelonCostConstraint(Me, copyUID)
    End Function

    ''' <summary>
    ''' Clones this <see cref="EchelonCostConstraint">echelon cost constraint</see> so that the clone's parent is the given echelon.
    ''' </summary>
    ''' <param name="forEch">The (<see cref="Echelon.Clone">clone of the</see>) echelon for which the returned
    '''   <see cref="EchelonCostConstraint">echelon cost constraint</see> is to be returned.  If Nothing, the clone
    '''   will not be tied to a specific echelon.</param>
    ''' <returns>The cloned echelon cost constraint.</returns>
    Public Overrides Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity
        Return New EchelonCostConstraint(Me, forEch, copyUID)
    End Function

    ''' <summary>
    ''' The reference check short-circuits self-comparison. TryCast yields Nothing for any other
    ''' type, so only two cost constraints can compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Me) Then Return True
        Dim c As EchelonCostConstraint = TryCast(obj, EchelonCostConstraint)
        Return Not c Is Nothing AndAlso Me = c
    End Function

    ''' <see cref="Entity.Equals(IEntity, GUIDMapManager)"/>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True
        Dim c As EchelonCostConstraint = TryCast(other, EchelonCostConstraint)
        ' The type test comes first, so another constraint type with matching base data is never
        ' equal to this one.
        Return Not c Is Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    ''' <see cref="IUniquelyIdentifed.NonGUIDEquals(IUniquelyIdentifed)"/>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True
        Dim c As EchelonCostConstraint = TryCast(other, EchelonCostConstraint)
        ' The same type gate as Equals, with the GUID-independent comparison left to the base.
        Return Not c Is Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    ''' <see cref="EchelonConstraint">EchelonConstraint.Deserialize</see>
    Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
        ' The base reads everything first. The name check must follow it so the fixed name wins
        ' over whatever was in the file.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' A mismatch is logged with the loaded name before the reset, so the warning can still
        ' show both values.
        If (StringID() <> NAME) Then
            LOGENTMGR.AddEntryIf(ERRS.BAD_NAME, errLog, Me, TMODriver.LogEntryRegistry, TypeName, StringID, NAME)
            ' Ordinary renames are cancelled by me_ChangingStringID, so ResetStringID is the route
            ' used here.
            ResetStringID(NAME)
        End If
        Return errLog
    End Function

    Private Sub me_ChangingStringID(who As IStringIdentified, args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' This cancels every change regardless of the new value, including one that sets the name
        ' to NAME again.
        args.CancelWithReason("The " & TypeName() & " name is fixed.  While some of its properties can be changed, its name cannot.")
    End Sub

    ''' <summary>
    ''' Initializes this echelon constraint with default units and data.
    ''' </summary>
    ''' <param name="ech">The echelon the constraint is for.</param>
    Public Sub New(ech As Echelon)
        ' Defaults are Dollars, Minimize, period and cumulative responses on, single value off,
        ' and internal evaluation.
        MyBase.New(ech, NAME, "Dollars", ImprovementType.MINIMIZE, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' Initializes this cost constraint from the given prototype.
    ''' </summary>
    ''' <param name="proto">The prototype to use as the basis for this echelon constraint.</param>
    ''' <param name="forEchelon">The echelon for which this constraint is created.</param>
    Public Sub New(proto As Echelon.ConstraintPrototype, forEchelon As Echelon)
        ' Units and flags come from the prototype. The name and the evaluation mode are fixed
        ' here.
        MyBase.New(forEchelon, NAME, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' Initializes this new constraint to its default values.
    ''' </summary>
    ''' <param name="ech">The parent for this constraint.</param>
    ''' <param name="units">The units of this constraint.</param>
    ''' <param name="improvementType">The improvement type</param>
    ''' <param name="usePeriodResps">Flag indicating whether responses for individual time periods should be used (true) or not (false).</param>
    ''' <param name="useCumulativeResps">Flag indicating whether cumulative responses should be used (true) or not (false).</param>
    ''' <param name="useSingleValResps">Flag indicating whether a single value response should be used (true) or not (false).</param>
    ''' <param name="evalMode">The mode of evaluation typically used for this response.</param>
    Public Sub New(ech As Echelon, units As String, Optional improvementType As ImprovementType = ImprovementType.MINIMIZE, Optional usePeriodResps As Boolean = True,
                   Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = False,
                   Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        ' The name is always NAME, while units are up to the caller.
        MyBase.New(ech, NAME, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    End Sub

    ''' <summary>
    ''' Copy ctor.
    ''' </summary>
    ''' <param name="copy">The thing being copied.</param>
    ''' <param name="forEch">The <see cref="Echelon.Clone">clone of the</see>
    '''   <see cref="EchelonConstraint.[Echelon]">echelon</see> for which the cloned 
    '''   <paramref name="copy">constraint</paramref> is being created.</param>
    ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
    Public Sub New(copy As EchelonCostConstraint, forEch As Echelon, Optional copyUID As Boolean = True)
        ' copyUID defaults to True here but to False in the other copy constructor and in Clone.
        MyBase.New(copy, forEch, copyUID)
    End Sub

    ''' <summary>
    ''' Copy ctor.
    ''' </summary>
    ''' <param name="copy">The thing being copied.</param>
    ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
    Public Sub New(copy As EchelonCostConstraint, Optional copyUID As Boolean = False)
        ' The copy stays attached to the same echelon as the original.
        Me.New(copy, copy.Echelon, copyUID)
    End Sub

End Class
