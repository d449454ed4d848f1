' Represents a venue as a system-of-systems entity that adds no state of its own, so construction,
' cloning and equality all defer to SOSEntity and Entity. Each equality path first checks that the
' other object is a Venue and then hands the comparison to the base type, so a non-Venue object is
' never equal to a Venue.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Events
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel

<TypeName("venue")>
Public Class Venue
    Inherits SOSEntity
#Region "Static Factories"
#End Region

#Region "Constructors"
    Public Sub New(ByVal forSOS As SystemOfSystems)
        MyBase.New(forSOS)
    End Sub

    Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
        MyBase.new(forSOS, name)
    End Sub

    ''' <summary>
    ''' copyUID defaults to False here but to True in the overload that also takes a target system
    ''' of systems.
    ''' </summary>
    Public Sub New(ByVal copy As Venue, Optional ByVal copyUID As Boolean = False)
        MyBase.new(copy, copyUID)
    End Sub
    Public Sub New(ByVal copy As Venue, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of Venue)(Me, "Name")
        End Get
    End Property

#End Region 'Properties

#Region "Methods"
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New Venue(Me, copyUID)
    End Function

    ''' <summary>
    ''' Clone passes copyUID explicitly, so its False default wins over the True default of the copy
    ''' constructor it calls.
    ''' </summary>
    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        Return New Venue(Me, forSOS, copyUID)
    End Function
#End Region 'Methods

#Region "Equals Overrides"
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim c As Venue = TryCast(obj, Venue)
            ' Value equality goes through the Venue = operator below, which compares only the
            ' Entity part.
            Return (Not c Is Nothing) AndAlso Me = c
        End If
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim c As Venue = TryCast(other, Venue)
            Return (Not c Is Nothing) AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim c As Venue = TryCast(other, Venue)
            Return (Not c Is Nothing) AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    ''' <summary>
    ''' Identical references, including two Nothing values, are equal at once; otherwise both sides
    ''' are widened to Entity and that operator decides, so any field added to Venue is ignored
    ''' unless compared here.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As Venue, ByVal o2 As Venue) As Boolean
        If o1 Is o2 Then
            Return True
        Else
            'only compare difference things
            If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

            'everything is equal, so return true
            Return True
        End If
    End Operator
    Public Overloads Shared Operator <>(ByVal o1 As Venue, ByVal o2 As Venue) As Boolean
        Return Not o1 = o2
    End Operator
#End Region 'Equals Overrides


End Class
