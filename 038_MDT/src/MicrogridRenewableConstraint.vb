' An abstract microgrid constraint that adds no state of its own. It narrows every equality check
' to instances of this type and passes each constructor on to MicrogridConstraint. Object and
' entity equality reject other types first and then defer to base comparisons, so a plain
' MicrogridConstraint with identical fields never compares equal to one of these.
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
<TypeNameAttribute("microgrid renewable metric")>
Public MustInherit Class MicrogridRenewableConstraint
    Inherits MicrogridConstraint

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridRenewableConstraint)(Me, "Name")
        End Get
    End Property

#Region "Operators"
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim mgrc As MicrogridRenewableConstraint = TryCast(obj, MicrogridRenewableConstraint)
        ' Routing through the = operator keeps Equals(Object) and = in agreement.
        Return mgrc IsNot Nothing AndAlso
            Me = mgrc
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' The type test runs before the base comparison, so equal base fields alone are not enough
        ' for a match.
        If TypeOf other IsNot MicrogridRenewableConstraint Then Return False

        Return MyBase.Equals(other,
                             idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If TypeOf other IsNot MicrogridRenewableConstraint Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

    Public Overloads Shared Operator =(o1 As MicrogridRenewableConstraint,
                                       o2 As MicrogridRenewableConstraint) As Boolean
        If o1 Is o2 Then Return True
        ' Casting both sides to DRANONO.Constraint selects that type's = operator instead of
        ' recursing into this one; the reference check above short-circuits identical or
        ' both-Nothing operands.
        Return CType(o1, DRANONO.Constraint) = CType(o2, DRANONO.Constraint)
    End Operator

    Public Overloads Shared Operator <>(o1 As MicrogridRenewableConstraint,
                                        o2 As MicrogridRenewableConstraint) As Boolean
        ' Defined as the negation of = so the two operators can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Construction"
    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    Public Sub New(forMG As Microgrid,
                   name As String,
                   Optional units As String = "")
        MyBase.New(forMG,
                   name,
                   units)
    End Sub

    Public Sub New(forProto As Prototype,
                   forMG As Microgrid)
        MyBase.New(forProto,
                   forMG)
    End Sub

    Public Sub New(copy As MicrogridRenewableConstraint,
                   Optional copyUID As Boolean = False)
        ' Reuses the source's own microgrid. This overload defaults copyUID to False (fresh
        ' identity), while the overload taking an explicit microgrid defaults it to True.
        Me.New(copy,
               copy.Microgrid,
               copyUID)
    End Sub

    Public Sub New(copy As MicrogridRenewableConstraint,
                   forMG As Microgrid,
                   Optional copyUID As Boolean = True)
        MyBase.New(copy,
                   forMG,
                   copyUID)
    End Sub

#End Region

End Class
