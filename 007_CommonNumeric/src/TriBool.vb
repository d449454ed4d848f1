'''<summary>
''' Ternary override of the built-in Boolean data type.  Permitted values: TRUE, FALSE, and INDETERMINATE.  Provides methods for converting to and from strings.
'''</summary>
<Serializable()>
Public Structure TriBool
    Implements IEquatable(Of TriBool), IEquatable(Of Boolean), IComparable(Of TriBool), _
    IComparable(Of Boolean), IComparable

    'The possible states that TriBool can take on.
    Public Enum States As SByte
        ''' <summary>
        ''' The values are ordered so that comparing states numerically gives INDETERMINATE &lt;
        ''' FALSE &lt; TRUE, which CompareTo relies on.
        ''' </summary>
        INDETERMINATE = -1
        [FALSE] = 0
        [TRUE] = 1
    End Enum

    <NonSerialized()>
    Public Shared ReadOnly TrueString As String = Boolean.TrueString, FalseString As String = Boolean.FalseString
    <NonSerialized()>
    Public Const IndeterminateString As String = "Indeterminate"
    ''' <summary>
    ''' This is the only instance field, so a default (unassigned) TriBool holds 0, which is the
    ''' FALSE state.
    ''' </summary>
    Private _val As States

    '*****************************
    'Standard public accessors for TriBool objects.
    '*****************************

    '''<summary>States that this instance has a value of True</summary>
    Public Shared ReadOnly Property [TRUE]() As TriBool
        Get
            Return New TriBool(States.TRUE)
        End Get
    End Property

    '''<summary>States that this instance has a value of False</summary>
    Public Shared ReadOnly Property [FALSE]() As TriBool
        Get
            Return New TriBool(States.FALSE)
        End Get
    End Property

    '''<summary>States that this instance has a value of Indeterminate</summary>
    Public Shared ReadOnly Property INDETERMINATE() As TriBool
        Get
            Return New TriBool(States.INDETERMINATE)
        End Get
    End Property

    '*****************************
    'End standard public accessors for TriBool objects.
    '*****************************

    '*****************************
    'Mutators and overloaded operators
    '*****************************

    '''<summary>Sets the state of the object.  Sets the sate to TRUE if the parameter 'to' is true, and to FALSE if parameter 'to' is false</summary>
    Public Sub [Set](ByVal [to] As Boolean)
        ' Being a structure, this changes only the variable it is called on; calling it on a
        ' copy leaves the original unchanged.
        _val = If([to], States.TRUE, States.FALSE)
    End Sub

    '''<summary>Sets the state of the object.</summary>
    Public Sub [Set](ByVal [to] As States)
        ' The value is stored as given. The Boolean conversion and IsTrue test only for TRUE,
        ' so any other stored value reads as false there.
        _val = [to]
    End Sub

    Public Property State() As States
        Get
            Return _val
        End Get
        Set(value As States)
            _val = value
        End Set
    End Property

    '''<summary>Converts this TriBool to a Boolean.  Assigns a value of true if TriBool.State is equal to States.TRUE, and false otherwise.</summary>
    Public Shared Narrowing Operator CType(ByVal TB As TriBool) As Boolean
        ' This is narrowing because INDETERMINATE has no Boolean counterpart and maps to
        ' False, the same as FALSE.
        Return TB._val = TriBool.States.TRUE
    End Operator

    '''<summary>Converts a Boolean to a TriBool</summary>
    Public Shared Widening Operator CType(ByVal b As Boolean) As TriBool
        Return If(b = False, [FALSE], [TRUE])
    End Operator

    '''<summary>Defines the behavior of TriBool for use with short-circuit operators</summary>
    Public Shared Operator IsFalse(ByVal tb As TriBool) As Boolean
        ' INDETERMINATE counts as false here. So INDETERMINATE AndAlso x returns INDETERMINATE
        ' without evaluating x, and If on an INDETERMINATE value takes the Else branch.
        Return Not tb._val = States.TRUE
    End Operator

    '''<summary>Defines the behavior of TriBool for use with short-circuit operators</summary>
    Public Shared Operator IsTrue(ByVal tb As TriBool) As Boolean
        ' Used by OrElse: INDETERMINATE OrElse x evaluates x and returns INDETERMINATE Or x,
        ' which is INDETERMINATE.
        Return tb._val = States.TRUE
    End Operator

    '''<summary>Tests if the object is equal to another object.</summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf (obj) Is Boolean Then
            ' This goes through the TriBool = Boolean operator and converts its TriBool result
            ' to Boolean. An INDETERMINATE instance therefore equals neither True nor False.
            Return Me = CType(obj, Boolean)
        ElseIf TypeOf obj Is TriBool Then
            ' States are compared directly here, so INDETERMINATE equals INDETERMINATE.
            Return Me = CType(obj, TriBool)
        Else
            Return False
        End If
    End Function

    '''<summary>Tests if the object is equal to a Boolean</summary>
    Public Overloads Function Equals(ByVal other As Boolean) As Boolean Implements IEquatable(Of Boolean).Equals
        Return Me = other
    End Function

    '''<summary>Tests if the object is equal to another TriBool</summary>
    Public Overloads Function Equals(ByVal other As TriBool) As Boolean Implements IEquatable(Of TriBool).Equals
        Return Me = other
    End Function

    '''<summary>Defines the behavior of TriBool when operated on with the ! or Not unary operators.  Any level of indeterminacy is preserved, otherwise these operators act as the logical negation operator.</summary>
    Public Shared Operator Not(ByVal o As TriBool) As TriBool
        ' Negation leaves INDETERMINATE unchanged: Not INDETERMINATE is INDETERMINATE.
        If (o.State = States.INDETERMINATE) Then
            Return o
        Else
            Return New TriBool(Not CType(o, Boolean))
        End If
    End Operator

    ''*****************************
    ''Logical operators
    ''*****************************

    '''<summary>Defines the behavior of TriBool when operated on with the And binary logical operator.  If either operand has a state of Indeterminate, then the result will have a state of Indeterminate.  If neither operand is INDETERMINATE, then this behaves identically to the And operator for ordinary Booleans.</summary>
    Public Shared Operator And(ByVal o1 As TriBool, ByVal o2 As TriBool) As TriBool
        ' INDETERMINATE wins even when the other side would decide the result; INDETERMINATE
        ' And FALSE gives INDETERMINATE, not FALSE.
        If (o1.State = States.INDETERMINATE) OrElse (o2.State = States.INDETERMINATE) Then
            Return New TriBool(States.INDETERMINATE)
        Else
            ' Both operands are known at this point, so converting them to Boolean loses
            ' nothing.
            Return New TriBool(CType(o1, Boolean) And CType(o2, Boolean))
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the And binary logical operator with a Boolean on the right hand side.  If the left hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the And operator for ordinary Booleans.</summary>
    Public Shared Operator And(ByVal o1 As TriBool, ByVal o2 As Boolean) As TriBool
        If (o1.State = States.INDETERMINATE) Then
            Return o1
        Else
            Return New TriBool(CType(o1, Boolean) And o2)
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the And binary logical operator with a Boolean on the left hand side.  If the right hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the And operator for ordinary Booleans.</summary>
    Public Shared Operator And(ByVal o1 As Boolean, ByVal o2 As TriBool) As TriBool
        ' The operands are swapped to reuse the TriBool-first overload; the result is the same
        ' because And is symmetric here. The Or and Xor overloads below do the same.
        Return (o2 And o1)
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Or binary logical operator.  If either operand has a state of Indeterminate, then the result will have a state of Indeterminate.  If neither operand is INDETERMINATE, then this behaves identically to the Or operator for ordinary Booleans.</summary>
    Public Shared Operator Or(ByVal o1 As TriBool, ByVal o2 As TriBool) As TriBool
        If (o1.State = States.INDETERMINATE) OrElse (o2.State = States.INDETERMINATE) Then
            Return New TriBool(States.INDETERMINATE)
        Else
            Return New TriBool(CType(o1, Boolean) Or CType(o2, Boolean))
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Or binary logical operator with a Boolean on the right hand side.  If the left hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the Or operator for ordinary Booleans.</summary>
    Public Shared Operator Or(ByVal o1 As TriBool, ByVal o2 As Boolean) As TriBool
        If (o1.State = States.INDETERMINATE) Then
            Return o1
        Else
            Return New TriBool(CType(o1, Boolean) Or o2)
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Or binary logical operator with a Boolean on the left hand side.  If the right hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the Or operator for ordinary Booleans.</summary>
    Public Shared Operator Or(ByVal o1 As Boolean, ByVal o2 As TriBool) As TriBool
        Return (o2 Or o1)
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Xor binary logical operator.  If either operand has a state of Indeterminate, then the result will have a state of Indeterminate.  If neither operand is INDETERMINATE, then this behaves identically to the Xor operator for ordinary Booleans.</summary>
    Public Shared Operator Xor(ByVal o1 As TriBool, ByVal o2 As TriBool) As TriBool
        If (o1.State = States.INDETERMINATE) OrElse (o2.State = States.INDETERMINATE) Then
            Return New TriBool(States.INDETERMINATE)
        Else
            Return New TriBool(CType(o1, Boolean) Xor CType(o2, Boolean))
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Xor binary logical operator with a Boolean on the right hand side.  If the left hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the Xor operator for ordinary Booleans.</summary>
    Public Shared Operator Xor(ByVal o1 As TriBool, ByVal o2 As Boolean) As TriBool
        If (o1.State = States.INDETERMINATE) Then
            Return o1
        Else
            Return New TriBool(CType(o1, Boolean) Xor o2)
        End If
    End Operator

    '''<summary>Defines the behavior of TriBool when operated on with the Xor binary logical operator with a Boolean on the left hand side.  If the right hand operand has a state of Indeterminate, then the result will have a state of Indeterminate.  Otherwise, this behaves identically to the Xor operator for ordinary Booleans.</summary>
    Public Shared Operator Xor(ByVal o1 As Boolean, ByVal o2 As TriBool) As TriBool
        Return (o2 Xor o1)
    End Operator
    '*****************************
    'End mutators and overloaded operators
    '*****************************

    '*****************************
    'Comparators
    '*****************************

    Public Shared Operator =(ByVal o1 As TriBool, ByVal o2 As TriBool) As Boolean
        ' This returns Boolean and compares raw states, so INDETERMINATE = INDETERMINATE is
        ' True.
        Return o1._val = o2._val
    End Operator

    Public Shared Operator <>(ByVal o1 As TriBool, ByVal o2 As TriBool) As Boolean
        Return o1._val <> o2._val
    End Operator

    ''' <summary>
    ''' Unlike the TriBool = TriBool operator, this returns a TriBool. INDETERMINATE = True and
    ''' INDETERMINATE = False both give INDETERMINATE.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As TriBool, ByVal o2 As Boolean) As TriBool
        If (o1.State = States.INDETERMINATE) Then
            Return o1
        Else
            ' For example, TRUE = True gives TRUE and FALSE = True gives FALSE.
            Return If(o2 = CType(o1, Boolean), [TRUE], [FALSE])
        End If
    End Operator

    Public Shared Operator <>(ByVal o1 As TriBool, ByVal o2 As Boolean) As TriBool
        ' Not keeps INDETERMINATE, so an indeterminate left side yields INDETERMINATE here
        ' too.
        Return Not (o1 = o2)
    End Operator

    Public Shared Operator =(ByVal o1 As Boolean, ByVal o2 As TriBool) As TriBool
        Return o2 = o1
    End Operator

    Public Shared Operator <>(ByVal o1 As Boolean, ByVal o2 As TriBool) As TriBool
        ' This resolves to the Boolean-first = overload, which hands off to the TriBool-first
        ' one.
        Return Not (o1 = o2)
    End Operator

    '*****************************
    'End comparators
    '*****************************

    ''*****************************
    ''Comparers
    ''*****************************

    '''<summary>Compare this object with a boolean.  Indeterminate objects always compare as less than the boolean, regardless of the state of the boolean parameter.  Non-indeterminate objects compare identically to Boolean.compare() with the same operands.</summary>
    Public Overloads Function CompareTo(ByVal other As Boolean) As Integer Implements IComparable(Of Boolean).CompareTo
        ' Returning -1 puts INDETERMINATE below both False and True. This matches
        ' CompareTo(TriBool), where the enum order places it lowest.
        If (State = States.INDETERMINATE) Then
            Return -1
        Else
            ' Both values are known Booleans here, and Boolean ordering places False before
            ' True.
            Return CType(Me, Boolean).CompareTo(other)
        End If
    End Function

    '''<summary>Compare this object with a TriBool using the same ordering as is used by CompareTo(ByVal other as Boolean).</summary>
    Public Overloads Function CompareTo(ByVal other As TriBool) As Integer Implements IComparable(Of TriBool).CompareTo
        ' This compares the underlying numbers -1, 0 and 1, so INDETERMINATE < FALSE < TRUE.
        Return _val.CompareTo(other._val)
    End Function

    '''<summary>Compare this object with another object.  Parameter obj must be of type TriBool or Boolean, otherwise an ArgumentException will be thrown.</summary>
    Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If (obj Is Nothing) Then
            ' Any instance sorts after Nothing.
            Return 1
        ElseIf TypeOf (obj) Is TriBool Then
            Return Me.CompareTo(CType(obj, TriBool))
        ElseIf TypeOf (obj) Is Boolean Then
            Return Me.CompareTo(CType(obj, Boolean))
        Else
            Throw New ArgumentException("Argument of type """ + obj.GetType.Name + _
                                        """ supplied to CompareTo(object) method of the TriBool " + _
                                        " type.  Only arguments of type TriBool and Boolean are allowed.")
        End If
    End Function
    '*****************************
    'End Comparers
    '*****************************

    '*****************************
    'String <-> TriBool conversion methods
    '*****************************

    '''<summary>Converts a String into a TriBool.  Passing Boolean.FalseString, TriBool.TrueString, or TriBool.IndeterminateString will result in an instance of TriBool with a state of FALSE, TRUE, or INDETERMINATE respectively.  Throws a FormatException for any other input.</summary>
    Public Function Parse(ByVal [from] As String) As TriBool
        ' These parse methods neither read nor change this instance. Text must match a
        ' constant under VB string =, so it follows Option Compare and nothing is trimmed;
        ' "True" and "False" come from Boolean.TrueString and Boolean.FalseString.
        If ([from] Is Nothing) Then Throw New ArgumentNullException("Null string value received in TriBool Parse method.")
        If [from] = TrueString Then
            Return [TRUE]
        ElseIf [from] = FalseString Then
            Return [FALSE]
        ElseIf [from] = IndeterminateString Then
            Return INDETERMINATE
        Else
            Throw New FormatException("Argument supplied to TriBool Parse method of """ + _
                                      [from] + """ is not equal to TriBool.TrueString, TriBool.FalseString, or TriBool.IndeterminateString.")
        End If
    End Function

    '''<summary>Attempts to convert the String [from] into a TriBool and store the result into reference parameter into.  Returns true if successful, otherwise returns false, and sets the state of into to INDETERMINATE if [from] is null.</summary>
    Public Function TryParse(ByVal [from] As String, ByRef into As TriBool) As Boolean
        If ([from] Is Nothing) Then
            ' Both Nothing and the text "Indeterminate" leave into as INDETERMINATE. Only the
            ' return value tells them apart, so callers must check it.
            into = INDETERMINATE : Return False
        ElseIf [from] = TrueString Then
            into = [TRUE] : Return True
        ElseIf [from] = FalseString Then
            into = [FALSE] : Return True
        ElseIf [from] = IndeterminateString Then
            into = INDETERMINATE : Return True
        Else
            ' On failure into is still overwritten, so any earlier value in it is lost.
            into = INDETERMINATE : Return False
        End If
    End Function

    '*****************************
    'End String <-> TriBool conversion methods
    '*****************************
    '*****************************
    'Constructors
    '*****************************

    '''<summary>Constructs a new TriBool object.  If the val parameter is true, then creates a TriBool object with the state TRUE.  Otherwise, creates a TriBool object with the state FALSE.</summary>
    Public Sub New(ByVal val As Boolean)
        _val = If(val, States.TRUE, States.FALSE)
    End Sub

    '''<summary>Copy constructor.  Constructs a new TriBool object with the same value as the parameter copy.</summary>
    Public Sub New(ByVal copy As TriBool)
        _val = copy._val
    End Sub

    '''<summary>Constructs a new TriBool object.  The state of this is equal to the value of the parameter s.</summary>
    Public Sub New(ByVal s As States)
        ' No check is made that s is one of the three named states.
        _val = s
    End Sub
    '*****************************
    'End Constructors
    '*****************************
End Structure
