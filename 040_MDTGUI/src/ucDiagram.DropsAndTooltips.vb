' Handles the diagram's drag-and-drop, hover tooltips, design-option selector events, link-style
' toolbar settings and microgrid add/remove listeners. A drop either hands off to the dragged
' item's own DoDrop, or, for the feeder and load/generator bus markers, shows a modal
' configuration dialog and then builds buses, sections, generators, switches and lines into
' myMicrogrid, recording every addition in one UndoPack. Mouse moves collect the objects under the
' cursor, pick a foreground one and try the node, link and group tooltip builders in that order.
' Selector events recolor, highlight, scroll or set rebuild flags, and the link toolbar pushes its
' setting onto every link and the MDTGoLink defaults.
Imports System.ComponentModel

Imports Northwoods.Go

Partial Public Class ucDiagram
    Inherits MDTUserControl

    ''' <summary>
    ''' Collects the distinct EntityComplexOption values of the selected nodes and links. Other
    ''' selected objects, and elements whose option is Nothing, are skipped. An empty selection
    ''' gives an empty collection, and the 10 is only an initial capacity.
    ''' </summary>
    Private Function FindComplexOptions(fromSels As GoSelection) _
                                                       As Common.Collections.ICollection(Of IComplexOption)
        Dim res As New Common.Databinding.UIDHashSet(Of IComplexOption)(10)
        For Each o As GoObject In fromSels
            Dim theNode = TryCast(o, MDTGoNode)
            Dim theLink As MDTGoLink
            ' An object is tested as a link only when it is not a node, so the ElseIf below never
            ' reads theLink for a node.
            If theNode Is Nothing Then
                theLink = TryCast(o, MDTGoLink)
            End If
            If theNode IsNot Nothing Then
                Dim [option] = theNode.EntityComplexOption
                ' The Contains check keeps an option once even when several of its elements are
                ' selected together.
                If [option] IsNot Nothing AndAlso Not res.Contains([option]) Then
                    res.Add([option])
                End If
            ElseIf theLink IsNot Nothing Then
                Dim [option] = theLink.EntityComplexOption
                If [option] IsNot Nothing AndAlso Not res.Contains([option]) Then
                    res.Add([option])
                End If
            End If
        Next o
        Return res
    End Function

#Region "Popup Menu"

    Private Sub cmsDiagram_Opening(sender As Object, e As CancelEventArgs) _
                                                         Handles cmsDiagram.Opening
        ' (Decide whether to have the context (pop-up) menus show up.)

        e.Cancel = IsResultsDiagram

    End Sub

#End Region

#Region "Drag 'n Drop"

    ''' <summary>
    ''' The three data formats are tried in order. A DropNode payload carries its own drop logic and
    ''' ends the handler. The two marker types only signal which creation dialog to open. Data in
    ''' any other format is ignored.
    ''' </summary>
    Private Sub gvDiagram_DragDrop(sender As Object, e As DragEventArgs) _
                                                    Handles gvDiagram.DragDrop

        Dim nodeToDrop = TryCast(e.Data.GetData("DropNode"), DroppableDiagramItemRep)
        If nodeToDrop IsNot Nothing Then
            nodeToDrop.DoDrop(Me, e)
            Return
        ElseIf TypeOf e.Data.GetData("DropFeeder") Is FeederDragDropMarker Then
            MakeNewFeeder()
        ElseIf TypeOf e.Data.GetData("DropLoadGenBusSystem") Is LoadGenBusDragDropMarker Then
            MakeNewLoadGenBusSystem()
        End If

    End Sub

    ''' <summary>
    ''' Builds a chain: a substation bus, then one load bus per requested load, each linked to the
    ''' previous bus and carrying one LoadSection, which is wired directly or through a new switch.
    ''' Example: 2 loads with switches gives 3 buses, 2 sections, 2 switches and 6 lines (Sub–LB1,
    ''' LB1–SW, SW–section, LB1–LB2, LB2–SW, SW–section). Without switches the same case gives 4
    ''' lines.
    ''' </summary>
    Private Sub MakeNewFeeder()

        ' This type is basically a modal version of ucConfigDroppedFeeder designed specifically for use as a dialog.
        Dim uc As New ucConfigDroppedFeeder

        Dim dlg As New Common.GUI.Util.BasicDialog(Of ucConfigDroppedFeeder)("Feeder Properties", uc, True, True)

        ' Any dialog result other than Cancel commits the settings.
        If dlg.ShowDialog <> DialogResult.Cancel Then

            ' Commit the changes.
            Dim numLoads As Integer = uc.NumberOfLoads
            Dim switchesOnLoads As Boolean = uc.IncludeSwitchesOnLoads

            ' Set up the Undos.
            Dim undos As New Common.Undoing.UndoPack("Create a new feeder with " & numLoads & " loads.")

            ' First, create the substation load bus.
            Dim subLoad = New Bus(myMicrogrid, Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("Substation", 1, myMicrogrid.Busses,
                                                                                         True, False))
            ' Every Add and endpoint change below takes the same undos, so the whole feeder is
            ' undone as one step.
            myMicrogrid.Busses.Add(subLoad, undos)
            ' prevBus is the current tail of the chain. Each new load bus is linked to it and then
            ' becomes the new tail.
            Dim prevBus As Bus = subLoad

            ' Now, create the rest.
            Dim numBusses As Integer = 1 + numLoads
            Dim busses As New Common.Collections.List(Of Bus)(numBusses)
            busses.Add(subLoad)
            Dim sections As New Common.Collections.List(Of LoadSection)(numLoads)

            ' A count of zero or less skips the loop and leaves only the substation bus.
            For i As Integer = 1 To numLoads
                Dim loadBus = New Bus(myMicrogrid, Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("LB", 1, myMicrogrid.Busses,
                                                                                         True, False))
                myMicrogrid.Busses.Add(loadBus, undos)
                busses.Add(loadBus)

                ' Add a link from the previous bus.
                MakeLine(myMicrogrid, prevBus, loadBus, undos)

                ' Remember the current bus.
                prevBus = loadBus

                ' The section is named after its load bus's StringID, so sections trace back to
                ' their bus by name.
                Dim sctn = New LoadSection(loadBus, Common.Identified.UtilFuncs.GenerateTempName(Of Bus)(loadBus.StringID & " Load", 1,
                                                               myMicrogrid.Busses,
                                                               True, False))
                loadBus.LoadSections.Add(sctn, undos)
                sections.Add(sctn)

                ' Add a switch, if desired for this element.
                If switchesOnLoads = True Then
                    ' Each switch name starts from its load bus's StringID and is made unique
                    ' against the microgrid's Switches.
                    Dim sw = New Switch(myMicrogrid, Common.Identified.UtilFuncs.GenerateTempName(Of Switch)(loadBus.StringID & " Switch", 1,
                                                                   myMicrogrid.Switches,
                                                                   True, False))
                    myMicrogrid.Switches.Add(sw, undos)
                    MakeLine(myMicrogrid, loadBus, sw, undos)
                    MakeLine(myMicrogrid, sw, sctn, undos)
                Else
                    MakeLine(myMicrogrid, loadBus, sctn, undos)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Creates a line between fn and sn in forMG, not myMicrogrid, so this Shared helper works on
    ''' any microgrid. Both endpoints are set and the default name applied before the line is added
    ''' to forMG.Lines. Every change goes to undos, and the new line is returned.
    ''' </summary>
    Private Shared Function MakeLine(forMG As Microgrid, fn As IMicrogridNode, sn As IMicrogridNode,
                              undos As Common.Undoing.IUndoPack) As Line
        Dim newLine = New Line(forMG)
        newLine.FirstNode(undos) = fn
        newLine.SecondNode(undos) = sn
        newLine.ResetToDefaultName()
        forMG.Lines.Add(newLine, undos)
        Return newLine
    End Function

    ''' <summary>
    ''' Creates a load bus and a generator bus joined by a direct line, with no switch. It then
    ''' hangs the requested loads off the load bus, and every generator type and the batteries off
    ''' the generator bus, through MakeBusEntities. Every step uses one UndoPack.
    ''' </summary>
    Private Sub MakeNewLoadGenBusSystem()

        ' This type is basically a modal version of ucConfigLoadGenBusSystem designed specifically for use as a dialog.
        Dim uc As New ucConfigLoadGenBusSystem

        Dim dlg As New Common.GUI.Util.BasicDialog(Of ucConfigLoadGenBusSystem)("Load/Generator Bus System Properties",
                                                               uc, True, True)

        If dlg.ShowDialog <> DialogResult.Cancel Then

            ' Set up the Undos.
            Dim undos As New Common.Undoing.UndoPack("Create new load/generation bus system.")
            Dim initCoord As PointF = gvDiagram.LastInput.DocPoint

            ' First, create the load bus.
            Dim loadBusName As String = Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("Load Bus", 1, myMicrogrid.Busses,
                                                                                     True, False)
            Dim loadBus As New Bus(myMicrogrid, loadBusName)
            myMicrogrid.Busses.Add(loadBus, undos)

            ' Then, the generator bus.
            Dim genBusName As String = Common.Identified.UtilFuncs.GenerateTempName(Of Bus)("Generator Bus", 1, myMicrogrid.Busses,
                                                                                     True, False)
            Dim genBus As New Bus(myMicrogrid, genBusName)
            myMicrogrid.Busses.Add(genBus, undos)

            ' Now, make a path.
            MakePath(loadBus, False, genBus, undos)

            ' Prep to make all of the load/gen elements.
            Dim putSwitchesOnLoads As Boolean = uc.PutSwitchesOnLoads
            ' Generators and batteries both use the generator switch flag. Only load sections use
            ' the load flag.
            Dim putSwitchesOnGenerators As Boolean = uc.PutSwitchesOnGenerators

            ' First, loads.
            MakeBusEntities(Of ILoadSection)(loadBus, uc.NumberLoadSections, putSwitchesOnLoads, "Load",
                            Function(onBus, entName) New LoadSection(onBus, entName),
                            Function(onBus) onBus.LoadSections, undos)

            ' Then, generators.
            MakeBusEntities(Of DieselGenerator)(genBus, uc.NumberDieselGenerators, putSwitchesOnGenerators, "Diesel",
                            Function(onBus, entName) New DieselGenerator(onBus, entName),
                            Function(onBus) onBus.DieselGenerators, undos)
            ' Each call adds one entity type. A count of zero for a type adds nothing for it.
            MakeBusEntities(Of NaturalGasGenerator)(genBus, uc.NumberNaturalGasGenerators, putSwitchesOnGenerators, "Natural Gas",
                            Function(onBus, entName) New NaturalGasGenerator(onBus, entName),
                            Function(onBus) onBus.NaturalGasGenerators, undos)
            MakeBusEntities(Of PropaneGenerator)(genBus, uc.NumberPropaneGenerators, putSwitchesOnGenerators, "Propane",
                            Function(onBus, entName) New PropaneGenerator(onBus, entName),
                            Function(onBus) onBus.PropaneGenerators, undos)
            MakeBusEntities(Of SolarGenerator)(genBus, uc.NumberSolarGenerators, putSwitchesOnGenerators, "Solar",
                            Function(onBus, entName) New SolarGenerator(onBus, entName),
                            Function(onBus) onBus.SolarGenerators, undos)
            MakeBusEntities(Of WindGenerator)(genBus, uc.NumberWindGenerators, putSwitchesOnGenerators, "Wind",
                            Function(onBus, entName) New WindGenerator(onBus, entName),
                            Function(onBus) onBus.WindGenerators, undos)
            MakeBusEntities(Of HydroGenerator)(genBus, uc.NumberHydroGenerators, putSwitchesOnGenerators, "Hydro",
                            Function(onBus, entName) New HydroGenerator(onBus, entName),
                            Function(onBus) onBus.HydroGenerators, undos)

            ' Finally, batteries.
            MakeBusEntities(Of Battery)(genBus, uc.NumberBatteries, putSwitchesOnGenerators, "Battery",
                            Function(onBus, entName) New Battery(onBus, entName),
                            Function(onBus) onBus.Batteries, undos)


        End If

    End Sub

    ''' <summary>
    ''' entMaker builds an entity on forBus, and listGetter picks the bus collection that stores it.
    ''' That collection is also the scope for name uniqueness. The EntT constraint to IMicrogridNode
    ''' lets each new entity be passed to MakePath. Example: numEnts 3 with tag "Solar" adds three
    ''' SolarGenerators with distinct temporary names. Each is wired to the bus, through its own
    ''' switch when makeSwitch is True.
    ''' </summary>
    Private Sub MakeBusEntities(Of EntT As IMicrogridNode) _
                               (forBus As Bus, numEnts As Integer, makeSwitch As Boolean, nameTag As String,
                                entMaker As Func(Of Bus, String, EntT),
                                listGetter As Func(Of Bus, Common.Databinding.IKeyedCollectionWithUndo(Of Guid, EntT)),
                                undos As Common.Undoing.UndoPack)
        ' (Creates new entities on the provided bus, also making new Switches as well if desired.)

        Dim entList = listGetter(forBus)

        ' Zero or negative counts create nothing.
        For i As Integer = 1 To numEnts
            ' Names are made unique only within this bus's list for the entity type, not across
            ' the whole microgrid.
            Dim layerName As String = Common.Identified.UtilFuncs.GenerateTempName(Of EntT)(nameTag, 1, entList, True, False)
            Dim ent = entMaker(forBus, layerName)
            entList.Add(ent, undos)

            ' Connect them.
            MakePath(forBus, makeSwitch, ent, undos)

        Next i

    End Sub

    ''' <summary>
    ''' Connects endNode to toBus with one line, or with two lines through a new switch when
    ''' makeSwitch is True. Returns that switch, or Nothing when no switch was made.
    ''' </summary>
    Private Function MakePath(toBus As Bus, makeSwitch As Boolean, endNode As IMicrogridNode,
                              undos As Common.Undoing.IUndoPack) As Switch

        Dim newSwitch As Switch = Nothing

        ' The generic "Switch" tag is made unique against every switch in the microgrid.
        If makeSwitch Then
            Dim sw = New Switch(myMicrogrid, Common.Identified.UtilFuncs.GenerateTempName(Of Switch)("Switch", 1,
                                                             myMicrogrid.Switches, True, False))
            myMicrogrid.Switches.Add(sw, undos)
            newSwitch = sw
        End If

        ' Connect the new layer to the source Bus (with the switch in the middle, if present).
        MakeLine(myMicrogrid, toBus, If(newSwitch, endNode), undos)
        ' The second leg, from the switch to the end node, exists only when a switch was made.
        ' Otherwise the line above already ends at endNode.
        If newSwitch IsNot Nothing Then MakeLine(myMicrogrid, newSwitch, endNode, undos)

        Return newSwitch

    End Function

    ''' <summary>
    ''' The effect starts as None, so data in an unrecognized format refuses the drop. The feeder
    ''' and load/generator markers allow any effect, and nothing is checked until the actual drop.
    ''' </summary>
    Private Sub gvDiagram_DragOver(sender As Object, e As DragEventArgs) _
                                                    Handles gvDiagram.DragOver

        ' (Changes to a copy if CTRL pressed.)
        e.Effect = DragDropEffects.None

        Dim nodeRep = TryCast(e.Data.GetData("DropNode"), DroppableDiagramItemRep)
        If nodeRep IsNot Nothing Then
            ' Validation runs against the object under the view's last input point, converted to
            ' document coordinates.
            Dim item = Me.GetObjectAtPoint(gvDiagram.LastInput.DocPoint, True, True, True, False)
            Dim res = nodeRep.IsDropEffectAllowed(item, e)
            ' The drop is refused when the returned log has errors. That same log is rendered as
            ' an HTML table and shown as the tooltip, so the user sees why.
            e.Effect = If(res.Second.HasErrors, DragDropEffects.None, GetSpecifiedEffect(e))
            SetToolTip(Common.Logging.UtilFuncs.HTMLTabularLogData(res.Second, False, False, 8, True))
            Return
        ElseIf TypeOf e.Data.GetData("DropFeeder") Is FeederDragDropMarker Then
            e.Effect = DragDropEffects.All
        End If

        If TypeOf e.Data.GetData("DropLoadGenBusSystem") Is LoadGenBusDragDropMarker Then
            e.Effect = DragDropEffects.All
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Does nothing until a tooltip control exists. Hit-testing is done in document coordinates. A
    ''' hit on a link indicator adds that indicator's link to the hit set.
    ''' </summary>
    Private Sub gvDiagram_MouseMove(sender As Object, e As MouseEventArgs) _
                                                      Handles gvDiagram.MouseMove
        Dim uo = UndoStack
        If toolTip Is Nothing Then Exit Sub

        ' Node/Link tooltips.

        Dim dp As PointF = gvDiagram.ConvertViewToDoc(e.Location)
        Dim objs As IGoCollection = GetObjectsAtPoint(dp, True, True, True, True)
        ' In addition, see whether any link indicators happened to be hit.
        Dim indicator As GoObject = GetLinkIndicatorAtPoint(dp)
        If indicator IsNot Nothing Then objs.Add(indicator)

        ' With nothing under the cursor, the tooltip is cleared.
        If objs.Count = 0 Then
            SetToolTip(String.Empty)
            Exit Sub
        ElseIf e.Button = Windows.Forms.MouseButtons.None Then
            Dim theObj As GoObject = FindForeObject(objs)
            If Not PutTooltipOnNode(theObj, e.Location) Then
                If Not PutTooltipOnLink(theObj, e.Location) Then
                    If Not PutTooltipOnGroup(theObj, e.Location) Then
                        SetToolTip(String.Empty)
                    End If
                End If
            End If
        ElseIf objs.Count = 1 Then      ' Check if we are relinking, and suppress the tooltips if so.
            If Not gvDiagram.IsRelinking Then
                SetToolTip(String.Empty)
            ElseIf gvDiagram.RelinkingInfo.Link Is objs.First Then
                SetToolTip(String.Empty)
            End If
        ElseIf gvDiagram.IsLinking Then
            Dim anyNodes As Boolean = False
            For Each o As GoObject In objs
                If TypeOf o Is GoNode Then
                    anyNodes = True
                    Exit For
                End If
            Next o
            If Not anyNodes Then SetToolTip(String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Also returns True for an empty collection, since the loop has nothing to reject.
    ''' </summary>
    Private Shared Function AllObjsAreBoxes(objs As IGoCollection) As Boolean
        ' (Returns True if all of the GoObjects in objs are group boxes.)
        For Each o As GoObject In objs
            If Not TypeOf o Is MDTGoGroupBox Then Return False
        Next o
        Return True
    End Function

    ''' <summary>
    ''' Scans every document object and returns the first MDTGoLink that has an indicator containing
    ''' the point. It returns the link itself, not the indicator.
    ''' </summary>
    Private Function GetLinkIndicatorAtPoint(docPt As PointF) As GoObject

        ' CInt rounds half to even, so a point at (10.5, 3.6) is tested as (10, 4).
        Dim pt As New Point(CInt(docPt.X), CInt(docPt.Y))
        For Each o As GoObject In gvDiagram.Document
            Dim link = TryCast(o, MDTGoLink)
            If link IsNot Nothing Then
                Dim indicatorList As IReadOnlyList(Of DiagramIndicator) = link.DiagramIndicators
                For Each indicator As DiagramIndicator In indicatorList
                    If indicator.ContainsPoint(pt) Then
                        Return o
                    End If
                Next
            End If
        Next o

        Return Nothing
    End Function

    ''' <summary>
    ''' Picks the object to describe. The first MDTGoNode wins at once; otherwise the first link;
    ''' otherwise the first group box. Other types are ignored. The char records what theObj holds:
    ''' "u" for nothing yet, "l" for a link, "b" for a box. A one-element collection is returned as
    ''' is, whatever its type. Example: [box, link, box] first stores the box, the link replaces it,
    ''' the second box is ignored, and the result is the link.
    ''' </summary>
    Private Shared Function FindForeObject(inCol As IGoCollection) As GoObject
        If inCol Is Nothing OrElse inCol.Count = 0 Then Return Nothing
        If inCol.Count = 1 Then Return inCol.First
        Dim theObj As GoObject = Nothing
        Dim theObjType As Char = "u"c
        For Each o As GoObject In inCol
            Dim theNode As MDTGoNode = TryCast(o, MDTGoNode)
            If theNode IsNot Nothing Then Return theNode
            Dim link As MDTGoLink = TryCast(o, MDTGoLink)
            ' Once a link is held, later links do not replace it.
            If link IsNot Nothing AndAlso theObjType <> "l"c Then
                theObjType = "l"c
                theObj = link
                Continue For
            End If
            Dim comment As MDTGoGroupBox = TryCast(o, MDTGoGroupBox)
            ' A box is stored only if neither a link nor an earlier box has been stored.
            If comment IsNot Nothing AndAlso theObjType <> "l"c AndAlso theObjType <> "b"c Then
                theObjType = "b"c
                theObj = comment
                Continue For
            End If
        Next o
        Return theObj
    End Function

    ''' <summary>
    ''' Returns False for non-nodes so the caller can try the next builder. The result is True only
    ''' when tooltip text was produced. Note that an empty text is still set first.
    ''' </summary>
    Private Function PutTooltipOnNode(onObj As GoObject, mousePt As Point) As Boolean
        Dim theNode As MDTGoNode = TryCast(onObj, MDTGoNode)
        If theNode Is Nothing Then Return False

        ' Display the tooltip for this node.
        Dim dp As PointF = gvDiagram.ConvertViewToDoc(mousePt)
        ' Hovering the error icon shows the node's error log as an HTML table instead of its
        ' normal tooltip.
        If theNode.HasVisibleErrorIndicator AndAlso theNode.IsOnErrorIcon(dp) Then
            SetToolTip(Common.Logging.UtilFuncs.HTMLTabularLogData(theNode.ErrorLog, False, True, 8, True))
            Return True
        End If

        ' The unit system here is always WNTR, and the text depends on the current realization.
        Dim unitSys = Driver.Units.WNTR
        Dim tt As String = theNode.GetTooltipText(dp, CurrentRealization, unitSys, True)
        SetToolTip(tt)
        Return Not String.IsNullOrEmpty(tt)
    End Function

    ''' <summary>
    ''' Same steps as PutTooltipOnNode, applied to MDTGoLink: the error-icon log first, then the
    ''' link's own text.
    ''' </summary>
    Private Function PutTooltipOnLink(onObj As GoObject, mousePt As Point) As Boolean
        Dim link As MDTGoLink = TryCast(onObj, MDTGoLink)
        If link Is Nothing Then Return False

        ' Display the tooltip for this link.
        Dim dp As PointF = gvDiagram.ConvertViewToDoc(mousePt)
        If link.HasVisibleErrorIndicator AndAlso link.IsOnErrorIcon(dp) Then
            SetToolTip(Common.Logging.UtilFuncs.HTMLTabularLogData(link.ErrorLog, False, True, 8, True))
            Return True
        End If

        Dim unitSys = Driver.Units.WNTR
        Dim tt As String = link.GetTooltipText(dp, CurrentRealization, unitSys, True)
        SetToolTip(tt)
        Return Not String.IsNullOrEmpty(tt)
    End Function

    ''' <summary>
    ''' Group boxes get no error-icon check and no unit system. Only their text for the current
    ''' realization is shown.
    ''' </summary>
    Private Function PutTooltipOnGroup(onObj As GoObject, mousePt As Point) As Boolean
        Dim group As MDTGoGroupBox = TryCast(onObj, MDTGoGroupBox)
        If group Is Nothing Then Return False

        Dim dp As PointF = gvDiagram.ConvertViewToDoc(mousePt)
        Dim tt As String = group.GetTooltipText(dp, CurrentRealization, True)
        SetToolTip(tt)
        Return Not String.IsNullOrEmpty(tt)
    End Function

#Region "Design Option Selector"

    ''' <summary>
    ''' Scrolls the diagram so the bounds of every Go object in the option's current realization are
    ''' visible, padded by DEF_PAD. It does nothing when there is no realization or it has no
    ''' diagram objects.
    ''' </summary>
    Private Sub ucDesOptSelector_OptionComboDoubleClicked(sender As Object, args As OptionEventArgs) _
                                                      Handles ucDesOptSelector.OptionComboDoubleClicked
        ' Navigate to the appropriate decision, if possible.
        Dim r = ucDesOptSelector.GetCurrentRealization(args.DesignOption)
        If r Is Nothing Then Return

        Dim theGoObjects = GetGoObjects(r)
        If theGoObjects.Count > 0 Then
            ScrollRectIntoView(ComputeBounds(theGoObjects), DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)
        End If
    End Sub

    ''' <summary>
    ''' When the selector's entry for the option is False, Color.Empty is applied instead, removing
    ''' the coloring.
    ''' </summary>
    Private Sub ucDesOptSelector_OptionCheckBoxCheckChanged(sender As Object, args As OptionEventArgs) _
                                                      Handles ucDesOptSelector.OptionCheckBoxCheckChanged
        ' Highlight the elements of the current realization with color.
        Dim option1 = args.DesignOption
        Dim r = ucDesOptSelector.GetCurrentRealization(option1)
        Dim c = If(ucDesOptSelector(option1), args.Color, Color.Empty)
        ColorAllDiagramElements(r, c)
    End Sub

    Private Sub ucDesOptSelector_OptionComboEntered(sender As Object, e As OptionEventArgs) _
                                                      Handles ucDesOptSelector.OptionComboEntered
        ' Highlight the elements of the current realization with color.
        HighlightOptionCombo(e, e.Color)
    End Sub

    Private Sub ucDesOptSelector_OptionComboExited(sender As Object, e As OptionEventArgs) _
                                                      Handles ucDesOptSelector.OptionComboExited
        ' "Dim" the elements of the current realization.
        HighlightOptionCombo(e, Color.Empty)
    End Sub

    ''' <summary>
    ''' Enter and exit share this helper. Exit passes Color.Empty to remove the solid highlight that
    ''' enter drew.
    ''' </summary>
    Private Sub HighlightOptionCombo(args As OptionEventArgs, c As Color)
        Dim option1 = args.DesignOption
        Dim r = ucDesOptSelector.GetCurrentRealization(option1)
        HighlightAllDiagramElements(r, c, Drawing2D.DashStyle.Solid)
    End Sub

    ''' <summary>
    ''' A rebuild is always requested. The path, voltage-area and subgrid reloads are set only for a
    ''' MicrogridDesignOption. Any other option assigns False to those three flags, overwriting an
    ''' earlier True.
    ''' </summary>
    Private Sub ucDesOptSelector_OptionRealizationChanged(sender As Object, args As OptionEventArgs) _
                                                      Handles ucDesOptSelector.OptionRealizationChanged
        ' The diagram needs to be rebuilt to show the new option.
        Dim isMicrogridDesignOption As Boolean = TypeOf args.DesignOption Is MicrogridDesignOption
        NeedsRebuild = True
        NeedsPathReload = isMicrogridDesignOption
        NeedsVoltAreaReload = isMicrogridDesignOption
        NeedsSubGridReload = isMicrogridDesignOption
    End Sub

#End Region

#Region "Link Type"

    ''' <summary>
    ''' Applies the chosen stroke style to every GoLink in the document, not only MDTGoLink. It then
    ''' makes that style the shared default for new links and stores it as an integer under
    ''' "StrokeStyle" when a configuration exists.
    ''' </summary>
    Private Sub tsComboLinkType_SelectedIndexChanged(sender As Object, e As EventArgs) _
                                                       Handles tsComboLinkType.SelectedIndexChanged
        Dim itm = TryCast(tsComboLinkType.SelectedItem, LinkComboEntry)
        If itm Is Nothing Then Return

        ' First, change the style of all of the link currently in on this diagram.
        Dim ss = itm.StrokeStyle
        For Each o As GoObject In gvDiagram.Document
            Dim link = TryCast(o, GoLink)
            If link IsNot Nothing Then link.Style = ss
        Next o

        ' Set the default stroke style.
        MDTGoLink.DEFAULT_STYLE = ss
        If _config IsNot Nothing Then _config.ConfigurationEntry("StrokeStyle") = CInt(ss)
    End Sub

    ''' <summary>
    ''' Sets orthogonal routing on every existing link and on the default for new links.
    ''' </summary>
    Private Sub tsbOrthogonal_CheckedChanged(sender As Object, e As EventArgs) _
                                                        Handles tsbOrthogonal.CheckedChanged
        Dim isChecked As Boolean = tsbOrthogonal.Checked

        ' Set the Orthogonal flag for all of the links on this diagram.
        For Each o As GoObject In gvDiagram.Document
            Dim link = TryCast(o, GoLink)
            If link IsNot Nothing Then link.Orthogonal = isChecked
        Next o

        ' Set the default.
        MDTGoLink.DEFAULT_ORTHO = isChecked

        ' Only turning orthogonal routing off requests a rebuild. Turning it on just updates the
        ' links in place.
        If Not isChecked Then
            NeedsRebuild = True
        End If
    End Sub

#End Region

#Region "Listeners"

    ''' <summary>
    ''' Node and transformer events are forwarded unchanged to the shared OnAddedItem and
    ''' OnRemovedItem.
    ''' </summary>
    Private Sub myMicrogrid_AddedNode(sender As Microgrid,
                                      args As Common.Events.ModifiedListWithUndoEventArgs(Of Node)) _
                                         Handles myMicrogrid.AddedNode

        OnAddedItem(sender, args)

    End Sub

    Private Sub myMicrogrid_RemovedNode(sender As Microgrid,
                                        args As Common.Events.ModifiedListWithUndoEventArgs(Of Node)) _
                                           Handles myMicrogrid.RemovedNode

        OnRemovedItem(sender, args)

    End Sub

    Private Sub myMicrogrid_AddedTransformer(sender As Microgrid,
                                             args As Common.Events.ModifiedListWithUndoEventArgs(Of Transformer)) _
                                                Handles myMicrogrid.AddedTransformer

        OnAddedItem(sender, args)

    End Sub

    Private Sub myMicrogrid_RemovedTransformer(sender As Microgrid,
                                               args As Common.Events.ModifiedListWithUndoEventArgs(Of Transformer)) _
                                                  Handles myMicrogrid.RemovedTransformer

        OnRemovedItem(sender, args)

    End Sub

    Private Sub myMicrogrid_AddedSwitch(sender As Microgrid,
                                        args As Common.Events.ModifiedListWithUndoEventArgs(Of Switch)) _
                                                Handles myMicrogrid.AddedSwitch

        OnAddedItem(sender, args)
        ' Switches also report default-state changes to this control. The handler is added only
        ' after the switch's diagram item is handled by OnAddedItem.
        AddHandler args.Item.ChangedDefaultState, AddressOf OnSwitchChangedDefaultState

    End Sub

    Private Sub myMicrogrid_RemovedSwitch(sender As Microgrid,
                                        args As Common.Events.ModifiedListWithUndoEventArgs(Of Switch)) _
                                                Handles myMicrogrid.RemovedSwitch

        OnRemovedItem(sender, args)
        ' The matching RemoveHandler stops a removed switch from still raising ChangedDefaultState
        ' into this control.
        RemoveHandler args.Item.ChangedDefaultState, AddressOf OnSwitchChangedDefaultState

    End Sub

#End Region

End Class
