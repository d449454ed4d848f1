Option Strict On
Option Explicit On
Imports Common
Imports Common.Entities
Imports Common.Util
Imports Common.ICloneable
Imports Common.Identified
Imports Common.Entities.Entity
Imports Common.JSONSerialization

''' <summary>
''' A FunctionMeasure is a special TMO.ResponseFunction for evaluating a TMO.Function.
''' Each TMO.Function holds a list of these that are used to score the TMO.Function.
''' </summary>
<TypeNameAttribute("function measure")>
Public MustInherit Class FunctionMeasure : Inherits ResponseFunction

    ''' <summary>
    ''' The particular TMO.Function whose behavior this response function measures.
    ''' </summary>
    Protected WithEvents myFunction As [Function]

    ''' <summary>
    ''' Override
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of FunctionMeasure)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The TMO.Function whose behavior is evaluated by this response function.
    ''' </summary>
    Public ReadOnly Property [Function]() As [Function]
        Get
            Return myFunction
        End Get
    End Property

    ''' <summary>
    ''' Override from UniquelyIdentified. Adds the name of the enclosing Function object to the 
    ''' identifier returned.
    ''' </summary>
    Public Overrides Function GetTypeAndIDString() As String
        ' By default the identifier includes the owning Function's identifier when that
        ' Function is set.
        Return GetTypeAndIDString(True)
    End Function

    ''' <summary>
    ''' Add the name of the enclosing Function object to the identifier returned
    ''' using the specified <paramref name="format"></paramref>.
    ''' </summary>
    Public Overrides Function GetTypeAndIDString(format As String) As String
        Return GetTypeAndIDString(True, format)
    End Function

    ''' <summary>
    ''' Add the name of the enclosing Function object to the identifier returned
    ''' using the specified <paramref name="format"></paramref>.
    ''' </summary>
    ''' <param name="withFunc">Include function ID string?</param>
    Public Overridable Overloads Function GetTypeAndIDString(withFunc As Boolean, format As String) As String
        ' MyBase is required here: calling GetTypeAndIDString(format) on Me would reach the
        ' override above, which routes back into this method and never returns.
        Dim str As String = MyBase.GetTypeAndIDString(format)
        If (withFunc = False OrElse [Function] Is Nothing) Then
            Return str
        Else
            ' With withFunc set and an owning Function present (it is Nothing after Detach),
            ' the result reads "<measure id> of <function id>".
            Return String.Concat(str, " of ", [Function].GetTypeAndIDString(format))
        End If
    End Function

    ''' <summary>
    ''' Add the name of the enclosing Function object to the identifier returned
    ''' </summary>
    ''' <param name="withFunc">Include function ID string?</param>
    Public Overridable Overloads Function GetTypeAndIDString(withFunc As Boolean) As String
        ' As above, MyBase avoids looping back through the parameterless override into this
        ' overload.
        Dim str As String = MyBase.GetTypeAndIDString()
        If (withFunc = False OrElse [Function] Is Nothing) Then
            Return str
        Else
            ' As above, the Function's identifier is added only when the owning Function is
            ' set.
            Return String.Concat(str, " of ", [Function].GetTypeAndIDString())
        End If
    End Function

    ''' <summary>
    ''' Overrides Entity.Detach so we can disassociate self from the owning Function
    ''' as well as from the owner.
    ''' </summary>
    Public Overrides Sub Detach()
        'We throw away the reference to the Function owner here.
        myFunction = Nothing
        ' Because myFunction is declared WithEvents, setting it to Nothing also unhooks any
        ' Handles-clause handlers bound to the old Function's events.
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Test reference equality then <see cref="ResponseFunction">ResponseFunction</see> 
    ''' equality. Subclasses should do their own type checking and then call this impl.
    ''' </summary>
    ''' <param name="obj"></param>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        End If

        ' Only a FunctionMeasure can compare equal. Any other type, including Nothing, returns
        ' False before the operator is reached.
        Dim other As FunctionMeasure = TryCast(obj, FunctionMeasure)
        If other Is Nothing Then
            Return False
        End If

        ' Identity and type are already settled, so the operator only ever compares two
        ' non-null FunctionMeasure instances.
        Return Me = other
    End Function

    ''' <summary>
    ''' Test reference equality then <see cref="Entity Entity.Equals">Entity 
    ''' equality</see> for GUID, name, descrip, and value equality using the specified 
    ''' <paramref name="idMap"></paramref> to handle GUID collisions. Subclasses should do 
    ''' their own type checking then call this impl.
    ''' </summary>
    ''' <param name="other"></param>
    ''' <param name="idMap">Maps a GUID in this ID space to an ID space
    ''' in which equivalent objects may have different GUIDs.</param>
    ''' <returns>True if the two objects are equal, false otherwise.</returns>
    Public Overrides Overloads Function Equals(other As IEntity, idMap As Entities.GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        End If

        ' The type check runs before the base comparison, so an entity of another type with
        ' matching GUID, name and value is still unequal.
        Dim otherMeasure As FunctionMeasure = TryCast(other, FunctionMeasure)
        If otherMeasure Is Nothing Then
            Return False
        End If

        Return MyBase.Equals(other, idMap)

    End Function

    ''' <summary>
    ''' Test reference equality then <see cref="ResponseFunction">ResponseFunction</see> 
    ''' equality for name and value equality. Subclasses should do their own
    ''' type checking and then call this impl.
    ''' </summary>
    ''' <param name="other"></param>
    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        End If

        ' As with the GUID-based Equals, an object that is not a FunctionMeasure is rejected
        ' before the base compares names and values.
        Dim otherMeasure As FunctionMeasure = TryCast(other, FunctionMeasure)
        If otherMeasure Is Nothing Then
            Return False
        End If

        Return MyBase.NonGUIDEquals(other)
    End Function


    ''' <summary>
    ''' Baseline value, to be implemented in concrete subclasses to measure 
    ''' performance shift made by TMOs.
    ''' </summary>
    Public MustOverride ReadOnly Property Baseline As Double

#Region "Constructors"

    ''' <summary>
    ''' Base constructor requiring only the enclosing TMO.Function and time period provider.
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <param name="timeProvider"></param>
    Protected Sub New(ByVal owner As [Function], ByVal timeProvider As ITimeframeProvider)
        ' With an empty name and units, the defaults apply: MINIMIZE, period, cumulative and
        ' single-value responses all on, and Internal evaluation mode.
        Me.New(owner, timeProvider, String.Empty, String.Empty)
    End Sub

    ''' <summary>
    ''' Base constructor taking the enclosing TMO.Function, time period provider, name
    ''' and response settings.
    ''' </summary>
    ''' <param name="func"></param>
    ''' <param name="timeProvider"></param>
    ''' <param name="usePeriodResps"></param>
    ''' <param name="useCumulativeResps"></param>
    ''' <param name="useSingleValResps"></param>
    ''' <param name="evalMode"></param>
    Protected Sub New(ByVal func As [Function], ByVal timeProvider As ITimeframeProvider, ByVal name As String,
                      Optional ByVal units As String = "", Optional ByVal impType As ImprovementType = ImprovementType.MINIMIZE,
                      Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True,
                      Optional ByVal useSingleValResps As Boolean = True,
                      Optional ByVal evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
        MyBase.New(func, timeProvider, name, units, impType, usePeriodResps, useCumulativeResps,
                   useSingleValResps, evalMode)

        ' The field is set only after the base constructor returns. Any overridable member
        ' that the base constructor calls sees Function as Nothing.
        Me.myFunction = func
    End Sub

    ''' <summary>
    ''' This constructor can be used to clone the concrete FunctionMeasure subclass.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forOwner"></param>
    ''' <param name="forTmProvider"></param>
    ''' <param name="copyUID">True if we should copy the UID of the copy</param>
    Protected Sub New(ByVal copy As FunctionMeasure, ByVal forOwner As [Function], ByVal forTmProvider As ITimeframeProvider,
                      Optional ByVal copyUID As Boolean = True)
        ' forOwner goes to the base as owner and is also stored in myFunction, so both refer
        ' to the same Function.
        MyBase.New(copy, forOwner, forTmProvider, copyUID)

        ' The clone is tied to forOwner, not to the source's Function, so it can be attached
        ' to a different Function than the one it was copied from.
        Me.myFunction = forOwner

    End Sub

    ''' <summary>
    ''' Copy constructor for all subclasses. Simply calls the main subclass copy constructor
    ''' using the copy's Function as the owner.
    ''' </summary>
    ''' <param name="copy"></param>
    Protected Sub New(ByVal copy As FunctionMeasure, Optional ByVal copyUID As Boolean = False)
        ' This overload keeps the source's Function and timeframe provider. Unlike the
        ' overload above, it defaults copyUID to False, so the copy gets its own UID unless
        ' asked otherwise.
        Me.New(copy, copy.myFunction, copy.TimeframeProvider, copyUID)
    End Sub

#End Region

    ''' <summary>
    ''' Clone this object for the specified TMO.Function.
    ''' </summary>
    ''' <param name="forFunc">The TMO.Function that owns the copy.</param>
    ''' <param name="copyUID">True if we should copy the UID</param>
    Public MustOverride Overloads Function Clone(ByVal forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure

End Class

''' <summary>
''' An asset belonging to a system of systems.
''' </summary>
<TypeNameAttribute("asset")>
Public Class Asset : Inherits SOSEntity

    ''' <summary>
    ''' Override from Entity.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of Asset)(Me, "Name")
        End Get
    End Property

    'Clone overrides
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' With the default copyUID = False, the clone receives a UID of its own.
        Return New Asset(Me, copyUID)
    End Function

    ''' <summary>
    ''' Implement abstract method to clone asset for the specified SOS.
    ''' </summary>
    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        ' copyUID is passed explicitly, so this overload defaults to a new UID even though the
        ' matching constructor defaults to copying it.
        Return New Asset(Me, forSOS, copyUID)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Me) Then Return True
        Dim other As Asset = TryCast(obj, Asset)
        ' AndAlso stops the operator from being called when obj is Nothing or is not an Asset.
        Return (Not other Is Nothing AndAlso Me = other)
    End Function

    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        End If

        ' Only Asset instances reach the base comparison. Another SOSEntity type with the same
        ' GUID mapping is not considered equal.
        Dim otherAsset As Asset = TryCast(other, Asset)
        If otherAsset Is Nothing Then
            Return False
        End If

        Return MyBase.Equals(other, idMap)
    End Function

    Public Overrides Overloads Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        End If

        Dim otherAsset As Asset = TryCast(other, Asset)
        If otherAsset Is Nothing Then
            Return False
        End If

        Return MyBase.NonGUIDEquals(other)
    End Function

    'Operator overloads
    Public Shared Operator =(ByVal o1 As Asset, ByVal o2 As Asset) As Boolean
        ' This also returns True when both operands are Nothing.
        If o1 Is o2 Then
            Return True
        End If
        ' Both operands are cast to Entity so that the Entity equality operator is chosen;
        ' comparing them as Asset would call this operator again and recurse without end.
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then
            Return False
        End If
        Return True
    End Operator

    Public Shared Operator <>(ByVal o1 As Asset, ByVal o2 As Asset) As Boolean
        ' Defining <> through = keeps the two operators consistent.
        Return Not (o1 = o2)
    End Operator

#Region "Constructors"

    ''' <summary>
    ''' Create a new Asset and add it to the specified parent SOS object.
    ''' </summary>
    ''' <param name="forSOS"></param>
    Public Sub New(forSOS As SystemOfSystems)
        MyBase.New(forSOS)
    End Sub

    ''' <summary>
    ''' Create a new Asset with the specified name and add it to the specified parent SOS object.
    ''' </summary>
    ''' <param name="forSOS"></param>
    ''' <param name="name"></param>
    Public Sub New(forSOS As SystemOfSystems, name As String)
        MyBase.New(forSOS, name)
    End Sub

    ''' <summary>
    ''' Create a copy of the specified Asset.
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(ByVal copy As Asset, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

    ''' <summary>
    ''' Create a new Asset using the specified information.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forSOS"></param>
    Public Sub New(ByVal copy As Asset, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' Unlike the single-argument copy constructor, this one keeps the source's UID unless
        ' copyUID is passed as False.
        MyBase.New(copy, forSOS, copyUID)
    End Sub

#End Region

End Class
