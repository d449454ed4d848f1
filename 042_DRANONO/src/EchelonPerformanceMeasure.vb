' Base for performance measures that belong to an echelon function, tying each measure to that
' function, its echelon and the echelon's system of systems. The three links are set as a chain at
' construction (function, then echelon, then system of systems) and cleared together by Detach.
' Cloning must go through an owning EchelonFunction. The echelon-only overload throws, and the
' [Function] overload type-checks before dispatching to the subclass's Clone(EchelonFunction).
' Equality narrows by type and then defers to the ResponseFunction or base comparisons.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Entities
Imports Common.Identified

''' <summary>
''' Base class for all mission function PerformanceMeasures.  PerformanceMeasure specializations should inherit from this
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("echelon performance measure")> _
Public MustInherit Class EchelonPerformanceMeasure
    Inherits PerformanceMeasure
    Implements IEchelonEntity

    ''' <summary>
    ''' Each concrete measure supplies the copy bound to a new owning function; the [Function]
    ''' overload below funnels into this one.
    ''' </summary>
    Public MustOverride Overloads Function Clone(forEchFunc As EchelonFunction, Optional copyUID As Boolean = False) As EchelonPerformanceMeasure

#Region "Members"

    Protected WithEvents myEchelon As Echelon

    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>
    ''' Owning function; the echelon and system of systems are derived from it, so all three
    ''' describe the same place in the structure until Detach.
    ''' </summary>
    Protected WithEvents myEchFunc As EchelonFunction

    Public ReadOnly Property [Echelon] As Echelon Implements IEchelonEntity.Echelon
        Get
            Return myEchelon
        End Get
    End Property

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IEchelonEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    ''' <summary>
    ''' Gets the mission function that this performance measure belongs to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EchelonFunction As EchelonFunction
        Get
            Return myEchFunc
        End Get
    End Property

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

#End Region

#Region "Misc"

    Public Overridable Overloads Function Clone(forEchelon As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone
        ' Always throws, because an echelon alone does not say which of its functions the copy
        ' should belong to.
        Throw New ApplicationError("Echelon reliability measures cannot be cloned using the Clone(Echelon) method because they require knowledge of their owning echelon function.  Please use the overload Clone(EchelonFunction)")
    End Function

    Public Overrides Overloads Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
        ' Rejects any non-echelon parent, such as a plain [Function], and reports its runtime type
        ' name in the message.
        If Not TypeOf forFunc Is EchelonFunction Then Throw New ApplicationError("An echelon performance measure can only be cloned if supplied an EchelonFunction parent.  Received a """ & forFunc.GetType.Name & """.")

        Return Clone(CType(forFunc, EchelonFunction), copyUID)
    End Function

#End Region

#Region "Detach"

    ''' <summary>
    ''' Clearing the WithEvents fields also drops any Handles subscriptions declared on them before
    ''' the base detach runs.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        myEchelon = Nothing
        myEchFunc = Nothing

        MyBase.Detach()
    End Sub

#End Region

#Region "Equality"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim otherPM = TryCast(obj, EchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        ' Compared as ResponseFunction, so the owning function, echelon and system of systems do
        ' not affect the result.
        Return CType(Me, ResponseFunction) = CType(otherPM, ResponseFunction)
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim otherPM = TryCast(other, EchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        Return MyBase.Equals(otherPM, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim otherPM = TryCast(other, EchelonPerformanceMeasure)
        If otherPM Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(otherPM)
    End Function

#End Region

#Region "Responses"

#End Region

#Region "Constructors"

    Protected Sub New(echFunc As EchelonFunction)
        Me.New(echFunc, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new EchelonPerformanceMeasure
    ''' </summary>
    ''' <param name="forEchFunc">Owning EchelonFunction</param>
    ''' <remarks></remarks>
    Protected Sub New(forEchFunc As EchelonFunction, name As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.MINIMIZE, Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = True, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
        ' The base receives the owning function and its system of systems. The links are then
        ' stored in dependency order, and only after that is default response data installed, so
        ' anything called from that step finds them already set.
        MyBase.New(forEchFunc, forEchFunc.SystemOfSystems, name, units, impType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
        myEchFunc = forEchFunc
        myEchelon = myEchFunc.Echelon
        mySOS = myEchelon.SystemOfSystems

        'installs all default response data
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonPerformanceMeasure to copy</param>
    ''' <remarks></remarks>
    Protected Sub New(copy As EchelonPerformanceMeasure, forEchFunc As EchelonFunction, Optional copyUID As Boolean = True)
        ' Unlike the creating constructor, this one does not reinstall default response data.
        MyBase.New(copy, forEchFunc, forEchFunc.SystemOfSystems, copyUID)
        myEchFunc = forEchFunc
        myEchelon = myEchFunc.Echelon
        mySOS = myEchelon.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonPerformanceMeasure to copy</param>
    ''' <remarks></remarks>
    Protected Sub New(copy As EchelonPerformanceMeasure, Optional copyUID As Boolean = False)
        ' Keeps the source's owning function, so the copy joins the same echelon function.
        Me.New(copy, copy.myEchFunc, copyUID)
    End Sub


#End Region

End Class
