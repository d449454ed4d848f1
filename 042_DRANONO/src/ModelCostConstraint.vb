Option Explicit On
Option Strict On
Option Infer Off

Imports tdw = System.Diagnostics.Trace

Imports sValue = System.Double

Imports Common
Imports Common.Collections
Imports Common.Data.PrimitiveValues
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.StringID
Imports Common.ConditionedObservable
Imports Common.Entities
Imports c_Str = Common.Util.UtilFuncs

Imports Common.Logging
Imports logUtil = Common.Logging.UtilFuncs

<Common.Util.TypeName("model cost constraint")>
Partial Public NotInheritable Class ModelCostConstraint
    Inherits ModelConstraint

#Region "Shared Members"

    ''' <summary>
    ''' Fixed name of the cost constraint. The constructor sets it, Deserialize restores it, and the
    ''' ChangingStringID handler refuses any rename.
    ''' </summary>
    Public Const NAME As String = "Cost"

    ''' <summary>
    ''' Shared by all instances. It is registered once through RegisterAllLogEntries and listed by
    ''' GetEntryPrototypes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(ModelCostConstraint), False)

#End Region


#Region "Properties"

    ''' <inheritdoc />
    ''' <value>"C2"</value>
    ''' <remarks>Overridden. Cost. </remarks>
    Public Overrides ReadOnly Property PreferredFormat() As String
        Get
            ' Standard .NET currency format with two decimals. For example, 1234.5 shows as
            ' $1,234.50 under an en-US culture.
            Return "C2"
        End Get
    End Property


    ''' <summary>
    ''' The type name is derived from the type-level TypeNameAttribute.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            ' Resolves to the text given in the TypeName attribute on this class.
            Return c_Str.GetTypeName(Of ModelCostConstraint)(Me, "Name")
        End Get
    End Property


#Region "Log Algorithm State"

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes are added first and this class's own prototypes after them, so the list
        ' runs from general to specific.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#End Region  ' Log Algorithm State
#End Region  ' Properties

#Region "Initialization Helper"

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Shared methods are not virtual, so each subclass has to register the base Constraint
        ' entries itself before adding its own.
        Constraint.RegisterAllLogEntries(reg)

        LOGENTMGR.RegisterAllEntries(reg)

    End Sub

#End Region  ' Initialization Helper


    ''' <summary>
    ''' Tests whether a potential new <see cref="ImprovementType"/> for the 
    ''' cost constraint should be allowed.
    ''' </summary>
    ''' <param name="potential">The potential value.  Cannot be the 
    ''' <see cref="ImprovementType.Unknown"/> value.</param>
    ''' <param name="errLog">Optional log to which the method adds hints about a 
    ''' failure, or causes it to throw an exception.</param>
    ''' <returns>Failure (<c>False</c>) if the potential <c>ImprovementType</c> is not allowed, or 
    ''' success (<c>True</c>) if it is.</returns>
    ''' <remarks>Overrides base class to add checking that the type cannot be changed from the fixed 
    ''' type of "minimize"..</remarks>
    Public Overrides Function TestImprovementType(ByVal potential As ImprovementType, _
                                                  Optional ByVal errLog As Log = Nothing) As Log
        ' Both checks write to the same log: this fixed-type check first, then the base rules. The
        ' value passed is the opposite of the Minimize type the constructor sets. The probability
        ' constraint mirrors this by passing Minimize against its Maximize default.
        errLog = CheckImprovementType(potential, ImprovementType.Maximize, errLog)  ' may throw if log is Nothing.
        Return MyBase.TestImprovementType(potential, errLog)
    End Function


#Region "Cloning"

    ''' <summary>
    ''' Creates a copy of this <c>ModelCostConstraint</c> not (yet) 
    ''' associated with a <see cref="Model"/>.
    ''' </summary>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <returns>An independent <c>ModelCostConstraint</c></returns>
    ''' <remarks>Extends the base class implementation.</remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' copyUID is passed explicitly, so the copy constructor's own default never applies here.
        Return New ModelCostConstraint(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a copy of this <c>ModelCostConstraint</c> with its <see cref="ModelEntity.Model"/>
    ''' set to a specified <see cref="Model"/> instance.
    ''' </summary>                           
    ''' <param name="forModel">The Model to which the clone will belong.  Cannot be 
    ''' <c>Nothing</c>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <returns>An independent <c>ModelCostConstraint</c>.</returns>
    ''' <remarks>Extends the base class implementation as needed.</remarks>
    Public Overrides Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity
        ' This copy constructor defaults copyUID to True when called directly. Here the caller's
        ' value is passed through instead, and that value is False by default.
        Return New ModelCostConstraint(Me, forModel, copyUID)
    End Function
