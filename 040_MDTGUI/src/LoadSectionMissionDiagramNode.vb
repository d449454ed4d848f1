Imports System.Drawing
Imports Northwoods.Go

Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports DRANONO

''' <summary>
''' A terminal node for a load section under a mission function. Every drop onto it is rejected.
''' </summary>
Public Class LoadSectionMissionDiagramNode
    Inherits MissionDiagramNodeBase

    Private _lSect As ILoadSection
    ''' <summary>
    ''' Returned as TreeNode, so tree operations on this diagram node act on the containing node
    ''' and not on the load section.
    ''' </summary>
    Private _containingNode As ITreeNode(Of Object)

    ''' <summary>
    ''' The statistics that correspond to this Load Section in the Mission Statistics
    ''' </summary>
    Public Property Statistics As LoadSectionStatistics

    ''' <summary>
    ''' The Load Section
    ''' </summary>
    Public ReadOnly Property LoadSection As ILoadSection
        Get
            Return _lSect
        End Get
    End Property

    Public Overrides Function GetImageString() As String
        Return "Load"
    End Function

    ''' <summary>
    ''' Base tooltip text wins whenever it is not empty. Otherwise the path is built from IDs,
    ''' for example "G1/B4/L7".
    ''' </summary>
    Public Overrides Function GetTooltipText(dgPt As PointF, Optional inHtml As Boolean = True) As String
        ' Get tooltip text from the base class
        Dim ret As String = MyBase.GetTooltipText(dgPt, inHtml)

        ' If this was found, then return it
        If Not String.IsNullOrEmpty(ret) Then Return ret
        ' Very special case here -- when the node is being renamed, we don't want the tooltips on
        ' So LoadSection is nothing, so we want to avoid the entire function, otherwise we will get
        ' an unhandled exception
        If _lSect Is Nothing Then Return String.Empty

        ' Needs to be of the form:
        ' <MicrogridID>/<BusID>/<ServiceID>
        Return _lSect.Microgrid.StringID & "/" &
               _lSect.Bus.StringID & "/" &
               _lSect.StringId
    End Function

    ''' <summary>
    ''' This is the containing node, not _lSect.
    ''' </summary>
    Public Overrides ReadOnly Property TreeNode As ITreeNode(Of Object)
        Get
            Return _containingNode
        End Get
    End Property

    ''' <summary>
    ''' Every drop-rep overload, water loads included, returns the same None result with the
    ''' same message.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As AndNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As OrNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NotNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As MofNNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As MissionFunctionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterLoadNodeDropRep, evt As DragEventArgs, multiple As Boolean) As Pair(Of DragDropEffects, Log)
        ' Reject everything
        Return GetRejectAllMessage()
    End Function

    ''' <summary>
    ''' Indicators are placed one after another through ComputeNextIndicatorLocation, so the
    ''' order of the AddIndicator calls sets their layout.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators()
        ' For a Load Section, we want to show the LoadServiceIndicator and a VoltageIndicator
        MyBase.CreateResultIndicators()

        ' Check for statistics
        If Statistics Is Nothing Then
            ' Not handled
            If IsReadOnly Then
                ' Without statistics, an editable node gets no extra indicator. Only a
                ' read-only node shows the stat-less marker.
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If
        Else

            ' Handled
            AddIndicator(New LoadServiceIndicator(Statistics, ComputeNextIndicatorLocation()))

            ' Check for voltage results now
            If Statistics.HasVoltageResults Then
                ' The voltage indicator appears only when the statistics include voltage
                ' results. It is placed after the load service indicator.
                AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation()))
            End If
        End If

        ' No other indicators for right now
    End Sub

    ''' <summary>
    ''' AddLabel reads _lSect, so the constructor must assign it before calling Initialize.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        ' We want to have a label on a Load Section
        AddLabel(_lSect)
    End Sub

    ''' <summary>
    ''' A label edit writes straight to the load section's StringID, and no undo pack is used.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(txt As String)
        ' All this does it change the name of the Load Section
        ' That doesn't dispatch anything because it is a generic node with a TextString and KeyWordString,
        ' so it will be drawn automaticall
        _lSect.StringID = txt
    End Sub

    ''' <summary>
    ''' Returns the log which says everything is rejected
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function GetRejectAllMessage() As Pair(Of DragDropEffects, Log)
        ' A None effect paired with the message, so the cursor shows a rejected drop.
        Return UtilFuncs.MakeNonePair("Nothing can be dropped onto a load section node.  They are terminal nodes.")
    End Function

    ''' <summary>
    ''' Creates a new instance of this object
    ''' </summary>
    ''' <param name="lSect">The Load Section we're creating a node for</param>
    ''' <param name="containingNode">The Mission Node that this load section is a child of</param>
    ''' <param name="onView">The GoView on which this object will live</param>
    ''' <param name="stats">The load section statistics</param>
    Public Sub New(ByVal lSect As ILoadSection, ByVal containingNode As ITreeNode(Of Object), onView As GoView, Optional stats As LoadSectionStatistics = Nothing)
        MyBase.New(onView)

        ' Save the data
        _lSect = lSect
        ' Kept separately because TreeNode reports this node instead of the load section.
        _containingNode = containingNode
        ' This may be Nothing. CreateResultIndicators then shows the stat-less marker only
        ' when the node is read-only.
        Statistics = stats

        ' Runs last, so that _lSect and Statistics are set before the label and indicators are
        ' built.
        Initialize()
    End Sub
End Class
