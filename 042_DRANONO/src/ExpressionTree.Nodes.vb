#Region "Imports"

Imports System
Imports System.Runtime.CompilerServices
Imports System.Text

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Util

#End Region ' Imports

#Region "ExpressionNode Implementations"

#Region "ExpressionNode"

''' <summary>
''' Represents a generic unit of an expression.
''' </summary>
<Serializable>
<TypeName("expression node")>
Public MustInherit Class ExpressionNode : Inherits ObservableTreeNodeWithUndo(Of Object)
   Implements IEquatable(Of ExpressionNode)

#Region "Constructors"

   Public Sub New()
   End Sub

   Public Sub New(copy As ExpressionNode)
      ' The copy takes the same Value and clones every child, but has no parent, so it starts
      ' as a detached root.
      MyBase.New(copy.Value, Nothing)
      For Each tn In copy
         AddChild(tn.Clone)
      Next
   End Sub

   Public Sub New(val As Object, prnt As ExpressionNode)
      MyBase.New(val, prnt)
   End Sub

#End Region ' Constructors

#Region "Properties"

   ''' <summary>
   ''' Generates the string representation this expression.
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks>
   ''' The generation of the equation should cascade down into the leaf nodes.
   ''' </remarks>
   Public MustOverride ReadOnly Property EquationString As String

   ''' <summary>
   ''' Character output accumulator.
   ''' </summary>
   ''' <param name="into">
   ''' The <see cref="StringBuilder"/> into which to write
   ''' the string output.  When calling the outermost expression node's getter, 
   ''' this would usually be <c>Nothing</c> to start.
   ''' </param>
   ''' <value>
   ''' The "getter" for this property returns the <see cref="StringBuilder"/>
   ''' output.
   ''' </value>
   <IndexerName("WriteEquation")>
   Public MustOverride ReadOnly Property WriteEquation(Optional into As StringBuilder = Nothing) As StringBuilder

   ''' <summary>
   ''' <c>True</c> indicates that the expression requires parentheses when
   ''' used as a sub-expression in the equation output.
   ''' </summary>
   Public MustOverride ReadOnly Property RequiresParens As Boolean

   ''' <summary>
   ''' Computes the probability that this expression is <c>True</c> by using
   ''' domain knowledge and transforming the <see cref="TechnologyOption"/> <c>True/False</c> values
   ''' into the probabilities.
   ''' </summary>
   ''' <param name="dr">
   ''' The <see cref="DateRange"/> over which the expression will evaluated.
   ''' </param>
   ''' <returns>The probability that the expression is <c>True</c>.</returns>
   ''' <remarks>Truth values for the operands are computed according to the <see cref="DesignSpaceMap"/>.</remarks>
   Public MustOverride Function ComputeProbabilityOfTrue(dr As DateRange) As Double

   ''' <summary>
   ''' Calculates the probability that this expression takes the value <c>True</c> in an 
   ''' <see cref="SOSUpgradeConfiguration"/> for the given <see cref="DateRange"/> segment.
   ''' </summary>
   ''' <param name="dr"></param>
   ''' <param name="config">The <see cref="SOSUpgradeConfiguration"/> relative to which the
   ''' logical expression represented by this node is evaluated.</param>
   ''' <returns>0 if the expression is definitively <c>False</c>, 1 if definitively <c>True</c>, and a value
   ''' in the interval <c>[0,1]</c> otherwise.</returns>
   Public MustOverride Function ComputeProbabilityOfTrueWithConfig(dr As DateRange,
                                                                   config As SOSUpgradeConfiguration) As Double

   ''' <summary>
   ''' Accumulates the set of <see cref="TechnologySuboption"/>s that need to be healed
   ''' (i.e. selected) in order to render the current expression or sub-expression usable (i.e. valid)
   ''' for the specified time segment <paramref name="inDr"/>.
   ''' </summary>
   ''' <param name="config">The <see cref="SOSUpgradeConfiguration"/> relative to 
   ''' which options, suboptions, enablers, and operands will be evaluated.</param>
   ''' <param name="taboos">A set of <see cref="TechnologySuboption"/>s that may not be selected.</param>
   ''' <param name="inDr">The <see cref="DateRange"/> during which the operand or expression
   ''' must be satisfied.</param>
   ''' <param name="soCol">A <see cref="ICollection(Of TechnologySuboption)"/> to which to add any heal suboptions.</param>
   ''' <returns>The <paramref name="soCol"/>, or if <c>Nothing</c>, a new
   ''' <see cref="ICollection(Of TechnologySuboption)"/> containing those suboptions which 
   ''' have a non-zero probability of achieving this node's operand, or which are enablers of this node's operand.</returns>
   Public MustOverride Function SelectHealSuboptions(config As SOSUpgradeConfiguration,
                                                     taboos As ICollection(Of TechnologySuboption),
                                                     inDr As DateRange,
                                                     Optional soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)

   ''' <summary>
   ''' Scans the given sub-tree for an operand associated with a given 
   ''' <see cref="TechnologyOption"/>.
   ''' </summary>
   ''' <param name="opt">The <see cref="TechnologyOption"/> sought after.</param>
   ''' <returns><c>True</c> if the <paramref name="opt"/> was found somewhere
   ''' in the <see cref="ObservableTreeNode(Of T)"/> thing residing this <see cref="ObservableTreeNode(Of T)"/> you find youself in.
   ''' <c>False</c> otherwise.</returns>
   Public MustOverride Function UsesOption(opt As TechnologyOption) As Boolean

   ''' <summary>
   ''' Returns the "truth value" of this expression.  This value implies one literal Boolean  
   ''' value in the logic that displays the truth values of each of its subclasses' algebraic combinations of 
   ''' <see cref="Boolean"/> child nodes.
   ''' </summary>
   ''' <value>
   ''' <para>Returns a <see cref="Nullable(Of Boolean)"/> whose value is the literal <see cref="Boolean"/>
   ''' value that implies the "truth value" of this expression.</para>
   ''' <para>Non-commutatively unary expression nodes return the truth value implied by their single
   ''' child node's type.</para>
   ''' <para>Leaf nodes may return fixed literal <see cref="Nullable(Of Boolean)"/> truth 
   ''' values based on their literal type.</para>
   ''' </value>
   Public MustOverride ReadOnly Property TruthValue As Boolean?

   ''' <summary>
   ''' Compares this <see cref="ExpressionNode"/> for equality with another.
   ''' </summary>
   ''' <param name="other">The other <see cref="ExpressionNode"/>.</param>
   ''' <returns><c>True</c> if the expression node subtrees rooted at <c>this</c> and <paramref name="other"/>
   ''' are "equal".  They are "equal" if and only if they represent the same algebraic opearation and,
   ''' if that oepration is commutative, contain the same operands (as verified by their
   ''' <see cref="ApplySolution"/> methods) in any order.  If the operation is non-commutative, it
   ''' must be defined with its arguments in a deterministic order whereupon they will be
   ''' counted "unequal" if any of those arguments are in different order.</returns>
   Public MustOverride Overloads Function Equals(other As ExpressionNode) As Boolean Implements IEquatable(Of ExpressionNode).Equals

   ''' <summary>
   ''' Gets the string name for this <see cref="ExpressionNode"/> type.
   ''' </summary>
   Public Overridable Overloads ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' Searches this node and its sub-expressions, depth first, for the first
   ''' <see cref="ExpressionNode"/> that satisfies <paramref name="predFunc"/>.
   ''' </summary>
   ''' <param name="predFunc">The predicate that the sought node must satisfy.</param>
   ''' <returns>The first matching node, or <c>Nothing</c> if none matches.</returns>
   Public Function FindNode(predFunc As Func(Of ExpressionNode, Boolean)) As ExpressionNode
      ' Pre-order search: this node is tested before any child, and the first match ends the
      ' search. Children that are not ExpressionNodes are skipped.
      If predFunc(Me) Then Return Me

      For Each tn In Me
         Dim exn As ExpressionNode = TryCast(tn, ExpressionNode)
         If exn Is Nothing Then Continue For

         Dim found As ExpressionNode = exn.FindNode(predFunc)
         If found IsNot Nothing Then Return found
      Next
      Return Nothing
   End Function

   ''' <summary>
   ''' Returns <c>True</c> if this <see cref="ObservableTreeNode(Of T)"/> contains <paramref name="subNode"/>
   ''' by one level.  This ensures that <c>A And (B Or C)</c> will "contain" <c>(B Or C)</c>.
   ''' </summary>
   ''' <value><inheritdocs/></value>
   Public ReadOnly Property ContainsSubnode(
                           subNode As ITreeNode(Of Object),
                           Optional valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean
      Get
         If valueComp Is Nothing Then valueComp = EqualityComparer(Of Object).Default

         For Each tn In Me
            ' Only direct children are compared, so a grandchild does not count as contained.
            If subNode.Equals(tn, valueComp) Then Return True
         Next
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Gets a value indicating whether this expression is the inverse and its "not".
   ''' </summary>
   ''' <param name="other">The other expression with which the answer is sought.</param>
   ''' <param name="valueComp">The value equality comparer used to compare the child node
   ''' of the "not" expression with this expression.  It is left as <c>Nothing</c> (the default)
   ''' for the value comparer to be set to the type-default comparer.</param>
   ''' <value>
   ''' <para>Returns <c>True</c> if and only if <paramref name="other"/> is a <see cref="NotNode"/>
   ''' and this <see cref="ObservableTreeNode(Of T)"/> is its single child.</para>
   ''' </value>
   Public Overridable ReadOnly Property IsNegationOf(
                                     other As ExpressionNode,
                                     Optional valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean

      Get
         Dim nnode As NotNode = TryCast(other, NotNode)
         If nnode Is Nothing Then Return False

         If valueComp Is Nothing Then valueComp = EqualityComparer(Of Object).Default
         ' other must have at least one child, because ChildNodes(0) on an empty NotNode
         ' throws. Only that first child is compared with this node.
         Return nnode.ChildNodes(0).Equals(Me, valueComp)
      End Get
   End Property

   ''' <summary>
   ''' Gets the "address" that, through a cascading traversal of the expression tree in 
   ''' which a node resides, leads straight to this expression node.
   ''' </summary>
   ''' <returns>The "addrses" of this node in the parent tree that is made up
   ''' of integers that represent the index of the previous parent traveled from,
   ''' to this node.</returns>
   ''' <remarks>The address begins with a 0, representing the root of that tree,
   ''' and subsequent indices leading to this node in that tree.</remarks>
   Public Function Address() As List(Of Int32)
      Dim pex = TryCast(ParentNode, ExpressionNode)
      ' A node with no ExpressionNode parent is treated as the root and starts a new list.
      ' Every call returns a fresh list that the caller may change.
      If pex Is Nothing Then
         Dim adr As New List(Of Int32)(5)
         adr.Add(0)
         Return adr
      End If

      Dim pAdr = pex.Address
      ' Each level appends this node's index in its parent after the parent's own address. The
      ' first child of the root's second child therefore gives [0, 1, 0].
      pAdr.Add(pex.ChildNodes.IndexOf(Me))
      Return pAdr
   End Function

   ''' <summary>
   ''' Applies the given <see cref="TechnologyOption"/> solutions whose <see cref="DateRange"/>
   ''' keys cover the given input <see cref="DateRange"/> and for which the <see cref="TechnologyOption"/> key
   ''' is a <see cref="TechnologyOption"/> to each operand node.
   ''' </summary>
   ''' <param name="sosConfig">
   ''' The <see cref="SOSUpgradeConfiguration"/> that embodies a solution of the 
   ''' <see cref="TechnologyOption"/>s and their <see cref="TechnologySuboption"/>s.
   ''' </param>
   ''' <param name="inDR">
   ''' The <see cref="DateRange"/> that must be subsumed by the upgrade configurations represented
   ''' by the <paramref name="sosConfig"/>.
   ''' </param>
   ''' <remarks>This is done by replacing the <see cref="TechnologySuboption"/> in the operand node
   ''' with a <see cref="Boolean"/> expression node that evaualtes <c>True</c> if this option
   ''' has been chosen, and <c>False</c> otherwise.  Such an expression can be used for
   ''' subsequent evaluation and improvement.</remarks>
   Public Overridable Sub ApplySolution(sosConfig As SOSUpgradeConfiguration, inDR As DateRange)
      ' Counts down by index rather than using For Each, because an operand child replaces
      ' itself in this node's child list during the call.
      For n As Int32 = ChildNodes.Count - 1 To 0 Step -1
         Dim exn As ExpressionNode = TryCast(ChildNodes(n), ExpressionNode)
         If exn IsNot Nothing Then exn.ApplySolution(sosConfig, inDR)
      Next
   End Sub

   ''' <summary>
   ''' Replaces any operand nodes in the tree with known upgrade configurations that govern
   ''' the operand's truth value with logical <c>True</c> and <c>False</c> values for
   ''' the given <see cref="DateRange"/>.
   ''' </summary>
   ''' <param name="opt">The <see cref="TechnologyOption"/> whose operands are
   ''' to be replaced.</param>
   ''' <param name="inDR">The <see cref="DateRange"/> over which the replacements
   ''' are to be made.</param>
   Public Overridable Sub ApplyOption(opt As TechnologySuboption, inDR As DateRange)
      ' Indexed for the same reason as ApplySolution: operand children swap themselves for
      ' literals while the loop runs.
      For n As Int32 = ChildNodes.Count - 1 To 0 Step -1
         Dim exn As ExpressionNode = TryCast(ChildNodes(n), ExpressionNode)
         If exn IsNot Nothing Then exn.ApplyOption(opt, inDR)
      Next
   End Sub

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate entries.
   ''' </summary>
   ''' <remarks>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</remarks>
   Public Overridable Function CheckAllChildNodes(Optional errLog As Log = Nothing) As Log
      ' Each child's VerifyUsability calls back here by default, so the check reaches every
      ' descendant and not just the direct children.
      ValidateLog(errLog)
      For Each chn In ChildNodes
         Dim exn As ExpressionNode = TryCast(chn, ExpressionNode)
         exn?.VerifyUsability(errLog)
      Next
      Return errLog
   End Function

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate entries, pinning all log atrributes to <paramref name="owner"/>.
   ''' </summary>
   ''' <remarks>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</remarks>
   Public Overridable Function CheckAllChildNodes(owner As IEntity, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      For Each chn In ChildNodes
         Dim exn As ExpressionNode = TryCast(chn, ExpressionNode)
         exn?.VerifyUsability(owner, errLog)
      Next
      Return errLog
   End Function

   ''' <summary>
   ''' Verifies that the current node is usable in the context of an expression.
   ''' </summary>
   ''' <remarks>This default version only validates that this node has all its
   ''' child nodes present.  Any logging is done through the centralized 
   ''' <see cref="TechnologyOptionManager.LogEntryManager"/>.</remarks>
   Public Overridable Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ' The default check only recurses into children. Operator nodes add their own child-count
      ' checks on top of it.
      Return CheckAllChildNodes(errLog)
   End Function

   ''' <summary>
   ''' Verifies that the current node is usable in the context of an expression (pinning
   ''' all log attributes to <paramref name="owner"/>).
   ''' </summary>
   ''' <remarks>This default version only validates that this node has all its
   ''' child nodes present.  Any logging is done through the centralized 
   ''' <see cref="TechnologyOptionManager.LogEntryManager"/>.</remarks>
   Public Overridable Function VerifyUsability(owner As IEntity, Optional errLog As Log = Nothing) As Log
      Return CheckAllChildNodes(owner, errLog)
   End Function

   Protected Shared Function ValidateSuboptCollection(
                             soCol As ICollection(Of TechnologySuboption),
                             Optional initSize As Int32 = 8) As ICollection(Of TechnologySuboption)
      ' Returning the caller's collection lets recursive calls fill one shared set. A new one
      ' is only created at the top of the recursion.
      If soCol IsNot Nothing Then Return soCol
      Return New UIDHashSet(Of TechnologySuboption)(initSize)
   End Function

#End Region ' Properties

End Class ' ExpressionNode

#End Region ' ExpressionNode

#Region "OperandNode"

''' <summary>
''' A <see cref="Bool"/> expression operand leaf 
''' rule.  This is where new applicability rule logic would hook into
''' the framework.
''' </summary>
<Serializable>
<TypeName("operand node")>
Public Class OperandNode : Inherits ExpressionNode

#Region "Fields"

   Private ReadOnly _dsMap As DesignSpaceMap

#End Region ' Fields

#Region "Constructors"

   Public Sub New()
   End Sub

   Public Sub New(copy As OperandNode)
      MyBase.New(copy)
      ' The design space map is shared with the source node, not cloned.
      _dsMap = copy._dsMap
   End Sub

   Public Sub New(operand As TechnologySuboption, dsMap As DesignSpaceMap, Optional prnt As ExpressionNode = Nothing)
      MyBase.New(operand, prnt)
      _dsMap = dsMap
   End Sub

#End Region ' Constructors

#Region "Properties"

   ''' <summary>
   ''' Gets the string name for this <see cref="OperandNode"/> type.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   Public Property Operand As Object
      Get
         Return Value
      End Get
      Set(value As Object)
         Me.Value = value
      End Set
   End Property

   Public Property Suboption As TechnologySuboption
      Get
         ' Throws if Value holds something other than a TechnologySuboption. Operand gives
         ' untyped access to the same value.
         Return CType(Me.Value, TechnologySuboption)
      End Get
      Set(value As TechnologySuboption)
         Me.Value = value
      End Set
   End Property

   Public Overrides ReadOnly Property EquationString As String
      Get
         With Suboption
            ' Writes the option and suboption string IDs separated by a comma. Suboption must
            ' not be Nothing.
            Return .Option.StringID & ", " & .StringID
         End With
      End Get
   End Property

   <IndexerName("WriteEquation")>
   Public Overrides ReadOnly Property WriteEquation(Optional into As StringBuilder = Nothing) As StringBuilder
      Get
         If into Is Nothing Then into = New StringBuilder(128)
         Return into.Append(EquationString)
      End Get
   End Property

   ''' <summary>
   ''' Returns <c>False</c> to indicate that parentheses are not required when
   ''' writing the equation.
   ''' </summary>
   Public Overrides ReadOnly Property RequiresParens As Boolean
      Get
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Computes the probability that this operand node is <c>True</c> by using
   ''' domain knowledge and transforming the <see cref="TechnologyOption"/> <c>True/False</c> values
   ''' into the probabilities.
   ''' </summary>
   ''' <param name="dr">
   ''' The <see cref="DateRange"/> over which the expression will evaluated.
   ''' </param>
   ''' <returns>The probability that the expression is <c>True</c>.</returns>
   Public Overrides Function ComputeProbabilityOfTrue(dr As DateRange) As Double
      Dim subOpt As TechnologySuboption = Suboption

      Dim opt As TechnologyOption = subOpt.Option
      ' This is actually 1-to-1 with the case of 
      '    1.  Immutable
      '    2.  SingleOption

      If opt.IsSingleUpdate Then

         ' Test the case that the option is constant.
         Dim dSys As SingleOptionDesignSpaceMap = _dsMap.SingleChoiceOptionDesignSpaceMap
         Dim constPair As Pair(Of TechnologySuboption, DateTime) = dSys.SuboptConstant(opt)

         If constPair.First IsNot Nothing Then
            ' A constant option gives a certain answer either way. The result is 1.0 only when
            ' the constant suboption is this very instance and is already in force at dr.Lower;
            ' otherwise it is 0.0.
            Return If(CObj(constPair.First) IsNot subOpt OrElse constPair.Second > dr.Lower, 0.0, 1.0)
         End If

         ' It must change.  Return the percentage of changed transformations that result in this suboption.
         Dim soInd As Int32 = _dsMap.GetSingleChangeOptionVariableIndex(opt)
         ' maxVals is the number of choice indices for this option's variable, and each index
         ' is checked once.
         Dim maxVals As Int32 = dSys.TotalOptionChoiceIndices(soInd)
         Dim changeResults As Int32 = 0

         For n1 As Int32 = 0 To maxVals - 1
            Dim optPr = dSys.OptionChoice(opt, n1)

            ' Counts only the choices that pick this same suboption instance and that take
            ' effect no later than the start of dr.
            If optPr.Second <= dr.Lower AndAlso CObj(optPr.First) Is subOpt Then
               ' This must lead immediately into dr.Start.
               changeResults += 1
            End If
         Next
         ' Both operands are Int32, but / gives a Double. One match out of 4 choice indices
         ' therefore yields 0.25. With maxVals of 0 this is 0 / 0, which is NaN.
         Return changeResults / maxVals

      Else
         'getting to this case implies that opt is multioption.
         Dim dSys As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap
         Dim optInd As Int32 = dSys.GetOptionIndex(opt)
         ' Constancy is tested at the start of dr only.
         Dim isConst As Boolean = dSys.IsConstant(optInd, dr.Lower)

         If Not isConst Then
            ' If it is not constant, choose from the optioins that are possible.
            Dim mvVarInd As Int32 = _dsMap.GetMultiOptionVariableIndex(optInd, dr.Lower)
            Dim numSO As Int32 = _dsMap.TotalMultiOptionChoiceIndices(mvVarInd)
            ' Every possible choice is weighted equally, so with 4 choices each suboption gets
            ' 0.25.
            Return 1.0 / numSO
         End If
         Return 1.0
      End If
   End Function

   Public Overrides Function ComputeProbabilityOfTrueWithConfig(inDR As DateRange, sosConfig As SOSUpgradeConfiguration) As Double
      Dim soc As TechnologySuboption = Suboption
      ' An operand without a suboption counts as False.
      If soc Is Nothing Then Return 0.0

      Dim opt As TechnologyOption = soc.Option
      Dim mto As ModelTechnologyOption = TryCast(opt, ModelTechnologyOption)

      If mto IsNot Nothing Then
         Dim mdConfig As ModelUpgradeConfiguration = sosConfig(mto.Model)
         Dim mdOption As ModelTechnologySuboption = mdConfig.Upgrades(mto)(inDR)

         ' Compared by reference: the result is 1.0 only if the configured suboption for inDR
         ' is this same instance.
         Return If(mdOption Is soc, 1.0, 0.0)
      End If

      Dim soo As SOSTechnologyOption = TryCast(opt, SOSTechnologyOption)
      If soo IsNot Nothing Then
         Dim soOption As SOSTechnologySuboption = sosConfig.Upgrades(soo)(inDR)

         Return If(soOption Is soc, 1.0, 0.0)
      End If

      ' Options that are neither model nor SOS options never count as satisfied.
      Return 0.0
   End Function

   ''' <summary>
   ''' Accumulates the set of <see cref="TechnologySuboption"/>s that need to be healed
   ''' (i.e. selected) in order to render the current expression or sub-expression usable (i.e. valid)
   ''' for the specified time segment <paramref name="inDr"/>.
   ''' </summary>
   ''' <param name="config">The <see cref="SOSUpgradeConfiguration"/> relative to 
   ''' which options, suboptions, enablers, and operands will be evaluated.</param>
   ''' <param name="taboos">A set of <see cref="TechnologySuboption"/>s that may not be selected.</param>
   ''' <param name="inDr">The <see cref="DateRange"/> during which the operand or expression
   ''' must be satisfied.</param>
   ''' <param name="soCol">A <see cref="ICollection(Of TechnologySuboption)"/> to which to add any heal suboptions.</param>
   ''' <returns>The <paramref name="soCol"/>, or if <c>Nothing</c>, a new
   ''' <see cref="ICollection(Of TechnologySuboption)"/> containing those suboptions which have non zero probability of
   ''' achieving this operand's defined <see cref="TechnologySuboption"/>.</returns>
   Public Overrides Function SelectHealSuboptions(config As SOSUpgradeConfiguration,
                                                  taboos As ICollection(Of TechnologySuboption),
                                                  inDr As DateRange,
                                                  Optional soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)

      soCol = ValidateSuboptCollection(soCol)
      ' Only the start of inDr is tested, and Suboption must not be Nothing. taboos is not read
      ' here. A suboption with zero usability probability at that date is never added.
      Dim prob As Double = Suboption.UsabilityProbability(inDr.Lower)

      If prob > 0.0 Then
         soCol.Add(Suboption)
      End If
      Return soCol
   End Function

   ''' <summary>
   ''' Scans the given sub-tree for an operand associated with a given 
   ''' <see cref="TechnologyOption"/>.
   ''' </summary>
   ''' <param name="opt">The <see cref="TechnologyOption"/> sought after.</param>
   ''' <returns><c>True</c> if the <paramref name="opt"/> was found somewhere
   ''' in the <see cref="ObservableTreeNode(Of T)"/> thing residing with this <see cref="ObservableTreeNode(Of T)"/>.
   ''' <c>False</c> otherwise.</returns>
   Public Overrides Function UsesOption(opt As TechnologyOption) As Boolean
      ' Reference test on the option object, so an equal but distinct option object is not
      ' matched.
      Return CObj(Suboption.Option) Is opt
   End Function

   Public Overrides Function Equals(other As ExpressionNode) As Boolean
      If other Is Me Then Return True

      Dim onode As OperandNode = TryCast(other, OperandNode)
      If onode Is Nothing Then
         Return False
      End If

      ' Operands are equal only when they hold the same suboption instance. Any non-operand
      ' node is unequal.
      Return CObj(Suboption) Is onode.Suboption
   End Function

   Public Overrides ReadOnly Property IsNegationOf(
                                     other As ExpressionNode,
                                     Optional valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean

      Get
         Dim nnode As NotNode = TryCast(other, NotNode)
         If nnode Is Nothing Then Return False

         If valueComp Is Nothing Then valueComp = EqualityComparer(Of Object).Default
         ' Same rule as the base version: the NotNode needs a child, and only its first child
         ' is compared with this operand.
         Return nnode.ChildNodes(0).Equals(Me, valueComp)
      End Get
   End Property

   ''' <summary>
   ''' An operand has no literal truth value of its own, so this returns <c>Nothing</c>.
   ''' </summary>
   Public Overrides ReadOnly Property TruthValue As Boolean?
      Get
         Return Nothing
      End Get
   End Property

#End Region ' Properties

#Region "Methods"

   Public Overrides Function Clone() As ITreeNode(Of Object)
      Return New OperandNode(Me)
   End Function

   ''' <summary>
   ''' Replaces the suboption, if any, with a <see cref="Boolean"/> constant 
   ''' in this <see cref="OperandNode"/> if the operand has been solved for.
   ''' </summary>
   ''' <param name="sosConfig">
   ''' The <see cref="SOSUpgradeConfiguration"/> that embodies a solution of the
   ''' <see cref="TechnologyOption"/>s and their <see cref="TechnologySuboption"/>s.
   ''' </param>
   ''' <param name="inDR">
   ''' The <see cref="DateRange"/> which must be subsumed by the configurations
   ''' represented by the <paramref name="sosConfig"/>.
   ''' </param>
   Public Overrides Sub ApplySolution(sosConfig As SOSUpgradeConfiguration, inDR As DateRange)
      Dim soSubopt As SOSTechnologySuboption = Me.SOSSuboption
      ' Only model suboptions are replaced. An SOS suboption, or any other value, leaves the
      ' node untouched.
      If soSubopt Is Nothing Then
         Dim mdSubopt As ModelTechnologySuboption = Me.ModelSuboption
         If mdSubopt Is Nothing Then Exit Sub

         Dim opt As ModelTechnologyOption = mdSubopt.ModelOption
         Dim mdConfig As ModelUpgradeConfiguration = sosConfig(mdSubopt.Model)
         Dim mdOption As ModelTechnologySuboption = mdConfig.Upgrades(opt)(inDR)
         Dim inx As Int32 = ParentNode.IndexOf(Me)

         ' The operand swaps itself out of its parent for a literal, so it must have a parent.
         ' The literal is True only when the configuration picks this same suboption instance
         ' over inDR.
         ParentNode.Item(inx) = New ExpressionLiteral(mdOption Is mdSubopt, Nothing)
      End If
   End Sub

   ''' <summary>
   ''' Replaces the suboption, if any, with a <see cref="Boolean"/> constant in this <see cref="OperandNode"/>
   ''' if the operand has been solved for.
   ''' </summary>
   ''' <param name="chosen">The chosen <see cref="TechnologySuboption"/> for the 
   ''' <see cref="TechnologyOption"/> whose operands are to be substituted with
   ''' logical <c>True</c> or <c>False</c> (<see cref="ExpressionLiteral"/>) nodes.</param>
   ''' <param name="inDR">The <see cref="DateRange"/> for which the chosen
   ''' <paramref name="chosen"/> suboption is in effect.</param>
   Public Overrides Sub ApplyOption(chosen As TechnologySuboption, inDR As DateRange)
      Dim soSubopt As SOSTechnologySuboption = Me.SOSSuboption
      If soSubopt Is Nothing Then
         Dim mdSubopt As ModelTechnologySuboption = Me.ModelSuboption
         If mdSubopt Is Nothing Then Exit Sub
         ' Operands of other options are left alone, so one chosen suboption only resolves
         ' operands of its own option.
         If mdSubopt.Option IsNot chosen.Option Then Exit Sub

         Dim inx As Int32 = ParentNode.IndexOf(Me)
         ' The literal is True for the chosen suboption and False for its siblings under the
         ' same option.
         ParentNode.Item(inx) = New ExpressionLiteral(chosen Is mdSubopt, Nothing)
      End If
   End Sub

#End Region ' Methods

#Region "Private"

   Private ReadOnly Property ModelSuboption As ModelTechnologySuboption
      Get
         Return TryCast(Value, ModelTechnologySuboption)
      End Get
   End Property

   Private ReadOnly Property SOSSuboption As SOSTechnologySuboption
      Get
         Return TryCast(Value, SOSTechnologySuboption)
      End Get
   End Property

#End Region ' Private

End Class ' OperandNode

#End Region ' OperandNode

#Region "OperatorNode"

''' <summary>
''' Represents an n-ary (<paramref name="n"/> >= 0) operator code
''' used in logical expressions about <see cref="TechnologyOption"/>s.
''' </summary>
''' <remarks>
''' Operator nodes take one or more sub-expressions of 
''' <see cref="TechnologyOption"/> <c>True/False</c> values or other operator nodes
''' and combine them in the appropriate algebraic way
''' to represent the that is the applicability rule specified by by the employer 
''' of the framework.
''' For example, an ORNode combines two operand nodes that represent the 
''' <see cref="TechnologyOption"/>s (along with associated <see cref="TechnologySuboption"/>s)
''' that are linked by a logical <c>Or</c> and are defined in the mathematical system
''' toolkit is being used.
''' </remarks>
<Serializable>
<TypeName("operator node")>
Public MustInherit Class OperatorNode : Inherits ExpressionNode

   ''' <summary>
   ''' Shared by all operator nodes and filled once in the shared constructor.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Int32)

   ''' <summary>
   ''' Gets or sets a value determining whether or not to check for multiple children.
   ''' </summary>
   Public Property CheckForMultipleChildren As Boolean

#Region "Constructors"

   Public Sub New(copy As OperatorNode)
      MyBase.New(copy)
      ' A copy always starts with the single-child check turned on, whatever the source node
      ' had.
      CheckForMultipleChildren = True
   End Sub

   Public Sub New(Optional opName As String = "", Optional prnt As ExpressionNode = Nothing)
      MyBase.New(opName, prnt)
      CheckForMultipleChildren = True
   End Sub

   Shared Sub New()
      LOGENTMGR = New LogEntryManager(Of Int32)(GetType(OperatorNode), False)
      ' Prototypes are keyed by ERRS. {0} receives the capitalized TypeName, and {1} receives
      ' the owner text, or an empty string when no owner is given.
      LOGENTMGR.Prototype(ERRS.NO_CHILDREN) = MakePrototype(LogCategories.Error,
                      "{0} {1} has no child nodes.  Consider adding child nodes or removing.",
                      "Operator nodes must have child nodes.  Otherwise, there is nothing to operate on.  Consider adding child nodes or removing.",
                      "The type of operator node.",
                      "The type and name of the owner of this node if available.")
      LOGENTMGR.Prototype(ERRS.SINGLE_CHILD) = MakePrototype(LogCategories.Information,
                      "{0} {1} has a single child node.  Operator nodes typically have more than 1.",
                      "An operator node with a single child has no effect beyond the effect of the parent node.  Consider adding more children or removing.  If this is intended, you can safely ignore this warning.",
                      "The type of operator node.",
                      "The type and name of the owner of this node if available.")
      LOGENTMGR.AssertEntityType(GetType(OperatorNode))
   End Sub

#End Region ' Constructors

#Region "Properties"

   ''' <summary>
   ''' Gets the string name for this <see cref="OperatorNode"/> type.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   Public Property [Operator] As Object
      Get
         ' The operator name is kept as a string. Both the getter and the setter call ToString,
         ' so a Nothing value throws.
         Return Value.ToString
      End Get
      Set(value As Object)
         Me.Value = value.ToString
      End Set
   End Property

   Public Overridable Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Int32, String))
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

   ''' <summary>
   ''' Returns <c>True</c> if this is the root node of a logical AND,
   ''' OR, or equivalence tree of <see cref="TechnologyOption"/>s.  
   ''' </summary>
   Public Overrides ReadOnly Property RequiresParens As Boolean
      Get
         ' Any operator with two or more children is wrapped in parentheses. So is one whose
         ' only child is wrapped. A single operand child is written bare.
         If Me.Count > 1 Then Return True
         For Each tn In Me
            Dim exn As ExpressionNode = TryCast(tn, ExpressionNode)
            If exn IsNot Nothing AndAlso exn.RequiresParens Then Return True
         Next
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Character output accumulator.
   ''' </summary>
   ''' <param name="into">The <see cref="StringBuilder"/> into which to write the string output.  When calling the outermost expression node's getter, 
   ''' this would usually be <c>Nothing</c> to start.</param>
   ''' <returns>The <paramref name="into"/> after any sub-expressions are appended.</returns>
   <IndexerName("WriteEquation")>
   Public Overrides ReadOnly Property WriteEquation(
                                     Optional into As StringBuilder = Nothing
                                     ) As StringBuilder

      Get
         If into Is Nothing Then into = New StringBuilder(512)
         Dim useParens As Boolean = RequiresParens
         Dim numChildren As Int32 = Me.Count
         If useParens Then into.Append("("c)

         Dim ind As Int32 = 0
         For Each subTN In Me
            GetEquationText(subTN, into)
            ind += 1
            If ind < numChildren Then
               ' EquationString is the operator symbol. It is written between children but not
               ' after the last one, so an Or of two operands whose strings are X and Y is
               ' written "(X + Y)".
               into.Append(" "c).Append(EquationString).Append(" ")
            End If
         Next

         If useParens Then into.Append(")"c)
         Return into
      End Get
   End Property

   ''' <summary>
   ''' Compares this <see cref="OperatorNode"/> to <paramref name="other"/> for equality 
   ''' of node type, size, and all operands added to this <see cref="ObservableTreeNode(Of T)"/>.
   ''' </summary>
   ''' <param name="other">The other <see cref="OperatorNode"/> to which
   ''' this <see cref="ObservableTreeNode(Of T)"/> is compared.</param>
   ''' <returns>
   ''' <para><c>True</c> if <paramref name="other"/> and this <see cref="ObservableTreeNode(Of T)"/> 
   ''' are of the same <see cref="TechnologyOptionNode.Type"/>, contain the same number of operands,
   ''' and each operand contains every operand in the other.  For example
   ''' an <see cref="AndNode"/> containing <c>A + B</c> would be equal
   ''' to one contianing <c>B + A</c> but not one containing <c>C + D</c>.</para>
   ''' <para><c>False</c> if the difference between the two trees is more
   ''' than permutation.</para></returns>
   ''' <remarks>
   ''' This concept of equivalence is one that effectively treats
   ''' commutative operator node for pedantic reasons.  For example,
   ''' <c>A</c> and not <c>B Or C</c> is, from mathematical theory is 
   ''' argued by the structure of Boolean algebra to be equal to 
   ''' <c>(A And Not B) Or (A And Not C)</c>; however, <c>A Or B</c>
   ''' would be deemed as different as <c>A And B</c>.</remarks>
   Public Overrides Function Equals(other As ExpressionNode) As Boolean
      If other Is Me Then Return True
      ' other must not be Nothing. Count is compared before type. Each of other's children only
      ' needs a match among this node's direct children, so child order does not matter.
      If other.Count <> Count Then Return False

      If other.GetType IsNot Me.GetType Then Return False
      For Each ctn In other
         If Not ContainsSubnode(ctn) Then Return False
      Next
      Return True
   End Function

   ''' <summary>
   ''' Scans the given sub-tree for an operand associated with a given 
   ''' <see cref="TechnologyOption"/>.
   ''' </summary>
   ''' <param name="opt">The <see cref="TechnologyOption"/> sought after.</param>
   ''' <returns><c>True</c> if the <paramref name="opt"/> was found somewhere
   ''' in the <see cref="ObservableTreeNode(Of T)"/> with this <see cref="OperatorNode"/> as its root.
   ''' <c>False</c> otherwise.</returns>
   Public Overrides Function UsesOption(opt As TechnologyOption) As Boolean
      ' Every child must be an ExpressionNode for this cast to succeed.
      For Each exp As ExpressionNode In ChildNodes
         If exp.UsesOption(opt) Then Return True
      Next
      Return False
   End Function

#End Region ' Properties

#Region "Methods"

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate entries.
   ''' </summary>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   ''' <remarks>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</remarks>
   Public Overridable Function CheckHasMultipleChildren(
                                  Optional errLog As Log = Nothing
                                  ) As Log

      ValidateLog(errLog)

      ' Exactly one child triggers the warning. Zero children is reported by CheckHasChildNodes
      ' instead.
      If ChildNodes.Count = 1 Then LOGENTMGR.AddEntryIf(
         ERRS.SINGLE_CHILD, errLog, Me, TMODriver.LogEntryRegistry,
         FirstCharUpper(TypeName), String.Empty)

      Return errLog
   End Function

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate entries..
   ''' </summary>
   ''' <param name="owner">The parent <see cref="IEntity"/> that, along with some of its
   ''' descendents, owns this <see cref="OperatorNode"/>.</param>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   ''' <remarks>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</remarks>
   Public Overridable Function CheckHasMultipleChildren(
                                  owner As IEntity, Optional errLog As Log = Nothing
                                  ) As Log

      ValidateLog(errLog)

      ' The owner text fills {1} so the message names the entity that holds this node.
      If ChildNodes.Count = 1 Then LOGENTMGR.AddEntryIf(
         ERRS.SINGLE_CHILD, errLog, Me, TMODriver.LogEntryRegistry,
         FirstCharUpper(TypeName), "of " & owner.GetTypeAndIDString)

      Return errLog
   End Function

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate offenses.</summary>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   ''' <remarks>
   ''' <para>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</para></remarks>
   Public Overridable Function CheckHasChildNodes(
                                  Optional errLog As Log = Nothing
                                  ) As Log

      ValidateLog(errLog)

      If ChildNodes.Count = 0 Then LOGENTMGR.AddEntryIf(
         ERRS.NO_CHILDREN, errLog, Me, TMODriver.LogEntryRegistry,
         FirstCharUpper(TypeName), String.Empty)

      Return errLog
   End Function

   ''' <summary>
   ''' Cascades crawls all sub-<see cref="ExpressionNode"/> nodes to
   ''' check for duplicate offenses.</summary>
   ''' <param name="owner">The parent <see cref="IEntity"/> that, along with some of its
   ''' descendents, owns this <see cref="OperatorNode"/>.</param>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   ''' <remarks>
   ''' <para>This is only done in a cascading fashion.  This method does
   ''' not validate this step itself.  It can be used to check the entire
   ''' tree once it is closed.</para></remarks>
   Public Overridable Function CheckHasChildNodes(
                                  owner As IEntity, Optional errLog As Log = Nothing
                                  ) As Log

      ValidateLog(errLog)

      If ChildNodes.Count = 0 Then LOGENTMGR.AddEntryIf(
         ERRS.NO_CHILDREN, errLog, Me, TMODriver.LogEntryRegistry,
         FirstCharUpper(TypeName), "of " & owner.GetTypeAndIDString)

      Return errLog
   End Function

   ''' <summary>
   ''' Verifies that this <see cref="OperatorNode"/> has child
   ''' nodes.  This asserts the exsitence of <see cref="OperandNode"/>s
   ''' for those <see cref="TechnologyOption"/>s that exist as conditions or
   ''' predecssors of some other <see cref="TechnologyOption"/>.
   ''' </summary>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ' The base call runs first, so entries for descendants are logged before this node's own
      ' child-count checks.
      errLog = MyBase.VerifyUsability(errLog)

      CheckHasChildNodes(errLog)
      ' A lone child is only a Looks warning and can be turned off. Zero children is always
      ' checked.
      If CheckForMultipleChildren Then CheckHasMultipleChildren(errLog)

      Return errLog
   End Function

   ''' <summary>
   ''' Verifies that this <see cref="OperatorNode"/> has child
   ''' nodes to the specified owner of the <see cref="OperatorNode"/>,
   ''' along with the offendor node and its address in the tree explicitly.
   ''' </summary>
   ''' <param name="errLog">(Optional) The <see cref="Log"/> into which to make the entries.
   ''' If <c>Nothing</c>, a new log is initialized.</param>
   ''' <returns>The <paramref name="errLog"/> (or if <c>Nothing</c>, a 
   ''' new <see cref="Log"/>) containing the log entries that ensue
   ''' from this method's validaiton process.</returns>
   Public Overrides Function VerifyUsability(owner As IEntity,
                                             Optional errLog As Log = Nothing
                                             ) As Log

      ' Same order as the owner-less overload: descendants first, then this node's own checks,
      ' all tagged with owner.
      errLog = MyBase.VerifyUsability(owner, errLog)

      CheckHasChildNodes(owner, errLog)
      If CheckForMultipleChildren Then CheckHasMultipleChildren(owner, errLog)

      Return errLog
   End Function

   Protected Shared Function GetEquationText(
                               forTN As ITreeNode(Of Object),
                               Optional into As StringBuilder = Nothing
                               ) As StringBuilder

      If into Is Nothing Then into = New StringBuilder

      ' A missing child writes nothing. A non-expression node writes its Value text, or nothing
      ' when Value is Nothing.
      If forTN Is Nothing Then Return into

      Dim forEx As ExpressionNode = TryCast(forTN, ExpressionNode)
      If forEx IsNot Nothing Then Return forEx.WriteEquation(into)

      If forTN.Value IsNot Nothing Then
         into.Append(forTN.Value.ToString)
      End If

      Return into
   End Function

#End Region ' Methods

#Region "Logging"

   Private Enum ERRS As Int32
      NO_CHILDREN
      SINGLE_CHILD
   End Enum

#End Region ' Logging

End Class ' OperatorNode

#End Region ' OperatorNode

#Region "OR Node"

''' <summary>
''' Represents a logical <c>Or</c> operation between technology options.
''' </summary>
<Serializable>
<TypeName("or node")>
Public Class OrNode : Inherits OperatorNode

#Region "Constructors"

   Public Sub New(copy As OrNode)
      MyBase.New(copy)
   End Sub

   ''' <summary>
   ''' Creates an <see cref="OrNode"/> instance.
   ''' </summary>
   ''' <param name="prnt">(Optional) The parent expression, if any.</param>
   Public Sub New(Optional prnt As ExpressionNode = Nothing)
      ' The value "or" is the operator name, while the equation uses the "+" from
      ' EquationString.
      MyBase.New("or", prnt)
   End Sub

#End Region ' Constructors

#Region "Properties"

   ''' <summary>
   ''' Gets the string name for this <see cref="OrNode"/> type.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   Public Overrides ReadOnly Property EquationString As String
      Get
         Return "+"
      End Get
   End Property

   ''' <summary>
   ''' Computes the probability that this expression is <c>True</c> by using
   ''' domain knowledge and transforming the <see cref="TechnologyOption"/> <c>True/False</c> values
   ''' into the probabilities.
   ''' </summary>
   ''' <param name="dr">
   ''' The <see cref="DateRange"/> over which the expression will evaluated.
   ''' </param>
   ''' <returns>The probability that at least one child expression is <c>True</c>.</returns>
   Public Overrides Function ComputeProbabilityOfTrue(dr As DateRange) As Double

      ' Treats the children as independent: the result is 1 minus the chance that every child
      ' is False. Children at 0.5 and 0.2 give a product of 0.5 × 0.8 = 0.4, so the result is
      ' 0.6. Children that are not ExpressionNodes are skipped. With no expression children the
      ' sum stays 1.0, so an empty Or yields 0.0.
      Dim sum As Double = 1.0
      For Each tn In Me
         Dim tmo As ExpressionNode = TryCast(tn, ExpressionNode)
         If tmo IsNot Nothing Then sum *= (1.0 - tmo.ComputeProbabilityOfTrue(dr))
      Next

      Return 1.0 - sum
   End Function

   Public Overrides Function ComputeProbabilityOfTrueWithConfig(
            dr As DateRange, config As SOSUpgradeConfiguration
            ) As Double

      For Each tmo As ExpressionNode In Me
         ' Any child with a probability above zero makes the whole Or 1.0, and no children
         ' gives 0.0. Each child must be an ExpressionNode, or the For Each cast throws.
         If tmo.ComputeProbabilityOfTrueWithConfig(dr, config) > 0.0 Then Return 1.0
      Next

      Return 0.0
   End Function

   ''' <summary>
   ''' Accumulates the set of <see cref="TechnologySuboption"/>s that need to be healed
   ''' (i.e. selected) in order to render the current expression or sub-expression usable (i.e. valid)
   ''' for the specified time segment <paramref name="inDr"/>.
   ''' </summary>
   ''' <param name="config">The <see cref="SOSUpgradeConfiguration"/> relative to 
   ''' which options, suboptions, enablers, and operands will be evaluated.</param>
   ''' <param name="taboos">A set of <see cref="TechnologySuboption"/>s that may not be selected.</param>
   ''' <param name="inDr">The <see cref="DateRange"/> during which the operand or expression
   ''' must be satisfied.</param>
   ''' <param name="soCol">A <see cref="ICollection(Of TechnologySuboption)"/> to which to add any heal suboptions.</param>
   ''' <returns>The <paramref name="soCol"/>, or if <c>Nothing</c>, a new
   ''' <see cref="ICollection(Of TechnologySuboption)"/> containing those suboptions which 
   ''' have a non-zero probability of achieving this node's operand, or which are enablers of this node's operand.</returns>
   Public Overrides Function SelectHealSuboptions(config As SOSUpgradeConfiguration,
                                                  taboos As ICollection(Of TechnologySuboption),
                                                  inDr As DateRange,
                                                  Optional soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)

      soCol = ValidateSuboptCollection(soCol)

      Dim dt As Date = inDr.Lower

      For Each etn As ExpressionNode In ChildNodes
         ' A child that is already False under config and is a taboo operand is skipped,
         ' because healing it would mean selecting a suboption that may not be selected. Every
         ' other child, True or False, is recursed into with the same soCol. taboos must not be
         ' Nothing once a False operand child is met.
         If etn.ComputeProbabilityOfTrueWithConfig(inDr, config) = 0 Then
            Dim ops As OperandNode = TryCast(etn, OperandNode)
            If ops IsNot Nothing AndAlso taboos.Contains(ops.Suboption) Then
               Continue For
            End If
         End If
         etn.SelectHealSuboptions(config, taboos, inDr, soCol)
      Next

      Return soCol
   End Function

   ''' <summary>
   ''' Computes an implied truth value based on the truth values of the
   ''' child nodes.  For an <see cref="OrNode"/> this would always
   ''' be <c>True</c> if a single child node has <c>True</c> value; it is 
   ''' <c>False</c> if all nodes evaluate <c>False</c>.
   ''' </summary>
   Public Overrides ReadOnly Property TruthValue As Boolean?
      Get
         Dim allKnown As Boolean = False
         ' Each child must be an ExpressionNode. The first True child ends the loop at once.
         For Each switchNode As ExpressionNode In Me
            Dim childSwitchLiteral = switchNode.TruthValue

            If childSwitchLiteral Is Nothing Then
               allKnown = True
            ElseIf childSwitchLiteral Then
               Return True
            End If
         Next

         ' allKnown is set when at least one child has no literal truth value. Reaching this
         ' line means no child was True. The result is then Nothing if any child was unknown,
         ' and False otherwise, which includes an Or with no children.
         Return If(allKnown, New Boolean?(), False)
      End Get
   End Property

#End Region ' Properties

#Region "Methods"

   Public Overrides Function Clone() As ITreeNode(Of Object)
      Return New OrNode(Me)
   End Function

#End Region ' Methods

End Class ' OrNode

#End Region ' OR Node

#End Region ' ExpressionNode Implementations
