Imports System.ComponentModel
Imports Common.Events
Imports Common.Identified
Imports Northwoods.Go

Partial Public Class ucDiagram

#Region "Node construction"

    ''' <summary>
    ''' Makes the diagram node of a microgrid element when it is an <typeparamref name="EntT"/>,
    ''' or returns Nothing so the caller tries the next type. On a results diagram the element's
    ''' specification and statistics are read from the microgrid realization being shown.
    ''' </summary>
    Private Function MakeMGNode(Of EntT As Class, SpecT As Class, StatT As Class) _
        (element As Object, gnode As Microgrid.GNode,
         specGetter As Func(Of MicrogridRealization, EntT, SpecT),
         statGetter As Func(Of MicrogridRealization, EntT, StatT),
         maker As Func(Of EntT, MDTGoView, Boolean, SpecT, StatT, MDTGoNode)) As MDTGoNode

        Dim ent As EntT = TryCast(element, EntT)
        If ent Is Nothing Then Return Nothing

        Dim isResults As Boolean = Me.IsResultsDiagram
        Dim spec As SpecT = Nothing
        Dim stats As StatT = Nothing
        If isResults AndAlso _mgr IsNot Nothing Then
            spec = specGetter(_mgr, ent)
            stats = statGetter(_mgr, ent)
        End If
        Return maker(ent, gvDiagram, isResults, spec, stats)
    End Function

#End Region

#Region "Asset collections"

    ''' <summary>
    ''' Every node and link of the diagram that stands for a power (electrical, fuel or thermal)
    ''' element; group boxes are added when <paramref name="inclGroupBoxes"/> is True.
    ''' </summary>
    Private Function GetAllMicrogridAssets(inclGroupBoxes As Boolean) As IGoCollection
        Return CollectDiagramObjects(False, inclGroupBoxes)
    End Function

    ''' <summary>
    ''' Every node and link of the diagram that stands for a water network element; group boxes
    ''' are added when <paramref name="inclGroupBoxes"/> is True.
    ''' </summary>
    Private Function GetAllWaterAssets(inclGroupBoxes As Boolean) As IGoCollection
        Return CollectDiagramObjects(True, inclGroupBoxes)
    End Function

    Private Function CollectDiagramObjects(water As Boolean, inclGroupBoxes As Boolean) As IGoCollection
        Dim result As New GoCollection()
        If gvDiagram Is Nothing OrElse gvDiagram.Document Is Nothing Then Return result
        For Each o As GoObject In gvDiagram.Document
            Dim nd = TryCast(o, MDTGoNode)
            If nd IsNot Nothing Then
                If nd.IsWaterNode = water Then result.Add(nd)
                Continue For
            End If
            Dim lnk = TryCast(o, MDTGoLink)
            If lnk IsNot Nothing Then
                If (TypeOf lnk Is WaterPipeDiagramLink) = water Then result.Add(lnk)
                Continue For
            End If
            If inclGroupBoxes AndAlso TypeOf o Is MDTGoGroupBox Then result.Add(o)
        Next o
        Return result
    End Function

#End Region

#Region "Scrolling"

    Private Sub ScrollRectIntoView(rect As RectangleF, Optional padding As SizeF = Nothing,
                                   Optional speed As UtilFuncs.ViewSizeAndScroller.SpeedEnum = UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
        ' The manager is made when the control is initialised (ucDiagram.Setup.vb).
        _viewScrollMgr?.ScrollRectIntoView(rect, padding, speed)
    End Sub

#End Region

#Region "Highlight buttons"

    ''' <summary>
    ''' The highlight buttons of the power toolstrip, each with the element type it counts and
    ''' the method that highlights (or, with Color.Empty, clears) its elements.
    ''' </summary>
    Private Function HighlightButtons() As IEnumerable(Of Tuple(Of ToolStripButton, Type, Action(Of Color)))
        Return New Tuple(Of ToolStripButton, Type, Action(Of Color))() {
            Tuple.Create(tsbHighlightBusses, GetType(Bus), New Action(Of Color)(AddressOf HighlightAllBusses)),
            Tuple.Create(tsbHighlightNodes, GetType(Node), New Action(Of Color)(AddressOf HighlightAllNodes)),
            Tuple.Create(tsbHighlightDieselGens, GetType(DieselGenerator), New Action(Of Color)(AddressOf HighlightAllDieselGens)),
            Tuple.Create(tsbHighlightDieselTanks, GetType(DieselTank), New Action(Of Color)(AddressOf HighlightAllDieselTanks)),
            Tuple.Create(tsbHighlightNatGasGens, GetType(NaturalGasGenerator), New Action(Of Color)(AddressOf HighlightAllNatGasGens)),
            Tuple.Create(tsbHighlightPropaneGens, GetType(PropaneGenerator), New Action(Of Color)(AddressOf HighlightAllPropaneGens)),
            Tuple.Create(tsbHighlightPropaneTanks, GetType(PropaneTank), New Action(Of Color)(AddressOf HighlightAllPropaneTanks)),
            Tuple.Create(tsbHighlightWind, GetType(WindGenerator), New Action(Of Color)(AddressOf HighlightAllWindGens)),
            Tuple.Create(tsbHighlightSolar, GetType(SolarGenerator), New Action(Of Color)(AddressOf HighlightAllSolarGens)),
            Tuple.Create(tsbHighlightHydro, GetType(HydroGenerator), New Action(Of Color)(AddressOf HighlightAllHydroGens)),
            Tuple.Create(tsbHighlightBatteries, GetType(Battery), New Action(Of Color)(AddressOf HighlightAllBatteries)),
            Tuple.Create(tsbHighlightUPSs, GetType(UninterruptiblePowerSupply), New Action(Of Color)(AddressOf HighlightAllUPSs)),
            Tuple.Create(tsbHighlightSwitches, GetType(Switch), New Action(Of Color)(AddressOf HighlightAllSwitches)),
            Tuple.Create(tsbHighlightTransformers, GetType(Transformer), New Action(Of Color)(AddressOf HighlightAllTransformers)),
            Tuple.Create(tsbHighlightInverters, GetType(Inverter), New Action(Of Color)(AddressOf HighlightAllInverters)),
            Tuple.Create(tsbHighlightLoads, GetType(ILoadSection), New Action(Of Color)(AddressOf HighlightAllLoads)),
            Tuple.Create(tsbHighlightThermLoads, GetType(ThermalLoad), New Action(Of Color)(AddressOf HighlightAllThermalLoads)),
            Tuple.Create(tsbHighlightLines, GetType(Line), New Action(Of Color)(AddressOf HighlightAllLines))
        }
    End Function

    ''' <summary>After a rebuild the new diagram objects get the highlights of the checked buttons again.</summary>
    Private Sub ReApplyAllHighlights()
        If myMicrogrid Is Nothing Then Exit Sub
        For Each hb In HighlightButtons()
            If hb.Item1 IsNot Nothing AndAlso hb.Item1.Checked Then hb.Item3.Invoke(Color.Yellow)
        Next hb
    End Sub

    ''' <summary>Each highlight button shows, as "(n)", how many of its elements the diagram holds.</summary>
    Private Sub ResetHighlightButtonText()
        Dim counts As New Dictionary(Of Type, Integer)()
        If gvDiagram IsNot Nothing AndAlso gvDiagram.Document IsNot Nothing Then
            For Each o As GoObject In gvDiagram.Document
                Dim he = TryCast(o, IHasEntity)
                If he Is Nothing Then Continue For
                Dim ent As IEntity = he.GetEntity()
                If ent Is Nothing Then Continue For
                For Each hb In HighlightButtons()
                    If hb.Item2.IsInstanceOfType(ent) Then
                        Dim c As Integer = 0
                        counts.TryGetValue(hb.Item2, c)
                        counts(hb.Item2) = c + 1
                    End If
                Next hb
            Next o
        End If
        For Each hb In HighlightButtons()
            If hb.Item1 Is Nothing Then Continue For
            Dim c As Integer = 0
            counts.TryGetValue(hb.Item2, c)
            hb.Item1.Text = "(" & CStr(c) & ")"
        Next hb
    End Sub

    ''' <summary>The elements of the realization chosen for each design option are highlighted again after a rebuild.</summary>
    Private Sub ReApplyDesignOptionComboHighlights()
        ' The combos highlight only while the mouse is over them; a rebuild happens after the
        ' mouse has left, so the new objects start plain.
        If myMicrogrid Is Nothing Then Exit Sub
        For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
            Dim r = ucDesOptSelector.GetCurrentRealization(mdo)
            If r IsNot Nothing Then HighlightAllDiagramElements(r, Color.Empty, Drawing2D.DashStyle.Solid)
        Next mdo
    End Sub

