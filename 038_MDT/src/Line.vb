#Region "Option Statements"

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports DRANONO
Imports Common
Imports Common.OptionStatUtils
Imports Common.Collections
Imports Common.ComponentModel
Imports Common.Entities
Imports Common.Databinding
Imports Common.Databinding.Validation
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports MDT.XMethods
#End Region

''' <summary>
''' Represents a connection in a microgrid. 
''' </summary>
<TypeNameAttribute("line")>
Public Class Line
    Inherits SpecifiedUnreliableFragileMicrogridEntity(Of LineSpec)
    Implements IGridComponent

#Region "Events"

    ''' <inheritdoc/>
    Public Event ChangingFirstNode As EventHandler(Of Line, ModifyingValueEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event AfterChangingFirstNode As EventHandler(Of Line, ModifyingValueEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangedFirstNode As EventHandler(Of Line, ModifiedValueWithUndoEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangeFirstNodeCanceled As EventHandler(Of Line, ModifyValueCanceledEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangingSecondNode As EventHandler(Of Line, ModifyingValueEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event AfterChangingSecondNode As EventHandler(Of Line, ModifyingValueEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangedSecondNode As EventHandler(Of Line, ModifiedValueWithUndoEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangeSecondNodeCanceled As EventHandler(Of Line, ModifyValueCanceledEventArgs(Of IMicrogridNode))
    ''' <inheritdoc/>
    Public Event ChangingLength As EventHandler(Of Line, ModifyingValueEventArgs(Of Double))
    ''' <inheritdoc/>
    Public Event AfterChangingLength As EventHandler(Of Line, ModifyingValueEventArgs(Of Double))
    ''' <inheritdoc/>
    Public Event ChangedLength As EventHandler(Of Line, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <inheritdoc/>
    Public Event ChangeLengthCanceled As EventHandler(Of Line, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Static and Shared Fields"

    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless FirstNode. The indexed FirstNode(undos) overload
    ''' shares the name, and a lookup by name alone would throw AmbiguousMatchException.
    ''' </summary>
    Private Shared ReadOnly FIRSTNODE_PROP As PropertyInfo =
        GetType(Line).GetProperty("FirstNode", Type.EmptyTypes)

    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless SecondNode, not the indexed SecondNode(undos).
    ''' </summary>
    Private Shared ReadOnly SECONDNODE_PROP As PropertyInfo =
        GetType(Line).GetProperty("SecondNode", Type.EmptyTypes)

    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless Length, not the indexed Length(undos).
    ''' </summary>
    Private Shared ReadOnly LENGTH_PROP As PropertyInfo _
        = GetType(Line).GetProperty(LENGTH_TAG, Type.EmptyTypes)

#End Region

#Region "Fields"

    Protected WithEvents myDriver As Driver

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new line.
    ''' </summary>
    Public Sub New(mg As Microgrid)
        Me.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new line.
    ''' </summary>
    ''' <param name="mg">MicrogridDesignOption the line will be added to.</param>
    ''' <param name="name">String Name of the line.</param>
    Public Sub New(mg As Microgrid, name As String)
        MyBase.New(mg, name)

        ' Assigning the WithEvents field hooks myDriver_RemovedLineSpecification, so every
        ' line listens to the shared driver.
        myDriver = Driver.INSTANCE
        _resDat = Nothing
        _length = 0.0
        ' A new line starts with NullLineSpec as its baseline and zero length, which
        ' CheckLength reports.
        BaselineSpecification = Driver.INSTANCE.NullLineSpec

    End Sub  ' New

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">Line. Line to copy.</param>
    ''' <param name="copyUID">Boolean.  True if the copy is to have an identical UID.</param>
    Public Sub New(copy As Line, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub  ' New

    Public Sub New(copy As Line, forMG As Microgrid,
                   Optional copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)

        ' Same driver hookup as the main constructor. Length is copied, but the nodes are not.
        myDriver = Driver.INSTANCE
        _resDat = Nothing
        _length = copy._length

        ' Node references are not copied. Their GUIDs are stored so that ResolveAllReferences
        ' can bind them within forMG. Until then both ends are Nothing and
        ' HasFirstNode/HasSecondNode are false. A blank end in the source is stored as
        ' Guid.Empty, so on resolve the copy gets a new BlankNode, not the source's blank node
        ' or its location.
        _resDat = New ResolveData With {
            .FirstNodeID = If(copy.HasFirstNode, copy.myFirstNode.GUID, Guid.Empty),
            .SecondNodeID = If(copy.HasSecondNode, copy.mySecondNode.GUID, Guid.Empty)
        }
    End Sub

#End Region

#Region "Properties Dealing With Nodes"

    Private WithEvents myFirstNode As IMicrogridNode
    Private WithEvents mySecondNode As IMicrogridNode

    Public Property ParentNodeInsertion As MicrogridDesignOptionNodeInsertion

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of Line)(Me, "Name")
        End Get
    End Property

    ''' <inheritdoc/>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        pe.AddSubProperty("From Node", FirstNode?.StringID,
                          "Connectivity", "", Nothing,
                          EachWordUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(FirstNode)), Nothing)
        pe.AddSubProperty("To Node", SecondNode?.StringID,
                          "Connectivity", "", Nothing,
                          EachWordUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(SecondNode)), Nothing)
        ' Statistics load only when sr holds a realization for this microgrid with statistics
        ' for this line, so sr is non-null inside the If.
        Dim mgr As MicrogridRealization = sr?(Microgrid)
        Dim myStats As CapacityLimitedUnreliableOperablePowerflowStatistics _
            = mgr?.LineStatistics(Me)
        If myStats IsNot Nothing Then
            Dim mySpec As LineSpec = mgr?.LineSpecification(Me)
            myStats.LoadCapacityLimitedUnreliableOperablePowerflowStatisticsPropertyEntries(Of FailureMode)(Me, mySpec, sr.PowerUtilityStatistics, pe,
                                                                                                            "Failure Statistics", "Operating Statistics",
                                                                                                            True)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when fromSR is Nothing or has no realization for this microgrid.
    ''' </summary>
    Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As LineSpec
        Dim lineMan As MicrogridRealization = fromSR?(Microgrid)
        Return lineMan?.LineSpecification(Me)
    End Function

    ''' <inheritdoc />
    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullLineSpec
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.LineSpecifications
        End Get
    End Property

    ''' <summary>
    ''' The object from which this line originates.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The object from which this line originates.")>
    Public Property FirstNode As IMicrogridNode
        Get
            Return myFirstNode
        End Get
        Set(value As IMicrogridNode)
            ' FirstNode(undos) and SecondNode(undos) are called by name. Each plain
            ' assignment creates its own UndoPack, so it is a separate undo unit.
            FirstNode(New UndoPack) = value
        End Set
    End Property
    ''' <param name="undos">IUndoPack appended with undos that reverse the changings.</param>
    Public WriteOnly Property FirstNode(undos As IUndoPack) As IMicrogridNode
        Set(value As IMicrogridNode)
            UndoManager.ExecuteUndoablePropertyChange(
              Me, NameOf(FirstNode), myFirstNode, value, AddressOf ResetFirstNode, ChangingFirstNodeEvent, AfterChangingFirstNodeEvent,
              ChangedFirstNodeEvent, ChangeFirstNodeCanceledEvent, AddressOf RaisePropertyChanged,
              FIRSTNODE_PROP, "first node change",
              Common.Entities.UtilFuncs.BuildChangeDescription(Of IMicrogridNode)("First Node", Me, myFirstNode, value),
              undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Name of this type in MDT winforms GUI.
    ''' </summary>
    Public Shared ReadOnly Property FirstNodeDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(Line), NameOf(FirstNode))
        End Get
    End Property


    ''' <summary>
    ''' The object upon which this line terminates.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The object upon which this line terminates.")>
    Public Property SecondNode As IMicrogridNode
        Get
            Return mySecondNode
        End Get
        Set(value As IMicrogridNode)
            Me.SecondNode(New UndoPack) = value
        End Set
    End Property
    Public WriteOnly Property SecondNode(undos As IUndoPack) As IMicrogridNode
        Set(value As IMicrogridNode)
            UndoManager.ExecuteUndoablePropertyChange(
              Me, NameOf(SecondNode), mySecondNode, value, AddressOf ResetSecondNode, ChangingSecondNodeEvent, AfterChangingSecondNodeEvent,
              ChangedSecondNodeEvent, ChangeSecondNodeCanceledEvent, AddressOf RaisePropertyChanged,
              SECONDNODE_PROP, "second node change",
              Common.Entities.UtilFuncs.BuildChangeDescription(Of IMicrogridNode)("Second Node", Me, mySecondNode, value),
              undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Name of this type in MDT winforms GUI.
    ''' </summary>
    Public Shared ReadOnly Property SecondNodeDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(Line), NameOf(SecondNode))
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the node connected to me other than the given node.
    ''' </summary>
    ''' <param name="otherThan"></param>
    Public Property OtherNode(otherThan As IMicrogridNode) As IMicrogridNode
        Get
            ' Any argument other than the first node, including a node not on this line,
            ' returns the first node. If both ends hold otherThan, the second node is
            ' returned.
            Return If(otherThan Is myFirstNode, mySecondNode, myFirstNode)
        End Get
        Set(value As IMicrogridNode)
            OtherNode(otherThan, New UndoPack) = value
        End Set
    End Property
    Public WriteOnly Property OtherNode(otherThan As IMicrogridNode,
                                        undos As IUndoPack) As IMicrogridNode
        Set(value As IMicrogridNode)
            ' This mirrors the getter: only the first node selects the second slot, and
            ' anything else sets the first node through Me(undos).
            If otherThan Is myFirstNode Then
                SecondNode(undos) = value
            Else
                FirstNode(undos) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if either this line's first node or second node
    ''' is the given node.
    ''' </summary>
    Public ReadOnly Property ConnectsTo(n As IMicrogridNode) As Boolean
        Get
            Return n Is myFirstNode OrElse n Is mySecondNode
        End Get
    End Property

    ''' <summary>
    ''' Returns true if either the first node of this line is <paramref name="n1"></paramref>
    ''' and the second node is <paramref name="n2"></paramref>; OR if
    ''' the first node of this line is <paramref name="n2"></paramref>
    ''' and the second node is <paramref name="n1"></paramref>.
    ''' </summary>
    Public ReadOnly Property Connects(n1 As IMicrogridNode, n2 As IMicrogridNode) As Boolean
        Get
            ' Connects(A, A) is true whenever either end is A; it does not require the two
            ' ends to be distinct.
            Return ConnectsTo(n1) AndAlso ConnectsTo(n2)
        End Get
    End Property

    ''' <summary>
    ''' Swaps the first and second nodes of this line.
    ''' </summary>
    Public Sub SwitchNodes(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then
            undos = New UndoPack("Swap the first and second nodes of " _
                             & Me.GetTypeAndIDString())
        End If
        ' Both assignments go into one pack. Unlike SetNodes, the Changed handlers stay
        ' hooked, so a default name may be rebuilt after each step. Between the two steps both
        ' ends hold the same node.
        Dim temp As IMicrogridNode = Me.SecondNode
        SecondNode(undos) = Me.FirstNode
        FirstNode(undos) = temp
    End Sub

    ''' <summary>
    ''' Sets the first and second nodes of this line at once.
    ''' This suppresses the ChangedFirstNode/ChangedSecondNode handlers and doesn't 
    ''' call RebuildName if either one of my nodes' names has changed.
    ''' </summary>
    ''' <param name="firstNode"></param>
    ''' <param name="secondNode"></param>
    ''' <param name="resetName">Pass true to have this object call RebuildName once the nodes are set.</param>
    Public Sub SetNodes(firstNode As IMicrogridNode, secondNode As IMicrogridNode,
                        Optional resetName As Boolean = True,
                        Optional undos As IUndoPack = Nothing)
        Dim prevFirst As IMicrogridNode = Me.FirstNode
        Dim prevSecond As IMicrogridNode = Me.SecondNode
        If undos Is Nothing Then
            undos = New UndoPack("Set both nodes of " _
                                         & Me.GetTypeAndIDString())
        End If
        ' Temporarily unhook the event handlers
        RemoveHandler ChangedFirstNode, AddressOf me_ChangedFirstNode
        RemoveHandler ChangedSecondNode, AddressOf me_ChangedSecondNode
        Try
            ' Set the nodes...
            Me.FirstNode(undos) = firstNode
            Me.SecondNode(undos) = secondNode
        Finally
            ' ...always re-hook event handlers.
            AddHandler ChangedFirstNode, AddressOf me_ChangedFirstNode
            AddHandler ChangedSecondNode, AddressOf me_ChangedSecondNode
        End Try

        ' Reset the name as requested
        If resetName Then
            ' The previous names are captured before the assignments. RebuildName does not
            ' read its prev parameters and always proposes DefaultName from the new nodes.
            ' With resetName true, the name is replaced even if it was not a default name.
            Dim firstName As String = If(prevFirst Is Nothing, "<unspecified>", prevFirst.StringID)
            Dim secondName As String = If(prevSecond Is Nothing, "<unspecified>", prevSecond.StringID)
            RebuildName(firstName, secondName, undos)
        End If

    End Sub

    ''' <summary>
    ''' Returns true if my name is exactly the default name based on my nodes.
    ''' </summary>
    Public ReadOnly Property HasDefaultName As Boolean
        Get
            ' This requires an exact match. A numbered variant such as `Line "B1" to "B2" 2`
            ' is false here, though IsDefaultNamed accepts it.
            Return StringID = DefaultName
        End Get
    End Property

    ''' <summary>
    ''' Create an appropriate unique id string for the two given nodes.
    ''' </summary>
    ''' <param name="firstNode">The IStringIdentified representing the first node to create the default name of.</param>
    ''' <param name="secondNode">The IStringIdentified representing the second node to create the default name of.</param>
    Public Shared Function MakeDefaultName(Optional firstNode As IStringIdentified = Nothing,
                                           Optional secondNode As IStringIdentified = Nothing) As String
        Dim firstName As String = If(firstNode Is Nothing, "<unspecified>", firstNode.StringID)
        Dim secondName As String = If(secondNode Is Nothing, "<unspecified>", secondNode.StringID)
        ' Example: nodes B1 and B2 give `Line "B1" to "B2"`; a missing first node gives `Line
        ' "<unspecified>" to "B2"`. Unlike DefaultNameImpl, a blank but non-Nothing node
        ' contributes its own StringID here.
        Return $"Line ""{firstName}"" to ""{secondName}"""
    End Function

    ''' <summary>
    ''' This should be called only when it is certain the given objects are nodes.
    ''' Returns true if the given objects are equal to each other by the criteria
    ''' of the IEqualityComparer(Of IMicrogridNode).Equals function.  If both nodes
    ''' are blank, returns true.  If neither node is blank, returns the result of the given
    ''' comparer's Equals result.
    ''' </summary>
    Private Shared Function CompareNodes(n1 As IMicrogridNode, n2 As IMicrogridNode,
                                         Optional eqComp As IEqualityComparer(Of IMicrogridNode) = Nothing) _
                                         As Boolean
        ' Nothing equals only Nothing. Two blank nodes are equal whatever their identity.
        ' Otherwise the comparer decides, defaulting to UniquelyIdentifiedComparer.
        If n1 Is Nothing AndAlso n2 Is Nothing Then Return True
        If (n1 Is Nothing) <> (n2 Is Nothing) Then Return False
        If eqComp Is Nothing Then
            eqComp = UniquelyIdentifiedComparer(Of IMicrogridNode).INSTANCE
        End If
        Return (n1.IsBlank AndAlso n2.IsBlank) OrElse eqComp.Equals(n1, n2)
    End Function

    Private Shared Function CompareNodesNonGUID(n1 As IMicrogridNode, n2 As IMicrogridNode) _
                                         As Boolean
        If n1 Is Nothing AndAlso n2 Is Nothing Then Return True
        If (n1 Is Nothing) <> (n2 Is Nothing) Then Return False
        If n1.IsBlank <> n2.IsBlank Then Return False
        ' Blank-ness must match before NonGUIDEquals is asked. DirectCast throws
        ' InvalidCastException for a node that does not implement IUniquelyIdentified.
        Return DirectCast(n1, IUniquelyIdentified).NonGUIDEquals(n2)
    End Function

#Region "Handlers for my stuff"

    Private Sub myDriver_RemovedLineSpecification(sender As Driver,
                                                  args As ModifiedListWithUndoEventArgs(
                                                                   Of LineSpec)) _
                                                  Handles myDriver.RemovedLineSpecification
        ' The spec is dropped from this line's allowed specs in the driver's undo pack. A
        ' baseline that was the removed spec falls back to NullLineSpec, so the baseline never
        ' names a removed spec.
        Specifications.Remove(args.Item, args.UndoPack)
        If args.Item Is BaselineSpecification Then _
        BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullLineSpec
    End Sub

#End Region

#Region "Handlers for Nodes' events"

    Private Sub RebuildName(Optional prevFirstNode As String = Nothing,
        Optional prevSecondNode As String = Nothing,
        Optional undos As IUndoPack = Nothing)
        ' The proposal comes from the current nodes; the prev parameters are not used.
        ' Uniqueness is checked against the design option's Lines when the line is in one,
        ' otherwise against the microgrid's Lines.
        Dim proposed As String = DefaultName
        Dim microGridD As MicrogridDesignOption = TryCast(ComplexOption, MicrogridDesignOption)
        Dim collection As IKeyedCollectionWithUndo(Of Guid, Line) = If(microGridD Is Nothing, myMicrogrid.Lines, microGridD.Lines)
        If Not CheckIDUniqueness(proposed,
                                 Me, collection) Then _
        proposed = GenerateTempName(proposed, 1,
                                        collection, False, False)

        ' When no pack is given, the plain StringID setter is used instead of appending to a
        ' caller's pack.
        If undos Is Nothing Then
            StringID = proposed
        Else
            StringID(undos) = proposed
        End If
    End Sub

    Private Sub myFirstNode_ChangedStringID(sender As IStringIdentified,
                                            args As ModifiedValueWithUndoEventArgs(Of String)) _
                                            Handles myFirstNode.ChangedStringID
        ' The test uses the node's old name because the line's name was built from it. The
        ' rebuilt name uses the node's new name. The rename goes into a NullUndoPack, not
        ' args.UndoPack. Unlike me_ChangedFirstNode, this does not check FreezeLineNames.
        If IsDefaultNamed(args.OldValue) Then _
        RebuildName(prevFirstNode:=args.OldValue,
                    undos:=New NullUndoPack("", True))
    End Sub

    Private Sub mySecondNode_ChangedStringID(sender As IStringIdentified,
                                             args As ModifiedValueWithUndoEventArgs(Of String)) _
                                             Handles mySecondNode.ChangedStringID
        ' Same as the first-node rename: the test uses the old name, and the rebuilt name uses
        ' the current node names.
        If IsDefaultNamed(prevSecondNode:=args.OldValue) Then _
        RebuildName(prevSecondNode:=args.OldValue,
                    undos:=New NullUndoPack("", True))
    End Sub

    ''' <summary>
    ''' Helper function to determine if my name is a typical name for lines.
    ''' I.e., it follows the format (regex): 
    '''     Line ("<unspecified>"|"[^"]+") to ("<unspecified>"|"[^"]+")\s*(\d+)*
    ''' With respect to the format, this method assumes the child classes provide
    ''' no additional text BEFOREHAND.
    ''' </summary>
    ''' <param name="prevFirstNode">For searching for the typical name when changing
    ''' my nodes.  Pass the old value here when calling this within an event handler.</param>
    ''' <param name="prevSecondNode">For searching for the typical name when changing
    ''' my nodes.  Pass the old value here when calling this within an event handler.</param>
    Private ReadOnly Property IsDefaultNamed(Optional prevFirstNode As String = Nothing,
                                             Optional prevSecondNode As String = Nothing) As Boolean
        Get
            Dim rest As String = DefaultNameImpl(prevFirstNode:=prevFirstNode,
                                               prevSecondNode:=prevSecondNode)
            ' Example: with nodes named B1 and B2 the prefix is `Line "B1" to "B2"`. A name
            ' that does not start with it is never treated as default-named.
            If Not StringID.StartsWith(rest) Then Return False
            If rest.Length = StringID.Length Then Return True
            Dim count As Integer = StringID.Length - rest.Length
            ' The regex runs only over the text after the prefix, from index rest.Length for
            ' count characters.
            Return END_INT_RX.Match(StringID, rest.Length, count).Success
        End Get
    End Property
    ' The regex used in IsDefaultNamed
    Private Shared ReadOnly END_INT_RX As _
        New System.Text.RegularExpressions.Regex("\A\s*\d*\z")

    ''' <summary>
    ''' Helper function to return what my name should be based on my nodes.
    '''   Format: 
    '''     Line ("<unspecified>"|"[^"]+") to ("<unspecified>"|"[^"]+")
    ''' </summary>
    ''' <param name="prevFirstNode">The name of the old first node.</param>
    ''' <param name="prevSecondNode">The name of the old second node.</param>
    ''' <remarks>
    ''' If one of the nodes is missing, "<unspecified>" is used
    ''' for the name of that node.
    ''' </remarks>
    Private ReadOnly Property DefaultNameImpl(Optional prevFirstNode As String = Nothing,
                                              Optional prevSecondNode As String = Nothing) _
                                              As String
        Get
            ' HasFirstNode is false for blank nodes, so a blank end is named "<unspecified>"
            ' just like a missing one.
            If prevFirstNode Is Nothing Then _
            prevFirstNode = If(HasFirstNode, myFirstNode.StringID, "<unspecified>")

            If prevSecondNode Is Nothing Then _
            prevSecondNode = If(HasSecondNode, mySecondNode.StringID, "<unspecified>")

            Return $"Line ""{prevFirstNode}"" to ""{prevSecondNode}"""
        End Get
    End Property

    Private Sub me_ChangedFirstNode(sender As Line,
                                    args As ModifiedValueWithUndoEventArgs(Of IMicrogridNode)) _
                                    Handles MyClass.ChangedFirstNode
        ' While FreezeLineNames is set, node changes never rename the line.
        If Microgrid.FreezeLineNames Then Return
        Dim old As IMicrogridNode = args.OldValue
        ' A blank or missing old node maps to "<unspecified>", matching DefaultNameImpl.
        ' Otherwise a line named after a blank end would never be recognised as default-named.
        Dim oldName As String = If(old Is Nothing OrElse old.IsBlank, "<unspecified>", old.StringID)
        If IsDefaultNamed(prevFirstNode:=oldName) Then _
        RebuildName(prevFirstNode:=oldName, undos:=New NullUndoPack("", True))

    End Sub

    Private Sub me_ChangedSecondNode(sender As Line,
                                     args As ModifiedValueWithUndoEventArgs(Of IMicrogridNode)) _
                                     Handles MyClass.ChangedSecondNode
        If Microgrid.FreezeLineNames Then Return

        Dim old As IMicrogridNode = args.OldValue
        ' Same mapping as for the first node, so the two handlers agree with DefaultNameImpl.
        Dim oldName As String = If(old Is Nothing OrElse old.IsBlank, "<unspecified>", old.StringID)
        If IsDefaultNamed(prevSecondNode:=oldName) Then _
        RebuildName(prevSecondNode:=oldName, undos:=New NullUndoPack("", True))

    End Sub

    Private Sub MakeAllSuboptions(into As LineOption)
        ' If the given parent option is nothing, do nothing.
        If into Is Nothing Then Return
        For Each spec As LineSpec In Specifications
            MakeSuboption(spec, into)
        Next
    End Sub

    Private Sub MakeSuboption(forSpec As LineSpec, into As LineOption)
        ' If the given parent option is nothing, do nothing.
        If into Is Nothing Then Return
        ' This adds one suboption per spec in Specifications. MakeTechnologyOption returns
        ' Nothing before this when there are fewer than two specs.
        into.ModelSuboptions.Add(New LineSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

    Private Shared Function IsNodeBlank(n As IMicrogridNode) As Boolean
        Return n Is Nothing OrElse n.IsBlank
    End Function

    Private Sub myFirstNode_OnRemoved(sender As ISiteEntity, args As UndoPackEventArgs) _
        Handles myFirstNode.OnRemoved
        ' The With initializer runs before the setter, so Location is read from the node being
        ' removed. The line keeps a blank placeholder end instead of Nothing, and the change
        ' is recorded in the removal's undo pack.
        FirstNode(args.UndoPack) = New Microgrid.BlankNode(myMicrogrid) With
                                {.Location = myFirstNode.Location}
    End Sub

    Private Sub mySecondNode_OnRemoved(sender As ISiteEntity, args As UndoPackEventArgs) _
       Handles mySecondNode.OnRemoved
        ' Same as for the first node: a blank placeholder at the removed node's location,
        ' recorded in the removal's pack.
        SecondNode(args.UndoPack) = New Microgrid.BlankNode(myMicrogrid) With
                                        {.Location = mySecondNode.Location}
    End Sub

    Private Sub me_ChangingFirstNode(sender As Line,
                                     args As ModifyingValueEventArgs(Of IMicrogridNode)) Handles MyClass.ChangingFirstNode

        ' TypeOf on Nothing is False, so clearing a node is never canceled. Among water
        ' entities only WaterPump is accepted; every other IWaterEntity, and diesel and
        ' propane tanks, cancel the change.
        Dim DieselTank As Boolean = TypeOf args.NewValue Is DieselTank
        Dim PropaneTank As Boolean = TypeOf args.NewValue Is PropaneTank

        ' Lines cannot connect to water.
        Dim Pump As Boolean = TypeOf args.NewValue Is IWaterEntity AndAlso
                              TypeOf args.NewValue Is WaterPump = False

        ' Determine whether to cancel the event
        If DieselTank OrElse PropaneTank OrElse Pump Then
            args.CancelWithReason("Electrical lines cannot be connected to " &
                                  Pluralize(Common.Entities.UtilFuncs.GetTypeName(args.NewValue), False, True) &
                                  $" under any circumstances.  Cannot connect {GetTypeAndIDString()}" &
                                  $" to {Common.Entities.UtilFuncs.GetTypeAndIDString(args.NewValue)}.", LogCategories.Error)
        End If

    End Sub

    Private Sub me_ChangingSecondNode(sender As Line,
                                     args As ModifyingValueEventArgs(Of IMicrogridNode)) Handles MyClass.ChangingSecondNode

        ' Same rule as me_ChangingFirstNode. Both handlers must stay identical or the two ends
        ' accept different node types.
        Dim DieselTank As Boolean = TypeOf args.NewValue Is DieselTank
        Dim PropaneTank As Boolean = TypeOf args.NewValue Is PropaneTank

        ' Lines cannot connect to water.
        Dim Pump As Boolean = TypeOf args.NewValue Is IWaterEntity AndAlso
                              TypeOf args.NewValue Is WaterPump = False

        ' Determine whether to cancel the event
        If DieselTank OrElse PropaneTank OrElse Pump Then
            args.CancelWithReason("Electrical lines cannot be connected to " &
                                  Pluralize(Common.Entities.UtilFuncs.GetTypeName(args.NewValue), False, True) &
                                  $" under any circumstances.  Cannot connect {GetTypeAndIDString()}" &
                                  $" to {Common.Entities.UtilFuncs.GetTypeAndIDString(args.NewValue)}.", LogCategories.Error)
        End If

    End Sub

#End Region

#End Region

#Region "Properties Dealing With Length"

    Public Const LENGTH_DESC As String = "The total length of this line (ft)."
    Private Const LENGTH_TAG As String = NameOf(Length)
    Private _length As Double


    ''' <summary>
    ''' The total length of this line (ft).
    ''' </summary>
    <EventAffiliatedValue>
    <Description(LENGTH_DESC)>
    Public Property Length As Double
        Get
            Return _length
        End Get
        Set(value As Double)
            Me.Length(New UndoPack) = value
        End Set
    End Property
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' There is no range check; CheckLength reports values less than or equal to 0. Units are
    ''' feet.
    ''' </summary>
    Public WriteOnly Property Length(undos As IUndoPack) As Double
#Enable Warning IDE1006 ' Naming Styles
        Set(value As Double)
            UndoManager.ExecuteUndoablePropertyChange(Me, LENGTH_TAG,
                                                     _length, value,
                                                     ChangingLengthEvent, AfterChangingLengthEvent, ChangedLengthEvent, ChangeLengthCanceledEvent,
                                                     AddressOf RaisePropertyChanged, LENGTH_PROP,
                                                     "length change", Common.Entities.UtilFuncs.BuildChangeDescription(LENGTH_TAG, Me, _length, value),
                                                     undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Name of this type in MDT winforms GUI.
    ''' </summary>
    Public Shared ReadOnly Property LengthDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(Line), LENGTH_TAG)
        End Get
    End Property

#End Region

    ''' <inheritdoc/>
    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption

        If Specifications.Count < 2 Then
            Return Nothing
            ' With fewer than two specifications, there is nothing to choose between.
        End If

        ' Create the option.
        Dim myOption As New LineOption(myMicrogrid, Me)
        ' Set conditions on it.
        UtilFuncs.ConditionTechnologyOption(myOption)

        MakeAllSuboptions(myOption)

        Return myOption

    End Function

#Region "Serialization"

    'Microgrid.Lines collection needs this outside of a serialization
    ' op to resolve child references
    Private _resDat As ResolveData

#End Region

#Region "Checks"

    ' IMPORTANT: Add to this enum when adding checks
    Private Enum ERRS
        ''' <summary>
        ''' The CInt of each member is the key of its prototype in LOGENTMGR, and the shared
        ''' constructor assigns one prototype per member.
        ''' </summary>
        MISSING_FIRST_NODE
        MISSING_SECOND_NODE
        SAME_NODE
        ZERO_LENGTH
        NOT_IN_PATH
        UNOWNED
    End Enum

    ''' <summary>
    ''' Returns false if this line has no first node.
    ''' </summary>
    Public ReadOnly Property HasFirstNode() As Boolean
        Get
            Return Not IsNodeBlank(myFirstNode)
        End Get
    End Property


    ''' <summary>
    ''' Checks for a missing first node.
    ''' </summary>
    Public Overridable Function CheckHasFirstNode(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not HasFirstNode Then _
        LOGENTMGR.AddEntryIf(CInt(ERRS.MISSING_FIRST_NODE), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString())})

        Return errLog
    End Function
    Private Shared _NoFirstNodePrototype As LogEntryPrototype
    Private Shared ReadOnly Property NoFirstNodePrototype As LogEntryPrototype
        Get
            Return _NoFirstNodePrototype
        End Get
    End Property

    ''' <summary>
    ''' Returns false if this line has no second node.
    ''' </summary>
    Public ReadOnly Property HasSecondNode() As Boolean
        Get
            Return Not IsNodeBlank(mySecondNode)
        End Get
    End Property


    ''' <summary>
    ''' Checks for a missing second node.
    ''' </summary>
    Public Overridable Function CheckHasSecondNode(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not HasSecondNode Then _
        LOGENTMGR.AddEntryIf(CInt(ERRS.MISSING_SECOND_NODE), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString())})
        Return errLog
    End Function
    Private Shared _NoSecondNodePrototype As LogEntryPrototype
    Private Shared ReadOnly Property NoSecondNodePrototype As LogEntryPrototype
        Get
            Return _NoSecondNodePrototype
        End Get
    End Property

    ''' <summary>
    ''' Checks for having the same node in both first and second nodes.
    ''' </summary>
    Public Overridable Function CheckNodesNotSame(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' This compares references. Two blank ends never trigger it, because HasFirstNode and
        ' HasSecondNode exclude blank nodes.
        If HasFirstNode AndAlso HasSecondNode AndAlso
           mySecondNode Is myFirstNode Then _
        LOGENTMGR.AddEntryIf(CInt(ERRS.SAME_NODE), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString()),
                              FirstCharUpper(myFirstNode.StringID)})
        Return errLog
    End Function


    ''' <summary>
    ''' Checks for length = 0.
    ''' </summary>
    Public Overridable Function CheckLength(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Negative lengths are also reported, under the same ZERO_LENGTH entry.
        If _length <= 0 Then _
        LOGENTMGR.AddEntryIf(CInt(ERRS.ZERO_LENGTH), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(myMicrogrid.GetTypeAndIDString())})
        Return errLog
    End Function

    ''' <summary>
    ''' Makes sure this line is a part of specified path on microgrid.
    ''' </summary>
    ''' <param name="errLog">The log to add discovered results to</param>
    ''' <returns>errLog</returns>
    Public Overridable Function CheckIsPartOfPath(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        If Not IsPartOfPath Then _
        LOGENTMGR.AddEntryIf(CInt(ERRS.NOT_IN_PATH), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString()),
                                 FirstCharUpper(myMicrogrid.GetTypeAndIDString())})

        Return errLog

    End Function

    Public ReadOnly Property AllAllowableSpecsHaveImpedance() As Boolean
        Get
            Return Not UtilFuncs.HasAnyZeroMagImpedances(Of LineSpec)(Specifications)
        End Get
    End Property

    ''' <summary>
    ''' Checks for lines that are siting in a microgrid but not actually a part of
    ''' the microgrid's collection.
    ''' </summary>
    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A line in a complex option is owned by that option and passes. Otherwise it must be
        ' keyed by its GUID in Microgrid.Lines, and a Nothing Microgrid logs UNOWNED.
        If IsInComplexOption Then Return errLog
        If Microgrid IsNot Nothing AndAlso Microgrid.Lines.ContainsKey(GUID) Then Return errLog
        LOGENTMGR.AddEntryIf(CInt(ERRS.UNOWNED), errLog, Me, Driver.LogEntryRegistry,
                             {FirstCharUpper(GetTypeAndIDString())})
        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' Path membership is not part of usability; CheckIsPartOfPath is not run here.
        errLog = MyBase.VerifyUsability(errLog)
        CheckHasFirstNode(errLog)
        CheckHasSecondNode(errLog)
        CheckNodesNotSame(errLog)
        CheckLength(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Shared field initializers run before the Shared Sub New body, so LOGENTMGR exists when
    ''' the constructor fills it.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Line), False)

    Shared Sub New()
        ' The missing-node prototypes are also kept in fields, because CompressLogEntries
        ' needs their Tags. They carry a bulk message for the compressed form.
        _NoFirstNodePrototype = Common.Logging.UtilFuncs.MakePrototypeWithBulk(
            LogCategories.Error,
            "{0} of {1} does not have a 1st node assigned.",
            "A line must connect two nodes.  If a node has not been assigned to the first node slot, this error will result. This  says nothing about the second node.  It may be assigned or may also be missing.",
            "{0} lines do not have a 1st node assigned.",
            New String() {"The type and name of this line.",
                          "The type and name of the owner of this line."}
        )
        LOGENTMGR.Prototype(CInt(ERRS.MISSING_FIRST_NODE)) = NoFirstNodePrototype

        _NoSecondNodePrototype = Common.Logging.UtilFuncs.MakePrototypeWithBulk(
            LogCategories.Error,
            "{0} of {1} does not have a 2nd node assigned.",
            "A line must connect two nodes.  If a node has not been assigned to the second node slot, this error will result.  This says nothing about the first node.  It may be assigned or may also be missing.",
            "{0} lines do not have a 2nd node assigned.",
            New String() {"The type and name of this line.",
                          "The type and name of the owner of this line."}
        )
        LOGENTMGR.Prototype(CInt(ERRS.MISSING_SECOND_NODE)) = NoSecondNodePrototype

        LOGENTMGR.Prototype(CInt(ERRS.SAME_NODE)) = Common.Logging.UtilFuncs.MakePrototype(
            LogCategories.Error,
            "{0} of {1} has ""{2}"" for both the 1st and 2nd nodes.",
            "A line must connect two different nodes.  A line that originates and terminates at the same node is useless in the MDT.",
            New String() {"The type and name of this line.",
                          "The type and name of the owner of this line."})

        LOGENTMGR.Prototype(CInt(ERRS.ZERO_LENGTH)) = Common.Logging.UtilFuncs.MakePrototype(
            LogCategories.WARNING,
            "{0} of {1} has 0 length assigned.",
            "This message is generated when a line has been given 0 length.  A nonzero value is required for length if powerflow is of concern or if any failure modes that are a function of length are used.  Otherwise, this warning can be ignored.",
            New String() {"The type and name of this line.",
                          "The type and name of the owner of this line."})

        LOGENTMGR.Prototype(CInt(ERRS.NOT_IN_PATH)) = Common.Logging.UtilFuncs.MakePrototype(
            LogCategories.WARNING,
            "{0} of {1} is not found in any paths on the Microgrid.",
            "This message is generated when a line is not contained in any of the paths created by tracing the microgrid.  This can happen for example when a line is connecting only terminal assets such as generators or load sections.  When tracing between busses and nodes, this line is not encountered.  It is likely that this line connects two assets that should not be directly connected or is connected to only 1 asset that is a terminal type.",
            New String() {"The type and name of this line.",
                          "The type and name of the owner of this line."})

        LOGENTMGR.Prototype(CInt(ERRS.UNOWNED)) = Common.Logging.UtilFuncs.MakePrototype(
            LogCategories.Error,
            "{0} is not part of a microgrid or a microgrid design option.",
            "This can happen when a line is created but not explicitly added to a microgrid or microgrid design option.",
            New String() {"The type and name of the this line."})

        LOGENTMGR.AssertEntityType(GetType(Line))
    End Sub

    Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing,
                                                       Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

#Region "Microgrid Design Option Related"

    Public ReadOnly Property DefaultName As String
        Get
            Return DefaultNameImpl()
        End Get
    End Property


    ''' <summary>
    ''' Returns true if this line belongs to a complex option.
    ''' </summary>
    Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            Return ComplexOption IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' The complex option is searched on every access; it is not cached.
    ''' </summary>
    Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            Return UtilFuncs.FindMicrogridEntityComplexOption(Of Line)(Me, Function(mdo As MicrogridDesignOption) mdo.Lines)
        End Get
    End Property


    ''' <summary>
    ''' Returns true if this object is a node insertion result.
    ''' </summary>
    Public ReadOnly Property IsResultOfNodeInsertion As Boolean
        Get
            Return ParentNodeInsertion IsNot Nothing
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Adds this object to the given Microgrid keyed collection
    ''' </summary>
    ''' <param name="into">The MG in which to add this object</param>
    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        ' The name is made unique before Add, so the collection never receives a duplicate
        ' name. The rename uses the plain setter, not undos.
        StringID = GenerateTempName(StringID, 1, into.Lines, True, False)
        into.Lines.Add(Me, undos)
    End Sub

    ''' <summary>
    ''' Adds this object to the given Sites keyed collection
    ''' </summary>
    ''' <param name="into">The Site in which to add this object</param>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        UtilFuncs.InstallMicrogridEntity(Me, into, NameOf(Line), undos)
    End Sub

    ''' <summary>
    ''' Returns a bus asset set object, given an mg
    ''' </summary>
    ''' <param name="forMG"></param>
    Public Shared Function MakeBusAssetSet(forMG As Microgrid) As BusAssetSet
        ' This flattens every bus's assets into one keyed collection per type, so
        ' ResolveAllReferences(bas) can look assets up by key across all busses.
        Dim dieselGenerators As UIDKeyedCollection(Of DieselGenerator) = New UIDKeyedCollection(Of DieselGenerator)
        Dim naturalGasGenerators As UIDKeyedCollection(Of NaturalGasGenerator) = New UIDKeyedCollection(Of NaturalGasGenerator)
        Dim propaneGenerators As UIDKeyedCollection(Of PropaneGenerator) = New UIDKeyedCollection(Of PropaneGenerator)
        Dim solarGenerators As UIDKeyedCollection(Of SolarGenerator) = New UIDKeyedCollection(Of SolarGenerator)
        Dim windGenerators As UIDKeyedCollection(Of WindGenerator) = New UIDKeyedCollection(Of WindGenerator)
        Dim hydroGenerators As UIDKeyedCollection(Of HydroGenerator) = New UIDKeyedCollection(Of HydroGenerator)
        Dim upsList As UIDKeyedCollection(Of UninterruptiblePowerSupply) = New UIDKeyedCollection(Of UninterruptiblePowerSupply)
        Dim inverters As UIDKeyedCollection(Of Inverter) = New UIDKeyedCollection(Of Inverter)
        Dim batteries As UIDKeyedCollection(Of Battery) = New UIDKeyedCollection(Of Battery)
        Dim loadSections As UIDKeyedCollection(Of ILoadSection) = New UIDKeyedCollection(Of ILoadSection)

        For Each aBus As Bus In forMG.Busses
            For Each dg As DieselGenerator In aBus.DieselGenerators
                dieselGenerators.Add(dg)
            Next
            For Each ng As NaturalGasGenerator In aBus.NaturalGasGenerators
                naturalGasGenerators.Add(ng)
            Next
            For Each png As PropaneGenerator In aBus.PropaneGenerators
                propaneGenerators.Add(png)
            Next
            For Each sg As SolarGenerator In aBus.SolarGenerators
                solarGenerators.Add(sg)
            Next
            For Each wg As WindGenerator In aBus.WindGenerators
                windGenerators.Add(wg)
            Next
            For Each hg As HydroGenerator In aBus.HydroGenerators
                hydroGenerators.Add(hg)
            Next
            For Each ups As UninterruptiblePowerSupply In aBus.UninterruptiblePowerSupplies
                upsList.Add(ups)
            Next
            For Each inv As Inverter In aBus.Inverters
                inverters.Add(inv)
            Next
            For Each batt As Battery In aBus.Batteries
                batteries.Add(batt)
            Next
            For Each ls As ILoadSection In aBus.LoadSections
                loadSections.Add(ls)
            Next
        Next

        Dim myBAS As BusAssetSet = New BusAssetSet With {
            .DieselGenerators = dieselGenerators,
            .NaturalGasGenerators = naturalGasGenerators,
            .PropaneGenerators = propaneGenerators,
            .SolarGenerators = solarGenerators,
            .WindGenerators = windGenerators,
            .HydroGenerators = hydroGenerators,
            .UPSs = upsList,
            .Inverters = inverters,
            .Batteries = batteries,
            .LoadSections = loadSections
            }

        Return myBAS
    End Function

    ''' <summary>
    ''' Generates a new default name for this line.
    ''' </summary>
    ''' <param name="undos">Leave null if name change Is To be irreversible.</param>
    Public Sub ResetToDefaultName(Optional undos As IUndoPack = Nothing)
        Dim proposed As String = DefaultName
        proposed = GenerateTempName(proposed, 1, Microgrid.Lines, True, False)
        If undos Is Nothing Then
            StringID = proposed
        Else
            StringID(undos) = proposed
        End If
    End Sub

    ''' <summary>
    ''' Register all outcomes (warnings and errors) this component object can produce with the given registry.
    ''' </summary>
    ''' <param name="reg"></param>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        SpecifiedUnreliableFragileSiteEntity(Of LineSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Place all entries from the line into the list...
    ''' </summary>
    ''' <param name="into"></param>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Compresses all of the log entries in theLog...
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <param name="entTypeName"></param>
    Public Shared Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "lines",
                                         Optional threshold As Integer = 10)
        SpecifiedUnreliableFragileSiteEntity(Of LineSpec).CompressLogEntries(errLog, entTypeName, threshold)
        ' Beyond the base entries, only the missing-node entries are compressed, using the
        ' bulk messages from the shared constructor.
        CompressMessagesInLogThreshold(errLog, NoFirstNodePrototype.Tag.ToString, threshold, entTypeName)
        CompressMessagesInLogThreshold(errLog, NoSecondNodePrototype.Tag.ToString, threshold, entTypeName)
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New Line(Me, copyUID)
    End Function

    Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
        Return New Line(Me, forMG, copyUID)
    End Function

#End Region

#Region "Equals and GetHashCode"

    ''' <summary>
    ''' Equality on line objects also looks at the nodes and length.
    ''' </summary>
    ''' <param name="obj"></param>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As Line = TryCast(obj, Line)
        ' Equals(Object) is exactly operator =, not the idMap overload.
        Return (other IsNot Nothing AndAlso Me = other)
    End Function

    ''' <summary>
    ''' Equality on line objects also looks at the nodes and length.
    ''' </summary>
    ''' <param name="other"></param>
    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

        ' We can assume massive equality if we're both the same object
        If other Is Me Then Return True

        ' Get the error out of the way
        If Not MyBase.Equals(other, idMap) Then Return False

        ' This overload compares nodes with EqualityComparer.Default (the nodes' own Equals)
        ' and ParentNodeInsertion with a Nothing comparer. Operator = uses
        ' UniquelyIdentifiedComparer for both.
        Dim otherLine As Line = TryCast(other, Line)
        ' If other is not a line or other is nothing, cannot be equal
        If otherLine Is Nothing Then Return False

        ' Lengths must be same
        ' Nodes must be same
        ' ParentNodeInsertion must be same
        Return _
            Me._length = otherLine._length AndAlso
            CompareNodes(Me.myFirstNode, otherLine.myFirstNode, EqualityComparer(Of IMicrogridNode).Default) AndAlso
            CompareNodes(Me.mySecondNode, otherLine.mySecondNode, EqualityComparer(Of IMicrogridNode).Default) AndAlso
            Util.UtilFuncs.EqualsMaybeNull(Of MicrogridDesignOptionNodeInsertion, MicrogridDesignOptionNodeInsertion)(Me.ParentNodeInsertion, otherLine.ParentNodeInsertion, Nothing)
    End Function

    ''' <inheritdoc/>
    Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        ' We can assume massive equality if we're both the same object
        If other Is Me Then Return True

        ' Get the error out of the way
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim otherLine As Line = TryCast(other, Line)
        ' If other is not a line or other is nothing, cannot be equal
        If otherLine Is Nothing Then Return False

        ' Lengths must be same
        ' Nodes must be same
        ' ParentNodeInsertion must be same
        Return _
            Me._length = otherLine._length AndAlso
            CompareNodesNonGUID(Me.myFirstNode, otherLine.myFirstNode) AndAlso
            CompareNodesNonGUID(Me.mySecondNode, otherLine.mySecondNode) AndAlso
            Identified.UtilFuncs.NonGUIDEqualsMaybeNull(Of MicrogridDesignOptionNodeInsertion, MicrogridDesignOptionNodeInsertion)(Me.ParentNodeInsertion, otherLine.ParentNodeInsertion)
    End Function

    Public Overloads Shared Operator =(o1 As Line, o2 As Line) As Boolean

        If o1 Is o2 Then
            Return True
        End If

        ' Casting to the base type makes the base class's operator = compare the inherited
        ' state first.
        If Not CType(o1, SpecifiedUnreliableFragileSiteEntity(Of LineSpec)) = CType(o2, SpecifiedUnreliableFragileSiteEntity(Of LineSpec)) Then Return False

        ' To be equal, the lines must have the same nodes
        ' AND must have the same length.
        Return _
            o1._length = o2._length AndAlso
            CompareNodes(o1.myFirstNode, o2.myFirstNode) AndAlso
            CompareNodes(o1.mySecondNode, o2.mySecondNode) AndAlso
            Util.UtilFuncs.EqualsMaybeNull(Of MicrogridDesignOptionNodeInsertion, MicrogridDesignOptionNodeInsertion)(o1.ParentNodeInsertion, o2.ParentNodeInsertion, Identified.UniquelyIdentifiedComparer(Of MicrogridDesignOptionNodeInsertion).INSTANCE)

    End Operator

    Public Overloads Shared Operator <>(o1 As Line, o2 As Line) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization and Deserialization"

    Private Const FIRST_NODE_ID_TAG As String = "FirstNodeID"
    Private Const SECOND_NODE_ID_TAG As String = "SecondNodeID"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Serialize nodes - only by reference because of 
        ' 1. circular nature of serialization 
        ' 2. Microgrid should serialize all nodes by self
        If HasFirstNode() Then
            into.AddGuid(FIRST_NODE_ID_TAG, myFirstNode.GUID)
        ElseIf myFirstNode IsNot Nothing Then
            ' A blank node is written as Guid.Empty plus the whole node as a child. The "-F"
            ' appended to its name is how Deserialize tells it is the first node, so the
            ' suffix here and the test in Deserialize must change together.
            into.AddGuid(FIRST_NODE_ID_TAG, Guid.Empty)
            Dim sNode As ISerializable = TryCast(myFirstNode, ISerializable)
            ' If the blank node is not ISerializable, only Guid.Empty is written, and after
            ' loading and resolving that end becomes a new BlankNode.
            If sNode IsNot Nothing Then into.AddChild(sNode, typeTag, myFirstNode.StringID & "-F", errLog)
        Else
            into.AddGuid(FIRST_NODE_ID_TAG, Guid.Empty)
        End If

        If HasSecondNode() Then
            into.AddGuid(SECOND_NODE_ID_TAG, mySecondNode.GUID)
        ElseIf mySecondNode IsNot Nothing Then
            ' Same scheme as the first node, with the "-S" suffix.
            into.AddGuid(SECOND_NODE_ID_TAG, Guid.Empty)
            Dim sNode As ISerializable = TryCast(mySecondNode, ISerializable)
            If sNode IsNot Nothing Then into.AddChild(sNode, typeTag, mySecondNode.StringID & "-S", errLog)
        Else
            into.AddGuid(SECOND_NODE_ID_TAG, Guid.Empty)
        End If

        ' Serialize the Length
        into.AddDouble(LENGTH_TAG, _length)

        Return errLog

    End Function

    ''' <summary>
    ''' The assets of a set of busses, keyed by their ids.
    ''' </summary>
    Public Class BusAssetSet
        Public Property DieselGenerators As IReadOnlyKeyedCollection(Of Guid, DieselGenerator)
        Public Property PropaneGenerators As IReadOnlyKeyedCollection(Of Guid, PropaneGenerator)
        Public Property NaturalGasGenerators As IReadOnlyKeyedCollection(Of Guid, NaturalGasGenerator)
        Public Property WindGenerators As IReadOnlyKeyedCollection(Of Guid, WindGenerator)
        Public Property SolarGenerators As IReadOnlyKeyedCollection(Of Guid, SolarGenerator)
        Public Property HydroGenerators As IReadOnlyKeyedCollection(Of Guid, HydroGenerator)
        Public Property Batteries As IReadOnlyKeyedCollection(Of Guid, Battery)
        Public Property Inverters As IReadOnlyKeyedCollection(Of Guid, Inverter)
        Public Property LoadSections As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
        Public Property UPSs As IReadOnlyKeyedCollection(Of Guid, UninterruptiblePowerSupply)
    End Class

    Private Class ResolveData
        Public Property FirstNodeID As Guid
        Public Property SecondNodeID As Guid

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' True means both IDs were cleared, either by a match or because they were
                ' empty from the start. It does not mean both ends hold real nodes.
                Return FirstNodeID = Guid.Empty AndAlso SecondNodeID = Guid.Empty
            End Get
        End Property
    End Class

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                           forAppVersion As Version,
                                           Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Deserialize the Nodes
        _resDat = New ResolveData With {
            .FirstNodeID = ExtractGuid(from, FIRST_NODE_ID_TAG, StringID),
            .SecondNodeID = ExtractGuid(from, SECOND_NODE_ID_TAG, StringID)
        }
        ' Real nodes are not looked up here. Their IDs wait in _resDat until
        ' ResolveAllReferences. Only blank nodes written as children are restored directly.
        For Each child As IInputArchiveNode In from.ChildrenOfType(GetType(IMicrogridNode), False)
            ' The suffix is appended after the node's own name, so testing the end of the name
            ' cannot be confused by that name. Children ending in neither suffix are ignored.
            Dim isFirstNode As Boolean = child.Name.EndsWith("-F")
            Dim isSecondNode As Boolean = child.Name.EndsWith("-S")
            If isFirstNode OrElse isSecondNode Then
                Dim named As Pair(Of ISerializable, Log) = child.Deserialize(typeTag, errLog, Microgrid)
                If isFirstNode Then
                    ' TryCast leaves the field Nothing if the child did not deserialize to an
                    ' IMicrogridNode. ResolveAllReferences then substitutes a new BlankNode.
                    myFirstNode = TryCast(named.First, IMicrogridNode)
                Else
                    mySecondNode = TryCast(named.First, IMicrogridNode)
                End If

            End If
        Next

        ' Deserialize the Length
        _length = ExtractDouble(from, LENGTH_TAG, 0.0, errLog, StringID, "")

        Return errLog

    End Function

    ''' <summary>
    ''' Resolves all child references held by this object at any level.
    ''' Assumes this object's Microgrid/parent-site/parent-complex-option is fully resolved.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ResolveSpecificationReferences(Driver.INSTANCE.LineSpecifications)

        Dim fNode As IMicrogridNode
        Dim sNode As IMicrogridNode

        If _resDat IsNot Nothing AndAlso myMicrogrid IsNot Nothing Then
            ' FindNode takes these IDs ByRef, and VB copies the value back into the
            ' ResolveData property. A match sets the stored ID to Guid.Empty. A miss leaves it
            ' as it was, so IsFullyResolved stays false and _resDat is kept for a later call.
            ' An ID stored as Guid.Empty (no node, or a blank node) counts as resolved from
            ' the start.
            fNode = FindNode(_resDat.FirstNodeID)
            sNode = FindNode(_resDat.SecondNodeID)
            ' Keep the blank node as the node if specified node wasn't found
            myFirstNode = If(fNode, myFirstNode)
            mySecondNode = If(sNode, mySecondNode)

            ' Applies when there was no match and nothing was restored, for example a copy
            ' whose source end was blank. After resolution with a microgrid, neither end is
            ' ever Nothing. Without a microgrid this block is skipped and the ends may stay
            ' Nothing.
            If myFirstNode Is Nothing Then myFirstNode = New Microgrid.BlankNode(Microgrid)
            If mySecondNode Is Nothing Then mySecondNode = New Microgrid.BlankNode(Microgrid)

            If _resDat.IsFullyResolved Then
                _resDat = Nothing
            End If

        End If

    End Sub
    ''' <summary>
    ''' MyBase is called here, not the parameterless override, so node resolution runs once and
    ''' uses bas.
    ''' </summary>
    Public Overridable Overloads Sub ResolveAllReferences(bas As BusAssetSet)
        MyBase.ResolveAllReferences()

        ResolveSpecificationReferences(Driver.INSTANCE.LineSpecifications)

        Dim fNode As IMicrogridNode
        Dim sNode As IMicrogridNode

        If _resDat IsNot Nothing AndAlso myMicrogrid IsNot Nothing Then
            fNode = FindNode(_resDat.FirstNodeID, bas)
            sNode = FindNode(_resDat.SecondNodeID, bas)
            ' Keep the blank node as the node if specified node wasn't found
            myFirstNode = If(fNode, myFirstNode)
            mySecondNode = If(sNode, mySecondNode)

            If myFirstNode Is Nothing Then myFirstNode = New Microgrid.BlankNode(Microgrid)
            If mySecondNode Is Nothing Then mySecondNode = New Microgrid.BlankNode(Microgrid)

            If _resDat.IsFullyResolved Then
                _resDat = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Find and assign objects to line nodes based on node ID.
    ''' Nodes are searched for in the same site only.
    ''' </summary>
    ''' <param name="id">Node ID of the node which must be searched for in child sites</param>
    Private Function FindNode(ByRef id As Guid, Optional bas As BusAssetSet = Nothing) As IMicrogridNode

        ' Empty id (indicating default node)
        If id = Guid.Empty Then Return Nothing

        ' A. get the node specified by the phantomID
        Dim iMG As Microgrid = myMicrogrid
        ' ResolveID maps the stored id into this microgrid's ids. The microgrid's own
        ' collections and busses are searched with itemID. Design options get the raw id,
        ' because FindNodeInMDO resolves it again through each option.
        Dim itemID As Guid = iMG.ResolveID(id)
        Dim result As IMicrogridNode

        ' 1. search for node with iMGID
        result = FindNode(itemID, iMG.Nodes)
        ' if successful, we better be done with id
        If itemID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        ' 2. search for node with iMGID
        result = FindNode(itemID, iMG.Switches)
        ' if successful, we better be done with id
        If itemID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        ' 3. search for node with iMGID
        result = FindNode(itemID, iMG.Transformers)
        ' if successful, we better be done with id
        If itemID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        ' 4. search design options
        result = FindNode(id, iMG.DesignOptions)
        If id = Guid.Empty Then
            Return result
        End If

        ' Without bas, each bus's assets are found with that bus's own ResolveID. With bas,
        ' busses and then the flattened asset set are looked up with the microgrid-resolved
        ' itemID, and no per-bus ResolveID is applied.
        If bas Is Nothing Then
            '5. Search busses
            result = FindBusNode(itemID, iMG.Busses)
            ' if successful, we better be done with id
            If itemID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
        Else
            result = FindNode(itemID, iMG.Busses)
            If itemID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindBusNode(itemID, bas)
            If itemID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
        End If


        Return Nothing
    End Function

    ' Finds the node with the given id in the given set.
    ' Iff the node is found, returns it and sets id to Guid.Empty;
    ' Otherwise returns Nothing and leaves id as is.
    Private Function FindNode(Of NodeT As IMicrogridNode) _
                              (ByRef id As Guid,
                               inSet As IReadOnlyKeyedCollection(Of Guid, NodeT)) As NodeT
        ' Returns Nothing on an empty set or an empty id. The id is cleared only on a hit, and
        ' callers test the id rather than the result.
        If inSet.Count = 0 OrElse id = Guid.Empty Then Return Nothing
        Dim result As NodeT = Nothing
        If Not inSet.TryGetItem(id, result) Then Return Nothing
        ' If the item was found...
        id = Guid.Empty
        Return result
    End Function

    ' Finds the node with the given id among the given busses or the assets on them.
    ' Iff the node is found, returns it and sets id to Guid.Empty;
    ' Otherwise returns Nothing and leaves id as is.
    Private Function FindBusNode(ByRef id As Guid, inSet As IReadOnlyKeyedCollection(Of Guid, Bus)) As IMicrogridNode
        ' Empty id is invalid
        If id = Guid.Empty Then Return Nothing

        ' Try to resolve as one of the busses
        Dim foundBus As Bus = Nothing
        ' The bus itself is matched by the raw id. Its assets are matched by each bus's
        ' resolved id. The first bus, and within it the first asset type in this order, wins.
        If inSet.TryGetItem(id, foundBus) Then
            id = Guid.Empty
            Return foundBus
        End If

        ' Try to resolve as an asset on any of the busses
        For Each aBus As Bus In inSet
            Dim resID As Guid = aBus.ResolveID(id)
            Dim result As IMicrogridNode = FindNode(resID, aBus.Batteries)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.Inverters)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.NaturalGasGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.DieselGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.PropaneGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.WindGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.HydroGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.SolarGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.LoadSections)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, aBus.UninterruptiblePowerSupplies)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
        Next
        Return Nothing
    End Function

    Private Function FindNode(ByRef id As Guid,
                              inSet As IReadOnlyKeyedCollection(Of Guid, MicrogridDesignOption)) _
                              As IMicrogridNode
        If id = Guid.Empty Then Return Nothing
        For Each mdo As MicrogridDesignOption In inSet
            Dim result As IMicrogridNode = FindNodeInMDO(id, mdo)
            ' FindNodeInMDO clears id on a hit, and the first design option with a match wins.
            If result IsNot Nothing Then Return result
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The flattened sets are looked up by the id exactly as given, in the same type order as
    ''' FindBusNode over busses.
    ''' </summary>
    Private Function FindBusNode(ByRef id As Guid, inSets As BusAssetSet) As IMicrogridNode
        If id = Guid.Empty Then Return Nothing
        Dim result As IMicrogridNode = FindNode(id, inSets.Batteries)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.Inverters)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.NaturalGasGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.DieselGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.PropaneGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.WindGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.HydroGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.SolarGenerators)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.LoadSections)
        If id = Guid.Empty Then Return result

        result = FindNode(id, inSets.UPSs)
        If id = Guid.Empty Then Return result

        Return Nothing
    End Function

    Private Function FindNodeInMDO(ByRef id As Guid,
                                   mdo As MicrogridDesignOption) As IMicrogridNode
        Dim result As IMicrogridNode = Nothing
        Dim mdoID As Guid = mdo.ResolveID(id)

        result = FindNode(mdoID, mdo.Nodes)
        If mdoID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        result = FindNode(mdoID, mdo.Switches)
        If mdoID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        result = FindNode(mdoID, mdo.Transformers)
        If mdoID = Guid.Empty Then
            id = Guid.Empty
            Return result
        End If

        ' The bus options get the raw id because each BusDesignOption applies its own
        ' ResolveID.
        result = FindBusOptionNode(id, mdo.BusOptions)
        If id = Guid.Empty Then Return result

        Return Nothing
    End Function

    Private Function FindBusOptionNode(ByRef id As Guid,
                                       inSet As IReadOnlyKeyedCollection(Of Bus, BusDesignOption)) _
                                       As IMicrogridNode

        If id = Guid.Empty Then Return Nothing
        For Each bdo As BusDesignOption In inSet

            ' Try to resolve as the bus reference of this Bus design option
            ' or as any of the assets contained by this bus design option
            Dim resID As Guid = bdo.ResolveID(id)
            ' The bus is compared by GUID after the option's ResolveID. The CType throws if
            ' the bus is not a BasicStringAndUniquelyIdentified.
            If (bdo.Bus IsNot Nothing) AndAlso (CType(bdo.Bus, BasicStringAndUniquelyIdentified).GUID = resID) Then
                id = Guid.Empty
                Return bdo.Bus
            End If
            Dim result As IMicrogridNode = FindNode(resID, bdo.Batteries)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.Inverters)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.NaturalGasGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.DieselGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.PropaneGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.WindGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.HydroGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.SolarGenerators)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.LoadSections)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
            result = FindNode(resID, bdo.UninterruptiblePowerSupplies)
            If resID = Guid.Empty Then
                id = Guid.Empty
                Return result
            End If
        Next
        Return Nothing
    End Function

    ''' <inheritdoc/>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Return errLog

    End Function

    Protected Sub ResetFirstNode(newNode As IMicrogridNode)
        ' This is passed to ExecuteUndoablePropertyChange as the reset callback. It sets the
        ' field directly with no events and no undo.
        myFirstNode = newNode
    End Sub
    Protected Sub ResetSecondNode(newNode As IMicrogridNode)
        mySecondNode = newNode
    End Sub


#End Region

End Class
