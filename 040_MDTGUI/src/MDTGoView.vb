' Hosts an interactive diagram view: it turns mouse and keyboard gestures into custom tools
' (multi-node rotation, constrained dragging, panning, drawing node-group boxes) and finishes each
' gesture with undo packs and entity updates. Its largest job is converting the current selection
' into a new complex design option. Before anything moves, it snapshots bus, node, tank and line
' relationships. It then moves entities out of the base microgrid and re-applies the recorded tank
' and line links, all inside one sequential undo pack. Selection, focus and zoom events only set a
' dirty flag, and the application's Idle event later uses that flag to resize group-box handles
' once. During an external drag, the view tracks one highlighted object under the pointer and
' unhighlights it when the pointer leaves.
Option Strict On
Option Explicit On

Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Reflection
Imports Common.Reflection.UtilFuncs
Imports Common.Tuples
Imports Common.Tuples.UtilFuncs
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports MDT
Imports MDT.UtilFuncs
Imports System.ComponentModel.DataAnnotations
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Northwoods.Go
Imports Northwoods.Go.Layout

''' <summary>
''' Extends the base GoView with this application's tools, selection rules and entity bookkeeping.
''' It creates its own tool instances from mouse events instead of relying on the default tool set.
''' </summary>
Public Class MDTGoView
    Inherits GoView

