' Builds the diagram links for thermal, electric, diesel and propane connections, removes a bus
' and the components attached to it from the diagram, and handles the diagram toolbar (reset,
' export, print, copy) and the reliability tab grids for voltage areas, sub-grids and paths. Many
' handlers here only raise flags such as NeedsRebuild or NeedsPathReload, while the Reload methods
' refill the grids. Each reload reads from _mgr when it is set and otherwise computes from
' myMicrogrid. Voltage-area reloads detach handlers from the old rows before attaching them to the
' new ones. Grid mouse handlers map the row under the pointer back to its bound Path or
' VoltageArea, then highlight it, select it or scroll to it.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1FlexGrid

Imports C1.Win.C1Command
Imports C1.Win.C1Input

Imports MDT.WinForms.MicrogridRealization

Imports Common.Collections.Filtering

Imports Common.Identified

Imports Common.Events
Imports Common.Events.UtilFuncs

Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports Common.Collections.Paging
Imports MDT.WinForms

Imports C1Common
Imports C1Common.FlexGrid

Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Fields"

#End Region

#Region "Methods"

#Region "Node Helpers"

    Private Sub AddNullNodeHandlers(ByVal forNode As NullWaterDiagramNode)
        ' CType throws InvalidCastException if BlankNode is not a SiteNodeEntity, so a null node's
        ' blank node must be one for its location changes to reach node_ChangedLocation.
        AddHandler CType(forNode.BlankNode, SiteNodeEntity).ChangedLocation, AddressOf node_ChangedLocation
    End Sub

#End Region

#Region "Diagram Link Creation"

    Private Function CreateThermalLine(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode) As ThermalLoadDiagramLink
        ' Links drawn on a results diagram are display-only. The add is wrapped in a Go document
        ' transaction so the insertion is recorded as one named change.
        Dim displayOnly As Boolean = Me.IsResultsDiagram
        Dim doc As Northwoods.Go.GoDocument = Me.gvDiagram.Document
        doc.StartTransaction()
        Dim retval As New ThermalLoadDiagramLink(nodeA, nodeB, Me.gvDiagram, displayOnly)

        doc.Add(retval)
        doc.FinishTransaction("inserted thermal link")
        Return retval
    End Function

    Private Function CreateElectricLine(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode, ByVal edge As Microgrid.GEdge) As ElectricLineDiagramLink
        Dim displayOnly As Boolean = Me.IsResultsDiagram
        Dim lineSpec As LineSpec = Nothing
        Dim stats As CapacityLimitedUnreliableOperablePowerflowStatistics = Nothing
        If displayOnly Then
            ' On a results diagram the spec and the flow statistics come from the results manager,
            ' keyed by the edge's line. Otherwise the spec is the edge's Tag, and stats stay
            ' Nothing. A Tag that is not a LineSpec gives a Nothing spec.
            lineSpec = _mgr.LineSpecification(edge.Line)
            stats = _mgr.LineStatistics(edge.Line)
        Else
            lineSpec = TryCast(edge.Tag, LineSpec)
        End If

        Dim doc As Northwoods.Go.GoDocument = Me.gvDiagram.Document
        doc.StartTransaction()
        Dim retval As New ElectricLineDiagramLink(edge.Line, nodeA, nodeB, Me.gvDiagram, displayOnly, lineSpec, stats)

        doc.Add(retval)
        doc.FinishTransaction("inserted link")
        Return retval
    End Function

    Private Function CreateDieselFuelLine(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode) As DieselFuelLineDiagramLink
        Dim displayOnly As Boolean = Me.IsResultsDiagram
        Dim doc As Northwoods.Go.GoDocument = Me.gvDiagram.Document
        doc.StartTransaction()
        ' Same pattern as the thermal link. The diesel and propane builders both record the
        ' transaction as "inserted fuel line".
        Dim retval As New DieselFuelLineDiagramLink(nodeA, nodeB, Me.gvDiagram, displayOnly)

        doc.Add(retval)
        doc.FinishTransaction("inserted fuel line")
        Return retval
    End Function

    Private Function CreatePropaneFuelLine(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode) As PropaneFuelLineDiagramLink
        Dim displayOnly As Boolean = Me.IsResultsDiagram
        Dim doc As Northwoods.Go.GoDocument = Me.gvDiagram.Document
        doc.StartTransaction()
        Dim retval As New PropaneFuelLineDiagramLink(nodeA, nodeB, Me.gvDiagram, displayOnly)

        doc.Add(retval)
        doc.FinishTransaction("inserted fuel line")
        Return retval
    End Function

