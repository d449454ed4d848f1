Imports Northwoods.Go

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

''' <summary>
''' Diagram node for an AndNode. It accepts logic operators, mission functions and load sections
''' as children. Mission functions and load sections are checked for position and duplicates
''' before they are accepted.
''' </summary>
Public Class AndDiagramNode
    Inherits MissionDiagramNodeBase

    Private _node As AndNode
    Public ReadOnly Property AndNode As AndNode
        Get
            Return _node
        End Get
    End Property

    Public Overrides Function GetImageString() As String
        Return "AndGate"
    End Function

    ''' <summary>
    ''' A missing child is always logged. The multiple-children check runs only when the node's
    ''' CheckForMultipleChildren is set.
    ''' </summary>
    Public Overrides Function TestUsability() As Log
        ' Create a log
        Dim retLog As New Log

        ' Check for a child node to exist
        _node.CheckHasChildNodes(retLog)
        ' Check for more than one child node, as is appropriate
        If _node.CheckForMultipleChildren Then _node.CheckHasMultipleChildren(retLog)

        Return retLog
    End Function

    ''' <summary>
    ''' The top AND node of a mission or mission function is skipped without notice, and nothing
    ''' is added to the undo pack.
    ''' </summary>
    Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
        ' The only node that can't be deleted (without a lot of hassle)
        ' is the topmost AND Node
        If MDT.UtilFuncs.IsMissionTopNode(_node) OrElse
           MDT.UtilFuncs.IsMissionFunctionTopNode(_node) Then Return

        MissionDiagramNodeBase.DeleteEntity(_node, undos)
    End Sub

    Public Overrides ReadOnly Property TreeNode As ITreeNode(Of Object)
        Get
            Return _node
        End Get
    End Property

    ''' <summary>
    ''' The drop is still allowed. The log only carries a usability note, because a nested And
    ''' adds no logic.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As AndNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return MakeAndOnAndUnnecessaryWarning()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As OrNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As MofNNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NotNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As MissionFunctionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Check to where the drop is going
        ' If this is not a mission or another mission function, then get outta here
        Dim ret1 = MissionDiagramNodeBase.CheckIsMissionNodeForMissionFunction(_node)
        ' The position check comes first and returns early on error. This way no mission
        ' function is looked up and no duplicate check runs for a target that is not allowed.
        If ret1.Second.HasErrors Then
            Return ret1
        End If

        ' Cast the data appropriately
        Dim missF = Driver.INSTANCE.Site.MissionFunctions(droppable.MissionFunctionID)

        ' Check for duplicates
        Dim ret2 = CheckForDuplicates(_node, missF)
        ' Merge the logs
        ret2.Second.Merge(ret1.Second)

        ' Cough it up
        Return ret2
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Check to where the drop is going
        ' If this is not a mission function, then get outta here
        Dim ret1 = MissionDiagramNodeBase.CheckIsMissionFunctionNodeForLoadSection(_node)
        ' If this node does not lead back to a mission function, the position error is
        ' returned on its own, without a duplicate check.
        If ret1.Second.HasErrors Then
            Return ret1
        End If

        ' Cast the data appropriately
        Dim lSect = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)

        ' Check for duplicates
        Dim ret2 = CheckForDuplicates(_node, lSect)
        ' Merge the logs
        ret2.Second.Merge(ret1.Second)

        ' Cough it up
        Return ret2
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As AndNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        ' The new operator child starts empty. AddNewChildNode receives undos even when it is
        ' Nothing.
        Return MissionDiagramNodeBase.AddNewChildNode(_node, New AndNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As OrNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(_node, New OrNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As NotNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(_node, New NotNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As MofNNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(_node, New MofNNode(), undos)
    End Function

    ''' <summary>
    ''' The drop rep carries only an ID, so the mission function is looked up at drop time. The
    ''' undo overload of AddChild is used only when a pack is given.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As MissionFunctionNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        ' Cast the data appropriately
        Dim missF = Driver.INSTANCE.Site.MissionFunctions(droppable.MissionFunctionID)

        ' Add a child node to our AND node
        If undos Is Nothing Then
            ' Do it
            Return _node.AddChild(missF)
        Else
            ' Do it
            Return _node.AddChild(missF, undos)
        End If
    End Function

    ''' <summary>
    ''' The load section is looked up by ID from Site.LoadSections(True) at drop time, in the
    ''' same way as in IsDropEffectAllowed.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As LoadSectionNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        ' Cast the data appropriately
        Dim lSect = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)

        ' Add a child node to our AND node
        If undos Is Nothing Then
            ' Do it
            Return _node.AddChild(lSect)
        Else
            ' Do it
            Return _node.AddChild(lSect, undos)
        End If
    End Function

    ''' <summary>
    ''' The effect is allow-all, paired with a Usability log, so the drop goes through and the
    ''' user still sees the note.
    ''' </summary>
    Protected Shared Function MakeAndOnAndUnnecessaryWarning() As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(New Log(LogCategories.Error,
                                                  "Dropping an ""And"" node onto another ""And"" node is unnecessary.  " &
                                                  "Anything going onto the lower ""And"" node could equally go onto the " &
                                                  "upper one."))
    End Function

    ''' <summary>
    ''' _node is assigned before Initialize runs, so it is already set when the base setup
    ''' executes.
    ''' </summary>
    Public Sub New(ByVal forNode As AndNode, onView As GoView)
        MyBase.New(onView)

        _node = forNode

        Initialize()
    End Sub
End Class
