' Shows the open end of an unconnected line by wrapping a Microgrid.BlankNode, and keeps the
' node's position and fill in step with the blank node and its complex option through WithEvents
' handlers. It shows no label or properties and offers no delete or disconnect entries. A dropped
' bus, node, switch or transformer is built by DoMGDropReplacement from a factory and the
' microgrid collection it belongs in. The constructor stores the blank node and tooltip, runs
' Initialize, and then reads the complex option for the starting fill.
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' Represents the electrical portion of a <see cref="Microgrid.BlankNode"/> on a diagram: the open
''' end of a line that has not been connected yet. Dropping a bus, node, switch or transformer on
''' it puts that item in its place, on the end of the line.
''' </summary>
Public Class NullDiagramNode : Inherits MDTElectricNode

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so that myBlnkNode_ChangedLocation runs. It is set by the constructor
    ''' and cleared in Dispose, which detaches that handler.
    ''' </summary>
    Private WithEvents myBlnkNode As Microgrid.BlankNode
    ''' <summary>
    ''' Nothing when the blank node belongs to no complex option; the fill is then Color.Empty and
    ''' no colour events arrive.
    ''' </summary>
    Private WithEvents myCompOpt As IComplexOption
    Private ReadOnly _toolTipTxt As String

    Public Overrides Function GetImageString() As String
        ' The EmptyNode resource name is returned only while the user setting is on.
        If Not My.Settings.UseNullDiagramNodeImage Then Return String.Empty
        Return NameOf(My.Resources.EmptyNode)
    End Function

    Public Overrides ReadOnly Property IsBlank As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property BlankNode As Microgrid.BlankNode
        Get
            Return myBlnkNode
        End Get
    End Property

#End Region

#Region "Base Class Overrides"

    Public Overrides Function GetLabelText() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' An explicit tooltip given to the constructor wins over the blank node's notes.
    ''' </summary>
    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                             Optional unitSys As Common.Units.Managed.System = Nothing,
                                             Optional inHtml As Boolean = True) As String
        If Not String.IsNullOrEmpty(_toolTipTxt) Then Return _toolTipTxt
        Return myBlnkNode.Notes
    End Function

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        ' Every slot is an empty string or Nothing, because a blank node has no properties of its
        ' own to list.
        Return New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
    End Function

    Public Overrides Sub OnMoveComplete(Optional undos As IUndoPack = Nothing)
        ' With no pack from the caller, one is made whose message takes the blank node's location
        ' as the old point and this node's Location as the new one.
        If undos Is Nothing Then
            undos = New UndoPack("Move empty node on the diagram from """ & myBlnkNode.Location.ToString() & """ to """ & Location.ToString() & """.")
        End If
        MyBase.OnMoveComplete(undos)
    End Sub

    ''' <summary>
    ''' A blank node is removed with its line, not on its own.
    ''' </summary>
    Public Overrides Function LoadDeleteItemContextMenuEntries(into As GoContextMenu) As Integer
        Return 0
    End Function

    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Left empty, in line with the two menu loaders above that offer no entries.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
    End Sub

    ''' <summary>
    ''' A blank node at the end of a line of a complex design option stands for a gap in that
    ''' option and takes no drops.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' One link that belongs to a complex option is enough to refuse the drop; otherwise
            ' the base class decides.
            For Each lnk As IGoLink In Me.Links
                Dim mgLnk As MDTGoLink = TryCast(lnk, MDTGoLink)
                If mgLnk IsNot Nothing AndAlso mgLnk.EntityIsInComplexOption Then
                    Return UtilFuncs.MakeNonePair("This null node cannot be dropped on because it represents a gap in a complex design option.")
                End If
            Next
            Return MyBase.IsDropEnabled
        End Get
    End Property

#End Region

#Region "Drops"

    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' The droppable and the event are not consulted. Switch and transformer drops have no
        ' override here, so the base class rules on them.
        Return DropEnabledOnlyTest()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DropEnabledOnlyTest()
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' The factory is given the microgrid to build the bus, and the collection is where it
        ' belongs. Item1 is the new entity and Item2 its undo pack. No line is created, so the
        ' line slot is Nothing.
        With DoMGDropReplacement(Of Bus)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Busses)
            Return (.Item1, Nothing, .Item2)
        End With
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        With DoMGDropReplacement(Of Node)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Nodes)
            Return (.Item1, Nothing, .Item2)
        End With
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        With DoMGDropReplacement(Of Switch)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Switches)
            Return (.Item1, Nothing, .Item2)
        End With
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        With DoMGDropReplacement(Of Transformer)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Transformers)
            Return (.Item1, Nothing, .Item2)
        End With
    End Function

#End Region

#Region "Event Handlers"

    Private Sub myBlnkNode_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myBlnkNode.ChangedLocation
        ' Only a point that differs is copied, so a repeated event with the same point changes
        ' nothing.
        If args.NewValue = Location Then Return
        Location = args.NewValue
    End Sub

    ''' <summary>The fill follows the colour of the complex option the blank node belongs to.</summary>
    Private Sub myCompOpt_ChangedColor(sender As IComplexOption, args As ModifiedValueWithUndoEventArgs(Of Color)) Handles myCompOpt.ChangedColor
        BackColor = args.NewValue
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The WithEvents fields are cleared after base disposal, which detaches both handlers so
        ' events from the blank node or option stop reaching this node.
        MyBase.Dispose(disposing)
        myBlnkNode = Nothing
        myCompOpt = Nothing
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(forMG As Microgrid, onView As MDTGoView, Optional toolTip As String = "", Optional [readOnly] As Boolean = False)
        ' A fresh blank node is made in forMG and passed to the other constructor.
        Me.New(New Microgrid.BlankNode(forMG), onView, toolTip, [readOnly])
    End Sub

    Public Sub New(blnkNode As Microgrid.BlankNode, onView As MDTGoView, Optional toolTip As String = "", Optional [readOnly] As Boolean = False)
        MyBase.New(blnkNode, onView, [readOnly])
        myBlnkNode = blnkNode
        _toolTipTxt = toolTip
        Initialize()
        ' Editing is turned off because GetLabelText always gives an empty label.
        Label.Editable = False
        myCompOpt = blnkNode.ComplexOption
        BackColor = If(myCompOpt Is Nothing, Color.Empty, myCompOpt.Color)
    End Sub

#End Region

End Class