#End Region

#Region "Remove Components"

    ''' <summary>
    ''' Removes the given bus from the diagram, along with all its generators, storage, inverters and load sections.
    ''' </summary>
    ''' <param name="fromBus">The bus to be removed. Cannot be null.</param>
    Private Sub RemoveAllGoNodes(ByVal fromBus As Bus)
        ' Attached components are removed before the bus itself. A component with no diagram node
        ' is passed over quietly by RemoveGoNode.
        For Each Node As DieselGenerator In fromBus.DieselGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As PropaneGenerator In fromBus.PropaneGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As NaturalGasGenerator In fromBus.NaturalGasGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As SolarGenerator In fromBus.SolarGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As WindGenerator In fromBus.WindGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As HydroGenerator In fromBus.HydroGenerators
            RemoveGoNode(Node)
        Next

        For Each Node As Battery In fromBus.Batteries
            RemoveGoNode(Node)
        Next

        For Each Node As UninterruptiblePowerSupply In fromBus.UninterruptiblePowerSupplies
            RemoveGoNode(Node)
        Next

        For Each Node As Inverter In fromBus.Inverters
            RemoveGoNode(Node)
        Next

        For Each Node As ILoadSection In fromBus.LoadSections
            RemoveGoNode(Node)
        Next

        RemoveGoNode(fromBus)
    End Sub

    Private Sub RemoveGoNode(ByVal node As IUniquelyIdentified)
        Dim existing As Northwoods.Go.GoObject = Nothing
        Dim goNode As MDTGoNode
        ' The GUID cache is checked first. When the cached object is not an MDTGoNode, nothing is
        ' removed and no scan is made. The slow scan below runs only when the GUID is not cached.
        If _existingGoObjects.TryGetValue(node.GUID, existing) Then
            goNode = TryCast(existing, MDTGoNode)
            If goNode IsNot Nothing Then
                Me.gvDiagram.Document.Remove(existing)
            End If
        Else
            ' Linear search of the whole document for the first node whose UserObject equals the
            ' model object. Equals decides the match, so a model type with value equality can
            ' match a different instance.
            For Each goObj As Northwoods.Go.GoObject In Me.gvDiagram.Document
                goNode = TryCast(goObj, MDTGoNode)
                If Not goNode Is Nothing AndAlso goNode.UserObject IsNot Nothing AndAlso goNode.UserObject.Equals(node) Then
                    existing = goNode
                    Exit For
                End If
            Next
            If Not existing Is Nothing Then
                Me.gvDiagram.Document.Remove(existing)
            End If
        End If
    End Sub

#End Region

#Region "Control Events"

