' Shows a water junction as a terminal node on a mission diagram. The constructor stores the
' junction, its containing tree node and optional statistics, then calls Initialize, which adds a
' label bound to the junction. Editing that label writes the junction's StringID. Every drop of
' logical, mission function or load section representations is refused with one shared message.
' Adding or removing a load dataset on the junction redraws the views.
Imports System.Drawing.Drawing2D

Imports MDT.UtilFuncs

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.DragDrop
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Public Class WaterLoadMissionDiagramNode
  Inherits MissionDiagramNodeBase


  ''' <summary>
  ''' Declared WithEvents so the junction's dataset added and removed events reach the handler
  ''' below. It is set in the constructor before Initialize runs.
  ''' </summary>
  Private WithEvents myWJ As WaterJunction
  Private _containingNode As ITreeNode(Of Object)

  ''' <summary>
  ''' Nothing when the constructor is called without stats; this class only stores it.
  ''' </summary>
  Public Property Statistics As WaterJunctionStatistics


  Public ReadOnly Property WaterJunction As WaterJunction
    Get
      Return myWJ
    End Get
  End Property


#Region "Descendant Overridables"

  Public Overrides Function GetImageString() As String
    ' A junction without demand shows the plain junction image; any junction with demand shows the
    ' load image.
    If Not myWJ.HasDemand Then Return "Junction"

    Return "WaterLoad"
  End Function


  Public Overrides Function GetTooltipText(dgPt As PointF, Optional inHtml As Boolean = True) As String
    ' A non-empty base tooltip takes precedence. Otherwise the text is the network ID and the
    ' junction ID joined by a slash, so network N1 and junction J4 give N1/J4.
    Dim toolTipTxt As String = MyBase.GetTooltipText(dgPt, inHtml)
    If Not String.IsNullOrEmpty(toolTipTxt) Then Return toolTipTxt

    If myWJ Is Nothing Then Return String.Empty

    Return myWJ.WaterNetwork.StringID + "/" + myWJ.StringID

  End Function

  Public Overrides ReadOnly Property TreeNode As ITreeNode(Of Object)
    Get
      Return _containingNode
    End Get
  End Property

  ''' <summary>
  ''' This is the place to test to see if the node represents something that is ok to execute (run) in the mission.
  ''' </summary>
  Public Overrides Function TestUsability() As Log
    ' Usability is exactly the log returned by the junction's demand check, called with Nothing as
    ' its argument.
    Return myWJ.CheckHasDemandsForMission(Nothing)
  End Function

#End Region

#Region "Descendant Overridables -- Drop Related"

  Public Overrides Function IsDropEffectAllowed(droppable As AndNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As OrNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As NotNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As MofNNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As MissionFunctionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMessage()
  End Function

#End Region

  Protected Overrides Sub Initialize()
    MyBase.Initialize()
    ' The label is bound to the junction, so myWJ must already be assigned when this runs, as the
    ' constructor ensures.
    AddLabel(myWJ)
  End Sub

  '''<summary>Handle changes to the label text.</summary>
  ''' <remarks>Note that if this is overridden, then the consumer _must_ also override 
  ''' <see cref="MissionDiagramNode.GetLabelText" />.  If both of these are not overridden
  ''' then the <paramref name="txt" /> value may not take effect.</remarks>
  Protected Overrides Sub OnLabelChanged(txt As String)
    ' The edited text replaces the junction's ID, which also changes the second half of the
    ' fallback tooltip.
    myWJ.StringID = txt

  End Sub


#Region "Private Stuff"

  ''' <summary>
  ''' Every drop overload returns this pair, built by MakeNonePair from the rejection text, so no
  ''' dragged representation is accepted here.
  ''' </summary>
  Private Shared Function GetRejectAllMessage() As Pair(Of DragDropEffects, Log)
    Return MakeNonePair("Nothing can be dropped onto a water junction node.  They are terminal nodes.")
  End Function

  Private Sub myWJ_AddedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
Handles myWJ.AddedLoadDataSet, myWJ.RemovedLoadDataSet
    ' Added and removed datasets share this handler, so the node redraws after either change.
    MyBase.InvalidateViews()
  End Sub

#End Region

  Public Sub New(junction As WaterJunction, containingNode As ITreeNode(Of Object), onView As Northwoods.Go.GoView, Optional stats As WaterJunctionStatistics = Nothing)
    MyBase.New(onView)
    myWJ = junction
    _containingNode = containingNode
    Me.Statistics = stats
    ' Initialize runs last because it reads myWJ, which is assigned just above.
    Initialize()
  End Sub

End Class