#End Region  ' Cloning


#Region "Equality"

    ''' <summary>
    ''' Determines whether this <c>ModelCostConstraint</c> is equal to another <see cref="IEntity"/>.
    ''' </summary>
    ''' <param name="other">The other Entity to check against.</param>                                           
    ''' <param name="idMap">Map to accomodate different IDs of other associated Entities.
    ''' Cannot be <c>Nothing</c>.</param>
    ''' <returns><c>True</c> if this instance is equal to other, <c>False</c> if not.</returns>
    ''' <remarks>Overrides the base class implementation.</remarks>
    Public Overrides Function Equals(ByVal other As IEntity, _
                                     ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        ' The type test comes before the base comparison, so another constraint type never
        ' compares equal even when its base fields match.
        Dim otherAsCost As ModelCostConstraint = TryCast(other, ModelCostConstraint)
        If otherAsCost Is Nothing Then Return False

        Return MyBase.Equals(other, idMap)
    End Function


    ''' <summary>
    ''' Checks equality with a specified Identified object ignoring the UIDs.
    ''' </summary>
    ''' <param name="other">The other Identified to be compared.  May be <c>Nothing</c>.</param>
    ''' <returns><c>True</c> if the two instance are equal ignoring their UIDs, <c>False</c> otherwise.</returns>
    ''' <remarks>This instance overrides the base class method.</remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        ' Nothing, or any other identified type, fails this cast and gives False before the base
        ' comparison runs.
        Dim otherAsCost As ModelCostConstraint = TryCast(other, ModelCostConstraint)
        If otherAsCost Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

#End Region  ' Equality


#Region "XML Serialization"


    ''' <summary>
    ''' Deserializes this <c>ModelCostConstraint</c> from XML.
    ''' </summary>
    ''' <param name="typeTag">The type name of this serialized instance.</param>
    ''' <param name="from"> The <see cref="IInputArchiveNode"/> to deserialize from.  
    ''' To deserialize from an <see cref="Opening"/>&lt;TypeTag&gt; XML tag
    ''' its <see cref="Opening.Name">name</see> must match typeTag.To deserialize from
    ''' an attribute its <see cref="Identified.Name">name</see> must match typeTag.
    ''' Cannot be <b>Nothing</b>.</param>
    ''' <param name="forAppVersion">The <see cref="System.Version">Version</see>
    ''' of the serializing application. If <b>Nothing</b> or unspecified, the current
    ''' application version is assumed.</param>
    ''' <param name="errLog">Optional (<b>Nothing</b> by default) <see cref="Log"/>
    ''' on which to log errors if the <see cref="IOutputArchiveNode"/> is for a different version and
    ''' <paramref name="forAppVersion"/> is earlier than a change in the serialization format.
    ''' You should always pass the same log to all calls to Deserialize.  You must
    ''' check <paramref name="errLog"/> to be sure no errors occurred.  Deserialization can still
    ''' succeed with errors logged to <paramref name="errLog"/>, in which case state might not
    ''' be completely recovered.</param>
    ''' <returns>The <paramref name="errLog"/> passed in, or if it was <b>Nothing</b>, then a new
    ''' <b>Log</b> containing any errors that occurred.</returns>
    ''' <remarks>Extends the base class implementation.</remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                          ByVal from As IInputArchiveNode, _
                                          ByVal forAppVersion As Version, _
                                          Optional ByVal errLog As Log = Nothing) As Log
        ' StringID is tested only after the base call has loaded it from the archive.
        ' CheckStringID runs before ResetStringID so the log records the archived name. The reset
        ' then restores NAME, because the ChangingStringID handler below cancels every ordinary
        ' change. Units are not forced here, since this class has no units handler.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' NOTE: this must happen AFTER base class deserialization.
        ' setting a new value constitutes a change.
        If StringID <> ModelCostConstraint.NAME Then
            ' logs error if the value change is not allowed.
            CheckStringID(StringID, ModelCostConstraint.NAME, errLog)

            ' force needed changes
            ResetStringID(ModelCostConstraint.NAME)
        End If

        Return errLog
    End Function

