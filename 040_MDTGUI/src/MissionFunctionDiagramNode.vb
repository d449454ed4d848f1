' Shows one MissionFunction on the diagram and decides what may be dropped onto it. The
' constructor stores the function, its containing tree node and optional statistics before calling
' Initialize, because the inherited Initialize reads the image choice and the statistics through
' overrides. Operator nodes and load sections that pass the checks become children of the
' function's top node, using undo-aware calls when an undo pack is given. The label and the
' function's StringID stay in step both ways: label edits set the StringID, and StringID change
' events rewrite the label text.
Imports Common.Collections
Imports Common.Entities
Imports Common.Logging
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' Mission Function node to display in the diagram
''' </summary>
''' 
Public Class MissionFunctionDiagramNode
  Inherits MissionDiagramNodeBase

  ''' <summary>
  ''' WithEvents, so the ChangedStringID handler below receives this function's renames.
  ''' </summary>
  Private WithEvents myMissFunc As MissionFunction
  ''' <summary>
  ''' Tree node holding this function, returned as TreeNode so the base DeleteEntity removes it from
  ''' its parent.
  ''' </summary>
  Private ReadOnly _containingNode As ITreeNode(Of Object)

  ''' <summary>
  ''' Chooses the gate-style image; GetImageString reads it inside Initialize, so it is assigned
  ''' before Initialize runs.
  ''' </summary>
  Private _useAndImage As Boolean
  Public Overrides Function GetImageString() As String
    Return If(_useAndImage, "MissionFunctionAndGate", "MissionFunction")
  End Function

  Public Sub New(ByVal mFunc As MissionFunction, ByVal containingNode As ITreeNode(Of Object), ByVal onView As GoView,
                 Optional ByVal stats As MissionFunctionStatistics = Nothing, Optional ByVal useAndImage As Boolean = True)
    MyBase.New(onView)
    myMissFunc = mFunc
    _containingNode = containingNode
    _useAndImage = useAndImage
    Statistics = stats
    Initialize()
  End Sub

  Public Overrides ReadOnly Property TreeNode As ITreeNode(Of Object)
    Get
      Return _containingNode
    End Get
  End Property

  ''' <summary>
  ''' Allowed, but with a Warning log whose message treats this node as an And, so an And dropped
  ''' here adds nothing.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As AndNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return MakeAndOnAndUnnecessaryWarning()
  End Function

  Public Overrides Function IsDropEffectAllowed(ByVal droppable As OrNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
  End Function

  Public Overrides Function IsDropEffectAllowed(ByVal droppable As NotNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
  End Function

  Public Overrides Function IsDropEffectAllowed(ByVal droppable As MofNNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
  End Function

  ''' <summary>
  ''' Mission functions never nest; the refusal carries a message for the user.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As MissionFunctionNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return UtilFuncs.MakeNonePair(
      "A mission function cannot be dropped onto another mission function.")
  End Function

  ''' <summary>
  ''' Looks the load section up by ID in the site's load sections and refuses it when it is already
  ''' held under the function's top node.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionNodeDropRep, ByVal evt As DragEventArgs,
                                                ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Dim loadSect As ILoadSection = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)
    Return CheckForDuplicates(myMissFunc.TopNode, loadSect)
  End Function

  ''' <summary>
  ''' Each operator drop adds a new operator node under the function's top node and returns that
  ''' node.
  ''' </summary>
  Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As AndNodeDropRep,
                                        ByVal evt As DragEventArgs,
                                        Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As ITreeNode(Of Object)
    Return AddNewChildNode(myMissFunc.TopNode, New DRANONO.AndNode(), undos)
  End Function

  Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As OrNodeDropRep,
                                        ByVal evt As DragEventArgs,
                                        Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As ITreeNode(Of Object)
    Return AddNewChildNode(myMissFunc.TopNode, New DRANONO.OrNode(), undos)
  End Function

  Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As NotNodeDropRep,
                                        ByVal evt As DragEventArgs,
                                        Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As ITreeNode(Of Object)
    Return AddNewChildNode(myMissFunc.TopNode, New DRANONO.NotNode(), undos)
  End Function

  Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As MofNNodeDropRep,
                                        ByVal evt As DragEventArgs,
                                        Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As ITreeNode(Of Object)
    Return AddNewChildNode(myMissFunc.TopNode, New DRANONO.MofNNode(), undos)
  End Function

  ''' <summary>
  ''' Adds the load section found by ID under the top node, through the undo-aware AddChild when
  ''' undos is given, and returns the tree node AddChild produces.
  ''' </summary>
  Public Overrides Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As LoadSectionNodeDropRep,
                                        ByVal evt As DragEventArgs,
                                        Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As ITreeNode(Of Object)
    Dim loadSect As ILoadSection = Driver.INSTANCE.Site.LoadSections(True)(droppable.LoadSectionID)
    If undos Is Nothing Then
      Return myMissFunc.TopNode.AddChild(loadSect)
    Else
      Return myMissFunc.TopNode.AddChild(loadSect, undos)
    End If
  End Function

  ''' <summary>
  ''' With statistics, adds a service indicator built from them. Without statistics, a stateless
  ''' indicator is added only in read-only mode, so an editable node with no statistics shows none.
  ''' The first indicator lands at the icon's top-right.
  ''' </summary>
  Public Overrides Sub CreateResultIndicators()
    MyBase.CreateResultIndicators()

    If Statistics Is Nothing Then
      If IsReadOnly Then
        AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
      End If
    Else
      AddIndicator(New MissionServiceIndicator(Statistics, ComputeNextIndicatorLocation))
    End If
  End Sub

  Private _Statistics As MissionFunctionStatistics
  Public Property Statistics As MissionFunctionStatistics
    Get
      Return _Statistics
    End Get
    Set(ByVal value As MissionFunctionStatistics)
      _Statistics = value
    End Set
  End Property

  Public ReadOnly Property MissionFunction() As MissionFunction
    Get
      Return myMissFunc
    End Get
  End Property

  ''' <summary>
  ''' Replaces the base label with one bound to the mission function after the base setup has run.
  ''' </summary>
  Protected Overrides Sub Initialize()
    MyBase.Initialize()

    AddLabel(myMissFunc)
  End Sub

  ''' <summary>
  ''' Label edits rename the function.
  ''' </summary>
  Protected Overrides Sub OnLabelChanged(ByVal txt As String)
    myMissFunc.StringID = txt
  End Sub

  ''' <summary>
  ''' Allows the drop but attaches a Warning-level log explaining that the extra And is redundant.
  ''' </summary>
  Protected Shared Function MakeAndOnAndUnnecessaryWarning() As Pair(Of DragDropEffects, Log)
    Dim value As String = "Dropping an ""And"" node onto another ""And"" node is unnecessary." &
                          "  Anything going onto the lower ""And"" node could equally go onto the upper one."
    Return UtilFuncs.MakeAllowAllPair(New Log(LogCategories.Warning, value))
  End Function

  ''' <summary>
  ''' Mirrors renames made elsewhere into the label text.
  ''' </summary>
  Private Sub myMissFuncs_ChangedStringID(sender As Common.Identified.IStringIdentified,
                                          args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) _
    Handles myMissFunc.ChangedStringID
    Label.Text = args.NewValue
  End Sub

End Class
