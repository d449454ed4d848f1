' Represents an Or gate from the mission logic tree as a node on a GoDiagram view, and handles the
' drag payload that creates new Or gates. OrDiagramNode wraps one OrNode and answers two questions
' for each kind of payload. The IsDropEffectAllowed overloads decide whether a dragged item may
' land on this gate and return the allowed effects with a log of findings. The ExecuteDrop
' overloads perform the drop by attaching a new or looked-up child to the wrapped node, optionally
' recording it in an undo pack. OrNodeDropRep is the serializable payload itself, and it sends
' both checks and drops through the shared dispatch helpers.
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Util
Imports System.Windows.Forms
Imports Common.Undoing
Imports Common.Logging
Imports DRANONO
Imports Common.Databinding
Imports Northwoods.Go

Public Class OrDiagramNode
   Inherits MissionDiagramNodeBase


#Region "Properties"

    ''' <summary>
    ''' Assigned once in the constructor; backs both OrNode and TreeNode, so they always return the
    ''' same object.
    ''' </summary>
    Private _node As OrNode
    Public ReadOnly Property OrNode() As OrNode
        Get
            Return _node
        End Get
    End Property

#End Region

#Region "Operations"

    Public Overrides Function GetImageString() As String
        Return "OrGate"
    End Function

    ''' <summary>
    ''' Starts from an empty log each call; the child-count check always runs, while the
    ''' multiple-children check runs only when the node's CheckForMultipleChildren flag is set.
    ''' </summary>
    Public Overrides Function TestUsability() As Common.Logging.Log
        Dim danLog As New Common.Logging.Log
        _node.CheckHasChildNodes(danLog)
        If (_node.CheckForMultipleChildren) Then _node.CheckHasMultipleChildren(danLog)
        Return danLog
    End Function

    Public Overrides ReadOnly Property TreeNode() As ITreeNode(Of Object)
        Get
            Return _node
        End Get
    End Property

    ''' <summary>
    ''' And, M-of-N and Not gates are accepted under an Or gate with all effects and no log
    ''' messages.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As AndNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        'it's an and-node being dropped on an or-node.  That's an expected kind of thing.
        Return MakeAllowAllPair(EMPTY_LOG)
    End Function

    ''' <summary>
    ''' Still permitted, but the returned log carries an Information message explaining the nesting
    ''' adds nothing.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As OrNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        'it's an or-node being dropped on an or-node.  That's not very useful...
        Return MakeOrOnOrUnnecessaryWarning()
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As MofNNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        'it's an m-of-n-node being dropped on an or-node.  That's an expected kind of thing.
        Return MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As NotNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        'it's an not-node being dropped on an or-node.  That's an expected kind of thing.
        Return MakeAllowAllPair(EMPTY_LOG)
    End Function

    ''' <summary>
    ''' The placement check runs first; if it logs errors, that result is returned as-is and no
    ''' mission function lookup happens. Otherwise the function is fetched by ID, checked for
    ''' duplicates among this node's children, and the placement log is merged into the duplicate
    ''' result so the caller sees findings from both.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As MissionFunctionNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Dim result = CheckIsMissionNodeForMissionFunction(_node)
        If (result.Second.HasErrors) Then Return result

        Dim mf = Driver.INSTANCE.Site.MissionFunctions(droppable.MissionFunctionID)
        Dim mfr = Me.CheckForDuplicates(Of MissionFunction)(_node, mf)
        mfr.Second.Merge(result.Second)
        Return mfr
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Dim result = CheckIsMissionFunctionNodeForLoadSection(_node)
        If (result.Second.HasErrors) Then Return result

        ' Uses the same LoadSections(True) lookup as the matching ExecuteDrop, so the check and
        ' the drop resolve the same load section.
        Dim mf = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)
        Dim mfr = Me.CheckForDuplicates(Of ILoadSection)(_node, mf)
        mfr.Second.Merge(result.Second)
        Return mfr
    End Function

    ''' <summary>
    ''' Each gate overload creates a fresh, empty gate and hands it to AddNewChildNode together with
    ''' the undo pack, which may be Nothing.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As AndNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        Return AddNewChildNode(_node, New DRANONO.AndNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As OrNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        Return AddNewChildNode(_node, New DRANONO.OrNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As NotNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        Return AddNewChildNode(_node, New DRANONO.NotNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As MofNNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        Return AddNewChildNode(_node, New DRANONO.MofNNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As MissionFunctionNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        Dim mf = Driver.INSTANCE.Site.MissionFunctions(droppable.MissionFunctionID)
        ' With no undo pack, the AddChild overload that takes no pack is called, so a Nothing pack
        ' is never passed on.
        If (undos Is Nothing) Then
            Return _node.AddChild(mf)
        Else
            Return _node.AddChild(mf, undos)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As LoadSectionNodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) As common.Collections.ITreeNode(Of Object)
        ' Resolved again from the drop payload's ID rather than reusing anything from the
        ' allowance check.
        Dim mf = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)
        If (undos Is Nothing) Then
            Return _node.AddChild(mf)
        Else
            Return _node.AddChild(mf, undos)
        End If
    End Function

    ''' <summary>
    ''' Shared helper: the drop remains fully allowed, and the message is attached at Information
    ''' level only.
    ''' </summary>
    Protected Shared Function MakeOrOnOrUnnecessaryWarning() As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(New Common.Logging.Log(Common.Logging.LogCategories.Information, "Dropping an ""Or"" node onto another ""Or"" node is unnecessary.  Anything going onto the lower ""Or"" node could equally go onto the upper one."))
    End Function

#End Region

#Region "Construction"

    ''' <summary>
    ''' _node is set before Initialize runs, so any member Initialize reaches that reads OrNode or
    ''' TreeNode does not see Nothing.
    ''' </summary>
    Public Sub New(ByVal forNode As OrNode, ByVal onView As GoView)
        MyBase.New(onView)
        Me._node = forNode
        Me.Initialize()
    End Sub

#End Region

End Class

''' <summary>
''' Drag payload for creating a new Or gate; it only carries its type, since the gate is constructed
''' on the target's ExecuteDrop.
''' </summary>
<Serializable()> _
Public Class OrNodeDropRep
    Inherits MissionNodeDropRep


#Region "Public Operations"

    ''' <summary>
    ''' Finds the diagram object under the view's last input point. If none is found, the pointer is
    ''' over empty canvas, which is treated as an error because an Or gate must be attached to an
    ''' existing object. Otherwise the drop is dispatched typed on OrNodeDropRep.
    ''' </summary>
    Public Overrides Function DoDrop(ByVal onto As ucMissionDiagram, ByVal evt As System.Windows.Forms.DragEventArgs) As MissionNodeDropRep.DropResult
        Dim obj = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
        If (obj Is Nothing) Then Throw New ApplicationError("It should be impossible to drop an Or Node directly onto the graph.  It must be dropped onto another object.")
        Return DispatchDropAction(Of OrNodeDropRep)(onto, Me, obj, evt)
    End Function

    ''' <summary>
    ''' Same as the other DoDrop, except that the undo pack is passed to the dispatcher so the
    ''' resulting change can be undone.
    ''' </summary>
    Public Overrides Function DoDrop(ByVal onto As ucMissionDiagram, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal undos As Common.Undoing.IUndoPack) As MissionNodeDropRep.DropResult
        Dim obj = onto.GetObjectAtPoint(onto.gvMain.LastInput.DocPoint, True, True, True, False)
        If (obj Is Nothing) Then Throw New ApplicationError("It should be impossible to drop an Or Node directly onto the graph.  It must be dropped onto another object.")
        Return DispatchDropAction(Of OrNodeDropRep)(onto, Me, obj, evt, undos)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.OrGateNoTxt
    End Function

    Public Overrides ReadOnly Property EntityType() As String
        Get
            ' The display name comes from OrDiagramNode's type via its "Name" entry, not from this
            ' payload class.
            Return GetTypeName(GetType(OrDiagramNode), "Name")
        End Get
    End Property

    ''' <summary>
    ''' Passes this payload and the target GoObject to the generic dispatcher typed on
    ''' OrNodeDropRep, along with the multiple-selection flag.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As System.Windows.Forms.DragEventArgs, ByVal multiple As Boolean) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return DispatchAllowedDropEffects(Of OrNodeDropRep)(Me, onNode, evt, multiple)
    End Function

#End Region

End Class