#End Region

#Region "Group box properties tab"

    ''' <summary>Fills the group box tab with one property panel per group box of the diagram.</summary>
    Private Sub ReloadGroupBoxPropertiesTab()
        panNodeBoxes.SuspendLayout()
        Try
            For Each c As Control In panNodeBoxes.Controls.Cast(Of Control)().ToList()
                Dim ed = TryCast(c, ucEditNodeGroupBoxProps)
                If ed IsNot Nothing Then
                    RemoveHandler ed.Entered, AddressOf groupBoxEditor_Entered
                    RemoveHandler ed.Exited, AddressOf groupBoxEditor_Exited
                    RemoveHandler ed.DoubleClicked, AddressOf groupBoxEditor_DoubleClicked
                End If
                panNodeBoxes.Controls.Remove(c)
                c.Dispose()
            Next c
            If gvDiagram Is Nothing OrElse gvDiagram.Document Is Nothing Then Exit Try
            Dim boxes As New List(Of MDTGoGroupBox)()
            For Each o As GoObject In gvDiagram.Document
                Dim box = TryCast(o, MDTGoGroupBox)
                If box IsNot Nothing AndAlso box.NodeGroup IsNot Nothing Then boxes.Add(box)
            Next o
            ' Docked to the top in reverse, so the first box ends up at the top.
            For i As Integer = boxes.Count - 1 To 0 Step -1
                Dim ed As New ucEditNodeGroupBoxProps(boxes(i)) With {.Dock = DockStyle.Top}
                AddHandler ed.Entered, AddressOf groupBoxEditor_Entered
                AddHandler ed.Exited, AddressOf groupBoxEditor_Exited
                AddHandler ed.DoubleClicked, AddressOf groupBoxEditor_DoubleClicked
                panNodeBoxes.Controls.Add(ed)
            Next i
        Finally
            panNodeBoxes.ResumeLayout(True)
        End Try
    End Sub

    Private Sub groupBoxEditor_Entered(sender As ucEditNodeGroupBoxProps, args As EventArgs)
        If sender.NodeGroupBox IsNot Nothing Then sender.NodeGroupBox.IsHighlighted = True
    End Sub

    Private Sub groupBoxEditor_Exited(sender As ucEditNodeGroupBoxProps, args As EventArgs)
        If sender.NodeGroupBox IsNot Nothing Then sender.NodeGroupBox.IsHighlighted = False
    End Sub

    Private Sub groupBoxEditor_DoubleClicked(sender As ucEditNodeGroupBoxProps, args As MouseEventArgs)
        If sender.NodeGroupBox IsNot Nothing Then ScrollRectIntoView(sender.NodeGroupBox.Bounds, DEF_PAD, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
    End Sub

#End Region

#Region "Diagram object events"

    ''' <summary>A property of a node's entity changed: the property list shows it anew when it shows that entity.</summary>
    Private Sub node_EntityPropertyChanged(sender As Object, args As PropertyChangedEventArgs)
        If sender IsNot Nothing AndAlso pgProperties.SelectedObject Is sender Then pgProperties.Reload()
    End Sub

    ''' <summary>A property of a group box's node group changed.</summary>
    Private Sub box_EntityPropertyChanged(sender As MDTGoGroupBox, args As PropertyChangedEventArgs)
        If sender Is Nothing Then Exit Sub
        If pgProperties.SelectedObject Is sender.NodeGroup Then pgProperties.Reload()
        If args IsNot Nothing AndAlso args.PropertyName = "StringID" Then
            For Each c As Control In panNodeBoxes.Controls
                Dim ed = TryCast(c, ucEditNodeGroupBoxProps)
                If ed IsNot Nothing AndAlso ed.NodeGroupBox Is sender Then ed.Invalidate(True)
            Next c
        End If
    End Sub

    ''' <summary>A double-click on a group box shows its panel in the group box tab.</summary>
    Private Sub box_DoubleClicked(sender As MDTGoGroupBox, args As MouseEventArgs)
        If sender Is Nothing Then Exit Sub
        Dim tab = TryCast(cdtpGroupBoxProps.Parent, C1.Win.C1Command.C1DockingTab)
        If tab IsNot Nothing Then tab.SelectedTab = cdtpGroupBoxProps
        For Each c As Control In panNodeBoxes.Controls
            Dim ed = TryCast(c, ucEditNodeGroupBoxProps)
            If ed IsNot Nothing AndAlso ed.NodeGroupBox Is sender Then
                panNodeBoxes.ScrollControlIntoView(ed)
                ed.Focus()
                Exit For
            End If
        Next c
    End Sub

    ''' <summary>
    ''' An element's location changed (an undo or redo, or a change made elsewhere): its diagram
    ''' object follows it. The undo record is pushed by the affiliated value events.
    ''' </summary>
    Private Sub node_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF))
        If sender Is Nothing OrElse args Is Nothing Then Exit Sub
        Dim go As GoObject = FindGoObject(TryCast(sender, IUniquelyIdentified))
        If go Is Nothing AndAlso gvDiagram IsNot Nothing AndAlso gvDiagram.Document IsNot Nothing Then
            ' Blank (null) nodes are not kept in the GUID map.
            For Each o As GoObject In gvDiagram.Document
                Dim nn = TryCast(o, NullDiagramNode)
                If nn IsNot Nothing AndAlso nn.BlankNode Is sender Then go = nn : Exit For
                Dim nw = TryCast(o, NullWaterDiagramNode)
                If nw IsNot Nothing AndAlso nw.BlankNode Is sender Then go = nw : Exit For
            Next o
        End If
        If go IsNot Nothing AndAlso go.Location <> args.NewValue Then go.Location = args.NewValue
    End Sub

#End Region

End Class
