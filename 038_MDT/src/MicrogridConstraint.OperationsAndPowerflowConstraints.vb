' Two abstract microgrid constraint kinds, operations and powerflow, each with identical identity,
' equality and construction logic over MicrogridConstraint. Equality is layered: Equals(Object)
' goes to the typed = operator, which casts both sides to DRANONO.Constraint and uses that type's
' operator. The entity and non-GUID comparisons first reject any object of the other kind, then
' defer to the base. Every constructor that builds through MyBase sets the base log entry manager
' to this type's shared LOGENTMGR after the base constructor has finished.
Imports Common.Entities
Imports Common.Identified
Imports Common.Util

''' <summary>
''' An operations constraint for a microgrid.
''' </summary>
<TypeName("microgrid operations metric")>
Public MustInherit Class MicrogridOperationsConstraint : Inherits MicrogridConstraint

#Region "Identification functions"

  ''' <summary>
  ''' The name comes from GetTypeName applied to this instance with "Name", so each concrete
  ''' subclass can report its own name.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Identity short-circuits the comparison. Otherwise a non-null cast hands off to the = operator,
  ''' so an object of another type, including a powerflow constraint, is never equal.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As MicrogridOperationsConstraint = TryCast(obj, MicrogridOperationsConstraint)
    Return other IsNot Nothing AndAlso Me = other
  End Function
  ''' <summary>
  ''' The type test stops an operations constraint from matching a powerflow constraint, even when
  ''' the base comparison would find their content equal.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridOperationsConstraint Then Return False

    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridOperationsConstraint Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function

  Public Overloads Shared Operator =(ByVal o1 As MicrogridOperationsConstraint,
                                     ByVal o2 As MicrogridOperationsConstraint) As Boolean
    If o1 Is o2 Then Return True
    ' The cast makes the base-type operator run; comparing the uncast values would resolve to this
    ' same operator and recurse without end.
    Return CType(o1, DRANONO.Constraint) = CType(o2, DRANONO.Constraint)
  End Operator
  Public Overloads Shared Operator <>(ByVal o1 As MicrogridOperationsConstraint,
                                      ByVal o2 As MicrogridOperationsConstraint) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Constructors"

  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)
    ' This is set after MyBase.New returns, so any value the base constructor assigned is
    ' replaced.
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  Public Sub New(forMG As Microgrid, name As String, Optional ByVal units As String = "")
    MyBase.New(forMG, name, units)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  Public Sub New(forProto As Prototype, forMG As Microgrid)
    MyBase.New(forProto, forMG)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  ''' <summary>
  ''' The defaults differ: this overload passes copyUID = False explicitly, while calling the
  ''' three-argument form directly defaults to True. New(c) therefore gets a new UID, and New(c, mg)
  ''' keeps the source's UID.
  ''' </summary>
  Public Sub New(copy As MicrogridOperationsConstraint, Optional copyUID As Boolean = False)
    MyClass.New(copy, copy.Microgrid, copyUID)
  End Sub

  Public Sub New(copy As MicrogridOperationsConstraint,
                 forMG As Microgrid,
                 Optional copyUID As Boolean = True)
    MyBase.New(copy, forMG, copyUID)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

#End Region

End Class

''' <summary>
''' A powerflow constraint for a microgrid.
''' </summary>
<TypeName("microgrid powerflow metric")>
Public MustInherit Class MicrogridPowerflowConstraint : Inherits MicrogridConstraint

#Region "Identification functions"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' The same pattern as the operations constraint: identity first, then a typed cast, then the =
  ''' operator.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As MicrogridPowerflowConstraint = TryCast(obj, MicrogridPowerflowConstraint)
    Return other IsNot Nothing AndAlso Me = other
  End Function
  Public Overrides Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridPowerflowConstraint Then Return False

    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridPowerflowConstraint Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function

  Public Overloads Shared Operator =(ByVal o1 As MicrogridPowerflowConstraint,
                                     ByVal o2 As MicrogridPowerflowConstraint) As Boolean
    If o1 Is o2 Then Return True
    ' The comparison goes through DRANONO.Constraint for the same reason as the operations
    ' operator, avoiding self-recursion.
    Return CType(o1, DRANONO.Constraint) = CType(o2, DRANONO.Constraint)
  End Operator
  Public Overloads Shared Operator <>(ByVal o1 As MicrogridPowerflowConstraint,
                                      ByVal o2 As MicrogridPowerflowConstraint) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Constructors"

  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  Public Sub New(forMG As Microgrid, name As String, Optional ByVal units As String = "")
    MyBase.New(forMG, name, units)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  Public Sub New(forProto As Prototype, forMG As Microgrid)
    MyBase.New(forProto, forMG)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

  ''' <summary>
  ''' The target microgrid is the source's own; copyUID defaults to False here but to True in the
  ''' overload below.
  ''' </summary>
  Public Sub New(copy As MicrogridPowerflowConstraint, Optional copyUID As Boolean = False)
    MyClass.New(copy, copy.Microgrid, copyUID)
  End Sub

  Public Sub New(copy As MicrogridPowerflowConstraint,
                 forMG As Microgrid,
                 Optional copyUID As Boolean = True)
    MyBase.New(copy, forMG, copyUID)
    MyBase.myLogEntMgr = LOGENTMGR
  End Sub

#End Region

End Class
