#Region "Imports"

Imports Common
Imports Common.Collections

Imports Common.Data.Entities
Imports Common.Data.Entities.Identification

Imports Common.Databinding

Imports Common.DataManagement

Imports Common.Events
Imports Common.Events.UtilFuncs

Imports Common.Exceptions

Imports Common.Logging
Imports Common.Logging.UtilFuncs

Imports Common.Numeric

Imports Common.Undoing

Imports Common.Util
Imports Common.Util.UtilFuncs

Imports System.Runtime.Serialization.UtilFuncs

Imports System.Text

#End Region 'Imports

#Region "Implements Classes"

#Region "OperatorNodes"

#Region "M of N Nodes"

''' <summary>
''' An implementation of M of N operator node
''' </summary>
<TypeNameAttribute("M of N node"), Serializable()>
Public Class MofNNode
  Inherits OperatorNode

#Region "Construction"

  Public Sub New(ByVal copy As MofNNode)
    MyBase.New(copy)
    _m = copy._m
  End Sub

  Public Sub New(Optional ByVal prnt As ExpressionNode = Nothing)
    MyBase.New("m/n", prnt)
  End Sub

  Public Sub New(ByVal m As Integer)
    MyBase.New("m/n", Nothing)
    _m = m
  End Sub

#End Region 'Construction

#Region "Public Members"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of MofNNode)(Me, "Name")
    End Get
  End Property

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all the potential log entries for the M of N node.
  ''' </summary>
  ''' <param name="reg">The entry registry with which the entries are registered.</param>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    OperatorNode.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub 'RegisterAllLogEntries

  ''' <summary>
  ''' The string used to represent the node as an equation
  ''' </summary>
  Public Overrides ReadOnly Property EquationString As String
    Get
      Return "m/n"
    End Get
  End Property

  ''' <summary>
  ''' The m value of the m of n node -- that is, the number of operand
  ''' child nodes that must be True for the node to be True.
  ''' </summary>
  Public ReadOnly Property M As Integer
    Get
      Return _m
    End Get
  End Property 'M

  Public WriteOnly Property M(ByVal undos As IUndoPack) As Integer
    Set(ByVal value As Integer)
      ' Setting the current value records no undo entry and raises no events.
      If value = M Then Return
      Dim undoM As New UndoManager
      ' ResetM is the callback that applies the value, and the undo path uses it too. The
      ' Changing, AfterChanging, Changed and Canceled events are passed to the undo manager to
      ' raise.
      undoM.ExecuteUndoablePropertyChange(Me, "M of N Node", "M", _m, value, AddressOf ResetM, ChangingMEvent, AfterChangingMEvent, ChangedMEvent, ChangeMCanceledEvent, Nothing, M_PROP, "M", String.Empty, undos, Nothing, True)
    End Set
  End Property

  Public Overrides ReadOnly Property TruthValue As Boolean?
    Get
      ' This is three-valued logic. The node is True once M children are True. It is unknown
      ' while the True and unknown children together could still reach M, and False otherwise.
      Dim numTrue As Integer = 0
      Dim numNull As Integer = 0
      For Each child In ChildNodes
        Dim env As ExpressionNode = TryCast(child, ExpressionNode)
        If env Is Nothing Then Continue For
        Dim evnTruth As Boolean? = env.TruthValue
        If evnTruth Then
          numTrue += 1
        ElseIf evnTruth Is Nothing Then
          numNull += 1
        End If
        ' The check runs after each child is counted, so the loop stops at the first point where
        ' M is met.
        If numTrue >= M Then Return True
      Next child
      ' For example, with M = 2 and children True, unknown and False, 1 + 1 >= 2 gives unknown
      ' rather than False.
      Return If(numTrue + numNull >= M, New Boolean?(), False)
    End Get
  End Property

  Public Overrides Function SelectHealSuboptions(ByVal config As SOSUpgradeConfiguration,
                                               ByVal taboos As ICollection(Of TechnologySuboption), ByVal inDr As DateRange,
                                               Optional ByVal soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)
    ' This always throws, so callers must not ask an M of N node for heal suboptions.
    Throw New NotImplementedException("Not implemented (intentionally)")
  End Function

  Public Overrides Function Clone() As ITreeNode(Of Object)
    Return New MofNNode(Me)
  End Function

  ''' <summary>
  ''' Each step multiplies prbNo by one factor of 1 - prbProd, and the result is 1 minus what
  ''' accumulates. The cycles counter must end equal to the C(n, m) taken up front, or the method
  ''' throws.
  ''' </summary>
  Public Overrides Overloads Function ComputeProbabilityOfTrue(ByVal dr As DateRange) As Double
    ' An M value of 0 or less is satisfied under all conditions.
    If _m <= 0 Then Return 1.0
    ' This is taken before any enumeration so it can check the loop afterwards. For example, n =
    ' 4 and m = 2 give 4! / (2! * 2!) = 6 expected steps.
    Dim prevComputeSize As ULong = ComputeEnumeratedSize()
    Dim comNodes = ChildNodes
    Dim n As Integer = comNodes.Count
    Dim mValue As Integer = _m
    Dim cycles As Integer = 0
    ' Here we have A1, A2, A3,...Am and B1, B2,...Bn-m
    ' which for simplicity, here I'll name {Ai} and {Bi}
    ' Keep track of the probabilities in arrays where the entire set of {Ai} terms is first listed then the {Bi} terms are listed 
    Dim prbs(0 To n - 1) As Double
    Dim prbNo As Double = 1 'Probability of not
    Dim pFac, pFacP As Integer
    'Initialize the probabilities
    For i As Integer = 0 To n - 1
      Dim cn As ExpressionNode = DirectCast(comNodes(i), ExpressionNode)
      ' Every child must be an ExpressionNode here, because DirectCast throws on any other
      ' child. TruthValue skips such children instead.
      prbs(i) = cn.ComputeProbabilityOfTrue(dr)
    Next i
    pFac = n
    pFacP = 0

    ' Each outer pass shrinks pFac by one and moves pFacP up by one. The branchStep indices
    ' always read prbs at an offset of pFacP.
    For i As Integer = 0 To n - mValue
      Dim Bi As Integer = n - i - mValue ' The number of other terms that appear with it.

      ' cumPrb is the probability that the {Ai} terms occur given that the {Bi} are False
      'Reset the branches counter.
      Dim branchStep(0 To mValue - 1) As Integer
      Dim j As Integer

      ' The branch counters start as the first m indices 0, 1, ..., m - 1, in ascending order.
      For j = 0 To mValue - 1 'Initialize the branch counters to their initial condition
        branchStep(j) = j
      Next j

      Dim stepNo As Integer = pFac - (mValue - 1)
      Dim mFac As Integer = pFac - mValue

      ' Start of "branch-cutting" routine code
      For j = 0 To mFac
        Dim prbProd As Double = 1.0
        Do While branchStep(mValue - 1) < pFac
          prbProd = 1.0
          For Each ji As Integer In branchStep
            prbProd *= prbs(ji + pFacP)
          Next ji
          ' A product of exactly 1 makes the node certain. It returns at once and skips the
          ' consistency check below.
          If prbProd = 1 Then Return 1.0
          prbNo *= 1 - prbProd
          branchStep(mValue - 1) += 1
          cycles += 1
        Loop
        ' This finds the first counter after index 0 that has not reached pFac - 1 and advances
        ' it. The counters after it are then reset to consecutive values.
        Dim a As Integer = 1
        For a = 1 To mValue - 1
          If branchStep(a) <> pFac - 1 Then Exit For
        Next a
        branchStep(a) += 1
        For b As Integer = a + 1 To mValue - 1
          branchStep(b) = branchStep(b - 1) + 1
        Next b
      Next j
      pFac -= 1
      pFacP += 1
    Next i
    ' End of "branch-cutting" routine code
    'Consistency check
    If cycles <> prevComputeSize Then
      Throw New ApplicationError("Error in computation of node probability for M of N " _
                                & "expression tree node.  Number of accounted terms does not " _
                                & "match number of terms expected.")
    End If
    Return 1.0 - prbNo
  End Function ' ComputeProbability(DateRange)

  Public Overrides Overloads Function ComputeProbabilityOfTrueWithConfig(ByVal dr As DateRange,
                   ByVal config As SOSUpgradeConfiguration) As Double
    ' This always throws for M of N nodes.
    Throw New NotImplementedException()
  End Function

  Public Overridable Function CheckN(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' MAX_N matches the factorial limit of ComputeEnumeratedSize. This only logs a warning and
    ' does not stop computation.
    If ChildNodes.Count > MAX_N Then LOGENTMGR.AddEntryIf(ERRS.N_TOO_LARGE, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    Return errLog
  End Function

  Public Overridable Function CheckM(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' This is an ElseIf chain, so only the first rule that matches is logged. M > N is tested
    ' before M = N.
    If _m <= 0 Then
      LOGENTMGR.AddEntryIf(ERRS.M_LT_EQ_0, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    ElseIf _m = 1 Then
      LOGENTMGR.AddEntryIf(ERRS.M_EQ_1, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    ElseIf _m > ChildNodes.Count Then
      LOGENTMGR.AddEntryIf(ERRS.M_GT_N, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    ElseIf _m = ChildNodes.Count Then
      LOGENTMGR.AddEntryIf(ERRS.M_EQ_N, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    End If

    Return errLog
  End Function 'CheckM

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    ' The base checks run first, and then the M, N and child count rules are added to the same
    ' log.
    CheckM(errLog)
    CheckN(errLog)
    CheckHasMultipleChildren(errLog)
    Return errLog
  End Function 'VerifyUsability


#End Region 'Public Members

#Region "Private/Protected Members"

  ''' <summary>
  ''' Resets the m value for the m of n node. (Assumes passed argument is of correct value.)
  ''' </summary>
  ''' <param name="m"></param>
  ''' <remarks></remarks>
  Protected Sub ResetM(ByVal m As Integer)
    _m = m
  End Sub

  Private Function ComputeEnumeratedSize() As ULong
    Return ComputeEnumeratedSize(_m, ChildNodes.Count)
  End Function

  Private Shared Function ComputeEnumeratedSize(ByVal m As Integer, ByVal n As Integer) As ULong
    ' The factorials grow very fast, so the double division loses precision as n rises. This is
    ' why N is limited to 170, since 171! overflows a Double.
    Return CULng(MathExt.Factorial(n) / (MathExt.Factorial(n - m) * MathExt.Factorial(m)))
  End Function

