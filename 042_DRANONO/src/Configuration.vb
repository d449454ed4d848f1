' Defines the configuration entity, a SOSEntity subtype that adds no state of its own. Its
' constructors forward straight to the base class, and cloning goes through the copy constructors,
' optionally into another system of systems and optionally keeping the UID. The equality overrides
' accept only another Configuration and then defer to the base entity comparison.
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Represents an intended configuration of "the system"
''' </summary>
<TypeName("configuration")>
Public Class Configuration
  Inherits SOSEntity

#Region "Class infrastructure"

#Region "Boilerplate"

  ' Override TypeName
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of Configuration)(Me, "Name")
    End Get
  End Property

  ' Override Clone functions
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New Configuration(Me, copyUID)
  End Function

  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    ' Passes copyUID explicitly, so a clone into another system defaults to a fresh UID even
    ' though the matching constructor defaults to copying it.
    Return New Configuration(Me, forSOS, copyUID)
  End Function

  ' Permit equality testing
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    ' Anything not a Configuration, including Nothing, falls through to False; a match goes to the
    ' = operator, which compares both as plain entities.
    Dim c = TryCast(obj, Configuration)
    If c IsNot Nothing Then Return Me = c
    Return False
  End Function

  ' Override default GUIDContentEquals functionality
  Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True
    Dim c = TryCast(other, Configuration)
    ' Only the type is checked here; the content comparison is left to the base, with the same
    ' idMap.
    If c IsNot Nothing Then Return MyBase.Equals(other, idMap)
    Return False

  End Function

  ' Override NonGUIDEquals functionality
  Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean

    If other Is Me Then Return True
    Dim c = TryCast(other, Configuration)
    ' A different entity type is never equal; matching types are compared by the base class.
    If c IsNot Nothing Then Return MyBase.NonGUIDEquals(other)
    Return False

  End Function

  ' Permit equality testing
  Public Shared Operator =(o1 As Configuration, o2 As Configuration) As Boolean

    ' Check null-ness
    If o1 Is o2 Then Return True

    ' Do object-type-specific checks
    If Not DirectCast(o1, Entity) = DirectCast(o2, Entity) Then Return False

    ' No problems found. 
    Return True

  End Operator
  Public Shared Operator <>(o1 As Configuration, o2 As Configuration) As Boolean
    ' Defined as the negation of =, so the two operators cannot disagree.
    Return Not o1 = o2
  End Operator

#End Region

#Region "Constructors"

  Public Sub New(forSOS As SystemOfSystems)
    MyBase.New(forSOS)
  End Sub

  Public Sub New(forSOS As SystemOfSystems, name As String)
    MyBase.New(forSOS, name)
  End Sub

  Public Sub New(copy As Configuration, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
  End Sub
  ''' <summary>
  ''' Unlike the copy constructor above, this one keeps the UID unless told otherwise.
  ''' </summary>
  Public Sub New(copy As Configuration, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSOS, copyUID)
  End Sub


#End Region

#End Region

End Class
