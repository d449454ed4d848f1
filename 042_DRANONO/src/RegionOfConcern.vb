Imports Common.Entities
Imports Common.Util

''' <summary>
''' A class representing a region of concern.  Used to label data sets
''' for determining response functions for DOT constraints
''' </summary>
''' <remarks>Currently a region of concern does not have any members or properties beyond a name.</remarks>
<TypeName("region of concern")> Public Class RegionOfConcern
Inherits SOSEntity

#Region "Properties"

''' <summary>
''' Gets the type name of this class
''' </summary>
Public Overrides ReadOnly Property TypeName As String
  Get
    Return Common.Util.UtilFuncs.GetTypeName(Of RegionOfConcern)(Me, "Name")
  End Get
End Property

#End Region ' Properties

#Region "Construction, Cloning and Copying Section"

#Region "Clone and Copy Support"

Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
  Return New RegionOfConcern(Me, copyUID)
End Function

Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
  Return New RegionOfConcern(Me, forSOS, copyUID)
End Function

Public Overrides Function Equals(obj As Object) As Boolean
  ' The same reference short-circuits. Otherwise only another RegionOfConcern can be equal,
  ' and the = operator then decides.
  If obj Is Me Then Return True
  Dim other As RegionOfConcern = TryCast(obj, RegionOfConcern)
  Return other IsNot Nothing AndAlso Me = other
End Function

Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
' The type check comes first, so an entity of another type never compares equal, even when the
' base comparison would accept it.
If other Is Me Then Return True
  Dim otherRoc As RegionOfConcern = TryCast(other, RegionOfConcern)
  Return otherRoc IsNot Nothing AndAlso MyBase.Equals(other, idMap)
End Function

Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
  If other Is Me Then Return True
  Dim otherRoc As RegionOfConcern = TryCast(other, RegionOfConcern)
  ' The same type rule as above is applied before the base comparison.
  Return otherRoc IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
End Function

Public Shared Operator =(o1 As RegionOfConcern, o2 As RegionOfConcern) As Boolean
  ' This also covers both operands being Nothing.
  If o1 Is o2 Then Return True
  ' Beyond reference identity, equality is exactly Entity's = on the two values. The region
  ' adds no fields of its own to compare.
  If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
  Return True
End Operator

Public Shared Operator <>(o1 As RegionOfConcern, o2 As RegionOfConcern) As Boolean
  ' Defined as the negation of =, so the two operators can never disagree.
  Return Not o1 = o2
End Operator
#End Region ' Clone and Copy Support

''' <summary>
''' Explicit constructor.
''' </summary>
''' <param name="forSOS">The parent SOS.  Cannot be null.</param>
Public Sub New(forSOS As SystemOfSystems)
  MyBase.New(forSOS)
End Sub

''' <summary>
''' Explicit constructor.
''' </summary>
''' <param name="forSOS">The parent SOS.  Cannot be null.</param>
''' <param name="name">The region name.  It must be unique in the SOS.</param>
Public Sub New(forSOS As SystemOfSystems, name As String)
  MyBase.New(forSOS, name)
End Sub

''' <summary>
''' Provides a deep copy of objects of this class.
''' </summary>
''' <param name="copy">The object to be copied.</param>
''' <param name="copyUID">Boolean indicating if the unique ID should be copied.  Defaults to False.  In general, this should only be true when doing
''' model swapping for model alternatives.</param>
''' <remarks>Copies can be made between SOSs.</remarks>
Public Sub New(copy As RegionOfConcern, Optional copyUID As Boolean = False)
  MyBase.New(copy, copyUID)
End Sub
''' <summary>
''' Provides a deep copy of objects of this class into the forSOS, which could be the same
''' as the original or could be a new SOS.
''' </summary>
''' <param name="copy">The object to be copied.</param>
''' <param name="forSOS">The system of systems to which the new cloned object should belong.  Cannot be null.</param>
''' <param name="copyUID">Boolean indicating if the unique ID should be copied.  In general, this should only be true when doing
''' model swapping for model alternatives.  However, if copyUID is FALSE, the name must be different from the original one.</param>
''' <remarks>Copies can be made between SOSs only if the name IDing the new object does not conflict with
''' an object of the same name in the forSOS.</remarks>
Public Sub New(copy As RegionOfConcern, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
  MyBase.New(copy, forSOS, copyUID)
End Sub

#End Region ' Construction, Cloning and Copying Section

End Class
