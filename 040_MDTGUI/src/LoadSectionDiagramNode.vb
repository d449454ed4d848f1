' Represents one LoadSection as a node on the microgrid diagram. It keeps the node's position in
' step with the entity and builds the node's properties, tooltip, editor and result indicators
' from the load section and its optional statistics. When several load sections on one bus are
' selected, its context menu can merge them into this one. It checks whether a connection or a
' dragged item is acceptable for each diagram type, and then carries it out. Dropping an asset as
' a copy replaces the load section with that asset. Every entity change is routed through an
' IUndoPack, so callers can undo it as one step.
Imports Northwoods.Go
Imports Common.Entities
Imports Common.Databinding
Imports Common.Entities.Util.Algorithms
Imports Common.Logging
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports CALRERA.Windows.Forms
Imports Common.Entities.Util

Public Class LoadSectionDiagramNode
    Inherits MDTElectricNode

#Region "Fields"

    ''' <summary>
    ''' Declared WithEvents so that myLS_ChangedLocation receives its ChangedLocation events. It is
    ''' set once in the constructor. Many methods cast it to BusNodeEntity or MicrogridNodeEntity to
    ''' reach the owning Bus or Microgrid.
    ''' </summary>
    Private WithEvents myLS As LoadSection
    ''' <summary>
    ''' May be Nothing; CreateResultIndicators picks which indicators to show based on whether it is
    ''' set.
    ''' </summary>
    Private _Statistics As LoadSectionStatistics

#End Region 'Fields

#Region "Properties"

    Public Property Statistics As LoadSectionStatistics
        Get
            Return _Statistics
        End Get
        Set(value As LoadSectionStatistics)
            _Statistics = value
        End Set
    End Property

    Public ReadOnly Property LoadSection As LoadSection
        Get
            Return myLS
        End Get
    End Property

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' myLS and Statistics are assigned before Initialize runs, so anything Initialize reads from
    ''' them is already in place.
    ''' </summary>
    Public Sub New(forLS As LoadSection, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional stats As LoadSectionStatistics = Nothing)
        MyBase.New(forLS, onView, [readOnly])
        myLS = forLS
        Statistics = stats
        Initialize()
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Starts from an empty root entry and lets the load section fill in its own entries, passing
    ''' the optional site realization through.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim toReturn As New PropertyEntry("", Nothing, "", "")
        myLS.LoadPropertyEntries(toReturn, sr)
        Return toReturn
    End Function

    Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu
        Dim toReturn = MyBase.GetContextMenu(view)
        LoadLoadSectionContextMenuEntries(toReturn)
        Return toReturn
    End Function

    ''' <summary>
    ''' Returns the number of entries added, either 0 or 1. The entry is offered only when at least
    ''' two items are selected and every other selected item is a LoadSectionDiagramNode on the same
    ''' Bus object as this one. For example, three load sections on bus A gives "Combine Loads" and
    ''' 1; if one of them sits on bus B, nothing is added and 0 is returned.
    ''' </summary>
    Public Overridable Function LoadLoadSectionContextMenuEntries(into As GoContextMenu) As Integer
        Dim sels As GoSelection = Me.MDTView.Selection
        If sels.Count < 2 Then Return 0
        Dim thisBus As Bus = CType(myLS, BusNodeEntity).Bus
        For Each obj In sels
            If obj IsNot Me Then
                Dim dn = TryCast(obj, LoadSectionDiagramNode)
                If dn Is Nothing OrElse thisBus IsNot CType(dn.LoadSection, BusNodeEntity).Bus Then Return 0
            End If
        Next
        If MDTGoNode.NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Combine Loads", AddressOf CombineLoads))
        Return 1
    End Function

    Public Overrides Function LoadParameterStudyContextMenuEntries(into As GoContextMenu) As Integer
        ' Load sections don't have any parameter studies to expose
        Return 0
    End Function

    ''' <summary>
    ''' Base indicators are added first, and each ComputeNextIndicatorLocation call places the next
    ''' indicator after the previous one. Without statistics, only read-only nodes get a
    ''' StatlessIndicator. With statistics, the load service indicator is always added, and the
    ''' voltage indicator only when voltage results exist.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        Dim stats = Me.Statistics
        If stats Is Nothing Then
            If Me.IsReadOnly Then AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
        Else
            AddIndicator(New LoadServiceIndicator(stats, ComputeNextIndicatorLocation()))
            If stats.HasVoltageResults Then AddIndicator(New VoltageIndicator(stats, ComputeNextIndicatorLocation()))
        End If
    End Sub

    Public Overrides Function GetImageString() As String
        Return "Load"
    End Function

    ''' <summary>
    ''' A non-empty default tooltip wins outright. Otherwise the text is built from the load
    ''' section: its type and ID with each word capitalized, and the voltage only when powerflow
    ''' will be computed. The load table is added only in HTML mode, and a note follows if the
    ''' entity belongs to a complex option.
    ''' </summary>
    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Dim defText As String = GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(defText) Then Return defText
        If myLS Is Nothing Then Return String.Empty
        Dim cc As IComplexOption = EntityComplexOption
        Dim toReturn As String = HTML.Bold(EachWordUpper(myLS.GetTypeAndIDString), inHtml)
        If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then toReturn &= ":" & HTML.Tab(inHtml) & HTML.Bold("  Voltage: ", inHtml) & VoltageString(myLS.Voltage)
        ' In plain-text mode only the newline is appended, because the table is built as HTML.
        toReturn &= HTML.Newline(inHtml) & If(inHtml, BuildHTMLLoadTooltipTable(myLS), String.Empty)
        If cc IsNot Nothing Then toReturn &= HTML.Newline(inHtml) & "*Part of " & EachWordUpper(cc.GetTypeAndIDString)
        Return toReturn
    End Function

    ''' <summary>
    ''' Deletion removes the load section from its bus's LoadSections through the undo pack; a
    ''' missing entity is ignored.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        If myLS IsNot Nothing Then CType(myLS, BusNodeEntity).Bus.LoadSections.Remove(myLS, undos)
    End Sub

    ''' <summary>
    ''' The editor covers every load section of the owning bus, with this one preselected and a
    ''' minimum size of 800 by 900.
    ''' </summary>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        If myLS Is Nothing Then Return Nothing
        Dim toReturn As New frmLoadSections(CType(myLS, BusNodeEntity).Bus, Nothing, sfUtils) With {.InitialSelection = myLS, .ShowToolBar = True}
        toReturn.MinimumSize = New Size(800, 900)
        toReturn.Text = "Edit Load Sections of Bus " & CType(myLS, BusNodeEntity).Bus.StringID
        Return toReturn
    End Function

