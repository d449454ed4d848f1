''' <summary>
''' The cost constraint every system of systems has: the cost of the suboptions in use over the
''' timeframe, plus the costs its contributing model and echelon constraints add. Its name is fixed.
''' </summary>
<TypeNameAttribute("system of systems cost constraint")>
Public NotInheritable Class SOSCostConstraint
    Inherits SOSConstraint

    ''' <summary>
    ''' Fixed name passed to the base constructor; Deserialize puts a loaded name back to it, and
    ''' the ChangingStringID handler refuses any change away from it.
    ''' </summary>
    Public Const NAME As String = "Cost"

    Public Overrides ReadOnly Property PreferredFormat() As String
        Get
            ' A standard .NET numeric format string: currency with two decimal places, rendered
            ' with the current culture's currency symbol and separators.
            Return "C2"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSCostConstraint)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' Passes copyUID straight through, so a clone made without arguments uses False even
        ' though nothing here forces it.
        Return New SOSCostConstraint(Me, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New SOSCostConstraint(Me, forSOS, copyUID)
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' The type test stops a different SOSConstraint subclass with matching base fields from
        ' comparing equal to the cost constraint.
        Return TypeOf other Is SOSCostConstraint AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Return TypeOf other Is SOSCostConstraint AndAlso MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>A loaded name other than <see cref="NAME"/> is put back to it.</summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Runs after the base load, so whatever name the archive held, the constraint leaves
        ' Deserialize named NAME.
        If StringID <> NAME Then ResetStringID(NAME)
        Return errLog
    End Function

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Cancels every rename attempt, whatever the new value, and gives the fixed name as the
        ' reason with an error category.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    Public Sub New(sos As SystemOfSystems)
        ' Units are "Dollars" and the improvement direction is MINIMIZE; the remaining flags and
        ' evaluation mode are passed on to SOSConstraint as given.
        MyBase.New(sos, NAME, "Dollars", ImprovementType.MINIMIZE, True, True, False, EvaluationModeEnum.Internal)
    End Sub

    Public Sub New(copy As SOSCostConstraint, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' Defaults to copying the UID, but Clone(forSOS) always passes its own copyUID, whose
        ' default is False.
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    Public Sub New(copy As SOSCostConstraint, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

End Class