#End Region 'Private/Protected Members

#Region "Fields"

  ''' <summary>
  ''' Type.EmptyTypes selects the read-only M. The writable M takes an undo pack as a parameter
  ''' and is not chosen.
  ''' </summary>
  Private Shared ReadOnly M_PROP As System.Reflection.PropertyInfo = GetType(MofNNode).GetProperty(NameOf(M), Type.EmptyTypes)


#End Region 'Fields

#Region "Events"


  ''' <summary>
  ''' Fires at beginning of change of m value
  ''' </summary>
  Public Event ChangingM As EventHandler(Of MofNNode, ModifyingValueEventArgs(Of Integer))

  ''' <summary>
  ''' Fires just before <see cref="ChangedM"/> event
  ''' </summary>
  ''' <remarks></remarks>
  Public Event AfterChangingM As EventHandler(Of MofNNode, ModifyingValueEventArgs(Of Integer))

  ''' <summary>
  ''' Event that fires when m value is changed.
  ''' </summary>
  ''' <remarks></remarks>
  Public Event ChangedM As EventHandler(Of MofNNode, ModifiedValueWithUndoEventArgs(Of Integer))

  ''' <summary>
  ''' Fired when attempt to change m value is cancelled.
  ''' </summary>
  Public Event ChangeMCanceled As EventHandler(Of MofNNode, ModifyValueCanceledEventArgs(Of Integer))

