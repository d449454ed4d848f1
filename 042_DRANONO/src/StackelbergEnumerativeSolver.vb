' Abstract solver base that adds one undoable integer setting, a random seed, to SolverInterface
' and includes it in usability checks, equality and copying. Setting RandomSeed wraps the change
' in an undo pack and hands it to the inherited undo manager, which receives the four seed events
' and a property-changed callback. Equality checks the base solver state first, then the seed, and
' the copy constructors carry the seed across.
Imports Common.Util
Imports Common.Events
Imports Common.Entities
Imports Common.Undoing
Imports Common.Logging
Imports System.Reflection

<TypeName("stackelberg enumerative solver")>
Public MustInherit Class StackelbergEnumerativeSolver : Inherits SolverInterface

    ''' <summary>
    ''' Event that gets fired when the <see cref="RandomSeed"/> is about to be changed.
    ''' </summary>
    Public Event ChangingRandomSeed As Common.Events.UtilFuncs.EventHandler(Of StackelbergEnumerativeSolver, ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' Event that gets fired after the <see cref="RandomSeed"/>
    ''' is successfully changed immediately prior to the
    ''' <see cref="ChangedRandomSeed"/> event being triggered.
    ''' Occurs even if the change is undone.
    ''' </summary>
    Public Event AfterChangingRandomSeed As Common.Events.UtilFuncs.EventHandler(Of StackelbergEnumerativeSolver, ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' Event that gest fired after the <see cref="RandomSeed"/>
    ''' is successfully changed and any other changing events
    ''' have been fired.
    ''' </summary>
    Public Event ChangedRandomSeed As Common.Events.UtilFuncs.EventHandler(Of StackelbergEnumerativeSolver, ModifiedValueWithUndoEventArgs(Of Integer))

    ''' <summary>
    ''' Event that gets fired after a failed attempt to change <see cref="RandomSeed"/>.
    ''' </summary>
    Public Event ChangeRandomSeedCanceled As Common.Events.UtilFuncs.EventHandler(Of StackelbergEnumerativeSolver, ModifyValueCanceledEventArgs(Of Integer))

    Protected Const LEGIT_CHARS As String = "+-dDeE."
    Protected Const DBL_START_CHARS As String = "+-."
    ''' <summary>
    ''' Two properties share the name RandomSeed, so Type.EmptyTypes is needed to pick the
    ''' parameterless one; GetProperty by name alone would throw AmbiguousMatchException on the
    ''' overloads.
    ''' </summary>
    Private Shared ReadOnly RAND_SEED_PROP As PropertyInfo = GetType(StackelbergEnumerativeSolver).GetProperty(NameOf(RandomSeed), Type.EmptyTypes)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of StackelbergEnumerativeSolver)(Me, "Name")
        End Get
    End Property

#Region "Properties"

#Region "Random Seed"
    ''' <summary>
    ''' The seed starts at 0 for new solvers.
    ''' </summary>
    Private _randSeed As Integer = 0

    <EventAffiliatedValue>
    Public Property RandomSeed As Integer
        Get
            Return _randSeed
        End Get
        Set(value As Integer)
            ' The description records the old and new values before the change, e.g. "from 0 to
            ' 7".
            Dim Undos As New UndoPack("Change of random seed for " & Me.GetTypeAndIDString & " from " & _randSeed & " to " & value)
            Me.RandomSeed(Undos) = value
        End Set
    End Property

    ''' <summary>
    ''' Lets callers place the seed change in an existing undo pack so it is undone together with
    ''' other changes.
    ''' </summary>
    Public WriteOnly Property RandomSeed(ByVal undos As IUndoPack) As Integer
        Set(ByVal value As Integer)
            ' VB creates a hidden delegate field for each event, named after the event plus
            ' "Event", and those fields are passed here so the undo manager can raise the seed
            ' events.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of StackelbergEnumerativeSolver, Integer)(Me, "RandomSeed", _randSeed, value,
                                          ChangingRandomSeedEvent, AfterChangingRandomSeedEvent, ChangedRandomSeedEvent, ChangeRandomSeedCanceledEvent,
                                          Sub(s As String) MyBase.RaisePropertyChanged(s), RAND_SEED_PROP,
                                          "Random seed change", "", undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckRandomSeed(Optional ByVal errLog As Log = Nothing) As Log
        ' Routes the current seed through TestRandomSeed, so a subclass that overrides the test
        ' also changes this check.
        Return TestRandomSeed(RandomSeed, errLog)
    End Function

    Public Overridable Function TestRandomSeed(ByVal potential As Integer, Optional ByVal errLog As Log = Nothing) As Log
        ' The base version accepts every integer and adds no entries; subclasses override it to
        ' restrict the seed.
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog
    End Function

#End Region

#End Region

#Region "Methods"
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' The return value is discarded, so seed problems must be added to the log object passed
        ' in.
        CheckRandomSeed(errLog)

        Return errLog
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tObj As StackelbergEnumerativeSolver = TryCast(obj, StackelbergEnumerativeSolver)
        ' Uses the custom = operator below, which compares the base state and the seed.
        If Not tObj Is Nothing AndAlso Me = tObj Then Return True
        Return False
    End Function

    Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean

        Dim otherC As StackelbergEnumerativeSolver = TryCast(other, StackelbergEnumerativeSolver)
        If otherC Is Nothing Then Return False

        ' Only the type is checked here, so the seed is not part of this ID-mapped comparison.
        Return MyBase.Equals(other, idMap)

    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim tOther As StackelbergEnumerativeSolver = TryCast(other, StackelbergEnumerativeSolver)
        If tOther Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(tOther)
    End Function

    Public Shared Operator =(ByVal o1 As StackelbergEnumerativeSolver, ByVal o2 As StackelbergEnumerativeSolver) As Boolean
        If o1 Is o2 Then Return True 'Test for reference equality (or both null) as soon as possible.
        ' Casting o2 to SolverInterface makes this call the base-class operator instead of
        ' recursing into this one.
        If o1 = CType(o2, SolverInterface) = False Then Return False
        Return o1._randSeed = o2._randSeed
    End Operator
    Public Shared Operator <>(ByVal o1 As StackelbergEnumerativeSolver, ByVal o2 As StackelbergEnumerativeSolver) As Boolean
        Return Not (o1 = o2)
    End Operator
#End Region

#Region "Constructors"
    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' Supplies a default name.
        Me.New("Stackelberg Enumerative Solver", forSOS)
    End Sub
    Public Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
    End Sub
    Public Sub New(ByVal copy As StackelbergEnumerativeSolver, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
        ' The seed is assigned directly, so no undo entry or seed event is produced during
        ' copying.
        _randSeed = copy._randSeed
    End Sub
    Public Sub New(ByVal copy As StackelbergEnumerativeSolver, Optional ByVal copyUID As Boolean = False)
        ' Keeps the source's own system of systems; copyUID defaults to False here but to True in
        ' the overload above.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub
#End Region
End Class