#Region "Diagram"

    Private Sub tsbResetDiagram_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbResetDiagram.Click
        ' A click that lands while the button's drop-down is open does not trigger a reset.
        If Not tsbResetDiagram.DropDown.Visible Then
            ResetDiagram(False)
        End If
    End Sub

    Private Sub tsbItemResetNodeLocs_Click(sender As Object, e As EventArgs)
        ' Discarding the user-placed locations and setting _repositionOnRebuild makes the next
        ' rebuild place every node afresh. A read-only diagram is left untouched.
        If Not gvDiagram.IsReadOnly Then
            _repositionOnRebuild = True
            _userSetLocs.Clear()
            NeedsRebuild = True
        End If
    End Sub

    Private Sub tsbItemMaintainNodeLocs_Click(sender As Object, e As EventArgs) Handles tsbItemMaintainNodeLocs.Click
        ' Unlike the reset item, this one has no read-only check. It only asks the rebuild to keep
        ' the current node positions.
        _repositionOnRebuild = False
        NeedsRebuild = True
    End Sub

    Private Sub tsbExportDiagram_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmExportVisible.Click, tsmExportDocument.Click
        ' Both export menu items share this handler and are told apart by the sender's Name, so
        ' renaming a menu item changes which branch runs.
        Dim option_clicked As String = DirectCast(sender, ToolStripMenuItem).Name

        Using sfd As New SaveFileDialog
            Dim FilterString As New Text.StringBuilder
            FilterString.Append("PNG files|*.png")
            FilterString.Append("|BMP files|*.bmp")
            FilterString.Append("|GIF files|*.gif")
            FilterString.Append("|JPEG files|*.jpg")
            FilterString.Append("|TIFF files|*.tif")
            sfd.Filter = FilterString.ToString()
            If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim fName As String = sfd.FileName
                Dim selFormat As System.Drawing.Imaging.ImageFormat
                ' The format comes from the lower-cased extension. For example, "plan.JPG" becomes
                ' ".jpg" and saves as JPEG. No extension, or one not listed such as ".jpeg" or
                ' ".png", falls to PNG. A ".jpeg" name therefore receives PNG data.
                Dim fileType As String = IO.Path.GetExtension(fName).ToLower
                Select Case fileType
                    Case ""
                        selFormat = System.Drawing.Imaging.ImageFormat.Png
                    Case ".bmp"
                        selFormat = System.Drawing.Imaging.ImageFormat.Bmp
                    Case ".gif"
                        selFormat = System.Drawing.Imaging.ImageFormat.Gif
                    Case ".jpg"
                        selFormat = System.Drawing.Imaging.ImageFormat.Jpeg
                    Case ".tif"
                        selFormat = System.Drawing.Imaging.ImageFormat.Tiff
                    Case Else
                        selFormat = System.Drawing.Imaging.ImageFormat.Png
                End Select

                Dim img As Image = Nothing
                Try
                    Select Case option_clicked
                        Case tsmExportVisible.Name
                            ' The visible option renders the whole document at the view's extent
                            ' and scale. The document option renders only the default layer.
                            img = Me.gvDiagram.GetBitmapFromCollection(Me.gvDiagram.Document, Me.gvDiagram.DocExtent, Me.gvDiagram.DocScale, False)
                        Case tsmExportDocument.Name
                            img = Me.gvDiagram.GetBitmapFromCollection(Me.gvDiagram.Document.Layers.Default)
                    End Select

                    If img IsNot Nothing Then
                        img.Save(fName, selFormat)
                    End If
                Catch ex As Exception
                    MsgBox("There was an error saving the diagram as " & MakeAorAnPhrase(fileType, False) & " file. " & Environment.NewLine & Environment.NewLine & "Details:" & Environment.NewLine & ex.Message, MsgBoxStyle.Exclamation, "MDT - Saving Diagram")
                Finally
                    ' The bitmap is disposed in Finally, so it is released whether the save
                    ' succeeds or fails.
                    If img IsNot Nothing Then
                        img.Dispose()
                    End If
                End Try
            End If
        End Using
    End Sub

    Private Sub tsbPrintDiagram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrintDiagram.Click
        Me.gvDiagram.Print()
    End Sub

    Private Sub tsbCopyDiagramToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCopyDiagramToClipboard.Click
        Try
            ' Only the default layer is rendered, matching the document export. Any failure,
            ' including clipboard access, is reported in a message box instead of propagating.
            Clipboard.SetImage(Me.gvDiagram.GetBitmapFromCollection(Me.gvDiagram.Document.Layers.Default))
        Catch ex As Exception
            MsgBox("There was an error copying the diagram to the clipboard. " & Environment.NewLine & Environment.NewLine & "Details:" & Environment.NewLine & ex.Message, MsgBoxStyle.Exclamation, "MDT - Copying Diagram")
        End Try
    End Sub

#End Region

    Private Sub cbShowComplexOptions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbShowComplexOptions.CheckedChanged
        ' Toggling complex options changes what the diagram and all three reliability lists show,
        ' so all four are marked stale together.
        Me.NeedsRebuild = True
        Me.NeedsPathReload = True
        Me.NeedsVoltAreaReload = True
        Me.NeedsSubGridReload = True
    End Sub

#End Region

