#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer Off

#End Region 'Option Statements

#Region "Imports Statements"

Imports Common.Collections
Imports Common.Util
Imports Common.Exceptions
Imports Common.Events
Imports Common.Databinding
Imports Common.Identified
Imports Common.Entities

#End Region 'Imports Statements

#Region "Classes"

''' <summary>
''' Resource owned by a SystemOfSystems. Evaluating it always requires an SOSUpgradeConfiguration.
''' </summary>
<TypeNameAttribute("model resource")>
Public Class SOSResource
    Inherits DRANONO.Resource
    Implements ISOSEntity
#Region "Properties"

  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
    Get
      Return Me.mySOS
    End Get
  End Property

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SOSResource)(Me, "Name")
    End Get
  End Property

#End Region 'Properties

#Region "Functions"

  ''' <summary>
  ''' Inherited evaluation function that takes in an upgrade configuration.  The configuration is used
  ''' to find the set of active upgrades that enable each of the technology suboptions applied to the model.
  ''' Inactive and infeasible upgrades are ignored.  Each improvement function applied to the model is
  ''' evaluated for the configuration and the union objective function is returned.
  ''' </summary>
  ''' <param name="sosConfig">A System Of Systems Configuration that links resources with the
  ''' technology suboptions (SOS technologies and SOS suboptions) needed to upgrade them.</param>
  ''' <returns>The Time-Period objective function that results from the application of Resources</returns>
  Public Overrides Function Evaluate(
        Optional sosConfig As SOSUpgradeConfiguration = Nothing,
        Optional installResp As Boolean = True) As DRANONO.Response

    ' Although the parameter is optional, Nothing always throws here.
    If sosConfig Is Nothing Then Throw New ApplicationError(
                                                          "Resources cannot be evaluated without an upgrade configuration.")

    Dim map As Common.Collections.IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) =
      sosConfig.GetUpgradeMaps

    ' The map links each SOS option to the date ranges in which each of its suboptions is
    ' selected.
    Dim ret As DRANONO.Response = MyBase.Evaluate(Of SOSTechnologyOption, SOSTechnologySuboption)(map)

    ' With installResp False, the result is returned without being stored in the configuration.
    If installResp Then sosConfig.Response(Me) = ret
    Return ret
  End Function

  ''' <summary>
  ''' The clone stays in the same SystemOfSystems. With the default copyUID of False, it gets a new
  ''' UID.
  ''' </summary>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
    Return New SOSResource(Me, copyUID)
  End Function

  Public Overridable Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
    Return New SOSResource(Me, forSOS, copyUID)
  End Function

  ''' <summary>
  ''' mySOS is cleared before the base detaches.
  ''' </summary>
  Public Overrides Sub Detach()
    Me.mySOS = Nothing
    MyBase.Detach()
  End Sub

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim asSOSResp As SOSResource = TryCast(obj, SOSResource)
    Return If(asSOSResp Is Nothing, False, Me = asSOSResp)
  End Function

  Public Overloads Overrides Function Equals(
      ByVal other As Common.Entities.IEntity,
      ByVal idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True
    Dim otherSOSRespF As SOSResource = TryCast(other, SOSResource)
    If otherSOSRespF Is Nothing Then Return False

    Return MyBase.Equals(other, idMap)
  End Function

  Public Overloads Overrides Function NonGUIDEquals(
      ByVal other As Common.Identified.IUniquelyIdentified) As Boolean

    If other Is Me Then Return True
    Dim otherSOSRespF As SOSResource = TryCast(other, SOSResource)
    If otherSOSRespF Is Nothing Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function

#End Region 'Functions

#Region "Operators"
  ''' <summary>
  ''' Equality is decided by the ResponseFunction operator alone, so the owning SystemOfSystems is
  ''' not compared. Two Nothing values are equal.
  ''' </summary>
  Public Overloads Shared Operator =(ByVal o1 As SOSResource, ByVal o2 As SOSResource) As Boolean
    If o1 Is o2 Then Return True
    If Not (CType(o1, DRANONO.ResponseFunction) = CType(o2, DRANONO.ResponseFunction)) Then Return False
    Return True
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As SOSResource, ByVal o2 As SOSResource) As Boolean
    Return Not (o1 = o2)
  End Operator
#End Region

  Public Sub New(forSOS As SystemOfSystems)
    Me.New(forSOS, String.Empty)
  End Sub
#Region "Constructors"
  Public Sub New(forSOS As SystemOfSystems, ByVal name As String, Optional ByVal units As String = "")
    MyBase.New(forSOS, forSOS, name, units)
    ' Assigned after MyBase.New and before the default response data is installed.
    mySOS = forSOS
    Me.InstallAllDefaultResponseData()
  End Sub
  ''' <summary>
  ''' copyUID defaults to True here but to False in the overload below.
  ''' </summary>
  Public Sub New(ByVal copy As SOSResource, forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
    MyBase.new(copy, forSOS, forSOS, copyUID)
    mySOS = forSOS
  End Sub
  Public Sub New(copy As SOSResource, Optional copyUID As Boolean = False)
    Me.New(copy, copy.mySOS, copyUID)
  End Sub
#End Region

#Region " Fields and properties "

  Protected WithEvents mySOS As SystemOfSystems

#End Region 'Fields and properties
End Class

#End Region 'Classes