#Region "Connection Handling"

    ''' <summary>
    ''' Complex-option rules are checked first; any error there is returned without consulting the
    ''' base class rules.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Common.Logging.Log
        Dim tcLog = MDTGoNode.TestConnectionForComplexOptions(thisNode:=Me, other:=other)
        If tcLog.HasErrors() Then Return tcLog
        Return MyBase.CanBeConnectedTo(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Common.Logging.Log 'connect to bus
        Return TestBusAssetCanBeConnectedToBus(myLS, other)
    End Function

    ''' <summary>
    ''' Nodes, batteries, generators and other load sections are rejected through
    ''' GetRejectUnconnectableTypes; the bus and intermediate overloads are the ones that can
    ''' accept.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' Inverters, switches and transformers are treated as intermediates, so the test is run
    ''' against the entity behind the other node.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(myLS, other.Inverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(myLS, other.Switch)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(myLS, other.Transformer)
    End Function

    ''' <summary>
    ''' A UPS with no load section, or one already holding this load section, is accepted with an
    ''' empty log. If the UPS holds a different load section, the result is an error naming both.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Common.Logging.Log
        If myLS Is other.UPS.LoadSection OrElse other.UPS.LoadSection Is Nothing Then Return EMPTY_LOG
        Return MDT.UtilFuncs.MakeErrorLog("Cannot attach " & myLS.GetTypeAndIDString & " to " & other.UPS.StringID & " because " & myLS.StringID & " is already attached to a different UPS.")
    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Common.Logging.Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

#End Region 'Connection Handling

#Region "Dropping"

    ''' <summary>
    ''' A copy action means replacing this load section. It is refused if a UPS lies on any of its
    ''' paths; otherwise the replace test decides. A non-copy action uses TestDropEffect on the
    ''' entity.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Dim rLog = TestCanCopyOntoUPSPath(evt)
            If rLog.HasErrors Then Return MakeNonePair(rLog)
            Return TestDropReplaceBusAssetWithNode(myLS, droppable)
        Else
            Return TestDropEffect(myLS)
        End If
    End Function

    ''' <summary>
    ''' Unlike the other asset drops, a UPS drop skips the UPS-path check and relies only on
    ''' DropEnabledOnlyTest.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DropEnabledOnlyTest()
    End Function

    ''' <summary>
    ''' Each generator and battery drop shares one helper and passes the matching base overload as
    ''' the fallback check.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestOtherBusAssetDropEffectAllowed(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    ''' <summary>
    ''' Copying a load section onto a load section is refused as a replace-with-same; moving falls
    ''' through to the base rules.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        Else
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' Same as the bus drop for copies, but a non-copy action goes to the base rules instead of
    ''' TestDropEffect.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Dim rLog = TestCanCopyOntoUPSPath(evt)
            If rLog.HasErrors Then Return MakeNonePair(rLog)
            Return TestDropReplaceBusAssetWithNode(myLS, droppable)
        Else
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' The UPS-path check runs first, and an error there yields a None effect. The generic
    ''' parameter lets one helper serve every drop-rep type while still calling the base overload
    ''' that matches it.
    ''' </summary>
    Private Function TestOtherBusAssetDropEffectAllowed(Of DropRepT As DroppableDiagramItemRep)(droppable As DropRepT, evt As DragEventArgs, allowFunc As Func(Of DropRepT, DragEventArgs, Pair(Of DragDropEffects, Log))) As Pair(Of DragDropEffects, Log)
        Dim rLog = TestCanCopyOntoUPSPath(evt)
        If rLog.HasErrors() Then Return MakeNonePair(rLog)
        Return TestAllowability(droppable, evt, allowFunc)
    End Function

    ''' <summary>
    ''' Does anything only when the specified effect is Copy; any other effect returns an empty log.
    ''' It walks every path in the microgrid that starts at this load section. The first path that
    ''' carries at least one UPS produces an error naming the entity at the other end. If no path
    ''' has a UPS, the log stays empty.
    ''' </summary>
    Private Function TestCanCopyOntoUPSPath(evt As DragEventArgs) As Log
        If GetSpecifiedEffect(evt) <> DragDropEffects.Copy Then Return EMPTY_LOG
        For Each path In MDT.UtilFuncs.FindAllPaths(CType(myLS, MicrogridNodeEntity).Microgrid, myLS, False)
            If path.UPSs.Count > 0 Then
                ' Either endpoint may be this load section, so the other one is chosen; a missing
                ' endpoint is reported as "<undefined>".
                Dim other = If(path.Node1 Is myLS, path.Node2, path.Node1)
                Dim otherName = If(other Is Nothing, "<undefined>", Common.Entities.UtilFuncs.GetTypeAndIDString(other))
                Return MDT.UtilFuncs.MakeErrorLog(FirstCharUpper(AorAnEntityType) & " cannot drop-replace " & myLS.GetTypeAndIDString() & " because there is a UPS on the path connecting it to " & otherName & ".")
            End If
        Next
        Return EMPTY_LOG
    End Function

#End Region 'Dropping

    ''' <summary>
    ''' The node is moved only when the entity's new location differs from the current one, so an
    ''' already matching position causes no reassignment.
    ''' </summary>
    Private Sub myLS_ChangedLocation(sender As ILocated, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myLS.ChangedLocation
        If args.NewValue <> Me.Location Then Me.Location = args.NewValue
    End Sub

    ''' <summary>
    ''' Label edits are written straight to the entity's StringID; the old label is not used.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        myLS.StringID = Label.text
    End Sub

    ''' <summary>
    ''' Menu handler that merges every other selected load section into this one. The selection size
    ''' is checked again here. All edits go into one sequential UndoPack, so a single undo reverts
    ''' the whole merge. For each other load section, its load data is moved over, assets used only
    ''' to reach it from the bus are deleted, and then its node is deleted.
    ''' </summary>
    Protected Overridable Sub CombineLoads(sender As Object, args As EventArgs)
        Dim sels As GoSelection = MDTView.Selection
        If sels.Count < 2 Then Return
        ' With three load sections selected, the undo description reads "Combine 2 other loads
        ' into" followed by this load section's ID in quotes.
        Dim pUndoPack As New UndoPack("Combine " & (sels.Count - 1) & " other loads into """ & myLS.StringID & """.", ICompoundUndoable.BehaviorType.Sequential)
        Dim myBus As Bus = CType(myLS, BusNodeEntity).Bus
        ' Paths are built once and reused for every FindAllPaths query below.
        Dim allPaths = CType(myLS, MicrogridNodeEntity).Microgrid.BuildAllPaths(False)
        Dim d = MDTView.FindUCDiagram() ' Will want this later
        For Each obj In sels
            Dim ldn As LoadSectionDiagramNode = TryCast(obj, LoadSectionDiagramNode)
            If ldn Is Nothing Then Return ' Should never happen
            If ldn IsNot Me Then
                Dim ls As LoadSection = ldn.LoadSection
                ' First move over LoadData, easy enough
                For Each ld In ls.LoadDataSets
                    ' Each data set first gets a temporary name that does not clash with names
                    ' already in this load section's LoadDataSets, and only then is added to it.
                    Dim tempName = GenerateTempName(Of LoadDataWithTier)(ld.StringID, , myLS.LoadDataSets)
                    ld.StringID(pUndoPack) = tempName
                    myLS.LoadDataSets.Add(ld, pUndoPack)
                Next
                ' Then, figure out which stuff is just the bus and delete everything else
                Dim pathsToBus = MDT.UtilFuncs.FindAllPaths(myBus, ls, allPaths)
                For Each path In pathsToBus
                    For Each asset In path.AllAssets
                        If asset IsNot myBus Then
                            ' An asset is kept if any path through it is not one of pathsToBus.
                            ' For example, a transformer between the bus and this load that also
                            ' feeds another load has such a path, so isShared becomes true and it
                            ' survives.
                            Dim pathsToA = MDT.UtilFuncs.FindAllPaths(asset, allPaths)
                            Dim isShared As Boolean = False
                            For Each pathToA In pathsToA
                                If pathsToBus.Contains(pathToA) Then Continue For ' Will delete this one when we get to the link
                                isShared = True
                                Exit For
                            Next
                            If isShared Then Continue For
                            ' The asset is looked up on the diagram and deleted through its node
                            ' or link into the same undo pack. Assets with no diagram object are
                            ' left alone.
                            Dim aGo = d.FindGoObject(asset)
                            If aGo IsNot Nothing Then
                                Dim an = TryCast(aGo, MDTGoNode)
                                If an IsNot Nothing Then
                                    an.DeleteEntity(pUndoPack)
                                Else
                                    Dim al = TryCast(aGo, MDTGoLink)
                                    If al IsNot Nothing Then
                                        al.DeleteEntity(pUndoPack)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                ' Finally, delete the old LoadSection
                ldn.DeleteEntity(pUndoPack)
            End If
        Next
    End Sub

#Region "Connection Execution"

    ''' <summary>
    ''' Each connection overload hands the shared helper the operations for removing this load
    ''' section from a bus's LoadSections and adding it to one, both recorded in the undo pack.
    ''' </summary>
    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of LoadSection)(myLS, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of LoadSection)(myLS, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of LoadSection)(myLS, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub

    ''' <summary>
    ''' A direct bus connection uses the bus-specific helper with the same remove and add
    ''' operations.
    ''' </summary>
    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToBus(Of LoadSection)(myLS, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub

#End Region 'Connection Execution

    ''' <summary>
    ''' Drops are allowed everywhere unless the load section belongs to a complex option, in which
    ''' case the result from MakeNoDropOnOptionNode is returned.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            If Not myLS.IsInComplexOption() Then Return MDTGoNode.AllowAllPair
            Return MDTGoNode.MakeNoDropOnOptionNode(myLS)
        End Get
    End Property

    ''' <summary>
    ''' A Copy effect replaces this load section with a new asset made on its bus. The load section
    ''' leaves the bus's LoadSections and the new item joins the matching collection. The returned
    ''' tuple carries no Line. Any other effect goes to the base implementation. The battery and
    ''' other generator overloads below follow the same pattern.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.HydroGenerators)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.SolarGenerators)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.NaturalGasGenerators)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.DieselGenerators)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.PropaneGenerators)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.Batteries)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' Both branches create an undo pack first, so that ManageUPSLoadSection can record its changes
    ''' in the same pack. A copy replaces the load section with a UPS. Otherwise a UPS is added to
    ''' the bus through DoDropOnOtherBusEntity, with the replacement-pack arguments in the opposite
    ''' order.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As UPSDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim toReturn As (IMicrogridEntity, Line, IUndoPack) = Nothing
        Dim pUndoPack As IUndoPack = Nothing
        If evt.Effect = DragDropEffects.Copy Then
            pUndoPack = MDTGoNode.MakeReplacementUndoPack(myLS, droppable)
            Dim resTs As (IMicrogridEntity, IUndoPack) = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(b), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, BusNodeEntity).Bus.UninterruptiblePowerSupplies, pUndoPack)
            toReturn = (resTs.Item1, Nothing, resTs.Item2)
        Else
            pUndoPack = MDTGoNode.MakeReplacementUndoPack(droppable, myLS)
            toReturn = DoDropOnOtherBusEntity(onto, myLS, Function(b As Bus) droppable.MakeItem(b), Function(b, i, u) b.UninterruptiblePowerSupplies.Add(i, u), pUndoPack)
        End If
        ManageUPSLoadSection(toReturn.Item1, pUndoPack)
        Return toReturn
    End Function

    ''' <summary>
    ''' Switches and transformers belong to the microgrid, not the bus, so the item is made from the
    ''' bus's microgrid. A non-copy drop adds the item to the diagram microgrid's collection through
    ''' DoDropOnOtherMG.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(CType(b, MicrogridNodeEntity).Microgrid), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, MicrogridNodeEntity).Microgrid.Switches)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MDTGoNode.DoDropOnOtherMG(onto, myLS, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(CType(b, MicrogridNodeEntity).Microgrid), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, MicrogridNodeEntity).Microgrid.Transformers)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MDTGoNode.DoDropOnOtherMG(onto, myLS, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers)
        End If
    End Function

    ''' <summary>
    ''' Busses and nodes are also microgrid collections for replacement, but a non-copy drop falls
    ''' back to the base implementation.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(CType(b, MicrogridNodeEntity).Microgrid), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, MicrogridNodeEntity).Microgrid.Busses)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim resT = DoReplaceBusAssetWithOther(myLS, Function(b As Bus) droppable.MakeItem(CType(b, MicrogridNodeEntity).Microgrid), CType(myLS, BusNodeEntity).Bus.LoadSections, CType(myLS, MicrogridNodeEntity).Microgrid.Nodes)
            Return (resT.Item1, Nothing, resT.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

#End Region 'Methods

End Class 'LoadSectionDiagramNode
