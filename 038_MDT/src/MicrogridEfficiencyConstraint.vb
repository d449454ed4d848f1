Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports DRANONO

''' <summary>
''' Constraints or Objectives related to Efficiency
''' </summary>
<TypeName("microgrid efficiency metric")>
Public MustInherit Class MicrogridEfficiencyConstraint
    Inherits MicrogridConstraint

#Region "Overrides needed by Entity"

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Computed from Me, so the name follows the instance's actual type.
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <inheritdoc/>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' The same instance returns at once. Otherwise the = operator below decides.
        If obj Is Me Then Return True
        Dim eff_other = TryCast(obj, MicrogridEfficiencyConstraint)
        ' Non-efficiency objects fail the TryCast and compare unequal.
        Return eff_other IsNot Nothing AndAlso Me = eff_other
    End Function


#Region "IEntity"

    ''' <inheritdoc/>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' This only checks the type. Field-by-field comparison through idMap is left to the
        ' base.
        Dim eff_other = TryCast(other, MicrogridEfficiencyConstraint)
        If eff_other Is Nothing Then
            Return False
        Else
            Return MyBase.Equals(other, idMap)
        End If
    End Function

#End Region 'IEntity

    ''' <inheritdoc/>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' Same type gate as Equals, with the GUID left out of the comparison by the base.
        Dim eff_other = TryCast(other, MicrogridEfficiencyConstraint)
        If eff_other Is Nothing Then
            Return False
        Else
            Return MyBase.NonGUIDEquals(other)
        End If
    End Function

    ''' <inheritdoc/>
    Public Shared Overloads Operator =(o1 As MicrogridEfficiencyConstraint, o2 As MicrogridEfficiencyConstraint) As Boolean
        ' Also covers both operands being Nothing.
        If o1 Is o2 Then Return True
        ' Cast up so the Constraint operator compares the values. Calling = on these types
        ' here would recurse.
        Return CType(o1, Constraint) = CType(o2, Constraint)
    End Operator

    ''' <inheritdoc/>
    Public Shared Overloads Operator <>(o1 As MicrogridEfficiencyConstraint, o2 As MicrogridEfficiencyConstraint) As Boolean
        ' Defined through = so the two operators can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region 'Overrides needed by Entity

#Region "Ctors"

    ''' <summary>
    '''Ctor to use when you know this object will be owned by a microgrid upon creation.
    ''' </summary>
    ''' <param name="forMG">Microgrid this constraint belongs to.</param>
    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    ''' <summary>
    '''Ctor to use when you know this object will be owned by a site upon creation.
    ''' </summary>
    ''' <param name="forMG">Microgrid this constraint belongs to.</param>
    ''' <param name="name">Name for the new constraint.</param>
    ''' <param name="units">What are the Values measured in (will display as Value vs. this unit)?</param>
    Public Sub New(forMG As Microgrid, name As String, Optional units As String = "")
        MyBase.New(forMG, name, units)
    End Sub

    ''' <summary>
    '''Ctor to use when constructing the clonee of the given proto with the given parent
    ''' </summary>
    ''' <param name="forProto">Prototype constraint to instantiate from.</param>
    ''' <param name="forMG">Microgrid that will own this constraint.</param>
    Public Sub New(forProto As MicrogridConstraint.Prototype, forMG As Microgrid)
        MyBase.New(forProto, forMG)
    End Sub

    ''' <summary>
    '''Ctor to use when cloning.
    ''' </summary>
    ''' <param name="copy">Constraint to copy.</param>
    ''' <param name="copyUID">Whether or not we should should copy <paramref name="copy"></paramref>'s UID (GUID).</param>
    Public Sub New(copy As MicrogridEfficiencyConstraint, Optional copyUID As Boolean = False)
        ' The clone stays in the copy's microgrid. Here copyUID defaults to False.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Unlike the overload above, copyUID defaults to True, so omitting it keeps the copy's
    ''' GUID.
    ''' </summary>
    Public Sub New(copy As MicrogridEfficiencyConstraint, forMG As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forMG, copyUID)
    End Sub

#End Region 'Ctors


End Class