#End Region  ' XML Serialization

#Region "Event Handlers"


    ''' <summary>
    ''' Handles <see cref="IStringIdentified.ChangingStringID">Changing StringID event</see>
    ''' by cancelling changes to the string ID.
    ''' </summary>
    ''' <param name="who">The ModelCostConstraint whose StringID is changing.</param>
    ''' <param name="args">A <see cref="ReasonedCancelEventArgs(Of String)">ModifyingValueEventArgs(Of String)</see>
    ''' event arguments class containing the old and new string ID values.</param>
    ''' <remarks>Bound by the constructor.</remarks>
    Private Sub me_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' May throw if args is nothing, but is never supposed to be that way.
        args.CancelWithReason("The " + Me.TypeName + " name is fixed.  While some " + _
                              "of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

#End Region  ' Event Handlers

#Region "Constructors"

    ''' <summary>
    ''' Creates a new default <see cref="ModelCostConstraint"/>.
    ''' </summary>
    ''' <param name="model">The <c>Model</c> to which the Entity will belong.  
    ''' Cannot be <c>Nothing</c>.</param>
    Public Sub New(ByVal model As Model)
        ' Sets the fixed name, units of "Dollars" and Minimize. The three flags follow the order
        ' UsePeriodResponses, UseCumulativeResponses, UseSingleValueResponse used by the prototype
        ' constructor. So period and cumulative responses are on and the single value response is
        ' off.
        MyBase.New(model, ModelCostConstraint.NAME, _
                   "Dollars", _
                   ImprovementType.Minimize, True, True, False, _
                   ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

    ''' <summary>
    ''' Create a new <c>Constraint</c> belonging to a specidfied <c>Model</c> and 
    ''' initialized to the values specified in a prototype record.
    ''' </summary>
    ''' <param name="proto">The <c>ModelConstraintPrototype</c> record containing
    ''' the initial values.</param>
    ''' <param name="forModel">The <c>Model</c> instance to which 
    ''' this <c>Constraint</c> belongs.  Cannot be <c>Nothing</c>.</param>
    ''' <remarks>This constructor is usually called from within the <see cref="Model.CreateConstraint"/> 
    ''' method of the containing <c>Model</c>.</remarks>
    Public Sub New(ByVal proto As Model.ConstraintPrototype, ByVal forModel As Model)

        ' All settings except the StringID are taken from the prototype as given; the name is fixed.
        MyBase.New(forModel, ModelCostConstraint.NAME, proto.Units, _
                   proto.ImprovementType, proto.UsePeriodResponses, _
                   proto.UseCumulativeResponses, proto.UseSingleValueResponse, _
                   ResponseFunction.EvaluationModeEnum.Internal)

    End Sub

    ''' <summary>
    ''' Copy constructor for a <c>ModelCostConstraint</c> being added to a specific <see cref="Model"/>,
    ''' optionally specifying whether  <see cref="GUIDKeyedEntity.UID"/> s are copied.
    ''' </summary>
    ''' <param name="copy">The <c>ModelCostConstraint</c> instance to copy.</param>
    ''' <param name="forModel"><c>Model</c> to which the ModelCostConstraint will belong.  
    ''' Cannot be <b>Nothing</b>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.  DO NOT CALL THIS DIRECTLY.  It is
    ''' called as needed from the Model Add method for implementing cross model copies of SOS-level 
    ''' Entities.</remarks>
    Public Sub New(ByVal copy As ModelCostConstraint, _
                   ByVal forModel As Model, _
                   Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor allowing optional <see cref="GUIDKeyedEntity.UID"/> copying.
    ''' </summary>
    ''' <param name="copy">The <c>ModelCostConstraint</c>
    ''' instance to copy.</param>                             
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.  Do not call directly.</remarks>
    Public Sub New(ByVal copy As ModelCostConstraint, _
                   Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region  ' Constructors

End Class  ' TMO.ModelCostConstraint