#End Region 'Events

#Region "Fields"

  ''' <summary>
  ''' The number of child nodes, of which, at least m need to be "True" for the node to be "True".
  ''' </summary>
  ''' <remarks></remarks>
  Private _m As Integer

#End Region 'Fields

#Region "Constants/Shared/Readonly"

  ''' <summary>
  ''' This is the warning threshold for the child count, tied to the factorial in
  ''' ComputeEnumeratedSize.
  ''' </summary>
  Private Const MAX_N As UInteger = 170
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(MofNNode), False)

  Shared Sub New()
    ' Each ERRS value gets one prototype. The single format argument is the node's type name
    ' with its first letter in upper case.
    LOGENTMGR.Prototype(ERRS.M_LT_EQ_0) = MakePrototype(LogCategories.Warning, "{0} has an M value of 0. Consider changing M or removing.",
                                                       "An M of N node with an M value of 0 is satisfied under all conditions and is therefore effectively useless.  Consider removing.",
                                                       New String() {"The type of operator node."})
    LOGENTMGR.Prototype(ERRS.M_EQ_1) = MakePrototype(LogCategories.Recommendation, "{0} has an M value of 1.  Consider a simple ""Or"" node instead.",
                                                    "An M of N node with an M value of 1 is a simple ""Or"" node.  Consider actually using an ""Or"" node for clarity, simplicity, and to potentially reduce computational burden of the node.",
                                                    New String() {"The type of operator node."})
    LOGENTMGR.Prototype(ERRS.M_EQ_N) = MakePrototype(LogCategories.Recommendation, "{0} has an M value equal to its N value.  Consider a simple ""And"" node instead.",
                                                    "An M of N node with an M value equal to its N value is a simple ""And"" node.  Consider actually using an ""And"" node for clarity, simplicity, and to potentially reduce computational burden of the node.",
                                                    New String() {"The type of operator node."})
    LOGENTMGR.Prototype(ERRS.M_GT_N) = MakePrototype(LogCategories.Warning, "{0} has an M value greater than its N value.",
                                                    "An M of N node with an M value greater than its N value cannot be satisfied.  M must be less than or equal to N and should generally be less.",
                                                    New String() {"The type of operator node."})
    LOGENTMGR.Prototype(ERRS.N_TOO_LARGE) = MakePrototype(LogCategories.Warning, "{0} has an N value that is too large.  The largest supported value is 170.",
                                                         "An N value larger than 170 will result in an overflow error when computing factorials.  Practically, for error free computing, N should remain under 20.",
                                                         New String() {"The type of operator node."})
    LOGENTMGR.AssertEntityType(GetType(MofNNode))
  End Sub