#Region "Reliability Tab"

    Private Sub btnRefreshVoltageAreas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshVoltageAreas.Click
        NeedsVoltAreaReload = True
    End Sub

    Private Sub btnRefreshSubGrids_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshSubGrids.Click
        NeedsSubGridReload = True
    End Sub

    ''' <summary>
    ''' Update the voltage area list.
    ''' </summary>
    Private Sub ReloadVoltageAreas()
        ' Returns only when both sources are missing. Either one is enough to build the list.
        If myMicrogrid Is Nothing AndAlso _mgr Is Nothing Then
            Return
        End If

        ' If the current data source is not an enumerable of VoltageArea, nothing is detached.
        ' Detaching first keeps replaced areas from still sending voltage events to this control.
        Dim old_vas As IEnumerable(Of VoltageArea) = TryCast(gridVoltageAreas.DataSource, IEnumerable(Of VoltageArea))

        'remove all of the event handlers
        If old_vas IsNot Nothing Then
            For Each va As VoltageArea In old_vas
                RemoveVoltageAreaHandlers(va)
            Next
        End If

        Dim new_vas As IEnumerable(Of VoltageArea) = Nothing
        ' Without a results manager the areas are computed from the microgrid graph. With one,
        ' they are copied into a BindingList for the grid.
        If _mgr Is Nothing Then
            new_vas = myMicrogrid.BuildAllVoltageAreas(Me.MakeVoltageAreaGraph())
        Else
            Dim bl As New System.ComponentModel.BindingList(Of VoltageArea)
            _mgr.VoltageAreas.CopyTo(bl)
            new_vas = bl
        End If

        ' EndUpdate sits in Finally, so the grid resumes drawing even if binding throws. In that
        ' case handlers are not attached and the error-check flag is not raised.
        gridVoltageAreas.BeginUpdate()
        Try
            Me.gridVoltageAreas.DataSource = new_vas
        Finally
            gridVoltageAreas.EndUpdate()
        End Try
        AddAllVoltageAreaHandlers(new_vas)

        Me.NeedsVoltageAreaErrorChecks = True
    End Sub

    Private Sub ReloadSubGrids()
        If myMicrogrid Is Nothing AndAlso _mgr Is Nothing Then
            Return
        End If

        Dim startColIdx As Integer = gridSubGrids.Cols.Fixed
        Dim startIdx As Integer = gridSubGrids.Rows.Fixed

        ' Trims the grid back to its fixed rows before recounting, so stale sub-grid rows never
        ' survive a reload.
        gridSubGrids.Rows.Count = startIdx

        Dim mgGraph As Microgrid.Graph = Me.Microgrid.BuildGraph()
        Dim subGrids As Common.Collections.IList(Of Microgrid.Graph) = mgGraph.ConnectedComponents()

        ' Exactly one connected component means the grid is not split, so the tab is hidden and
        ' left with only fixed rows. For example, with 3 components and 1 fixed row, Rows.Count
        ' becomes 4, and rows 1 to 3 hold each component's node count and keep the component graph
        ' in UserData. Zero components still show the tab, with no data rows.
        If subGrids.Count = 1 Then
            Me.ShowSubGridsTab = False
        Else
            Me.ShowSubGridsTab = True
            gridSubGrids.BeginUpdate()
            Try
                gridSubGrids.Rows.Count = subGrids.Count + startIdx
                For i As Integer = 0 To subGrids.Count - 1
                    gridSubGrids(i + startIdx, startColIdx) = subGrids.Item(i).Count
                    gridSubGrids.Rows(i + startIdx).UserData = subGrids.Item(i)
                Next
            Finally
                gridSubGrids.EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Null-tolerant counterpart of AddAllVoltageAreaHandlers.
    ''' </summary>
    Private Sub RemoveAllVoltageAreaHandlers(ByVal vas As IEnumerable(Of VoltageArea))
        If vas IsNot Nothing Then
            For Each va As VoltageArea In vas
                RemoveVoltageAreaHandlers(va)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Must name the same methods as AddVoltageAreaHandlers, including the same generic
    ''' instantiation, or RemoveHandler will not match the attached delegates and the area keeps
    ''' calling this control.
    ''' </summary>
    Private Sub RemoveVoltageAreaHandlers(ByVal va As VoltageArea)
        RemoveHandler va.AfterChangingVoltage, AddressOf entity_AfterChangingProp(Of IVoltageNode)
        RemoveHandler va.ChangedVoltage, AddressOf VoltageAreaChangedVoltage
    End Sub

    Private Sub VoltageAreaChangedVoltage(ByVal who As IVoltageNode, ByVal args As ModifiedValueWithUndoEventArgs(Of System.Numerics.Complex))
        ' Forwards to the shared property-change handling, then invalidates the grid so the
        ' changed voltage is redrawn.
        Me.entity_ChangedProp_ForAll(who, args)
        Me.gridVoltageAreas.Invalidate()
    End Sub

    Private Sub AddAllVoltageAreaHandlers(ByVal vas As IEnumerable(Of VoltageArea))
        If vas IsNot Nothing Then
            For Each va As VoltageArea In vas
                AddVoltageAreaHandlers(va)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the event handlers for the provided voltage area.
    ''' </summary>
    ''' <param name="va">The voltage area to follow. May not be null.</param>
    ''' <remarks>The purpose of this method is to keep the diagram and this 
    ''' control in sync with the model. This method links the property behavior
    ''' of this control with the property behavior of the model.</remarks>
    Private Sub AddVoltageAreaHandlers(ByVal va As VoltageArea)

        AddHandler va.AfterChangingVoltage, AddressOf entity_AfterChangingProp(Of IVoltageNode)
        AddHandler va.ChangedVoltage, AddressOf VoltageAreaChangedVoltage
    End Sub

    Private Sub btnRefreshPaths_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshPaths.Click
        Me.NeedsPathReload = True
    End Sub

    Private Sub ReloadPaths()
        If myMicrogrid Is Nothing AndAlso _mgr Is Nothing Then
            Return
        End If

        Dim allPaths As IEnumerable(Of Path) = Nothing
        ' Same source rule as voltage areas: compute from the microgrid's default graph when there
        ' is no results manager, otherwise copy the manager's paths into a BindingList.
        If _mgr Is Nothing Then
            allPaths = myMicrogrid.BuildAllPaths(MakeDefaultMGGraph(), False)
        Else
            Dim bl As New System.ComponentModel.BindingList(Of Path)
            _mgr.Paths.CopyTo(bl)
            allPaths = bl
        End If

        gridPaths.BeginUpdate()
        Try
            Me.gridPaths.DataSource = allPaths
        Finally
            gridPaths.EndUpdate()
        End Try
        ' Statistics are shown only on results diagrams. Path error checks are requested in both
        ' modes.
        If Me.IsResultsDiagram Then Me.ResetPathStatistics()
        Me.NeedsPathErrorChecks = True

        ' Captions are applied after binding, so they land on the columns of the new data source.
        ' The grid must contain columns with these four names.
        ResetPathsGridCaptions()
    End Sub

    Private Sub ResetPathsGridCaptions()
        Dim dict As ColumnCollection = gridPaths.Cols
        dict.Item("Node1Col").Caption = "Node 1"
        dict.Item("Node2Col").Caption = "Node 2"
        dict.Item("Priority").Caption = "Priority"
        dict.Item("IsNormallyOpen").Caption = "Normally Open"
    End Sub

    Private Sub ResetPathStatistics()
        ' Each row's status comes from the Log that GetPathStatsLog returns for its Path. The
        ' mouse-enter handler reads a Log from the row's UserData to pick the highlight color.
        UpdateRowErrors(gridPaths, Function(p As Path) GetPathStatsLog(p), True, False)
    End Sub

    Private Function GetPathStatsLog(ByVal pth As Path) As Log
        Dim retval As New Log
        Return retval
    End Function

    Private Sub gridPaths_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridPaths.GetUnboundValue
        ' Column indexes are looked up by name on every call, so reordering columns does not break
        ' the mapping.
        Dim node1Idx As Integer = gridPaths.Cols("Node1Col").Index
        Dim node2Idx As Integer = gridPaths.Cols("Node2Col").Index

        Dim RKelvinIdx As Integer = gridPaths.Cols("Resistance").Index
        Dim XKelvinIdx As Integer = gridPaths.Cols("Reactance").Index
        Dim path_source As Path = GetBoundRowItem(Of Path)(gridPaths, e.Row)

        If path_source IsNot Nothing Then
            If e.Col = node1Idx Then
                ' Fills the unbound columns from the bound Path. For example, an impedance of
                ' 0.2+0.5j shows 0.2 under Resistance and 0.5 under Reactance. Other columns keep
                ' whatever value the grid supplied.
                e.Value = path_source.Node1
            ElseIf e.Col = node2Idx Then
                e.Value = path_source.Node2
            ElseIf e.Col = RKelvinIdx Then
                e.Value = path_source.Impedance.Real
            ElseIf e.Col = XKelvinIdx Then
                e.Value = path_source.Impedance.Imaginary
            End If
        End If

    End Sub

    Private Sub gridPaths_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPaths.MouseClick
        Dim rowIdx As C1.Win.C1FlexGrid.HitTestInfo = gridPaths.HitTest(e.Location)
        ' Header rows and clicks below the last row are ignored.
        Dim shouldExit As Boolean = (rowIdx.Row < gridPaths.Rows.Fixed) OrElse (rowIdx.Row >= gridPaths.Rows.Count)

        If Not shouldExit Then
            Dim pth As Path = GetBoundRowItem(Of Path)(gridPaths.Rows.Item(rowIdx.Row))
            If pth IsNot Nothing Then
                Me.pgProperties.SelectedObject = pth
                Dim n1 As String
                Dim n2 As String
                ' A missing endpoint is shown as "<Undefined>", giving a caption such as
                ' Properties of Path from "B1" to "<Undefined>".
                n1 = If(pth.Node1 Is Nothing, "<Undefined>", pth.Node1.StringID)
                n2 = If(pth.Node2 Is Nothing, "<Undefined>", pth.Node2.StringID)

                cdtpProperties.CaptionText = "Properties of Path from """ & n1 & """ to """ & n2 & """"
            End If
        End If
    End Sub

    Private Function FindAllFragileComponents() As IEnumerable(Of IFragile)
        Return myMicrogrid.GatherAllFragileElements(Nothing)
    End Function
    Private Function FindAllFailureElements() As IEnumerable(Of IUnreliable(Of FailureMode))
        Return myMicrogrid.GatherAllFailureElements(Nothing)
    End Function
    Private Sub HighlightAllPathElements(ByVal pth As Path, ByVal color As Color, Optional ByVal pStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        ' Endpoints are highlighted only when present. The assets between them are highlighted in
        ' both cases. Passing Color.Empty is how the leave handler clears the highlight.
        If pth.Node1 IsNot Nothing Then HighlightDiagramElement(pth.Node1, color, pStyle)
        HighlightDiagramElements(pth.AllAssets, color, pStyle)
        If pth.Node2 IsNot Nothing Then HighlightDiagramElement(pth.Node2, color, pStyle)
    End Sub

    Private Sub HighlightAllVoltageAreaElements(ByVal va As VoltageArea, ByVal color As Color, Optional ByVal pStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        ' Assets shared by several paths are highlighted once per path, with the same color and
        ' style each time.
        For Each pth As Path In va.Paths
            Me.HighlightAllPathElements(pth, color, pStyle)
        Next
    End Sub

    Private Sub HighlightAllGraphElements(ByVal g As Microgrid.Graph, ByVal color As Color, Optional ByVal pStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        ' Highlights the model node behind each graph node, so only nodes are marked, not the
        ' lines between them.
        For Each node As Microgrid.GNode In g
            HighlightDiagramElement(node.MGNode, color, pStyle)
        Next
    End Sub

    Private Sub gridPaths_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridPaths.MouseDoubleClick
        Dim rowIdx As C1.Win.C1FlexGrid.HitTestInfo = gridPaths.HitTest(e.Location)
        ' Same row-range guard as the single-click handler.
        Dim shouldExit As Boolean = (rowIdx.Row < gridPaths.Rows.Fixed) OrElse (rowIdx.Row >= gridPaths.Rows.Count)

        If Not shouldExit Then
            Dim pth As Path = GetBoundRowItem(Of Path)(gridPaths.Rows.Item(rowIdx.Row))
            If pth IsNot Nothing Then
                ScrollPathIntoView(pth)
            End If
        End If
    End Sub

    Private Sub gridPaths_MouseEnter(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPaths.MouseEnterCell
        Dim r As Row = gridPaths.Rows.Item(e.Row)

        Dim pth As Path = GetBoundRowItem(Of Path)(r)
        If pth IsNot Nothing Then
            Dim pth_stats As Log = TryCast(r.UserData, Log)
            ' Normally closed paths default to coral solid, normally open ones to blue dashed. A
            ' row Log with errors turns the color red, and one with warnings turns it goldenrod,
            ' while the dash style is kept. For example, a normally open path with warnings draws
            ' goldenrod dashed.
            Dim is_closed As Boolean = pth.IsNormallyClosed
            Dim defColor As Color = If(is_closed, Color.Coral, Color.Blue)
            Dim defDashStyle As Drawing2D.DashStyle = If(is_closed, Drawing2D.DashStyle.Solid, Drawing2D.DashStyle.Dash)
            If pth_stats IsNot Nothing Then
                If pth_stats.HasErrors Then
                    defColor = Color.Red
                ElseIf pth_stats.HasWarnings Then
                    defColor = Color.Goldenrod
                End If
            End If

            HighlightAllPathElements(pth, defColor, defDashStyle)
        End If
    End Sub

    Private Sub gridPaths_MouseLeave(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPaths.MouseLeaveCell
        Dim pth As Path = GetBoundRowItem(Of Path)(gridPaths, e.Row)
        If pth IsNot Nothing Then
            ' Clears the highlight by passing Color.Empty, with the default solid style.
            HighlightAllPathElements(pth, Color.Empty)
        End If
    End Sub

    Private Sub gridPaths_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPaths.MouseMove
        If toolTip Is Nothing Then
            'do nothing
        ElseIf Not HandleAllToolTip(gridPaths, PATH_PROP_DESC, Me.toolTip, 13, e, False, False, False, 8, True) Then
            Dim thePath As Path = GetBoundRowItem(Of Path)(gridPaths, gridPaths.MouseRow)
            If thePath Is Nothing Then
                If toolTip IsNot Nothing Then
                    toolTip.SetToolTip(gridPaths, Nothing)
                End If
            ElseIf toolTip IsNot Nothing Then
                Dim oldTxt As String = toolTip.GetToolTip(gridPaths)
                Dim txt As String = thePath.ToString(True)
                ' The tooltip is reassigned only when the text changes, so moving within one row
                ' leaves the current tip in place.
                If txt <> oldTxt Then
                    toolTip.SetToolTip(gridPaths, txt)
                End If
            End If
        Else
            'do nothing, the tool tip was handled
        End If
    End Sub

    Private Sub gridVoltageAreas_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridVoltageAreas.MouseDoubleClick
        Dim rowIdx As C1.Win.C1FlexGrid.HitTestInfo = gridVoltageAreas.HitTest(e.Location)
        ' Same row-range guard as the path grid, then scrolls the whole voltage area into view.
        Dim shouldExit As Boolean = (rowIdx.Row < gridVoltageAreas.Rows.Fixed) OrElse (rowIdx.Row >= gridVoltageAreas.Rows.Count)

        If Not shouldExit Then
            Dim va As VoltageArea = GetBoundRowItem(Of VoltageArea)(gridVoltageAreas.Rows.Item(rowIdx.Row))
            If va IsNot Nothing Then
                Me.ScrollVoltageAreaIntoView(va)
            End If
        End If
    End Sub

    Private Sub gridVoltageAreas_MouseEnter(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridVoltageAreas.MouseEnterCell
        Dim r As Row = gridVoltageAreas.Rows.Item(e.Row)

        Dim va As VoltageArea = GetBoundRowItem(Of VoltageArea)(r)
        If va IsNot Nothing Then
            Dim vaLog As Log = TryCast(r.UserData, Log)
            ' Voltage areas default to lime green solid. Errors or warnings in the row's Log
            ' switch the color to red or goldenrod, as for paths.
            Dim defColor As Color = Color.LimeGreen
            Dim defDashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
            If vaLog IsNot Nothing Then
                If vaLog.HasErrors Then
                    defColor = Color.Red
                ElseIf vaLog.HasWarnings Then
                    defColor = Color.Goldenrod
                End If
            End If

            HighlightAllVoltageAreaElements(va, defColor, defDashStyle)
        End If
    End Sub
#End Region

#End Region

End Class
