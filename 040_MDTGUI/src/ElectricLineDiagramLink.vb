Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Application.GUI
Imports Common.Entities.Statuses
Imports Common.Util
Imports Common.Util.Tuples
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Reflection
Imports C1.Win.C1SplitContainer
Imports Northwoods.Go
Imports System.Reflection
Imports DRANONO

Partial Public Class ElectricLineDiagramLink
    Inherits MDTGoLink

    ''' <summary>
    ''' WithEvents is needed for the ChangedNotes handler below.
    ''' </summary>
    Private WithEvents myLine As Line
    Public Property Statistics As CapacityLimitedUnreliableOperablePowerflowStatistics
    Public Property Specification As LineSpec 'may be null for simple option elements  (resources are covered by units assumption)

#Region "Properties"

    Public ReadOnly Property Line As Line
        Get
            Return myLine
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myLine.LoadPropertyEntries(pe, sr)
        Return pe
    End Function

    ''' <summary>
    '''  Creates some icons on the link to represent the statistics of the line.  These icons pose tooltips that list
    '''  all the representative statistics.
    ''' </summary>
    ''' <param name="forSol">The designation of the diagram this is on within the solution.</param>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        ' Without statistics, a read-only view gets only a stat-less indicator and an editable
        ' view gets none. No result indicators follow.
        If Statistics Is Nothing Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(New Point))
            End If
            Exit Sub
        End If

        ' The checks are independent, so a line may show any combination of the three
        ' indicators.
        If Statistics.HasReliabilityFailures Then
            AddIndicator(New UnreliableIndicator(Statistics, New Point))
        End If

        If Statistics.HasCapacityOverloads Then
            AddIndicator(New CapacityLimitedIndicator(Statistics, New Point))
        End If

        If Statistics.HasPowerflowResults Then
            AddIndicator(New PowerflowIndicator(Statistics, New Point, True))
        End If
    End Sub

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(Line), "Name")
        End Get
    End Property

    Public Overrides Function GetEntity() As Entities.IEntity
        Return myLine
    End Function

    Public Overrides Sub DeleteEntity(undos As Undoing.IUndoPack)
        ' The removal goes through the undo pack, so deleting the link can be undone. Without
        ' a line this does nothing.
        If Not myLine Is Nothing Then myLine.Microgrid.Lines.Remove(myLine, undos)
    End Sub

    ''' <summary>
    ''' Gets a form that will edit this entity
    ''' </summary>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        ' No editor is returned when no line is bound.
        If myLine Is Nothing Then Return Nothing
        Dim upsf As New frmLines(myLine.Microgrid, Nothing, sfUtils)
        ' The lines form opens with this line selected.
        upsf.InitialSelection = Me.myLine
        upsf.ShowToolBar = True
        upsf.MinimumSize = New Size(900, 400)
        Return upsf
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(goView As GoView, sfUtils As SubformUtilities,
                                                                  type As MDTGoNode.PARAM_STUDY_TYPE) As System.Windows.Forms.Form
        If myLine Is Nothing Then Return Nothing
        ' A new, empty study configuration is created for each request.
        Return MDTGoNode.GetParameterStudySelectionControlForEntity(myLine, MDTView, myLine, EntityType, New ParameterStudyConfig(), sfUtils, type)
    End Function

#Region "IsDropAllowed"

    ''' <summary>
    ''' Finds out if we can drop a bus on the line. This is only allowed if the drop does not place a bus between
    ''' an inverter and the asset, and the asset on the path is not already connected to a bus.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Option lines and lines joining an inverter to an asset are refused before any bus
        ' check is made.
        Dim testRes As Pair(Of DragDropEffects, Log) = TestBusAssetDrop("Bus", evt.AllowedEffect, False)
        If testRes.Second.HasErrors Then Return testRes
        ' Only the first terminal asset found is examined. Any other assets reached through
        ' this line are not checked for an existing bus.
        Dim asset As IMicrogridNode = FindConnectedTerminalAssets(myLine, False, Nothing).FirstOrDefault()
        ' When the drop is allowed, warnings from testRes are carried into the returned log.
        If asset Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        Dim busEnt As IBusEntity = TryCast(asset, IBusEntity)
        If busEnt Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        ' An asset whose Bus is already set would end up behind two busses, which is why the
        ' drop is refused below.
        If busEnt.Bus Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        Return MakeNonePair("Cannot drop " & droppable.AorAnEntityType & " on " & AorAnEntityType & " on the path to " & Common.Entities.UtilFuncs.GetTypeAndIDString(asset) & " because it is already connected to " & busEnt.Bus.GetTypeAndIDString() & ".")
    End Function

    ''' <summary>
    ''' Finds out if we can drop a node on this ElectricLineDiagramLink. This is only allowed if the drop does not
    ''' place a node between an inverter and the asset, and does not separate an asset from its owning bus.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Dim testRes As Pair(Of DragDropEffects, Log) = TestBusAssetDrop(droppable.EntityType, evt.AllowedEffect, False)
        If testRes.Second.HasErrors Then Return testRes
        ' This uses the same first-asset check as the bus drop, but the message speaks of
        ' separating the asset from its owning bus.
        Dim asset As IMicrogridNode = FindConnectedTerminalAssets(myLine, False, Nothing).FirstOrDefault()
        If asset Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        Dim busEnt As IBusEntity = TryCast(asset, IBusEntity)
        If busEnt Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        If busEnt.Bus Is Nothing Then Return GetAllowedDropLog(evt.AllowedEffect, testRes.Second)
        Return MakeNonePair("Cannot drop " & droppable.AorAnEntityType & " on " & AorAnEntityType & " on the path to " & Common.Entities.UtilFuncs.GetTypeAndIDString(asset) & " because it separates the asset from its owner " & Common.Entities.UtilFuncs.GetTypeAndIDString(busEnt.Bus) & ".")
    End Function

    ''' <summary>
    ''' Checks whether dropping is enabled on this link when dropping a switch on it.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    ''' <returns>The possible drop effects and the log to display to the end user.</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Switches and transformers only need dropping to be enabled. No path checks apply to
        ' them.
        Return DropEnabledOnlyTest(evt.AllowedEffect)
    End Function

    ''' <summary>
    ''' Checks whether dropping is enabled on this link when dropping a transformer on it.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    ''' <returns>The possible drop effects and the log to display to the end user.</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DropEnabledOnlyTest(evt.AllowedEffect)
    End Function

    ''' <summary>
    ''' Tests whether the line lies on a path that connects assets to busses and that none of the paths
    ''' it touches already has an inverter. Also checks if dropping is enabled on this.
    ''' </summary>
    ''' <param name="droppable">The inverter to drop</param>
    ''' <param name="evt">The drag event information providing the allowed effect for this drop</param>
    ''' <returns>A pair with the allowed effect if the drop is possible, or a response
    ''' specifying the drop is not allowed.</returns>
    ''' <remarks></remarks>
    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Dim log As Log = IsDropEnabled
        If log.HasErrors Then Return MakeNonePair(log)
        ' The paths are found once and shared by both checks below.
        Dim myLinPths As IReadOnlyList(Of Path) = FindAllPaths(myLine.Microgrid, myLine, False)
        ' Fails when the line is on no path or on a path from one node to another.
        If Not IsOnAssetPath(myLinPths) Then Return MakeNonePair(Pluralize(FirstCharUpper(droppable.EntityType), False, True) & " can only be placed on paths that connect assets to busses.")
        ' Only one inverter may sit on any asset path that this line belongs to.
        If IsOnPathWithInverter(myLinPths) Then Return MakeNonePair("Cannot drop " & droppable.AorAnEntityType & " onto " & AorAnEntityType & " that is on an asset path that already contains " & droppable.AorAnEntityType & ".")
        Return MakePair(evt.AllowedEffect, EMPTY_LOG)
    End Function

    ''' <summary>
    ''' Tests whether UPS can be dropped, which only can be done if no path to it contains a non-load asset. Also checks if
    ''' dropping is enabled on this.
    ''' </summary>
    ''' <param name="droppable">The UPS to drop</param>
    ''' <param name="evt">The drag event information for this drop</param>
    ''' <returns>An AllowAllPair for this drop if conditions are met, or a response specifying the drop is not allowed</returns>
    ''' <remarks></remarks>
    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Dim log As Log = IsDropEnabled
        If log.HasErrors Then Return MakeNonePair(log)
        ' All microgrid paths are built here, and FindConnectedTerminalAssets then narrows
        ' them to those reached through this line.
        Dim paths As IList(Of Path) = myLine.Microgrid.BuildAllPaths(False)

        ' Any terminal asset that is not a LoadSection blocks the drop. A line that reaches no
        ' assets passes this loop.
        For Each asset In FindConnectedTerminalAssets(myLine, paths, Nothing)
            If Not TypeOf (asset) Is LoadSection Then Return MakeNonePair(FirstCharUpper(droppable.AorAnEntityType) & " cannot be dropped onto " & myLine.GetTypeAndIDString() & " because " & myLine.StringID & " is on a path that contains a non-load section asset """ & Common.Entities.UtilFuncs.GetTypeAndIDString(asset) & """")
        Next

        ' The UPS needs a bus, either from a load path or singly connected to this line.
        If FindLoadPath(paths) Is Nothing AndAlso FindSinglyConnectedBus(myLine, paths) Is Nothing Then Return MakeNonePair(FirstCharUpper(droppable.AorAnEntityType) & " cannot be dropped onto " & myLine.GetTypeAndIDString() & " because no bus is connected to " & myLine.StringID & ".")

        ' On success every effect is allowed, not just evt.AllowedEffect.
        Return MakeAllowAllPair("")
    End Function

    ''' <summary>
    ''' A solar generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A wind generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A hydro generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A diesel generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A propane generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A natgas generator cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A battery cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A load section cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function

    ''' <summary>
    ''' A water pump cannot be dropped directly onto a line.
    ''' </summary>
    ''' <param name="droppable">The droppable diagram item</param>
    Public Overrides Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetNoDropAssetOnLineResponse(droppable)
    End Function


#End Region 'IsDropAllowed

#Region "Perform Drop"
    ''' <summary>
    ''' Performs the drop of a bus by creating the bus and putting in into the appropriate group on the microgrid.
    ''' </summary>
    ''' <param name="onto">The diagram this is on.</param>
    ''' <param name="droppable">The dragged item representation</param>
    '''  <param name="evt">The drag event information providing additional drop information.</param>
    ''' <returns>The created bus</returns>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim mg As Microgrid = onto.Microgrid
        Dim item As Bus = droppable.MakeItem(mg)
        Return ExecuteMGItemDrop(onto, item, mg.Busses)
    End Function

    ''' <summary>
    ''' Performs the drop of a switch by creating the switch and putting in into the appropriate group on the microgrid.
    ''' </summary>
    ''' <param name="onto">The diagram this is on.</param>
    ''' <param name="droppable">The dragged item representation</param>
    '''  <param name="evt">The drag event information providing additional drop information.</param>
    ''' <returns>The created switch</returns>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim mg As Microgrid = onto.Microgrid
        Dim item As Switch = droppable.MakeItem(mg)
        Return ExecuteMGItemDrop(onto, item, mg.Switches)
    End Function

    ''' <summary>
    ''' Performs the drop of a transformer by creating the transformer and putting in into the appropriate group on the microgrid.
    ''' </summary>
    ''' <param name="onto">The diagram this is on.</param>
    ''' <param name="droppable">The dragged item representation</param>
    '''  <param name="evt">The drag event information providing additional drop information.</param>
    ''' <returns>The created transformer</returns>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim mg As Microgrid = onto.Microgrid
        Dim item As Transformer = droppable.MakeItem(mg)
        Return ExecuteMGItemDrop(onto, item, mg.Transformers)
    End Function

    ''' <summary>
    '''  Handles dropping the given node on this.  Creates a node from what is being dropped and adds it to the
    '''  microgrid's nodes.
    ''' </summary>
    ''' <param name="onto">The diagram being dropped onto.</param>
    ''' <param name="droppable">The diagram item to drop.</param>
    '''  <param name="evt">The drag event information providing additional drop information.</param>
    ''' <returns>The created node</returns>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim mg As Microgrid = onto.Microgrid
        Dim item As Node = droppable.MakeItem(mg)
        Return ExecuteMGItemDrop(onto, item, mg.Nodes)
    End Function

    ''' <summary>
    ''' Finds the bus singly connected to this line, creates the inverter on it,
    ''' places it where it was dropped and puts it onto this line.
    ''' </summary>
    ''' <param name="onto">The diagram being dropped onto.</param>
    ''' <param name="droppable">The IDroppableInverter that contains the drag data.</param>
    ''' <returns>The newly created and linked inverter</returns>
    ''' <remarks></remarks>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As InverterDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim mg As Microgrid = onto.Microgrid
        Dim sprLinBus As Bus = FindSinglyConnectedBus(myLine, False)
        Dim item As Inverter = droppable.MakeItem(sprLinBus)

        ' The undo pack is created before any change, so setting the location, adding to the
        ' bus and attaching to the line all undo as one drop.
        Dim undos As UndoPack = MakeDropOnOtherUndoPack(item, sprLinBus)
        ' The inverter is placed at the view's last input point in document coordinates, which
        ' is where the drop happened.
        item.Location(undos) = onto.gvDiagram.LastInput.DocPoint
        'Add inverter to the bus's inverters
        sprLinBus.Inverters.Add(item, undos)
        'Put the inverter onto the line
        DropAssetOnLine(item, myLine, undos)
        Return item
    End Function

    ''' <summary>
    ''' Finds the path of this line that goes from a bus to a load section. If there is one, the new UPS is put on its bus
    ''' and assigned the load section; otherwise it is put on the bus singly connected to this line. The new UPS is placed
    ''' where it is being dropped and put onto this line.
    ''' </summary>
    ''' <param name="onto">The diagram being dropped onto.</param>
    ''' <param name="droppable">The diagram item of a UPS</param>
    ''' <returns>The new ups</returns>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As UPSDropRep, evt As DragEventArgs) As IMicrogridEntity
        Dim paths As IList(Of Path) = onto.Microgrid.BuildAllPaths(False)
        ' On a load path the UPS goes on that path's bus and serves its load section. Because
        ' FindLoadPath requires a Bus end and a LoadSection end, both lookups below find a
        ' value.
        Dim newSiteBusPath As Path = FindLoadPath(paths)
        Dim onBus As Bus = Nothing
        Dim ls As LoadSection = Nothing
        If Not newSiteBusPath Is Nothing Then
            onBus = TryCast(newSiteBusPath.Node1, Bus)
            If onBus Is Nothing Then onBus = TryCast(newSiteBusPath.Node2, Bus)
            ls = TryCast(newSiteBusPath.Node1, LoadSection)
            If ls Is Nothing Then ls = TryCast(newSiteBusPath.Node2, LoadSection)
        Else
            ' The already built paths are reused instead of rebuilding them.
            onBus = FindSinglyConnectedBus(myLine, paths)
        End If

        Dim item As UninterruptiblePowerSupply = droppable.MakeItem(onBus)
        Dim undos As UndoPack = MakeDropOnOtherUndoPack(item, onBus)
        item.Location(undos) = onto.gvDiagram.LastInput.DocPoint
        ' A load section is assigned only when a load path was found.
        If ls IsNot Nothing Then item.LoadSection(undos) = ls
        onBus.UninterruptiblePowerSupplies.Add(item, undos)
        DropAssetOnLine(item, Me.myLine, undos)
        Return item
    End Function

    Public Overrides ReadOnly Property IsDropEnabled As Logging.Log
        Get
            ' A line that is not in the microgrid's Lines collection, such as one belonging
            ' only to an option, accepts no drops.
            If Not myLine.Microgrid.Lines.Contains(myLine) Then Return MakeNoDropOnOptionLine(myLine)
            Return EMPTY_LOG
        End Get
    End Property

    Protected Overrides Sub PerformParameterStudy(sender As Object, args As EventArgs)
        Dim item As MenuItem = TryCast(sender, MenuItem)
        If item Is Nothing Then Exit Sub
        Dim type As MDTGoNode.PARAM_STUDY_TYPE = MDTGoNode.PARAM_STUDY_TYPE.SIMPLE_DESIGN_ELEMENT
        Dim context As GoContextMenu = TryCast(item.Parent, GoContextMenu)
        ' An item without a GoContextMenu parent sits in a submenu. This climbs one level to
        ' reach the context menu, and that item's text picks the study type.
        If context Is Nothing Then
            type = MDTGoNode.PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION
            ' Only a submenu item whose text is exactly "Complex Design Option" keeps that
            ' type. Any other non-null text means an element of a complex option. A null text
            ' keeps the option type.
            If item.Text IsNot Nothing AndAlso Not item.Text.Equals("Complex Design Option") Then
                type = MDTGoNode.PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION_ELEMENT
            End If
            item = TryCast(item.Parent, MenuItem)
            If item IsNot Nothing Then context = TryCast(item.Parent, GoContextMenu)
        End If
        ' The view can be found only after a GoContextMenu has been reached. Otherwise goView
        ' stays Nothing.
        Dim goView As GoView = If(context Is Nothing, Nothing, GoContextMenu.FindView(item))
        Dim editSubformUtil As SubformUtilities = GetParentSubformUtilites(goView)
        ' The study gets a fresh undo stack and shares only the solver runner with the editing
        ' session, so nothing done in the study form lands on the diagram's undo history.
        Dim attachedSubformUtil As New SubformUtilities(New UndoStack(), Nothing, Nothing, editSubformUtil.SolverRunner)
        ' A form shown with ShowDialog is not disposed when it closes, so Using disposes it
        ' here. A Nothing form simply exits.
        Using frm As System.Windows.Forms.Form = GetParameterStudySelectionControl(goView, attachedSubformUtil, type)
            If frm Is Nothing Then Exit Sub
            frm.AutoSize = False
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Places a split point on a line, based on where the line was last clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overloads Sub OnInsertPoint(sender As Object, e As System.EventArgs)
        Dim view As GoView = GoContextMenu.FindView(TryCast(sender, MenuItem))
        If view Is Nothing Then Exit Sub
        Dim docPt As PointF = view.LastInput.DocPoint
        ' The click point is projected onto the nearest segment, and the new point goes
        ' between that segment's two ends, at index segment + 1.
        Dim segment As Integer = MyBase.GetSegmentNearPoint(docPt)
        Dim point As New PointF
        ' When no nearest point is reported, nothing is inserted and no transaction is opened.
        If GoStroke.NearestPointOnLine(GetPoint(segment), GetPoint(segment + 1), docPt, point) Then
            ' The transaction groups the one or two insertions and the handle refresh into a
            ' single undoable step.
            view.StartTransaction()
            InsertPoint(segment + 1, point)
            If Me.Orthogonal Then InsertPoint(segment + 1, point) 'creates two corners
            ' The selection handles are rebuilt so that the new point can be dragged at once.
            Me.AddSelectionHandles(view.Selection, Me)
            view.FinishTransaction("inserted point into electrical line")
        End If
    End Sub

    Public Overrides Function LoadDefaultLineMenuEntries(into As GoContextMenu) As Integer
        Dim menu = into.MenuItems
        ' The handler is wrapped in a lambda because OnInsertPoint is an overload.
        menu.Add(New MenuItem("Insert Point", New EventHandler(Sub(s As Object, e As EventArgs) OnInsertPoint(s, e))))
        Return 0
    End Function

#End Region

#End Region

#Region "Overriding FrmFactoryView Specific Methods"

    Protected Overrides Function ExtractEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        ' Lines in a complex option are edited through the design options form, navigated to
        ' this line. A missing option, or one that is not a MicrogridDesignOption, yields no
        ' editor.
        If EntityIsInComplexOption Then
            Dim opt As IComplexOption = EntityComplexOption
            If opt Is Nothing Then Return Nothing
            Dim mgdo As MicrogridDesignOption = TryCast(opt, MicrogridDesignOption)
            If mgdo Is Nothing Then Return Nothing
            Dim subF = New frmDesignOptions(mgdo.Microgrid, Nothing, sfUtils)
            subF.Height = 800
            subF.InitialSelection = mgdo
            subF.ShowToolBar = True
            subF.MinimumSize = New Size(900, 800)
            subF.NavigateTo(GetEntity())
            Return subF
        End If
        Return GetEditor(sfUtils)
    End Function

    Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer, oldI As Integer, oldVal As Object, oldRect As RectangleF, newI As Integer, newVal As Object, newRect As RectangleF)
        ' This branch treats the old and new values as ports, so it acts only on changes that
        ' swap which port an end of the link is attached to.
        If observed Is Me AndAlso (subhint = 1302 OrElse subhint = 1303) Then
            Dim oldPort As GoPort = TryCast(oldVal, GoPort)
            Dim newPort As GoPort = TryCast(newVal, GoPort)
            ' Re-setting the same port is not a change and is ignored.
            If Not oldPort Is newPort Then
                Dim oldNode As MDTGoNode = TryCast(oldPort?.Node, MDTGoNode)
                Dim newNode As MDTGoNode = TryCast(newPort?.Node, MDTGoNode)
                ' An end lost its node while no relinking is under way, so this starts the
                ' delinking of the previously attached node.
                If newNode Is Nothing AndAlso RelinkingInfo Is Nothing Then
                    OnInitialDelinking(oldNode, TryCast(observed, MDTGoLink))
                ElseIf Not oldNode Is newNode AndAlso Not newNode Is Nothing AndAlso Not RelinkingInfo Is Nothing Then
                    ' An end that already had a node and now moves to another one ends
                    ' relinking without reconnecting the line's entity.
                    If Not oldNode Is Nothing Then
                        ShutDownRelinkingOperation()
                    Else
                        Dim firstNode As Boolean = newNode.GetEntity() Is myLine.FirstNode
                        Dim secondNode As Boolean = newNode.GetEntity() Is myLine.SecondNode
                        Dim connectedJck As Boolean = firstNode OrElse secondNode
                        ' An end attached to a node that is not yet either endpoint of the
                        ' line reconnects the line there, then relinking ends.
                        If oldNode Is Nothing AndAlso Not connectedJck Then
                            ReConnectToNode(newNode)
                            ShutDownRelinkingOperation()
                        ElseIf newNode Is RelinkingInfo.DisconnectedNode Then
                            ShutDownRelinkingOperation()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the tooltip text of this link.
    ''' </summary>
    ''' <returns>The tooltip to display.</returns>
    Protected Overrides Function GetDefaultTooltipText(Optional unitSys As Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim str As String = MyBase.GetDefaultTooltipText(unitSys, inHTML)
        ' With HTML output the length block is wrapped in its own html tags. The length is
        ' shown with the foot unit label.
        str &= If(inHTML, "<html>", "") & HTML.Newline(inHTML, 1) & HTML.Tab(inHTML, 1) & HTML.Bold("Length: ", inHTML) & myLine.Length & " " & Units.Managed.UnitManager.Foot.ToUnitString & If(inHTML, "</html>", "")
        Dim specs As IKeyedCollectionWithUndo(Of Guid, LineSpec) = myLine.Specifications
        Dim specsCt As Integer = specs.Count
        Dim complexOpt As IComplexOption = EntityComplexOption
        str &= HTML.Newline(inHTML, 1)
        ' Zero, one and several specifications each give different wording. Only a single
        ' specification is named.
        If specsCt = 0 Then
            str &= HTML.Newline(inHTML, 1) & HTML.Bold("No Specifications Selected", inHTML)
        ElseIf specsCt = 1 Then
            str &= HTML.Newline(inHTML, 1) & HTML.Bold("Specification: ", inHTML) & specs(0).StringID
        Else
            str &= HTML.Newline(inHTML, 1) & specsCt & " Possible Specifications"
        End If

        ' Membership in a complex option is noted after a blank line.
        If Not complexOpt Is Nothing Then
            str &= HTML.Newline(inHTML, 1) & HTML.Newline(inHTML, 1) & "Part of " & EachWordUpper(complexOpt.GetTypeAndIDString())
        End If

        Return str
    End Function

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Tests if it is allowed to drop a bus or a node (or any other non-asset or bus object) on this line.
    ''' This is only allowed if dropping is enabled and the dropping doesn't place a node between an inverter and asset.
    ''' </summary>
    ''' <returns>A pair with the allowed effect if the drop is possible, otherwise a pair with no drop effect</returns>
    Protected Function TestBusAssetDrop(dropType As String, allowedEffect As DragDropEffects, Optional dtIsAcronym As Boolean = False) As Pair(Of DragDropEffects, Log)
        ' Whether dropping is enabled is checked first, so option lines fail with that log
        ' before the inverter-split test runs.
        Dim baseLog As Log = IsDropEnabled
        If baseLog.HasErrors Then Return MakeNonePair(baseLog)
        Return TestNotSplitAssetFromInverter(dropType, allowedEffect, dtIsAcronym, Nothing)
    End Function
#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Test for whether this line connects an inverter directly to an asset, that is, one end is an inverter
    ''' and neither end is a switch, a transformer or a node.
    ''' </summary>
    ''' <returns>True if the line separates an inverter from an asset</returns>
    ''' <remarks></remarks>
    Protected Function SeparatesInverterFromAsset() As Boolean
        Dim start As IMicrogridNode = myLine.FirstNode
        Dim entd As IMicrogridNode = myLine.SecondNode
        ' Returns True only when an end is an inverter and neither end is a switch,
        ' transformer or node. A missing end counts as none of these. Example:
        ' Inverter–LoadSection gives True, Inverter–Bus gives True, Inverter–Switch gives
        ' False, and Bus–LoadSection gives False.
        If (Not start Is Nothing AndAlso TypeOf (start) Is Inverter) OrElse (Not entd Is Nothing AndAlso TypeOf (entd) Is Inverter) Then
            If (Not start Is Nothing AndAlso TypeOf (start) Is Switch) OrElse (Not entd Is Nothing AndAlso TypeOf (entd) Is Switch) Then Return False
            If (Not start Is Nothing AndAlso TypeOf (start) Is Transformer) OrElse (Not entd Is Nothing AndAlso TypeOf (entd) Is Transformer) Then Return False
            If (Not start Is Nothing AndAlso TypeOf (start) Is Node) OrElse (Not entd Is Nothing AndAlso TypeOf (entd) Is Node) Then Return False
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Test for whether this line does not connect an inverter to an asset.
    ''' </summary>
    ''' <param name="dropType">The droppable type as a string</param>
    ''' <param name="allowedEffect">The allowed drop effect for this returned log's associated drop effect.</param>
    ''' <param name="dtIsAcronym">Flag indicating whether dropTyp is an acronym for aor an should be in all upper case.</param>
    ''' <param name="errLog">The existing log to add the error to.  If not present a new one will be created.</param>
    ''' <returns>A pair matching the allowedEffect and provided log if the line does not connect an inverter to an asset, if no log is given a new log will be returned.  Otherwise,
    ''' a pair matching no drop effect and the provided log is returned.</returns>
    ''' <remarks></remarks>
    Protected Function TestNotSplitAssetFromInverter(dropType As String, allowedEffect As DragDropEffects, Optional dtIsAcronym As Boolean = False, Optional errLog As Log = Nothing) As Pair(Of DragDropEffects, Log)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If Not SeparatesInverterFromAsset() Then Return GetAllowedDropLog(allowedEffect, errLog)
        ' The message uses the a/an form of dropType, in upper case when dtIsAcronym is set.
        errLog.AddEntry(LogCategories.Error, "Cannot drop " & MakeAorAnPhrase(dropType, dtIsAcronym) & " on a line that connects an inverter to an asset.  Note that inverters between busses and nodes are not currently supported.", Nothing)
        Return MakeNonePair(errLog)
    End Function

    ''' <summary>
    ''' Checks whether line is on a path that contains an inverter.
    ''' </summary>
    ''' <returns>True if the line is on a path that contains an inverter, false otherwise</returns>
    Protected Overloads ReadOnly Property IsOnPathWithInverter As Boolean
        Get
            Return IsOnPathWithInverter(FindAllPaths(myLine.Microgrid, myLine, False))
        End Get
    End Property

    ''' <summary>
    ''' Tests whether the line is on a path and none of its paths connects two nodes.
    ''' </summary>
    ''' <returns>True if the line is on an asset path</returns>
    Protected Overloads ReadOnly Property IsOnAssetPath As Boolean
        Get
            Return IsOnAssetPath(FindAllPaths(myLine.Microgrid, myLine, False))
        End Get
    End Property

    ''' <summary>
    ''' Finds a path that has a bus and a load on either side.
    ''' </summary>
    ''' <returns>The first path that goes from a bus to a load, if any</returns>
    Protected Function FindLoadPath() As Path
        Return FindLoadPath(myLine.Microgrid.BuildAllPaths(False))
    End Function

    ''' <summary>
    ''' Finds a path that has a bus and a load on either side.
    ''' </summary>
    ''' <param name="mgPths">The set of all microgrid paths</param>
    ''' <returns>The first path that goes from a bus to a load, if any</returns>
    Protected Function FindLoadPath(mgPths As IEnumerable(Of Path)) As Path
        ' Returns the first match in enumeration order, so with several bus-to-load paths the
        ' earlier one wins. A path needs a Bus at one end and a LoadSection at one end.
        For Each pth In FindAllPaths(myLine, mgPths)
            Dim left As IMicrogridNode = pth.Node1
            Dim right As IMicrogridNode = pth.Node2
            Dim leftBus As Boolean = TypeOf (left) Is Bus
            Dim rightBus As Boolean = TypeOf (right) Is Bus
            Dim leftLS As Boolean = TypeOf (left) Is LoadSection
            Dim rightLS As Boolean = TypeOf (right) Is LoadSection
            If leftBus OrElse rightBus Then
                If leftLS OrElse rightLS Then Return pth
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    '''  Determines whether any of the given paths contains an inverter.
    ''' </summary>
    ''' <value>A set of paths that all contain this line.</value>
    ''' <returns>True if there exists one path in the given paths that contains an inverter.</returns>
    Protected Overloads ReadOnly Property IsOnPathWithInverter(myLinPths As IEnumerable(Of Path)) As Boolean
        Get
            For Each pth In myLinPths
                ' Any one path with an inverter is enough. An empty list gives False.
                If pth.Inverter IsNot Nothing Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    '''  Determines whether none of the given paths connects a node to a node through this line.  This function tests if there'd be a problem dropping
    ''' an non asset item (like an inverter) onto the line.
    ''' </summary>
    ''' <value>A set of paths that all contain this line.</value>
    ''' <returns>True if there is at least one path and no path goes from a node through this line to a node.</returns>
    Protected Overloads ReadOnly Property IsOnAssetPath(myLinPths As IEnumerable(Of Path)) As Boolean
        Get
            For Each pth In myLinPths
                ' A single path running from a Node to a Node through this line vetoes the
                ' whole result, even if other paths reach assets.
                If pth.Node1 IsNot Nothing AndAlso pth.Node2 IsNot Nothing AndAlso IsA(pth.Node1, GetType(Node), False) AndAlso IsA(pth.Node2, GetType(Node), False) Then Return False
            Next
            ' An empty path list gives False, so a line on no path is never an asset path.
            ' Example: {Bus–LoadSection} gives True, {Node–Node} gives False, and {} gives
            ' False.
            Return myLinPths.Count() > 0
        End Get
    End Property

    ''' <summary>
    '''  Determines whether any of the given paths has a load section at one of its ends.
    ''' </summary>
    ''' <value>A set of paths that all contain this line.</value>
    ''' <returns>True if a path goes from a load section through this line.</returns>
    Protected Overloads ReadOnly Property IsOnLoadPath(myLinPths As IEnumerable(Of Path)) As Boolean
        Get
            For Each pth In myLinPths
                ' Either end being a load section counts. An empty list gives False.
                If IsA(pth.Node1, GetType(LoadSection), False) OrElse IsA(pth.Node2, GetType(LoadSection), False) Then Return True
            Next
            Return False
        End Get
    End Property

#End Region

    Public Sub New(forLine As Line, nodeA As MDTGoNode, nodeB As MDTGoNode, onView As MDTGoView, [readOnly] As Boolean, Optional spec As LineSpec = Nothing,
                    Optional stats As CapacityLimitedUnreliableOperablePowerflowStatistics = Nothing, Optional forSol As SiteUpgradeConfiguration = Nothing)

        ' The base constructor runs first, so IsReadOnly is set before CreateResultIndicators
        ' reads it.
        MyBase.New(nodeA, nodeB, onView, [readOnly])
        myLine = forLine
        Specification = spec
        Statistics = stats
        UserObject = forLine
        ' Statistics must be assigned before this call, because the indicators are built from
        ' it.
        CreateResultIndicators(forSol)
        ' The link observes itself, so port changes reach OnObservedChanged.
        AddObserver(Me)
    End Sub

    Private Sub ReConnectToNode(newNode As MDTGoNode)
        DispatchConnect(newNode, RelinkingInfo.RemainingNode)
    End Sub


    Private Sub DispatchConnect(newNode As MDTGoNode, keptNode As MDTGoNode)
        Dim drawType As Type = newNode.GetType()
        Dim linkType As Type = GetType(MDTGoLink)
        Dim undoType = GetType(IUndoPack)
        ' ExecuteConnect is looked up by reflection to find an overload that accepts the new
        ' node's runtime type, the link and an undo pack.
        Dim mInfo As MethodInfo = GetType(MDTGoNode).GetMethod("ExecuteConnect", {drawType, linkType, undoType})
        ' When no overload fits, the reconnect silently does nothing. The kept node is the
        ' target, and the undo pack is passed as Nothing.
        If Not mInfo Is Nothing Then mInfo.Invoke(keptNode, New Object() {newNode, Me, Nothing})
    End Sub


    Private Sub myLine_ChangedNotes(sender As IEntity, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myLine.ChangedNotes
        ' Note edits on the line are passed on so the diagram can react to them.
        EntityChangedNotes(myLine)
    End Sub

    Private Function GetNoDropAssetOnLineResponse(droppable As DroppableDiagramItemRep) As Pair(Of DragDropEffects, Log)
        ' Generators, batteries, loads and pumps are always refused on a line, whether or not
        ' dropping is enabled.
        Return MakeNonePair(FirstCharUpper(droppable.AorAnEntityType) & " cannot be dropped directly on " & AorAnEntityType)
    End Function
End Class