#Region "Interface"

    'Leave public
    Public Enum LayoutStyle
        ''' <summary>
        ''' The Display names are read back by GetEnumDisplayValue in LayoutItems to build the undo
        ''' description, so renaming them changes the text the user sees in undo history.
        ''' </summary>
        <Display(Name:="Tree Layout")> Tree
        <Display(Name:="Layered Digraph Layout")> Layered
        <Display(Name:="Force Directed Layout")> ForceDirected
    End Enum

    ''' <summary>
    ''' Finds the enclosing diagram control and switches it to its properties tab. It does nothing
    ''' when the view is not hosted inside one.
    ''' </summary>
    Public Sub DisplayProperties(ByVal forBox As GoObject)
        Dim theDiag As ucDiagram = FindUCDiagram()
        If theDiag IsNot Nothing Then
            theDiag.DisplayPropertiesTab()
        End If
    End Sub

    ''' <summary>
    ''' A Nothing log clears the tooltip by passing an empty string. Any other log is rendered as an
    ''' HTML table through the shared logging helper before it is handed to the diagram.
    ''' </summary>
    Public Sub SetToolTip(ByVal toLog As Log)
        Dim theDiag As ucDiagram = FindUCDiagram()
        If theDiag IsNot Nothing Then
            theDiag.SetToolTip(If(toLog Is Nothing, String.Empty, Common.Logging.UtilFuncs.HTMLTabularLogData(toLog, False, False, 8, True)))
        End If
    End Sub

    ''' <summary>
    ''' Starts the search at the parent, so the result is the nearest ancestor diagram control, or
    ''' Nothing when none exists.
    ''' </summary>
    Public Function FindUCDiagram() As ucDiagram
        Return FindUCDiagram(Me.Parent)
    End Function

    ''' <summary>
    ''' Walks up the Parent chain one control at a time. It returns the first control that is a
    ''' ucDiagram, and returns Nothing when the chain runs out. A control that is itself a ucDiagram
    ''' is returned at once.
    ''' </summary>
    Public Function FindUCDiagram(ByVal over As Control) As ucDiagram
        If over Is Nothing Then
            Return Nothing
        Else
            Dim theDiag As ucDiagram = TryCast(over, ucDiagram)
            If theDiag IsNot Nothing Then
                Return theDiag
            Else
                Return FindUCDiagram(over.Parent)
            End If
        End If
    End Function

    ''' <summary>
    ''' The null-conditional makes this return Nothing instead of throwing when the view is not
    ''' inside a diagram control.
    ''' </summary>
    Public Function FindMicrogrid() As Microgrid
        Return FindUCDiagram()?.Microgrid
    End Function

    ''' <summary>
    ''' When group boxes are allowed, it asks the base picker for one object directly. Otherwise it
    ''' takes the first object left after group boxes are filtered out, so a box lying over a node
    ''' never hides the node.
    ''' </summary>
    Public Function GetObjectAtPoint(ByVal docPt As PointF,
                                     Optional ByVal docObjects As Boolean = True,
                                     Optional ByVal viewObjects As Boolean = True,
                                     Optional ByVal selectableOnly As Boolean = True,
                                     Optional ByVal groupBoxes As Boolean = False) As GoObject
        If groupBoxes Then
            Return PickObject(docObjects, viewObjects, docPt, selectableOnly)
        Else
            Return GetObjectsAtPoint(docPt, docObjects, viewObjects, selectableOnly, groupBoxes).FirstOrDefault()
        End If
    End Function

    Public Function GetObjectsAtPoint(ByVal docPt As PointF,
                                      Optional ByVal docObjects As Boolean = True,
                                      Optional ByVal viewObjects As Boolean = True,
                                      Optional ByVal selectableOnly As Boolean = True,
                                      Optional ByVal groupBoxes As Boolean = False) As IGoCollection
        ' Asks for at most 10 objects at the point. Callers treat the first remaining item as the
        ' topmost hit.
        Dim toRet As IGoCollection = PickObjects(docObjects, viewObjects, docPt, selectableOnly, Nothing, 10)
        If Not groupBoxes Then
            'Remove any group boxes
            Dim sos As New List(Of GoObject)(toRet.Count)
            For Each go As GoObject In toRet
                Dim gb As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                If gb IsNot Nothing Then
                    sos.Add(gb)
                End If
            Next
            For Each go As GoObject In sos
                toRet.Remove(go)
            Next
        End If
        Return toRet
    End Function

    Public Sub AlignSelectedTops()
        AlignAllTops(Me.Selection, Nothing)
    End Sub

    Public Sub AlignSelectedLefts()
        AlignAllLefts(Me.Selection, Nothing)
    End Sub

    Public Sub MatchSelectedSizes()
        MatchAllSizes(Me.Selection, Nothing)
    End Sub

    ''' <summary>
    ''' Takes the microgrid from the first selected item that can supply one. If nothing in the
    ''' selection belongs to a microgrid, no option is created and no message is shown.
    ''' </summary>
    Public Sub MakeComplexOptionFromSelection()
        Dim theMG As Microgrid = FindMicrogridFromSels()
        If theMG IsNot Nothing Then
            MakeComplexOptionFromSelection(theMG)
        End If
    End Sub

    Public Sub ScrollSelectionIntoView()
        FindUCDiagram.ScrollSelectionIntoView()
    End Sub

    ''' <summary>
    ''' Turns the current selection into a new <see cref="MicrogridDesignOption"/> and then clears the selection.
    ''' </summary>
    ''' <param name="mg">REQUIRED: The <see cref="Microgrid"/> to which the new option will belong.</param>
    Public Sub MakeComplexOptionFromSelection(ByVal mg As Microgrid)
        Dim validSels As GoSelection = Me.Selection
        ' Items already inside a complex option block the operation entirely. The message appears
        ' only when the manager is set to show, but the method returns either way.
        If SelectionContainsComplexElements Then
            If MMComplexInComplex.WillShow Then
                MMComplexInComplex.Show(MakeErrorLog("Some items in the current selection are already part of a complex option.  A new complex option cannot be created from them."))
            End If
            Return
        ElseIf SelectionContainsNullElements AndAlso MMNullsInComplex.WillShow Then
            MMNullsInComplex.Show(New Log(LogCategories.Error, "Some items in the current selection have no allowable specifications assigned.  This will cause those assets to disappear from the graph.  To make them appear again will require manually editing the resulting complex option.  Better would be to assign the specifications prior to making the complex option.  Do you want to continue?"))
            If MMNullsInComplex.LastResponse = GraphicalMessageManager.OperationResult.No Then
                Return
            End If
        End If
        'Create the complex option
        Dim newOptName As String = GenerateTempName(Of MicrogridDesignOption)("Microgrid Design Option", 1, mg.DesignOptions, False, False)
        Dim newOpt As New MicrogridDesignOption(mg, newOptName)
        ' Every later step adds its own sub-pack to this sequential pack, so a single undo
        ' reverses the whole conversion in order.
        Dim compUP As New MicrogridDesignOption.ComplexOptionUndoPack(mg, "Create complex design option """ & newOptName & """ from diagram selections.", ICompoundUndoable.BehaviorType.Sequential)
        Dim myUCDiag As ucDiagram = FindUCDiagram()
        If myUCDiag IsNot Nothing Then
            newOpt.Color = myUCDiag.GetNextComplexOptionColor()
        End If
        ' The option is registered with the microgrid before any entities are moved into it, and
        ' that registration is the first entry in the undo pack.
        mg.DesignOptions.Add(newOpt, compUP)
        ' All of these snapshots are taken before any transfer. The transfers remove tanks from
        ' generators and rewire line ends, so reading these relationships afterwards would give
        ' the wrong values.
        Dim busInfo As List(Of Pair(Of Bus, Boolean)) = FindRelevantBusInfo(validSels, mg)
        Dim nodeInfo As List(Of Pair(Of Node, Boolean)) = FindRelevantNodeInfo(validSels, mg)
        Dim pTMap As Dictionary(Of PropaneTank, List(Of PropaneGenerator)) = MakePropaneGenTankMap(mg)
        Dim dTMap As Dictionary(Of DieselTank, List(Of DieselGenerator)) = MakeDieselGenTankMap(mg)
        Dim lineMap As List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode)) = MakeLineMap(mg)
        Dim ptEff As IReadOnlyList(Of PropaneTank) = FindEffectedPropaneTanks(validSels)
        Dim dtEff As IReadOnlyList(Of DieselTank) = FindEffectedDieselTanks(validSels)
        ' Line names are frozen while entities move between containers, and the Finally block
        ' restores the earlier setting even if a transfer throws.
        Dim oldFreeze As Boolean = mg.FreezeLineNames
        mg.FreezeLineNames = True
        Try
            ' Standalone entities move first, then busses (which also moves the selected equipment
            ' on them), then free nodes, then lines. The snapshot relationships are re-applied
            ' only after everything has moved.
            LoadItemsIntoOption(Of Switch)(mg.Switches, newOpt.Switches, validSels, compUP)
            LoadItemsIntoOption(Of Transformer)(mg.Transformers, newOpt.Transformers, validSels, compUP)
            LoadItemsIntoOption(Of DieselTank)(mg.DieselTanks, newOpt.DieselTanks, validSels, compUP)
            LoadItemsIntoOption(Of PropaneTank)(mg.PropaneTanks, newOpt.PropaneTanks, validSels, compUP)

            TransferAllBusses(busInfo, newOpt, validSels, compUP)
            TransferAllNodes(nodeInfo, newOpt, compUP)
            TransferAllLines(newOpt, validSels, compUP)

            ' Selected tanks are re-attached to the generators recorded before the move, and every
            ' recorded line gets its original endpoints back.
            ReApplyPropaneTanks(ptEff, pTMap, compUP)
            ReApplyDieselTanks(dtEff, dTMap, compUP)
            ReApplyLineNodes(lineMap, compUP)
        Finally
            mg.FreezeLineNames = oldFreeze
        End Try
    End Sub

    ''' <summary>
    ''' Returns <c>True</c> if the selected items on the <see cref="MDTGoView"/> include at least one item that is already in a <see cref="ComplexOptionBase"/>, otherwise returns <c>False</c>.
    ''' </summary>
    Public ReadOnly Property SelectionContainsComplexElements As Boolean
        Get
            ' Stops at the first selected node or link whose entity is already in a complex
            ' option. Selected objects of other kinds, such as labels or group boxes, are ignored.
            For Each go As GoObject In Me.Selection
                Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
                If bng IsNot Nothing AndAlso bng.EntityIsInComplexOption Then
                    Return True
                End If
                Dim lg As MDTGoLink = TryCast(go, MDTGoLink)
                If lg IsNot Nothing AndAlso lg.EntityIsInComplexOption Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns <c>True</c> if the selected items on the <see cref="MDTGoView"/> include at least one item that has no specifications, otherwise returns <c>False</c>.
    ''' </summary>
    Public ReadOnly Property SelectionContainsNullElements As Boolean
        Get
            ' Only entities that implement ISpecifiedBase are checked. A Nothing or empty
            ' BaseSpecifications collection counts as unspecified, and the first one found ends
            ' the scan.
            For Each go As GoObject In Me.Selection
                Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
                If bng IsNot Nothing Then
                    Dim ei As ISpecifiedBase = TryCast(bng.GetEntity, ISpecifiedBase)
                    If ei IsNot Nothing AndAlso Common.Collections.UtilFuncs.IsNullOrEmpty(ei.BaseSpecifications) Then
                        Return True
                    End If
                End If
                Dim lg As MDTGoLink = TryCast(go, MDTGoLink)
                If lg IsNot Nothing Then
                    Dim lei As ISpecifiedBase = TryCast(lg.GetEntity, ISpecifiedBase)
                    If lei IsNot Nothing AndAlso Common.Collections.UtilFuncs.IsNullOrEmpty(lei.BaseSpecifications) Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Get
    End Property

    Public Sub LayoutSelectionTree(Optional ByVal doLocRefresh As Boolean = True)
        LayoutSelection(LayoutStyle.Tree, doLocRefresh)
    End Sub

    Public Sub LayoutSelectionForceDirected(Optional ByVal doLocRefresh As Boolean = True)
        LayoutSelection(LayoutStyle.ForceDirected, doLocRefresh)
    End Sub

    Public Sub LayoutSelectionLayeredDigraph(Optional ByVal doLocRefresh As Boolean = True)
        LayoutSelection(LayoutStyle.Layered, doLocRefresh)
    End Sub

    Public Sub LayoutSelection(ByVal style As LayoutStyle,
                               Optional ByVal doLocRefresh As Boolean = True)
        LayoutItems(Me.Selection, style, doLocRefresh)
    End Sub

    Public Sub LayoutDocument(ByVal style As LayoutStyle,
                              Optional ByVal doLocRefresh As Boolean = True)
        LayoutItems(Me.Document, style, doLocRefresh)
    End Sub

    ''' <summary>
    ''' A Nothing or empty collection is a no-op. The layout runs inside one view transaction named
    ''' "layout". When doLocRefresh is set, each laid-out MDTGoNode then copies its new position
    ''' back to its entity under one pack named from the style, for example "Reposition nodes on
    ''' diagram - Tree Layout".
    ''' </summary>
    Public Sub LayoutItems(ByVal items As IGoCollection, ByVal style As LayoutStyle, Optional ByVal doLocRefresh As Boolean = True)
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(items) Then
            Dim lo As GoLayout = MakeLayout(items, style)
            StartTransaction()
            lo.PerformLayout()
            FinishTransaction("layout")
            If doLocRefresh Then
                Dim togo As New UndoPack("Reposition nodes on diagram - " & GetEnumDisplayValue(style, "Name"))
                For Each go As GoObject In items
                    Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
                    If bng IsNot Nothing Then
                        bng.RefreshEntityLocation(togo)
                    End If
                Next
            End If
        End If
    End Sub

#End Region

#Region "Constants and Fields"

    ''' <summary>
    ''' One prototype provider is shared by all of the message managers below.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()

    ''' <summary>
    ''' The managers are Shared, so every view uses the same instance and its WillShow and
    ''' LastResponse state. All three use the same caption and header text and differ only in dialog
    ''' size.
    ''' </summary>
    Protected Shared ReadOnly MMComplexInComplex As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(450, 100), Nothing, "The following messages were reported while attempting to create a complex option:", "", -1, True, False, "Complex Options")
    Protected Shared ReadOnly MMNullsInComplex As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 150), Nothing, "The following messages were reported while attempting to create a complex option:", "", -1, True, False, "Complex Options")
    Protected Shared ReadOnly MMMixedComplexOption As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(450, 100), Nothing, "The following messages were reported while attempting to create a complex option:", "", -1, True, False, "Complex Options")
    ''' <summary>
    ''' A Shared, writable color that DoExternalDrag applies to any highlightable object under the
    ''' pointer. Changing it affects every view.
    ''' </summary>
    Public Shared DEFAULT_DRAG_HIGHLIGHT_COLOR As Color = Color.LightBlue

    ''' <summary>
    ''' Holds the object currently under an external drag. DoExternalDrag sets it and UnlightDragLit
    ''' clears it.
    ''' </summary>
    Private _dragLit As GoObject

    ''' <summary>
    ''' When True, OnMouseDown will not start rotation or group-box drawing, and OnMouseMove cancels
    ''' any dragging or linking tool.
    ''' </summary>
    Public Property IsReadOnly As Boolean
    Public Property RelinkingInfo As MDTGoLink.RelinkInfo

    ''' <summary>
    ''' A dirty flag set by selection changes, focus changes and DocScale changes. The Idle handler
    ''' clears it after it resizes group-box handles, which batches many events into one resize.
    ''' </summary>
    Private Property NeedsGBHandleResize As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' These three checks test the runtime type of the current tool, so a subclass of the named
    ''' tool also counts.
    ''' </summary>
    Public ReadOnly Property IsLinkingNew As Boolean
        Get
            Return TypeOf (Me.Tool) Is GoToolLinkingNew
        End Get
    End Property

    Public ReadOnly Property IsLinking As Boolean
        Get
            Return TypeOf (Me.Tool) Is GoToolLinking
        End Get
    End Property

    Public ReadOnly Property IsRelinking As Boolean
        Get
            Return TypeOf (Me.Tool) Is GoToolRelinking
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Overrides <see cref="GoView.OnMouseDown"/> to allow rotation to be initiated with shift+ctrl+click and panning to be initiated with a ctrl+click.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal evt As MouseEventArgs)
        ' The base handler runs first and picks its own tool. The modifier checks below can then
        ' replace that tool.
        MyBase.OnMouseDown(evt)
        If evt.Button = MouseButtons.Left Then
            Dim shift As Boolean = ModifierKeys.HasFlag(Keys.Shift)
            Dim control As Boolean = ModifierKeys.HasFlag(Keys.Control)
            Dim alt As Boolean = ModifierKeys.HasFlag(Keys.Alt)
            ' Ctrl+Shift without Alt means rotate. Ctrl alone (exact equality) means pan, and Alt
            ' alone means draw a group box. With Ctrl+Shift and only one item selected, isRotate
            ' is still true, so neither panning nor any other branch runs.
            Dim isRotate As Boolean = shift AndAlso control AndAlso Not alt
            Dim isPan As Boolean = ModifierKeys = Keys.Control
            Dim isAltPan As Boolean = ModifierKeys = Keys.Alt
            Dim isScaling As Boolean = TypeOf (Me.Tool) Is GoToolResizing

            If isRotate Then
                If Not IsReadOnly AndAlso Me.Selection.Count > 1 Then
                    ' The rotator works in view (pixel) coordinates, so its origin is the view
                    ' point of this click.
                    Me.Tool = New MDTToolRotator(Me) With {.Origin = CType(Me.LastInput.ViewPoint, PointF)}
                End If
            ElseIf isPan Then
                Me.Tool = New GoToolPanning(Me) With {.AutoPan = False, .Origin = Me.LastInput.ViewPoint}
            ElseIf isAltPan Then
                If Not IsReadOnly Then
                    ' The group box is drawn in document coordinates, starting at the document
                    ' point of this click.
                    Me.Tool = New MDTToolGroupBlockCreator(Me) With {.InitialPoint = Me.LastInput.DocPoint}
                End If
            ElseIf isScaling Then
                ' Runs only when the base handler has already chosen a resizing tool, which is the
                ' cast PrepareForScaleSizing depends on.
                PrepareForScaleSizing()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overrides <see cref="GoView.OnMouseMove"/> to replace the default <see cref="GoToolDragging"/> with a <see cref="MDTToolDragging"/> in active views and
    ''' purge cached paths from the reference <see cref="Microgrid"/> if the <see cref="GoView"/> belongs to an active <see cref="ucDiagram"/>.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal evt As MouseEventArgs)
        ' The tool swap happens before the base handler, so this same move is already handled by
        ' the replacement tool.
        Dim isLink As Boolean = TypeOf Me.Tool Is GoToolLinking
        Dim isDrag As Boolean = TypeOf Me.Tool Is GoToolDragging
        ' In a read-only view, dragging and linking are cancelled on the first move by clearing
        ' the tool.
        If IsReadOnly Then
            If isLink OrElse isDrag Then
                Me.Tool = Nothing
            End If
        ElseIf isDrag Then
            ' MDTToolDragging derives from GoTool rather than GoToolDragging, so the swap happens
            ' once per drag. Its origin is the document point at this first move.
            Me.Tool = New MDTToolDragging(Me) With {.Origin = Me.LastInput.DocPoint}
        ElseIf isLink Then
            ' While a link is being drawn, the microgrid's path cache and the tool's valid-port
            ' cache are cleared on every move. This makes port validity be worked out again from
            ' the current model.
            FindMicrogrid.ResetDefaultPathCache(True)
            CType(Me.Tool, GoToolLinking).ValidPortsCache.Clear()
        End If
        MyBase.OnMouseMove(evt)
    End Sub

    Protected Overrides Sub OnObjectGotSelection(evt As GoSelectionEventArgs)
        MyBase.OnObjectGotSelection(evt)
        ' Selecting an item can change which group boxes show handles, so a resize is queued for
        ' the next idle pass.
        Me.NeedsGBHandleResize = True
    End Sub

    Protected Overrides Sub OnObjectLostSelection(evt As GoSelectionEventArgs)
        MyBase.OnObjectLostSelection(evt)
        Me.NeedsGBHandleResize = True
    End Sub

    ''' <summary>
    ''' Overrides <see cref="GoView.OnMouseUp"/> to enable right clicks to pass through to items and committing changes in
    ''' the <paramref name="evt"/> if the current tool is a relevant rotation, movement, link creation, or link re-targeting tool.
    ''' Enables undo and refresh steps to run after an relevant item is moved on the diagram.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal evt As MouseEventArgs)
        ' The tool's kind and the link endpoints are captured before the base call, because the
        ' base handler completes the gesture through the current tool. This lets the follow-up
        ' below match the tool that handled the gesture.
        Dim isRot As Boolean = TypeOf Me.Tool Is MDTToolRotator
        Dim isMov As Boolean = TypeOf Me.Tool Is MDTToolDragging
        Dim isSiz As Boolean = TypeOf Me.Tool Is GoToolResizing
        Dim linkNew As GoToolLinkingNew = TryCast(Me.Tool, GoToolLinkingNew)
        Dim isNewLink As Boolean = linkNew IsNot Nothing
        Dim isRelink As Boolean = Me.IsRelinking
        Dim strtNode As MDTGoNode = Nothing
        Dim endNode As MDTGoNode = Nothing
        If isNewLink Then
            strtNode = GetStartNode(linkNew)
            endNode = GetEndNode(linkNew)
        End If
        Dim sels As GoSelection = Me.Selection
        ' A right-click on an unselected object from this view's document makes that object the
        ' only selection before the base handler (and any context menu) sees the click. The
        ' tooltip is always cleared.
        If evt.Button = MouseButtons.Right Then
            Dim newSel As GoObject = GetObjectAtPoint(Me.LastInput.DocPoint)
            ' Me(newSel) is the default CanBeInSelection property, which rejects Nothing and
            ' objects from other documents.
            If Not sels.Contains(newSel) AndAlso Me(newSel) Then
                Selection.Clear()
                Selection.Add(newSel)
                RaiseSelectionFinished()
            End If
            SetToolTip(Nothing)
        End If
        MyBase.OnMouseUp(evt)
        ' Rotations always get an undo pack, but moves get one only with more than one selected
        ' item. A single-item move passes Nothing to OnMoveComplete.
        If isRot OrElse isMov OrElse isSiz OrElse isNewLink OrElse isRelink Then
            Dim toGo As IUndoPack = Nothing
            If isRot Then
                Dim itmCt As Integer = 0
                For Each go As GoObject In sels
                    ' Only diagram nodes are counted for the description. For example, three nodes
                    ' and one link selected gives a count of 3.
                    If IsA(Of GoObject)(go, GetType(MDTGoNode), False) Then
                        itmCt += 1
                    End If
                Next
                toGo = New UndoPack("Rotate " & MakePluralPhrase("item", itmCt, False, True) & " on the diagram.")
            ElseIf isMov AndAlso sels.Count > 1 Then
                Dim itmCt As Integer = 0
                For Each go As GoObject In sels
                    If IsA(Of GoObject)(go, GetType(MDTGoNode), False) OrElse IsA(Of GoObject)(go, GetType(MDTGoGroupBox), False) Then
                        itmCt += 1
                    End If
                Next
                toGo = New UndoPack("Move " & MakePluralPhrase("item", itmCt, False, True) & " on the diagram.")
            End If
            Dim styleChangeOccured As Boolean = False
            If isRot OrElse isMov Then
                For Each go As GoObject In sels
                    ' A selected label stands in for its parent node. If both the node and its
                    ' label are selected, that node's OnMoveComplete runs twice.
                    Dim lo As MDTGoNode.MyLabel = TryCast(go, MDTGoNode.MyLabel)
                    Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
                    If lo IsNot Nothing Then
                        bng = TryCast(lo.ParentNode, MDTGoNode)
                    End If
                    If bng IsNot Nothing Then
                        bng.OnMoveComplete(toGo)
                    End If
                Next
                For Each go As GoObject In sels
                    Dim gbx As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                    If gbx IsNot Nothing Then
                        gbx.OnMoveComplete(toGo)
                    End If
                Next
                ' Marking a style change suppresses the error checks and reloads the diagram would
                ' otherwise schedule after a move or resize. This happens only when an undo form
                ' can be found.
                styleChangeOccured = True
            ElseIf isSiz Then
                For Each go As GoObject In sels
                    Dim gbx As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                    If gbx IsNot Nothing Then
                        gbx.OnResizeComplete(toGo)
                    End If
                Next
                styleChangeOccured = True
            ElseIf isNewLink Then
                FindMicrogrid.ClearDefaultPathCache()
                ' A new link that starts on a node but ends on empty space creates a pipe (for
                ' water entities) or a line (for microgrid entities) to a new blank node at the
                ' release point. Tanks and thermal loads end the handling here.
                If strtNode IsNot Nothing AndAlso endNode Is Nothing Then
                    If Not IsConnectableByLineOrPipe(strtNode) Then
                        Return
                    End If
                    Dim myWD As IWaterNode = TryCast(strtNode.GetEntity, IWaterNode)
                    If myWD IsNot Nothing Then
                        'New link is node to nothing - prompt to install a pipe there
                        InstallPipe(myWD, New WaterNetwork.BlankNode(myWD.WaterNetwork) With {.Location = Me.LastInput.DocPoint}, toGo)
                    End If
                    ' The microgrid branch runs only when the start entity is not a water node, so
                    ' at most one connection is installed.
                    Dim myMD As IMicrogridNode = If(myWD Is Nothing, TryCast(strtNode.GetEntity, IMicrogridNode), Nothing)
                    If myMD IsNot Nothing Then
                        'New link is node to nothing - prompt to install a line there
                        InstallLine(myMD, New Microgrid.BlankNode(myMD.Microgrid) With {.Location = Me.LastInput.DocPoint}, toGo)
                    End If
                End If
            ElseIf isRelink Then
                FindMicrogrid.ClearDefaultPathCache()
            End If
            If styleChangeOccured Then
                'Reset style information
                Dim theDiags As ucDiagram = FindUCDiagram()
                Dim theUndoForm As frmBase = FindFirstUndoForm(theDiags)
                If theUndoForm IsNot Nothing Then
                    theUndoForm.NeedsErrorCheck = False
                    theDiags.NeedsPathErrorChecks = False
                    theDiags.NeedsVoltageAreaErrorChecks = False
                    theDiags.NeedsVariableSummaryReload = False
                    theDiags.NeedsPathReload = False
                    theDiags.NeedsVoltAreaReload = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overrides <see cref="GoView.OnKeyDown"/> to lock down usage of the ESCAPE key during
    ''' certain tool operations.  Should disable it on all custom tools.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(evt As KeyEventArgs)
        MyBase.OnKeyDown(evt)
        ' Escape during any tool other than the default manager tags the transaction as "Escape"
        ' before stopping the tool. The rotator, dragging and group-box tools check that tag in
        ' their Stop overrides to restore positions or skip creation, and the diagram is then
        ' reset.
        If evt.KeyCode = Keys.Escape AndAlso Me.Tool IsNot Nothing AndAlso Not TypeOf (Me.Tool) Is GoToolManager Then
            Dim gotl As GoTool = TryCast(Me.Tool, GoTool)
            If gotl IsNot Nothing Then
                gotl.TransactionResult = "Escape"
                gotl.StopTool()
                FindUCDiagram().ResetDiagram(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called by the group-box tool when it stops normally. It adds a node group with a unique name
    ''' and the drawn bounds, and does nothing when the view has no microgrid.
    ''' </summary>
    Protected Sub OnGroupCreated(ByVal rect As RectangleF)
        Dim owningMg As Microgrid = FindMicrogrid()
        If owningMg IsNot Nothing Then
            Dim nm As String = GenerateTempName(Of MicrogridNodeGroup)("Node Group", 1, owningMg.NodeGroups, False, False)
            With owningMg.NodeGroups
                .Add(New MicrogridNodeGroup(owningMg, nm) With {.Bounds = rect})
            End With
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal evt As System.ComponentModel.PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(evt)
        ' A zoom change alters how large handles appear on screen, so group-box handles are queued
        ' for resizing.
        If evt.PropertyName = "DocScale" Then
            Me.NeedsGBHandleResize = True
        End If
    End Sub

    Protected Overrides Function GetExternalDragImage(ByVal e As DragEventArgs) As GoObject
        ' Only drags whose "DropNode" data holds a DroppableDiagramItemRep get a custom image: its
        ' picture scaled to 30 by 30 pixels inside a non-selectable wrapper. All other drags use
        ' the base image.
        Dim srcDi As DroppableDiagramItemRep = TryCast(e.Data.GetData("DropNode"), DroppableDiagramItemRep)
        If srcDi Is Nothing Then
            Return MyBase.GetExternalDragImage(e)
        Else
            Dim toRet As New ImageWrap(New Bitmap(srcDi.GetImage(), New Size(30, 30)))
            Return toRet
        End If
    End Function

    Protected Overrides Sub DoExternalDrag(ByVal evt As DragEventArgs)
        MyBase.DoExternalDrag(evt)
        Dim theGo As GoObject = GetObjectAtPoint(Me.LastInput.DocPoint)
        ' Work is done only when the object under the pointer changes. The old object is
        ' unhighlighted first, and the new one is recorded even if it cannot be highlighted, so it
        ' is tracked until the pointer leaves it.
        If theGo IsNot _dragLit Then
            UnlightDragLit()
            If theGo IsNot Nothing Then
                _dragLit = theGo
                Dim hitm As IHighlightable = TryCast(theGo, IHighlightable)
                If hitm IsNot Nothing Then
                    hitm.HighlightColor = DEFAULT_DRAG_HIGHLIGHT_COLOR
                    hitm.IsHighlighted = True
                    theGo.InvalidateViews()
                End If
            End If
        End If
    End Sub

#End Region

#Region "Private Support Subs and Functions"

    ''' <summary>
    ''' Thermal loads and diesel or propane tanks never start a dangling line or pipe.
    ''' </summary>
    Private Function IsConnectableByLineOrPipe(ByVal strtNode As MDTGoNode) As Boolean
        Return Not TypeOf strtNode Is ThermalLoadDiagramNode AndAlso
                Not TypeOf strtNode Is DieselTankDiagramNode AndAlso
                Not TypeOf strtNode Is PropaneTankDiagramNode
    End Function

    ''' <summary>
    ''' Called from the Idle handler. It asks each selected group box to recompute its handle sizes.
    ''' </summary>
    Private Sub ManageGroupBoxHandleSizes()
        For Each go As GoObject In Me.Selection
            Dim gbx As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
            If gbx IsNot Nothing Then
                gbx.ResetHandleSizes()
            End If
        Next
    End Sub

    Private Sub PrepareForScaleSizing()
        ' DirectCast is used because this is only reached when OnMouseDown has already found a
        ' resizing tool. The 10 by 10 minimum is applied only when a group box is being resized.
        Dim gts As GoToolResizing = DirectCast(Me.Tool, GoToolResizing)
        Dim gbx As MDTGoGroupBox = TryCast(gts.CurrentObject, MDTGoGroupBox)
        If gbx IsNot Nothing Then
            gts.MinimumSize = New Size(10, 10)
            gbx.PrepareForScaleSizing(gts)
        End If
    End Sub

    ''' <summary>
    ''' All three layout builders lay out the whole document when objs is Nothing. Each builds a
    ''' network from the collection and attaches it to the layout before returning, and
    ''' PerformLayout is left to the caller.
    ''' </summary>
    Private Function MakeTreeLayout(Optional ByVal objs As IGoCollection = Nothing) As GoLayout
        Dim lo As New GoLayoutTree() With {.Document = Me.Document}
        If objs Is Nothing Then
            objs = lo.Document
        End If
        Dim network As GoLayoutTreeNetwork = lo.CreateNetwork()
        network.AddNodesAndLinksFromCollection(objs, True)
        lo.Network = network
        Return lo
    End Function

    Private Function MakeForceDirectedLayout(Optional ByVal objs As IGoCollection = Nothing) As GoLayout
        ' Weak springs (0.05) of length 50, a charge of 150 and no gravitational mass spread nodes
        ' apart, with the run capped at 100 iterations. SetsPortSpots is off, so port spots are
        ' left as they are.
        Dim lo As New GoLayoutForceDirected() With {.SetsPortSpots = False, _
                                                    .DefaultSpringStiffness = 0.05F, _
                                                    .DefaultSpringLength = 50, _
                                                    .DefaultElectricalCharge = 150, _
                                                    .DefaultGravitationalMass = 0, _
                                                    .MaxIterations = 100, _
                                                    .Document = Me.Document}
        If objs Is Nothing Then
            objs = lo.Document
        End If
        ' Links are switched to the Calculate adjusting style before the layout moves their nodes.
        For Each go As GoObject In objs
            Dim lnk As GoLink = TryCast(go, GoLink)
            If lnk IsNot Nothing Then
                lnk.AdjustingStyle = GoLinkAdjustingStyle.Calculate
            End If
        Next
        Dim network As GoLayoutForceDirectedNetwork = lo.CreateNetwork()
        network.AddNodesAndLinksFromCollection(objs, True)
        lo.Network = network
        Return lo
    End Function

    Private Function MakeLayeredDigraphLayout(Optional ByVal objs As IGoCollection = Nothing) As GoLayout
        ' Depth-first cycle removal and optimal-link-length layering, growing upward, with 40
        ' units between layers and 20 between columns.
        Dim lo As New GoLayoutLayeredDigraph() With {.Document = Me.Document,
                                                     .CycleRemoveOption = GoLayoutLayeredDigraphCycleRemove.DepthFirst,
                                                     .LayeringOption = GoLayoutLayeredDigraphLayering.OptimalLinkLength,
                                                     .InitializeOption = GoLayoutLayeredDigraphInitIndices.DepthFirstOut,
                                                     .DirectionOption = GoLayoutDirection.Up,
                                                     .LayerSpacing = 40,
                                                     .ColumnSpacing = 20}
        If objs Is Nothing Then
            objs = lo.Document
        End If
        Dim network As GoLayoutLayeredDigraphNetwork = lo.CreateNetwork()
        network.AddNodesAndLinksFromCollection(objs, True)
        lo.Network = network
        Return lo
    End Function

    ''' <summary>
    ''' A style value not listed here leaves the result as Nothing.
    ''' </summary>
    Private Function MakeLayout(ByVal items As IGoCollection, ByVal style As LayoutStyle) As GoLayout
        Dim layout As GoLayout = Nothing
        Select Case style
            Case LayoutStyle.ForceDirected
                layout = MakeForceDirectedLayout(items)
            Case LayoutStyle.Layered
                layout = MakeLayeredDigraphLayout(items)
            Case LayoutStyle.Tree
                layout = MakeTreeLayout(items)
        End Select
        Return layout
    End Function

    ''' <summary>
    ''' Being the default property, this lets Me(obj) be used as a membership test. It is False for
    ''' Nothing, for objects with no document, and for objects from another document.
    ''' </summary>
    Default Friend ReadOnly Property CanBeInSelection(ByVal obj As GoObject) As Boolean
        Get
            If obj Is Nothing OrElse obj.Document Is Nothing OrElse obj.Document IsNot Me.Document Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the port the link was first drawn from. It returns Nothing when there is no port or the
    ''' port's node is not an MDTGoNode.
    ''' </summary>
    Private Shared Function GetStartNode(ByVal fromLinkTool As GoToolLinking) As MDTGoNode
        Dim strtPt As IGoPort = fromLinkTool.OriginalStartPort
        If strtPt Is Nothing Then
            Return Nothing
        Else
            Return TryCast(strtPt.Node, MDTGoNode)
        End If
    End Function

    ''' <summary>
    ''' With no end port, the first node under the pointer is used instead. Otherwise the port's
    ''' runtime type is probed by reflection for a property named Target, including non-public
    ''' members. A missing property returns Nothing, and a value that is not an MDTGoNodePort falls
    ''' back to the node under the pointer.
    ''' </summary>
    Private Function GetEndNode(ByVal fromLinkTool As GoToolLinking) As MDTGoNode
        Dim endPort As IGoPort = fromLinkTool.EndPort
        If endPort Is Nothing Then
            Return GetFirstNodeAtLastPoint()
        Else
            Dim targProp As System.Reflection.PropertyInfo = endPort.GetType().GetProperty("Target", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
            If targProp Is Nothing Then
                Return Nothing
            End If
            Dim myPort As MDTGoNodePort = TryCast(targProp.GetValue(endPort), MDTGoNodePort)
            If myPort Is Nothing Then
                Return GetFirstNodeAtLastPoint()
            Else
                Return TryCast(myPort.Node, MDTGoNode)
            End If
        End If
    End Function

    Private Function GetFirstNodeAtLastPoint() As MDTGoNode
        ' Goes through GetObjectsAtPoint, so at most 10 selectable objects are considered, group
        ' boxes are excluded, and the first MDTGoNode in pick order wins.
        Dim pts As IGoCollection = GetObjectsAtPoint(Me.LastInput.DocPoint)
        For Each pt As GoObject In pts
            Dim gno As MDTGoNode = TryCast(pt, MDTGoNode)
            If gno IsNot Nothing Then
                Return gno
            End If
        Next
        Return Nothing
    End Function

    Private Function FindMicrogridFromSels() As Microgrid
        'Acquire referenced microgrid
        For Each go As GoObject In Me.Selection
            Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
            Dim lk As MDTGoLink = TryCast(go, MDTGoLink)
            Dim gbx As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
            If bng IsNot Nothing Then
                Dim [me] As IMicrogridEntity = TryCast(bng.GetEntity, IMicrogridEntity)
                If [me] Is Nothing Then
                    Continue For
                End If
                Return [me].Microgrid
            ElseIf lk IsNot Nothing Then
                Dim [me] As IMicrogridEntity = TryCast(lk.GetEntity, IMicrogridEntity)
                If [me] Is Nothing Then
                    Continue For
                End If
                Return [me].Microgrid
            ElseIf gbx IsNot Nothing Then
                Dim mg As Microgrid = TryCast(gbx.NodeGroup.Owner, Microgrid)
                If mg IsNot Nothing Then
                    Return mg
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Function FindWaterNetworkFromSels() As WaterNetwork
        'Acquire referenced water network
        For Each go As GoObject In Me.Selection
            Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
            Dim lk As MDTGoLink = TryCast(go, MDTGoLink)
            If bng IsNot Nothing Then
                Dim [me] As IWaterEntity = TryCast(bng.GetEntity, IWaterEntity)
                If [me] Is Nothing Then
                    Continue For
                End If
                Return [me].WaterNetwork
            ElseIf lk IsNot Nothing Then
                Dim [me] As IWaterEntity = TryCast(lk.GetEntity, IWaterEntity)
                If [me] IsNot Nothing Then
                    Return [me].WaterNetwork
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Function CheckSelectionContainsOnlyMGAssets() As Boolean
        ' Group boxes and objects that are neither nodes nor links pass through. Any node or link
        ' whose entity is not a microgrid entity makes the result False, and an empty selection
        ' gives True.
        For Each go As GoObject In Me.Selection
            If TypeOf go Is MDTGoGroupBox Then
                Continue For
            End If
            Dim bng As MDTGoNode = TryCast(go, MDTGoNode)
            Dim lk As MDTGoLink = TryCast(go, MDTGoLink)
            If bng IsNot Nothing Then
                Dim [me] As IMicrogridEntity = TryCast(bng.GetEntity, IMicrogridEntity)
                If [me] Is Nothing Then
                    Return False
                End If
            ElseIf lk IsNot Nothing Then
                Dim [me] As IMicrogridEntity = TryCast(lk.GetEntity, IMicrogridEntity)
                If [me] Is Nothing Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Private Sub LoadItemsIntoOption(Of T As Entity)(ByVal fullList As IListWithUndo(Of T), ByVal ndoList As IListWithUndo(Of T), ByVal sels As GoSelection, ByVal undos As IUndoPack)
        ' The early return matters: fullList.First is read for the undo description, and that
        ' would fail on an empty list.
        If fullList.Count = 0 OrElse sels.Count = 0 Then
            Return
        End If
        ' The sub-pack is stacked while the moves are recorded into it. It is unstacked and added
        ' to the parent only when at least one item moved, which keeps empty entries out of undo
        ' history.
        Dim togo As New UndoPack("Transfer all " & Pluralize(fullList.First.TypeName, False, True), ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}
        Dim itmCt As Integer = 0
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                ' Only selected nodes whose entity is of type T move. Each moves from the base
                ' list to the option list as a remove then add, both recorded in the sub-pack.
                Dim itm As T = TryCast(gno.GetEntity(), T)
                If itm IsNot Nothing Then
                    fullList.Remove(itm, togo)
                    ndoList.Add(itm, togo)
                    itmCt += 1
                End If
            End If
        Next
        togo.IsStacked = False
        If itmCt > 0 Then
            undos.Add(togo)
        End If
    End Sub

    Private Function FindEffectedDieselTanks(ByVal sels As GoSelection) As IReadOnlyList(Of DieselTank)
        ' Records the selected diesel tanks before the transfer, so ReApplyDieselTanks knows which
        ' tanks to re-attach.
        Dim dTs As New List(Of DieselTank)(10)
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim dt As DieselTank = TryCast(gno.GetEntity, DieselTank)
                If dt IsNot Nothing Then
                    dTs.Add(dt)
                End If
            End If
        Next
        Return dTs
    End Function

    Private Function FindEffectedPropaneTanks(ByVal sels As GoSelection) As IReadOnlyList(Of PropaneTank)
        ' The propane counterpart of FindEffectedDieselTanks, feeding ReApplyPropaneTanks.
        Dim pTs As New List(Of PropaneTank)(10)
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim pT As PropaneTank = TryCast(gno.GetEntity, PropaneTank)
                If pT IsNot Nothing Then
                    pTs.Add(pT)
                End If
            End If
        Next
        Return pTs
    End Function

    Private Sub UnlightDragLit()
        ' Repaints the object, turns off its highlight if it has one, and forgets it. Calling this
        ' with nothing tracked does nothing.
        If _dragLit IsNot Nothing Then
            _dragLit.InvalidateViews()
            Dim hitm As IHighlightable = TryCast(_dragLit, IHighlightable)
            If hitm IsNot Nothing Then
                hitm.IsHighlighted = False
            End If
            _dragLit = Nothing
        End If
    End Sub

    Private Function FindRelevantBusInfo(ByVal sels As GoSelection, ByVal mg As Microgrid) As List(Of Pair(Of Bus, Boolean))
        ' Each pair's Boolean is True for a bus the user selected directly, which is moved out of
        ' the base microgrid. It is False for a bus only referenced by selected equipment or a
        ' selected line's end, which stays in the base and gets a bus option.
        Dim toRet As New List(Of Pair(Of Bus, Boolean))(mg.Busses.Count) 'Second value = full move (not copy)
        'Add explicitly selected busses first
        Dim busses As New UIDHashSet(Of Bus)(mg.Busses.Count)
        ' Explicit busses are added first, so the shared hash set makes their True entry win over
        ' any later False entry for the same bus. For example, selecting bus B1, a generator on B2
        ' and a line from B1 to B3 gives (B1, True), (B2, False), (B3, False).
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim bs As Bus = TryCast(gno.GetEntity, Bus)
                If bs IsNot Nothing Then
                    toRet.Add(MakePair(Of Bus, Boolean)(bs, True))
                    busses.Add(bs)
                End If
            End If
        Next
        'Add in all busses relevant to explicitly selected entities
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim ibs As IBusEntity = TryCast(gno.GetEntity, IBusEntity)
                If ibs IsNot Nothing AndAlso Not busses.Contains(ibs.Bus) Then
                    toRet.Add(MakePair(Of Bus, Boolean)(ibs.Bus, False))
                    busses.Add(ibs.Bus)
                End If
            End If
        Next
        'Add busses at the ends of all selected transmission lines
        For Each go As GoObject In sels
            Dim ldl As ElectricLineDiagramLink = TryCast(go, ElectricLineDiagramLink)
            If ldl IsNot Nothing Then
                Dim theLine As Line = ldl.Line
                Dim busA As Bus = TryCast(theLine.FirstNode, Bus)
                Dim busB As Bus = TryCast(theLine.SecondNode, Bus)
                If busA IsNot Nothing AndAlso Not busses.Contains(busA) Then
                    toRet.Add(MakePair(Of Bus, Boolean)(busA, False))
                    busses.Add(busA)
                End If
                If busB IsNot Nothing AndAlso Not busses.Contains(busB) Then
                    toRet.Add(MakePair(Of Bus, Boolean)(busB, False))
                    busses.Add(busB)
                End If
            End If
        Next
        Return toRet
    End Function

    Private Function FindRelevantNodeInfo(ByVal sels As GoSelection, ByVal mg As Microgrid) As List(Of Pair(Of Node, Boolean))
        ' Uses the same True/False meaning as FindRelevantBusInfo. An entity counts as an explicit
        ' node only when it is a Node and not a Bus.
        Dim toRet As New List(Of Pair(Of Node, Boolean))(mg.Busses.Count) 'Second value = full move (not copy)
        'Add explicitly selected nodes first
        Dim nodes As New UIDHashSet(Of Node)(mg.Nodes.Count)
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim bs As Node = TryCast(gno.GetEntity, Node)
                Dim isB As Bus = TryCast(gno.GetEntity, Bus)
                If bs IsNot Nothing AndAlso isB Is Nothing Then
                    toRet.Add(MakePair(Of Node, Boolean)(bs, True))
                    nodes.Add(bs)
                End If
            End If
        Next
        'Add nodes at the ends of all selected transmission lines
        For Each go As GoObject In sels
            Dim ldl As ElectricLineDiagramLink = TryCast(go, ElectricLineDiagramLink)
            If ldl IsNot Nothing Then
                Dim theLine As Line = ldl.Line
                ' The exact-type test (GetType Is) means a line's ends are considered only when at
                ' least one end's runtime type is exactly Node. Both ends are then cast to Node,
                ' and any that are not already listed are added as False.
                Dim objAOInV As Boolean = theLine.FirstNode.GetType() Is GetType(Node)
                Dim objBOInV As Boolean = theLine.SecondNode.GetType() Is GetType(Node)
                If objAOInV OrElse objBOInV Then
                    Dim nodeA As Node = TryCast(theLine.FirstNode, Node)
                    Dim nodeB As Node = TryCast(theLine.SecondNode, Node)
                    If nodeA IsNot Nothing AndAlso Not nodes.Contains(nodeA) Then
                        toRet.Add(MakePair(Of Node, Boolean)(nodeA, False))
                        nodes.Add(nodeA)
                    End If
                    If nodeB IsNot Nothing AndAlso Not nodes.Contains(nodeB) Then
                        toRet.Add(MakePair(Of Node, Boolean)(nodeB, False))
                        nodes.Add(nodeB)
                    End If
                End If
            End If
        Next
        Return toRet
    End Function

    ''' <summary>
    ''' Inverts generator-to-tank references into tank-to-generators. A tank shared by several
    ''' generators collects all of them in encounter order.
    ''' </summary>
    Private Shared Sub ExtractTankGenLists(ByVal into As IDictionary(Of DieselTank, List(Of DieselGenerator)), ByVal dgs As IEnumerable(Of DieselGenerator))
        For Each dg As DieselGenerator In dgs
            For Each tank As DieselTank In dg.Tanks
                If Not into.ContainsKey(tank) Then
                    into.Add(tank, New List(Of DieselGenerator)(5) From {dg})
                Else
                    into(tank).Add(dg)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads a map of relevant <see cref="DieselTank"/>s to <see cref="List(Of DieselGenerator)"/>s which include the generator as a source for that tank.
    ''' </summary>
    Private Function MakeDieselGenTankMap(ByVal mg As Microgrid) As Dictionary(Of DieselTank, List(Of DieselGenerator))
        Dim dieselTnks As New UIDDictionary(Of DieselTank, List(Of DieselGenerator))(20)
        For Each b As Bus In mg.Busses
            ExtractTankGenLists(dieselTnks, b.DieselGenerators)
        Next
        For Each md As MicrogridDesignOption In mg.DesignOptions
            For Each b As BusDesignOption In md.BusOptions
                ExtractTankGenLists(dieselTnks, b.DieselGenerators)
            Next
        Next
        Return dieselTnks
    End Function

    Private Shared Sub ExtractTankGenLists(ByVal into As IDictionary(Of PropaneTank, List(Of PropaneGenerator)), ByVal dgs As IEnumerable(Of PropaneGenerator))
        For Each dg As PropaneGenerator In dgs
            For Each tank As PropaneTank In dg.Tanks
                If Not into.ContainsKey(tank) Then
                    into.Add(tank, New List(Of PropaneGenerator)(5) From {dg})
                Else
                    into(tank).Add(dg)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The propane counterpart of MakeDieselGenTankMap, covering base busses and every bus option
    ''' in every design option.
    ''' </summary>
    Private Function MakePropaneGenTankMap(ByVal mg As Microgrid) As Dictionary(Of PropaneTank, List(Of PropaneGenerator))
        Dim propaneTanks As New UIDDictionary(Of PropaneTank, List(Of PropaneGenerator))(20)
        For Each b In mg.Busses
            ExtractTankGenLists(propaneTanks, b.PropaneGenerators)
        Next
        For Each md In mg.DesignOptions
            For Each b In md.BusOptions
                ExtractTankGenLists(propaneTanks, b.PropaneGenerators)
            Next
        Next
        Return propaneTanks
    End Function

    ''' <summary>
    ''' Snapshots both endpoints of every line in the base microgrid and in each design option, so
    ''' ReApplyLineNodes can restore them after the transfers.
    ''' </summary>
    Private Function MakeLineMap(ByVal mg As Microgrid) As List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode))
        Dim toRet As New List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode))(20)
        For Each li As Line In mg.Lines
            toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
        Next
        For Each md As MicrogridDesignOption In mg.DesignOptions
            For Each li As Line In md.Lines
                toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
            Next
        Next
        Return toRet
    End Function

    Private Function FreezeAllMicrogridLineNames() As IReadOnlyDictionary(Of Microgrid, Boolean)
        '    Freeze all of the line node names in the case of a rename of a base entity
        Dim allMGs As IKeyedCollectionWithUndo(Of Guid, Microgrid) = Driver.INSTANCE.Site.Microgrids
        Dim toRet As New Dictionary(Of Microgrid, Boolean)(allMGs.Count)
        For Each mg As Microgrid In allMGs
            toRet.Add(mg, mg.FreezeLineNames)
            mg.FreezeLineNames = True
        Next
        Return toRet
    End Function

    Private Sub UnfreezeAllMicrogridLineNames(ByVal freezeMap As IReadOnlyDictionary(Of Microgrid, Boolean))
        '    Return all of the line node name freezes to their original values
        For Each kvp As KeyValuePair(Of Microgrid, Boolean) In freezeMap
            kvp.Key.FreezeLineNames = kvp.Value
        Next
    End Sub

    ''' <summary>
    ''' Collects lines that connect to any pump in the water network or its design options. It
    ''' searches each pump's microgrid base lines and design-option lines. A line connected to two
    ''' listed pumps appears once for each.
    ''' </summary>
    Private Function MakeLineMap(ByVal wn As WaterNetwork) As List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode))
        Dim toRet As New List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode))(20)
        'Find all relevant line links in the Water Network
        For Each pp As WaterPump In wn.Pumps
            For Each li As Line In pp.Microgrid.Lines
                If li.ConnectsTo(pp) Then
                    toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
                End If
            Next
            For Each md As MicrogridDesignOption In pp.Microgrid.DesignOptions
                For Each li As Line In md.Lines
                    If li.ConnectsTo(pp) Then
                        toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
                    End If
                Next
            Next
        Next
        For Each wd As WaterNetworkDesignOption In wn.DesignOptions
            For Each pp As WaterPump In wd.Pumps
                For Each li As Line In pp.Microgrid.Lines
                    If li.ConnectsTo(pp) Then
                        toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
                    End If
                Next
                For Each md As MicrogridDesignOption In pp.Microgrid.DesignOptions
                    For Each li As Line In md.Lines
                        If li.ConnectsTo(pp) Then
                            toRet.Add(MakeTuple(Of Line, IMicrogridNode, IMicrogridNode)(li, li.FirstNode, li.SecondNode))
                        End If
                    Next
                Next
            Next
        Next
        Return toRet
    End Function

    ''' <summary>
    ''' Each selected tank that appears in the snapshot is added back to every generator that held
    ''' it before the move, recorded in the undo pack. Tanks with no generators are skipped.
    ''' </summary>
    Private Sub ReApplyDieselTanks(ByVal effectedTanks As IEnumerable(Of DieselTank), ByVal dtMap As Dictionary(Of DieselTank, List(Of DieselGenerator)), ByVal undos As IUndoPack)
        'Add the tank back to its original owner generators for it to stay in view on the diagram
        For Each tnk As DieselTank In effectedTanks
            If Not dtMap.ContainsKey(tnk) Then
                Continue For
            End If
            For Each ogG As DieselGenerator In dtMap(tnk)
                ogG.Tanks.Add(tnk, undos)
            Next
        Next
    End Sub

    Private Sub ReApplyPropaneTanks(ByVal effectedTanks As IEnumerable(Of PropaneTank), ByVal dtMap As Dictionary(Of PropaneTank, List(Of PropaneGenerator)), ByVal undos As IUndoPack)
        'Add the tank back to its original owner generators for it to stay in view on the diagram
        For Each tnk As PropaneTank In effectedTanks
            If Not dtMap.ContainsKey(tnk) Then
                Continue For
            End If
            For Each ogG As PropaneGenerator In dtMap(tnk)
                ogG.Tanks.Add(tnk, undos)
            Next
        Next
    End Sub

    Private Sub ReApplyLineNodes(ByVal lineMap As List(Of Tuple(Of Line, IMicrogridNode, IMicrogridNode)), ByVal undos As IUndoPack)
        'Add line ends back if they were included in the option
        For Each tup In lineMap
            tup.First.FirstNode(undos) = tup.Second
            tup.First.SecondNode(undos) = tup.Third
        Next
    End Sub

    Private Sub TransferAllBusses(ByVal busInfo As List(Of Pair(Of Bus, Boolean)),
                                  ByVal mdo As MicrogridDesignOption,
                                  ByVal sels As GoSelection,
                                  ByVal undos As IUndoPack)
        Dim togo As New UndoPack("Transfer all Busses", ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}
        Dim itmCt As Integer = 0
        ' Every listed bus gets a bus option holding its selected equipment. Explicitly selected
        ' busses are removed from the base only after their option is loaded, so their equipment
        ' is moved while the bus is still in the base.
        For Each prr In busInfo
            Dim bs As Bus = prr.First
            If prr.Second Then
                LoadBusDesignOption(bs, sels, mdo, togo)
                mdo.Microgrid.Busses.Remove(bs, togo)
                itmCt += 1
            Else
                LoadBusDesignOption(bs, sels, mdo, togo)
                itmCt += 1
            End If
        Next
        togo.IsStacked = False
        If itmCt > 0 Then
            undos.Add(togo)
        End If
    End Sub

    Private Sub TransferAllNodes(ByVal nodeInfo As List(Of Pair(Of Node, Boolean)),
                                 ByVal mdo As MicrogridDesignOption,
                                 ByVal undos As IUndoPack)
        Dim itmCt As Integer = 0
        Dim togo As New UndoPack("Transfer all Nodes", ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}
        For Each prr In nodeInfo
            Dim nd As Node = prr.First
            ' Only explicitly selected nodes move, while endpoint-only nodes are left alone. The
            ' counter still counts every entry, so the sub-pack is added whenever the list is not
            ' empty.
            If prr.Second Then
                mdo.Microgrid.Nodes.Remove(nd, togo)
                mdo.Nodes.Add(nd, togo)
            End If
            itmCt += 1
        Next
        togo.IsStacked = False
        If itmCt > 0 Then
            undos.Add(togo)
        End If
    End Sub

    Private Sub TransferAllLines(ByVal mdo As MicrogridDesignOption, ByVal sels As GoSelection, ByVal undos As IUndoPack)
        Dim itmCt As Integer = 0
        Dim togo As New UndoPack("Transfer all Lines", ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}
        ' Each selected electric line link moves its Line from the base microgrid into the option,
        ' recorded as a remove then add.
        For Each go As GoObject In sels
            Dim ldl As ElectricLineDiagramLink = TryCast(go, ElectricLineDiagramLink)
            If ldl IsNot Nothing Then
                mdo.Microgrid.Lines.Remove(ldl.Line, togo)
                mdo.Lines.Add(ldl.Line, togo)
                itmCt += 1
            End If
        Next
        togo.IsStacked = False
        If itmCt > 0 Then
            undos.Add(togo)
        End If
    End Sub

    Private Function LoadBusDesignOption(ByVal fromBus As Bus,
                                         ByVal sels As GoSelection,
                                         ByVal mdo As MicrogridDesignOption,
                                         ByVal undos As IUndoPack) As BusDesignOption
        ' The option is named from the bus's StringID plus " Option" and added to the design
        ' option before any equipment is moved into it.
        Dim toRet As New BusDesignOption(fromBus, fromBus.StringID & " Option")
        mdo.BusOptions.Add(toRet, undos)
        'Add a "complex" copy (referencing is possible in this case to the following lists)
        'The original load sections on UPSes - need to fix these later
        Dim upsVals As IReadOnlyDictionary(Of UninterruptiblePowerSupply, ILoadSection) = MapUPSLoadSections(fromBus)
        LoadBusItemsIntoOption(Of NaturalGasGenerator)(fromBus, fromBus.NaturalGasGenerators, toRet.NaturalGasGenerators, sels, undos)
        LoadBusItemsIntoOption(Of DieselGenerator)(fromBus, fromBus.DieselGenerators, toRet.DieselGenerators, sels, undos)
        LoadBusItemsIntoOption(Of PropaneGenerator)(fromBus, fromBus.PropaneGenerators, toRet.PropaneGenerators, sels, undos)
        LoadBusItemsIntoOption(Of WindGenerator)(fromBus, fromBus.WindGenerators, toRet.WindGenerators, sels, undos)
        LoadBusItemsIntoOption(Of HydroGenerator)(fromBus, fromBus.HydroGenerators, toRet.HydroGenerators, sels, undos)
        LoadBusItemsIntoOption(Of SolarGenerator)(fromBus, fromBus.SolarGenerators, toRet.SolarGenerators, sels, undos)
        LoadBusItemsIntoOption(Of Battery)(fromBus, fromBus.Batteries, toRet.Batteries, sels, undos)
        LoadBusItemsIntoOption(Of UninterruptiblePowerSupply)(fromBus, fromBus.UninterruptiblePowerSupplies, toRet.UninterruptiblePowerSupplies, sels, undos)
        LoadBusItemsIntoOption(Of Inverter)(fromBus, fromBus.Inverters, toRet.Inverters, sels, undos)
        LoadBusItemsIntoOption(Of ILoadSection)(fromBus, fromBus.LoadSections, toRet.LoadSections, sels, undos)
        'Swap out the load sections on the UPSes in the option to be correct
        ReassignUPSLoadSections(upsVals, undos)
        Return toRet
    End Function

    Private Function MapUPSLoadSections(ByVal fromBus As Bus) As IReadOnlyDictionary(Of UninterruptiblePowerSupply, ILoadSection)
        ' Captures each UPS on the bus with its current load section, keyed by the UPS.
        Dim toRet As New Dictionary(Of UninterruptiblePowerSupply, ILoadSection)(fromBus.UninterruptiblePowerSupplies.Count)
        For Each ups As UninterruptiblePowerSupply In fromBus.UninterruptiblePowerSupplies
            toRet.Add(ups, ups.LoadSection)
        Next
        Return toRet
    End Function

    Private Sub ReassignUPSLoadSections(ByVal upsMap As IReadOnlyDictionary(Of UninterruptiblePowerSupply, ILoadSection), ByVal undos As IUndoPack)
        For Each kvp As KeyValuePair(Of UninterruptiblePowerSupply, ILoadSection) In upsMap
            ' Writes the recorded section back through the undoable setter, so undoing also
            ' restores the assignment.
            kvp.Key.LoadSection(undos) = kvp.Value
        Next
    End Sub

    Private Sub LoadBusItemsIntoOption(Of T As {Class, IBusEntity, IEntity})(ByVal relBus As Bus,
                                                                             ByVal fullList As IListWithUndo(Of T),
                                                                             ByVal ndoList As IListWithUndo(Of T),
                                                                             ByVal sels As GoSelection,
                                                                             ByVal undos As IUndoPack)
        ' As in LoadItemsIntoOption, the early return protects the read of fullList.First used in
        ' the undo description.
        If fullList.Count = 0 OrElse sels.Count = 0 Then
            Return
        End If
        Dim togo As New UndoPack("Transfer all " & Pluralize(fullList.First.TypeName, False, True), ICompoundUndoable.BehaviorType.Sequential) With {.IsStacked = True}
        Dim itmCt As Integer = 0
        Dim theMG As Microgrid = relBus.Microgrid
        For Each go As GoObject In sels
            Dim gno As MDTGoNode = TryCast(go, MDTGoNode)
            If gno IsNot Nothing Then
                Dim itm As T = TryCast(gno.GetEntity(), T)
                ' Only selected entities of type T attached to this bus move, so equipment on
                ' other busses stays put when several busses are processed.
                If itm IsNot Nothing AndAlso itm.Bus Is relBus Then
                    fullList.Remove(itm, togo)
                    ndoList.Add(itm, togo)
                    itmCt += 1
                End If
            End If
        Next
        togo.IsStacked = False
        If itmCt > 0 Then
            undos.Add(togo)
        End If
    End Sub

    ''' <summary>
    ''' Builds the set of objects a drag should move: every selected node and group box, plus the
    ''' topmost node under the click point. When includeBoxes is set, a group box under the point
    ''' counts as well. The HashSet prevents duplicates.
    ''' </summary>
    Private Shared Function LoadToolRelevantObjects(ByVal v As GoView, Optional ByVal includeBoxes As Boolean = False) As IReadOnlyCollection(Of GoObject)
        Dim sels As GoSelection = v.Selection
        Dim toRet As New HashSet(Of GoObject)(100)
        For Each go As GoObject In sels
            Dim gno As GoNode = TryCast(go, GoNode)
            If gno IsNot Nothing Then
                toRet.Add(gno)
            Else
                Dim gb As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                If gb IsNot Nothing Then
                    toRet.Add(gb)
                End If
            End If
        Next
        'Check the first node or box at the click point
        Dim objsAtPt = v.PickObjects(True, True, v.LastInput.DocPoint, True, Nothing, Integer.MaxValue)
        Dim objCt As Integer = 0
        For Each go As GoObject In objsAtPt
            Dim gno As GoNode = TryCast(go, GoNode)
            If gno IsNot Nothing Then
                If Not toRet.Contains(gno) Then
                    toRet.Add(gno)
                End If
                objCt += 1
                GoTo DONE
            ElseIf includeBoxes Then
                Dim gb As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                If gb IsNot Nothing Then
                    If Not toRet.Contains(gb) Then
                        toRet.Add(gb)
                    End If
                    objCt += 1
                    GoTo DONE
                End If
            End If
        Next
DONE:
        ' Only when the first pass found nothing and boxes are wanted does a second pass add every
        ' group box at the point.
        If objCt = 0 AndAlso includeBoxes Then
            'If nothing is at the click point, check any boxes at the click point
            For Each go As GoObject In objsAtPt
                Dim gb As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                If gb IsNot Nothing AndAlso Not toRet.Contains(gb) Then
                    toRet.Add(gb)
                End If
            Next
        End If
        Return toRet
    End Function

#End Region

#Region "Constructors/Destructors"

    ''' <summary>
    ''' Selecting a group box with Ctrl+Alt held also selects everything inside the box's bounds.
    ''' </summary>
    Private Sub me_ObjectGotSelection(ByVal sender As Object, ByVal e As GoSelectionEventArgs) Handles MyBase.ObjectGotSelection
        Dim fgpb As MDTGoGroupBox = TryCast(e.GoObject, MDTGoGroupBox)
        If fgpb IsNot Nothing Then
            Dim ctrl As Boolean = ModifierKeys.HasFlag(Keys.Control)
            Dim alt As Boolean = ModifierKeys.HasFlag(Keys.Alt)
            If alt AndAlso ctrl Then
                Me.SelectInRectangle(fgpb.Bounds)
            End If
        End If
    End Sub

    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Application.Idle is a static event. Without removing the handler, the event would keep
        ' this view referenced and keep calling it after disposal.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    Private Sub application_Idle(sender As Object, args As EventArgs)
        ' Handle resizing is deferred to idle time, so a burst of selection or zoom events causes
        ' only one pass over the selection.
        If Me.NeedsGBHandleResize Then
            ManageGroupBoxHandleSizes()
            Me.NeedsGBHandleResize = False
        End If
    End Sub

    Private Sub me_GotLostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus, Me.GotFocus
        ' Focus changes can alter how selection handles are drawn, so a resize is queued.
        Me.NeedsGBHandleResize = True
    End Sub

    Public Sub New()
        MyBase.New()

        _dragLit = Nothing
        Me.IsReadOnly = False
        Me.NeedsGBHandleResize = False

        ' The Idle subscription made here is removed again in me_Disposed.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

#End Region

#Region "Private Class Definitions"

    ''' <summary>
    ''' Wraps the external drag image. It cannot be selected, and every Location assignment is
    ''' shifted by 13 units on each axis, so the picture sits down and to the right of the pointer.
    ''' </summary>
    Private Class ImageWrap
        Inherits GoImage

        Private Shared ReadOnly OFFSET As New SizeF(13, 13)

        Public Overrides Function CanSelect() As Boolean
            Return False
        End Function

        Public Overrides Property Location As PointF
            Get
                Return MyBase.Location
            End Get
            Set(ByVal value As PointF)
                ' The offset is added on every set and not removed on get. Setting (100, 100)
                ' stores (113, 113), and writing that value back again gives (126, 126).
                MyBase.Location = value + OFFSET
            End Set
        End Property

        Public Sub New(ByVal img As Bitmap)
            MyBase.New()
            Me.Image = img
        End Sub

    End Class

    ''' <summary>
    ''' Rotates the selected nodes around their shared centroid in view coordinates. Each move turns
    ''' the nodes from the positions they had when the tool started, not from their previous
    ''' positions, so repeated moves do not build up rounding drift.
    ''' </summary>
    Private Class MDTToolRotator
        Inherits GoTool

#Region "Fields"

        ''' <summary>
        ''' The centroid and starting positions are fixed in the constructor. The start angle is
        ''' recomputed whenever Origin is set.
        ''' </summary>
        Private ReadOnly _centroid As PointF
        Private ReadOnly _initPts As Dictionary(Of GoNode, PointF)
        Private _origin As PointF

        Private _initAng As Double = 0

#End Region

#Region "Properties"

        Public Overrides Sub [Stop]()
            MyBase.Stop()

            ' On Escape, every node goes back to its starting point, converted from view to
            ' document coordinates after rounding to whole pixels.
            If TransactionResult = "Escape" Then
                For Each kvp As KeyValuePair(Of GoNode, PointF) In _initPts
                    kvp.Key.Location = Me.View.ConvertViewToDoc(Point.Round(kvp.Value))
                Next
            End If
        End Sub

        Public Property Origin As PointF
            Get
                Return _origin
            End Get
            Set(ByVal value As PointF)
                ' The object initializer sets Origin after the constructor has fixed the centroid,
                ' so the start angle is measured from a valid centre.
                _origin = value
                ResetInitAngle()
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Sub DoMouseMove()
            MyBase.DoMouseMove()

            Dim currentPoint As Point = Me.LastInput.ViewPoint
            Dim sels As GoSelection = MyBase.Selection

            Dim ang As Double = UtilFuncs.ComputeAngle(_centroid, currentPoint, _centroid.Y)
            ' A NaN angle or no change leaves the nodes untouched.
            If Not Double.IsNaN(ang) AndAlso ang <> _initAng Then
                Dim angDLO As Double = ang - _initAng
                ' A negative difference is wrapped by adding 2π, which gives the same rotation.
                ' For example, a start of 0.3 and a current angle of 0.1 give -0.2, which becomes
                ' about 6.083.
                If angDLO < 0 Then
                    angDLO = (2 * Math.PI) + angDLO
                End If

                Dim cos As Double = Math.Cos(angDLO)
                Dim sin As Double = Math.Sin(angDLO)

                ' Applies the standard 2D rotation about the centroid, then rounds to whole pixels
                ' with CInt. For example, with the centroid at (100, 100), a start point of (150,
                ' 100) and an angle of π/2, the offsets are (50, 0) and the result is (100, 150).
                For Each go As GoObject In sels
                    Dim g As GoNode = TryCast(go, GoNode)
                    If g IsNot Nothing Then
                        Dim ipt As PointF = _initPts(g)
                        Dim xdif As Single = _centroid.X
                        Dim ydif As Single = _centroid.Y
                        Dim x1 As Single = ipt.X - xdif
                        Dim y1 As Single = ipt.Y - ydif
                        Dim x2 As Integer = CInt(cos * x1 - sin * y1 + xdif)
                        Dim y2 As Integer = CInt(sin * x1 + cos * y1 + ydif)
                        g.Location = View.ConvertViewToDoc(New Point(x2, y2))
                    End If
                Next
            End If
        End Sub

        Private Sub ResetInitAngle()
            ' Measures the angle from the centroid to the click origin, which is the reference
            ' that DoMouseMove subtracts.
            _initAng = UtilFuncs.ComputeAngle(_centroid, _origin, _centroid.Y)
        End Sub

#End Region

#Region "Constructors/Destructors"

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)

            Dim sels As GoSelection = view.Selection
            _initPts = New Dictionary(Of GoNode, PointF)(sels.Count)
            ' Starting positions are stored in view coordinates to match the centroid and the
            ' mouse points used by DoMouseMove. Only GoNode objects are recorded, and only those
            ' are rotated.
            _centroid = UtilFuncs.FindCentroid(sels, view)

            For Each go As GoObject In sels
                Dim g As GoNode = TryCast(go, GoNode)
                If g IsNot Nothing Then
                    _initPts.Add(g, View.ConvertDocToView(go.Location))
                End If
            Next
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Draws a rubber-band rectangle while the mouse moves. When the tool stops without Escape, it
    ''' hands the final bounds to OnGroupCreated to make a node group.
    ''' </summary>
    Private Class MDTToolGroupBlockCreator
        Inherits GoTool

#Region "Shared Class Fields"

        Private NotInheritable Class MyDrawRect
            Inherits GoRoundedRectangle

            ''' <summary>
            ''' Skips painting while the rectangle has zero width or height, such as before the
            ''' first mouse move.
            ''' </summary>
            Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal view As Northwoods.Go.GoView)
                If Me.Width <> 0 AndAlso Me.Height <> 0 Then
                    MyBase.Paint(g, view)
                End If
            End Sub

        End Class

#End Region

#Region "Fields"

        ''' <summary>
        ''' A semi-transparent (alpha 125) gradient box with a 3-pixel black border. It is added to
        ''' the document in the constructor and removed when the tool stops or the mouse is
        ''' cancelled.
        ''' </summary>
        Private ReadOnly _rect As New MyDrawRect With {.Pen = New Drawing.Pen(Drawing.Brushes.Black, 3),
                                                       .Visible = True, .Resizable = True, .ResizesRealtime = True,
                                                       .BrushStyle = GoBrushStyle.Gradient,
                                                       .BrushForeColor = Color.FromArgb(125, SystemColors.ControlLightLight),
                                                       .BrushMidColor = Color.FromArgb(125, SystemColors.ControlLight)}
        Private _startPt As PointF

#End Region

#Region "Properties"

        ''' <summary>
        ''' Sets the rectangle's location only. DoMouseMove measures from _startPt, which the
        ''' constructor takes from the last input point.
        ''' </summary>
        Public Property InitialPoint As PointF
            Get
                Return _rect.Location
            End Get
            Set(value As PointF)
                _rect.Location = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Sub [Stop]()
            MyBase.Stop()
            ' The rectangle is removed from the document first. Its location and size are still
            ' read afterwards to build the new group's bounds.
            Me.View.Document.Remove(_rect)
            View.Invalidate()
            If MyBase.TransactionResult <> "Escape" Then
                CType(Me.View, MDTGoView).OnGroupCreated(New RectangleF(Me._rect.Location, Me._rect.Size))
            End If
        End Sub

        Public Overrides Sub DoMouseMove()
            MyBase.DoMouseMove()

            Dim pt As PointF = Me.LastInput.DocPoint
            ' Normalises the rectangle so dragging in any direction works. For example, a start of
            ' (50, 80) and a pointer at (20, 120) give x=20, y=80, w=30, h=40.
            Dim x As Single = Math.Min(Me._startPt.X, pt.X)
            Dim y As Single = Math.Min(Me._startPt.Y, pt.Y)
            Dim w As Single = Math.Abs(pt.X - Me._startPt.X)
            Dim h As Single = Math.Abs(pt.Y - Me._startPt.Y)
            Me._rect.Bounds = New RectangleF(x, y, w, h)

            Me.View.Invalidate()
        End Sub

        Public Overrides Sub DoCancelMouse()
            MyBase.DoCancelMouse()
            Me.View.Document.Remove(_rect)
            View.Invalidate()
        End Sub

#End Region

#Region "Constructors/Destructors"

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
            view.Document.Add(_rect)
            Me._startPt = Me.LastInput.DocPoint
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Moves every relevant object by the pointer's offset from Origin, always applied to the
    ''' positions saved at the start. Holding Shift limits the move to the dominant axis, and Escape
    ''' restores the saved positions.
    ''' </summary>
    Private Class MDTToolDragging
        Inherits GoTool

#Region "Fields"

        ''' <summary>
        ''' Document-coordinate starting positions of the nodes and group boxes being moved, filled
        ''' once in the constructor.
        ''' </summary>
        Private _initPts As Dictionary(Of GoObject, PointF)

#End Region

#Region "Properties"

        Public Overrides Sub [Stop]()
            MyBase.Stop()

            ' On Escape, each object is put back at its saved location.
            If TransactionResult = "Escape" Then
                For Each kvp As KeyValuePair(Of GoObject, PointF) In _initPts
                    kvp.Key.Location = kvp.Value
                Next
            End If
        End Sub

        ''' <summary>
        ''' Set by the view to the document point where the drag tool was swapped in, which is the
        ''' reference for every offset.
        ''' </summary>
        Public Property Origin As PointF

#End Region

#Region "Methods"

        Public Overrides Sub DoMouseMove()
            If (Me.LastInput.Modifiers And Keys.Shift) = 0 Then
                ExecuteMove()
            Else
                ExecuteOrthogonalMove()
            End If
        End Sub

        Public Overrides Sub DoMouseUp()
            ' The release position is applied once more using the same Shift rule, so the final
            ' placement matches the last preview.
            MyBase.DoMouseUp()
            If (Me.LastInput.Modifiers And Keys.Shift) <> 0 Then
                ExecuteOrthogonalMove()
            Else
                ExecuteMove()
            End If
        End Sub

        Private Sub ExecuteMove()
            Dim pt As PointF = Me.LastInput.DocPoint

            ' For example, an origin of (100, 100) and a pointer at (130, 90) give an offset of
            ' (30, -10), so a node that started at (200, 50) goes to (230, 40). Objects that are
            ' not movable are skipped, and a zero offset changes nothing.
            Dim xDif As Single = pt.X - Me.Origin.X
            Dim yDif As Single = pt.Y - Me.Origin.Y

            If xDif <> 0 OrElse yDif <> 0 Then
                For Each kvp As KeyValuePair(Of GoObject, PointF) In _initPts
                    Dim go As GoObject = kvp.Key
                    If go.Movable Then
                        Dim ipt As PointF = kvp.Value
                        Dim x As Single = ipt.X + xDif
                        Dim y As Single = ipt.Y + yDif
                        go.Location = New PointF(x, y)
                    End If
                Next
            End If
        End Sub

        Private Sub ExecuteOrthogonalMove()
            Dim pt As PointF = Me.LastInput.DocPoint

            Dim xDif As Single = pt.X - Me.Origin.X
            Dim yDif As Single = pt.Y - Me.Origin.Y

            ' The larger absolute offset wins, and a tie goes to the vertical axis. With an offset
            ' of (30, -10), only x moves, so (200, 50) becomes (230, 50).
            Dim xDifDrag As Boolean = Math.Abs(xDif) > Math.Abs(yDif)

            For Each kvp As KeyValuePair(Of GoObject, PointF) In _initPts
                Dim go As GoObject = kvp.Key
                If go.Movable Then
                    Dim ipt As PointF = kvp.Value
                    Dim x As Single = ipt.X + If(xDifDrag, xDif, 0)
                    Dim y As Single = ipt.Y + If(xDifDrag, 0, yDif)
                    go.Location = New PointF(x, y)
                End If
            Next
        End Sub

        Private Sub LoadInitialPoints()
            ' Includes group boxes, so the selection, the topmost node under the click and any box
            ' there all move together.
            Dim pts As IReadOnlyCollection(Of GoObject) = MDTGoView.LoadToolRelevantObjects(Me.View, True)
            _initPts = New Dictionary(Of GoObject, PointF)(pts.Count)
            For Each go As GoObject In pts
                Dim gn As GoNode = TryCast(go, GoNode)
                Dim box As MDTGoGroupBox = TryCast(go, MDTGoGroupBox)
                If gn IsNot Nothing OrElse box IsNot Nothing Then
                    If gn IsNot Nothing Then
                        _initPts.Add(gn, gn.Location)
                    End If
                    If box IsNot Nothing Then
                        _initPts.Add(box, box.Location)
                    End If
                End If
            Next
        End Sub

#End Region

#Region "Constructors/Destructors"

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
            ' Positions are captured at construction, which happens on the first drag move, so
            ' objects are measured from where they were when the swap happened.
            LoadInitialPoints()
        End Sub

#End Region

    End Class

#End Region

End Class
