Imports Northwoods.Go

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

''' <summary>
''' Top-level mission node. Dropped children go into the mission's MissionFunctions, because
''' this diagram node has no child list of its own.
''' </summary>
Public Class MissionDiagramNode
    Inherits MissionDiagramNodeBase

    ''' <summary>
    ''' Declared WithEvents so that renaming the mission elsewhere updates this node's label
    ''' through the ChangedStringID handler.
    ''' </summary>
    Private WithEvents myMiss As Mission
    Private ReadOnly _containingNode As ITreeNode(Of Object)
    ''' <summary>
    ''' Selects between the plain mission image and the mission-over-And image. It defaults to
    ''' True in the constructor.
    ''' </summary>
    Private _useAndImage As Boolean

    ''' <summary>
    ''' The statistics that correspond to this Mission in the Mission Statistics
    ''' </summary>
    Public Property Statistics As MissionStatistics

    ''' <summary>
    ''' The Mission
    ''' </summary>
    Public ReadOnly Property Mission As Mission
        Get
            Return myMiss
        End Get
    End Property

    Public Overrides Function GetImageString() As String
        If Not _useAndImage Then Return "Mission"
        Return "MissionAndGate"
    End Function

    ''' <summary>
    ''' This is the containing node passed in, not the mission's MissionFunctions.
    ''' </summary>
    Public Overrides ReadOnly Property TreeNode As ITreeNode(Of Object)
        Get
            Return _containingNode
        End Get
    End Property

    ''' <summary>
    ''' This gives the same note as And on And. A mission is treated as an And here, so a nested
    ''' And is redundant.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As AndNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return MakeAndOnAndUnnecessaryWarning()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As OrNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NotNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As MofNNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    ''' <summary>
    ''' Mission functions are always allowed here. Unlike AndDiagramNode, no position or
    ''' duplicate check runs.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As MissionFunctionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End Function

    ''' <summary>
    ''' Load sections are refused at this level. They belong under a mission function.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeNonePair("Load Sections can only be dropped onto Mission Function top nodes or other " &
                                      "operator nodes that lead directly back to a Mission Function.  They cannot be " &
                                      "dropped on the top level mission node.")
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As AndNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        ' Operator children are attached to myMiss.MissionFunctions, not to TreeNode.
        Return MissionDiagramNodeBase.AddNewChildNode(myMiss.MissionFunctions, New AndNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As OrNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(myMiss.MissionFunctions, New OrNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As NotNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(myMiss.MissionFunctions, New NotNode(), undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As MofNNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        Return MissionDiagramNodeBase.AddNewChildNode(myMiss.MissionFunctions, New MofNNode(), undos)
    End Function

    ''' <summary>
    ''' The mission function is looked up by ID at drop time. The undo overload of AddChild is
    ''' used only when a pack is given.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucMissionDiagram, droppable As MissionFunctionNodeDropRep, evt As DragEventArgs,
                                          Optional undos As IUndoPack = Nothing) As ITreeNode(Of Object)
        ' Get the MissionFunction
        Dim missF = Driver.INSTANCE.Site.MissionFunctions(droppable.MissionFunctionID)

        ' Add a child node to our AND node
        If undos Is Nothing Then
            ' Do it
            Return myMiss.MissionFunctions.AddChild(missF)
        Else
            ' Do it
            Return myMiss.MissionFunctions.AddChild(missF, undos)
        End If
    End Function

    ''' <summary>
    ''' Same pattern as load sections. A read-only node with no statistics gets the stat-less
    ''' marker, and an editable one gets nothing extra.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators()
        ' For a mission, we want to show the mission service indicator and nothing else
        MyBase.CreateResultIndicators()

        ' Check for statistics
        If Statistics Is Nothing Then
            ' No results
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If
        Else
            ' Handled
            AddIndicator(New MissionServiceIndicator(Statistics, ComputeNextIndicatorLocation()))
        End If

        ' No other indicators for right now
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        ' A mission gets a label
        AddLabel(myMiss)
    End Sub

    ''' <summary>
    ''' Label edits push the new name into the mission. Renames from the mission come back
    ''' through the ChangedStringID handler below.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(txt As String)
        ' All this does it change the name of the mission
        ' That doesn't dispatch anything because it is a generic node with a TextString and KeyWordString,
        ' so it will be drawn automaticall
        myMiss.StringID = txt
    End Sub

    Protected Shared Function MakeAndOnAndUnnecessaryWarning() As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair(New Log(LogCategories.Error,
                                                  "Dropping an ""And"" node onto another ""And"" node is unnecessary.  " &
                                                  "Anything going onto the lower ""And"" node could equally go onto the " &
                                                  "upper one."))
    End Function

    ''' <summary>
    ''' Keeps the label in step with the mission's StringID when the mission is renamed
    ''' elsewhere.
    ''' </summary>
    Private Sub myMiss_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myMiss.ChangedStringID
        ' Mission has changed its name, so make sure we change our label as well
        Me.Label.Text = args.NewValue
    End Sub

    ''' <summary>
    ''' Creates a new instance of this object
    ''' </summary>
    ''' <param name="mission">The mission this node guards</param>
    ''' <param name="containingNode">Containing tree node</param>
    ''' <param name="onView">The GoView on which this object will live</param>
    ''' <param name="stats">The mission statistics</param>
    ''' <param name="useAndImage">True if we want to use the image where the Mission is on top of an And node;
    ''' or False if we want to just use a plain Mission image</param>
    Public Sub New(mission As Mission, containingNode As ITreeNode(Of Object), onView As GoView, Optional stats As MissionStatistics = Nothing,
                   Optional useAndImage As Boolean = True)
        ' myMiss is set before Initialize, because AddLabel reads it. Assigning the WithEvents
        ' field also hooks up ChangedStringID.
        MyBase.New(onView)

        ' Save the data
        myMiss = mission
        _containingNode = containingNode
        _useAndImage = useAndImage
        Statistics = stats

        ' Runs last, after myMiss, the containing node, the image choice and Statistics are
        ' all set.
        Initialize()
    End Sub
End Class
