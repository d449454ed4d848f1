''' <summary>
''' Generic class that represents a cost metric on a microgrid.
''' </summary>
<Common.Util.TypeName("microgrid cost metric")>
Public MustInherit Class MicrogridCostConstraint
    Inherits MicrogridConstraint

#Region "Type Name"

    ''' <summary>
    ''' Gets the type name for this Microgrid cost metric.
    ''' </summary>
    ''' <returns>The type name for this Microgrid cost metric.</returns>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridCostConstraint)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Equality"

    ''' <summary>
    ''' Returns True for the same reference and False for Nothing or any object that is not a
    ''' MicrogridCostConstraint; other cost constraints are compared through the = operator below.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim en As MicrogridCostConstraint = TryCast(obj, MicrogridCostConstraint)
        If en Is Nothing Then
            Return False
        Else
            Return Me = en
        End If
    End Function

    ''' <summary>
    ''' The type check comes first, so a constraint of another kind is never equal even if the base
    ''' comparison would match.
    ''' </summary>
    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If TypeOf other IsNot MicrogridCostConstraint Then Return False

        Return MyBase.Equals(other, idMap)
    End Function

    ''' <summary>
    ''' Uses the same type gate as Equals before the base comparison that ignores identifiers.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If TypeOf other IsNot MicrogridCostConstraint Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

    Public Shared Operator =(ByVal o1 As MicrogridCostConstraint, ByVal o2 As MicrogridCostConstraint) As Boolean
        ' Covers the same instance and also two Nothing arguments.
        If o1 Is o2 Then Return True

        ' Casting both sides to DRANONO.Constraint makes the compiler pick that type's = operator,
        ' so this operator does not call itself.
        Return CType(o1, DRANONO.Constraint) = CType(o2, DRANONO.Constraint)
    End Operator

    Public Shared Operator <>(ByVal o1 As MicrogridCostConstraint, ByVal o2 As MicrogridCostConstraint) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region "Constructors"

    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    Public Sub New(ByVal forMG As Microgrid, ByVal name As String, Optional ByVal units As String = "")
        MyBase.New(forMG, name, units)
    End Sub

    Public Sub New(ByVal forProto As MicrogridConstraint.Prototype, ByVal forMG As Microgrid)
        MyBase.New(forProto, forMG)
    End Sub

    ''' <summary>
    ''' Keeps the copy on the source's microgrid, and by default gives it a new UID (copyUID False),
    ''' unlike the overload below, which defaults to True.
    ''' </summary>
    Public Sub New(ByVal copy As MicrogridCostConstraint, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    Public Sub New(ByVal copy As MicrogridCostConstraint, ByVal forMG As Microgrid, Optional copyUID As Boolean = True)
        ' The cast selects the base copy constructor rather than another overload.
        MyBase.New(CType(copy, MicrogridConstraint), forMG, copyUID)
    End Sub


#End Region

End Class