#End Region 'Constants/Shared/Readonly

#Region "Enums"

  Private Enum ERRS
    M_LT_EQ_0
    M_EQ_1
    M_EQ_N
    M_GT_N
    N_TOO_LARGE
  End Enum 'ERRS

#End Region 'Enums

End Class ' M of N Node
#End Region 'M of N Nodes

#Region "Not Nodes"


''' <summary>
''' An operator node that has one child node whose result is negated by the node.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("not node"), Serializable()>
Public Class NotNode
  Inherits OperatorNode

  Public Sub New(ByVal copy As NotNode)
    MyBase.New(copy)
    ' A Not node takes exactly one operand. Its own single-child rules take the place of the
    ' multiple-children check.
    CheckForMultipleChildren = False
  End Sub

  Public Sub New(Optional ByVal prnt As ExpressionNode = Nothing)
    MyBase.New("not", prnt)
    CheckForMultipleChildren = False
  End Sub

  ''' <summary>
  ''' Returns the type name of the "not" node.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of NotNode)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' The string used to represent the node as an equation.
  ''' </summary>
  Public Overrides ReadOnly Property EquationString As String
    Get
      Return "~"
    End Get
  End Property


  Public Overrides Overloads ReadOnly Property WriteEquation(Optional ByVal into As StringBuilder = Nothing) As StringBuilder
    Get
      VerifySingleChild()
      If into Is Nothing Then into = New StringBuilder(128)
      ' The "~" prefix is written first, then the child's text. A new 128-character buffer is
      ' used only when none is given.
      Return GetEquationText(Me.First, into.Append(EquationString))
    End Get
  End Property

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all the potential log entries for the "not" node.
  ''' </summary>
  ''' <param name="reg">The entry registry with which the entries are registered.</param>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    OperatorNode.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub 'RegisterAllLogEntries

  Public Overrides Function ComputeProbabilityOfTrue(ByVal dr As DateRange) As Double
    VerifySingleChild()
    ' The result is the complement of the child's probability, so a child at 0.3 gives 0.7.
    Return 1.0 - CType(ChildNodes(0), ExpressionNode).ComputeProbabilityOfTrue(dr)
  End Function

  Public Overrides Function ComputeProbabilityOfTrueWithConfig(ByVal dr As DateRange,
            ByVal config As SOSUpgradeConfiguration) As Double
    VerifySingleChild()
    Return 1.0 - CType(ChildNodes(0), ExpressionNode).ComputeProbabilityOfTrueWithConfig(dr, config)
  End Function

  Public Overrides Function SelectHealSuboptions(ByVal config As SOSUpgradeConfiguration,
          ByVal taboos As ICollection(Of TechnologySuboption), ByVal inDr As DateRange,
          Optional ByVal soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)
    VerifySingleChild()
    ' The collection is returned as is whenever no candidate qualifies.
    soCol = ValidateSuboptCollection(soCol, 8)
    'Pick a suboption that can be changed; 
    'first look if we have a model as the child
    Dim operand As OperandNode = TryCast(Me.ChildNodes(0), OperandNode)
    If operand Is Nothing Then Return soCol
    Dim mstsub As ModelTechnologySuboption = TryCast(operand.Value, ModelTechnologySuboption)
    ' Only a model technology suboption operand can produce candidates. Any other value returns
    ' the collection unchanged.
    If mstsub Is Nothing Then Return soCol
    Dim muc As ModelUpgradeConfiguration = config(mstsub.Model)
    Dim curMstSub As ModelTechnologySuboption = muc.Upgrades.Item(mstsub.ModelOption).Item(inDr)
    Dim lowDate As DateTime = inDr.Lower
    ' If sub model is same as current value then
    ' Search for a candidate for which being upgraded
    ' And give it a probability.
    If curMstSub Is operand.Suboption Then
      For Each opt In operand.Suboption.Option.SelectedSuboptions
        ' Candidates are the other selected suboptions of the same option, minus taboos, that
        ' have a usability probability above zero at the start of inDr.
        If opt IsNot operand.Suboption AndAlso Not taboos.Contains(opt) Then
          If opt.UsabilityProbability(lowDate) > 0 Then
            soCol.Add(opt)
          End If
        End If
      Next
    End If
    Return soCol
  End Function

  Public Overrides Function UsesOption(ByVal opt As TechnologyOption) As Boolean
    VerifySingleChild()
    Return CType(Me.ChildNodes(0), ExpressionNode).UsesOption(opt)
  End Function

  Public Overrides Function Equals(ByVal other As ExpressionNode) As Boolean
    ' Two Not nodes are equal when their first children are equal. The nodes themselves are not
    ' compared.
    If other Is Me Then Return True
    Dim o As NotNode = TryCast(other, NotNode)
    If o Is Nothing Then Return False
    Dim c0 As ExpressionNode = CType(ChildNodes(0), ExpressionNode)
    Dim c1 As ExpressionNode = CType(o.ChildNodes(0), ExpressionNode)
    Return c0.Equals(c1)
  End Function

  Public Overrides ReadOnly Property IsNegationOf(ByVal other As ExpressionNode, Optional ByVal valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean
    Get
      ' The node is the negation of another when its child equals that other node.
      Dim c0 As ExpressionNode = CType(ChildNodes(0), ExpressionNode)
      Return c0.Equals(other)
    End Get
  End Property


  Public Overrides ReadOnly Property TruthValue As Boolean?
    Get
      VerifySingleChild()
      Dim t0 As Boolean? = CType(Me.First, ExpressionNode).TruthValue
      ' An unknown child stays unknown, and only a known value is inverted.
      If t0 Is Nothing Then Return t0
      Return Not t0
    End Get
  End Property

  Public Overrides Function Clone() As ITreeNode(Of Object)
    Return New NotNode(Me)
  End Function


#Region "Checking"

  Public Overridable Function CheckSingleChild(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' This only logs when there is more than one child. An empty Not node is caught by
    ' VerifySingleChild, which throws, and not by this log.
    If ChildNodes.Count > 1 Then LOGENTMGR.AddEntryIf(ERRS.NUM_CHILDREN_GT_1, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(TypeName))
    Return errLog
  End Function 'CheckSingleChild

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The single-child rule is logged before the base checks run.
    errLog = CheckSingleChild(errLog)
    Return MyBase.VerifyUsability(errLog)
  End Function 'VerifyUsability


#End Region 'Checking

  Protected Sub VerifySingleChild()
    ' This throws for zero children as well as for more than one, so every evaluation path needs
    ' exactly one child.
    If Me.Count <> 1 Then Throw New ApplicationException("Not node with multiple operands not allowed.")
  End Sub

  Private Enum ERRS
    NUM_CHILDREN_GT_1
  End Enum

  '''<summary>Provides information about log entries for this type.</summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(NotNode), False)

  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NUM_CHILDREN_GT_1) = MakePrototype(LogCategories.Warning, "{0} has more than 1 child node.",
                                                               "A ""Not"" node can have only 1 child.",
                                                               New String() {"The type of operator node."})
    LOGENTMGR.AssertEntityType(GetType(NotNode))
  End Sub
End Class

#End Region 'NotNodes

#End Region 'OperatorNodes


#End Region 'Implements Classes
