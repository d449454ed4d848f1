Imports MDT.UtilFuncs
Imports Common
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Units.Managed
Imports Common.Entities
Imports Common.Units.MonetaryValueUnit
Imports Common.Entities.UtilFuncs
Imports Common.Identified
Imports Common.Util
Imports Common.Util.StringUnitInterp
Imports Common.Locations
Imports Common.Databinding
Imports Common.Collections
Imports Northwoods.Go
Imports Common.Util.UtilFuncs
Imports Common.Util.CommonValidationRules
Imports System.Drawing
Imports Common.Undoing
Imports Common.Units
Imports System.ComponentModel.DataAnnotations
Imports Common.Units.UnitValueDefinition

''' <summary>
''' A <see cref="MDTElectricNode"/> for a UPS.
''' </summary>
Public Class UPSDiagramNode
    Inherits MDTElectricNode

    Private WithEvents myUPS As UninterruptiblePowerSupply
    Private WithEvents mySpec As UPSSpec

    Public Property Statistics As BatteryStatistics

    Public ReadOnly Property UPS As UninterruptiblePowerSupply
        Get
            Return myUPS
        End Get
    End Property

    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        ' The root entry is blank. The UPS's own entries are loaded under it.
        Dim result = New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing) 'root

        myUPS.LoadPropertyEntries(result, sr) 'start with UPS props

        Return result
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)

        ' With no statistics, only a read-only node shows the statless indicator. An editable
        ' node gets no extra indicator.
        If Statistics Is Nothing Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation())) 'add statless indicator
            End If
        ElseIf Statistics.HasReliabilityFailures Then
            AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation()))
        End If
    End Sub

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return "UPS"
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeIsAcronym As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Specification As UPSSpec
        Get
            Return mySpec
        End Get
    End Property

    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function


    Public Overrides Function GetLabelText() As String
        ' A spec with MaxChargeRate 50 and EnergyCapacity 200 gives a second label line "(50
        ' kW, 200 kWh)". Without a spec the label is just the UPS ID.
        Return myUPS.ToString() & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.MaxChargeRate & " kW, " & mySpec.EnergyCapacity & " kWh)")
    End Function

    Public Overrides Function GetImageString() As String
        Return "UninterruptiblePowerSupply_UPS"
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return ExtractTooltipText(Of UninterruptiblePowerSupply)(myUPS, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <inheritdoc />
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        'remove from the deleted object's bus via an undoable operation
        If myUPS Is Nothing Then Return 'exit if nothing to delete
        ' Removal goes through the bus collection with the undo pack, so undo puts the UPS
        ' back on its bus.
        myUPS.Bus.UninterruptiblePowerSupplies.Remove(myUPS, undos)
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        ' A node without a UPS has no editor.
        If myUPS Is Nothing Then Return Nothing 'exit if nothing to present

        ' The editor lists every UPS on the bus, with this one selected first.
        Dim result As New frmUPSs(myUPS.Bus, Nothing, sfUtils) With {.InitialSelection = myUPS, .ShowToolBar = True}
        result.Text = "Edit UPSs of Bus " & myUPS.Bus.StringID

        Return result
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        If myUPS Is Nothing Then Return Nothing 'exit if nothing to present

        Return GetParameterStudySelectionControlForBusEntity(myUPS, "Uninterruptible Power Supply", sfUtils, type)

    End Function

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' Complex-option errors are returned first. Otherwise the base class decides.
        Dim testLog = TestConnectionForComplexOptions(Me, other, Nothing)
        If testLog.HasErrors Then Return testLog

        Return MyBase.CanBeConnectedTo(other)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(myUPS, other)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        ' UPSs never connect to this node type. The other overloads that call
        ' GetRejectUnconnectableTypes reject their types the same way.
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        ' The inverter is the only intermediate tested with True. Switches and transformers
        ' pass False.
        Return TestCanConnectBusAssetToIntermediate(myUPS, other.Inverter, True)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        ' Connecting is allowed when the UPS has no load section or already has this one. Any
        ' other load section is rejected with a message naming the attached one.
        If myUPS.LoadSection Is other.LoadSection OrElse myUPS.LoadSection Is Nothing Then Return EMPTY_LOG

        Return MDT.UtilFuncs.MakeErrorLog("Cannot attach " & other.LoadSection.GetTypeAndIDString() & " to " & myUPS.StringID & " because " & myUPS.StringID & " is already attached to " & myUPS.LoadSection.GetTypeAndIDString())
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myUPS, other.Switch, False)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myUPS, other.Transformer, False)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' A copy action is a drop-replace. Replacing a UPS with a UPS is refused.
        If IsCopyAction(evt) Then 'drop-replace
            Return RejectReplaceWithSame(evt) 'reject replace with same entity
        Else 'ordinary drag-and-drop of a selected item
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Plain nodes cannot sit on asset paths, so replacing a UPS that is on one is refused.
        If IsCopyAction(evt) AndAlso IsOnAssetPathOrRelated Then Return UtilFuncs.MakeNonePair("Cannot replace " & AorAnEntityType & " with " & droppable.AorAnEntityType & " because " & Common.Util.UtilFuncs.Pluralize(droppable.EntityType, False, True) & " cannot be on asset paths.") 'if dropping onto a node that is on paths, reject drop
        Return DropEnabledOnlyTest()
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' The option-node check runs first, so a node in a complex option refuses the drop
        ' even with no load section attached.
        Dim supRes = IsDropEnabled 'this supercedes load section availability as it concerns option node state
        If Not supRes.Second.IsEmpty Then Return supRes
        ' A UPS holds at most one load section, so any attached one blocks the drop.
        If myUPS.LoadSection Is Nothing Then Return AllowAllPair() 'not attached to another load section
        Return MakeNonePair("Cannot drop " & droppable.AorAnEntityType & " onto " & AorAnEntityType & " that is already attached to " & droppable.AorAnEntityType & ".") 'cannot have more than one
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then 'drop-replace
            ' Drop-replacing with an inverter is refused if any path through this UPS already
            ' has an inverter. Replacing the UPS would then leave that path with two.
            For Each p In FindAllPaths(myUPS, myUPS.Microgrid.BuildAllPaths(False))
                If p.HasInverter Then Return MakeNonePair("Cannot drop-replace " & myUPS.GetTypeAndIDString() & " with " & droppable.AorAnEntityType & " because " & myUPS.StringID & " is on a path that already has " & droppable.AorAnEntityType & ".")
            Next
        End If
        Return AllowAllPair()
    End Function

    ''' <inheritdoc />
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim mg = onto.Microgrid 'microgrid to drop in

        Dim ls As New LoadSection(myUPS.Bus, droppable.LoadSectionName) 'make a load section
        ls.Location = UtilFuncs.ComputeDropLocation(ls, myUPS, onto.gvDiagram) 'get the diagram-friendly location
        ' The undo pack is made before the first change, and every later step records into it.
        ' One undo then reverts the add, the attach, the line and the applied configuration
        ' together.
        Dim undos = MakeDropOnOtherUndoPack(ls, myUPS) 'make undo pack
        ' The load section is added to the bus before it is attached to the UPS and linked.
        myUPS.Bus.LoadSections.Add(ls, undos) 'add the new load section to the bus
        myUPS.LoadSection(undos) = ls 'attach to the UPS via undoable property set
        Dim lin = MDT.UtilFuncs.InstallLine(myUPS, ls, undos) 'install link from UPS to load section
        ApplyStoredConfiguration(droppable, ls, undos) 'apply the stored configuration to the new load section
        Return (ls, lin, undos) 'this is the load section I made
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'do ordinary drop (no switch-based substitution)
        If evt.Effect = DragDropEffects.Copy Then Dim res = DoReplaceWithOtherMG(Of Switch, UninterruptiblePowerSupply)(Me.myUPS, Function(mg) droppable.MakeItem(mg), myUPS.Bus.UninterruptiblePowerSupplies, myUPS.Microgrid.Switches) : Return (res.RealEntity, Nothing, res.UndoPack)

        Return DoDropOnOtherMG(Of Switch, UninterruptiblePowerSupply)(onto, Me.myUPS, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches) 'regular way (drop one onto another without replacing)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'do ordinary drop (no transformer-based substitution)
        If evt.Effect = DragDropEffects.Copy Then Dim res = DoReplaceWithOtherMG(Of Transformer, UninterruptiblePowerSupply)(Me.myUPS, Function(mg) droppable.MakeItem(mg), myUPS.Bus.UninterruptiblePowerSupplies, myUPS.Microgrid.Transformers) : Return (res.RealEntity, Nothing, res.UndoPack)

        Return DoDropOnOtherMG(Of Transformer, UninterruptiblePowerSupply)(onto, Me.myUPS, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers) 'regular way (drop one onto another without replacing)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As InverterDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'do ordinary drop (no inverter-based substitution)
        If evt.Effect = DragDropEffects.Copy Then Dim res = DoReplaceBusAssetWithOther(Of Inverter, UninterruptiblePowerSupply)(Me.myUPS, Function(b) droppable.MakeItem(b), Me.myUPS.Bus.UninterruptiblePowerSupplies, myUPS.Bus.Inverters) : Return (res.Item1, Nothing, res.Item2)

        Return DoDropOnOtherBusEntity(Of Inverter, UninterruptiblePowerSupply)(onto, Me.myUPS, Function(b) droppable.MakeItem(b), Function(b, i, u) b.Inverters.Add(i, u)) 'regular way (drop one onto another without replacing)
    End Function

    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteConnectIntermediateToBus(Me.myUPS, oNode, connectingLink, undos) 'connect
    End Sub

    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' UPSs inside a complex option take no drops, whatever the base class allows.
            If myUPS.IsInComplexOption Then Return MakeNoDropOnOptionNode(myUPS)
            Return MyBase.IsDropEnabled 'done
        End Get
    End Property

    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        ' A UPS node adds no disconnect entries to the context menu.
        Return 0 'nothing to do
    End Function

    ''' <inheritdoc />
    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' Label edits rename the underlying UPS.
        myUPS.StringID = Me.Label.Text 'set the UPS ID when the text changes
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base class is disposed first. Clearing the WithEvents fields afterwards detaches
        ' this node's handlers from the UPS and spec.
        MyBase.Dispose(disposing)
        myUPS = Nothing
        mySpec = Nothing
    End Sub

    Private Sub GetStatProperties(puStats As PowerUtilityStatistics, pe As PropertyEntry)
        If Statistics Is Nothing Then Return
    End Sub

    Private Sub myUPS_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myUPS.PropertyChanged
        ' Spec changes are ignored until the node is in a document. A node built outside one
        ' keeps the spec passed to its constructor.
        If IsInDocument AndAlso e.PropertyName = "Specifications" Then 'spec change
            Dim specs = myUPS.Specifications
            ' Only a single specification counts as this node's spec. With zero or several,
            ' mySpec becomes Nothing and the label drops its rating line. Assigning the
            ' WithEvents field also moves the spec handler onto the new spec.
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            Me.ResetText()
        End If
    End Sub

    Private Sub mySpec_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        Me.ResetText()
    End Sub

    Private Sub myUPS_ChangedLocation(sender As ILocated, args As Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myUPS.ChangedLocation
        If args.NewValue = Me.Location Then Return 'same location? do nothing
        Me.Location = args.NewValue 'update to new location
    End Sub

    Public Sub New(forUPS As UninterruptiblePowerSupply, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As UPSSpec = Nothing, Optional stats As BatteryStatistics = Nothing)
        ' MyBase.New runs before myUPS and mySpec are assigned. Initialize is called last so
        ' it sees all three fields set.
        MyBase.New(forUPS, onView, [readOnly])
        myUPS = forUPS
        mySpec = spec
        Me.Statistics = stats
        Me.Initialize()
    End Sub
End Class

''' <summary>
''' Drop representative for a UPS.
''' </summary>
Public Class UPSDropRep
    Inherits DroppableDiagramItemRep

    ''' <summary>
    ''' The initial baseline specification; use with caution; is not undoable; cannot dynamically set allowable specification after this drop representative's creation.
    ''' </summary>
    ''' <remarks>Except for creating a cloned baseline-specification, this should be replaced by InitialProperties.</remarks>
    Public ReadOnly Property InitialBaselineSpec As UPSSpec

    ''' <summary>
    ''' The initial allowable specifications with which to create the UPS; set to the initial baseline if allowable spec set is to remain un-altered, use with caution; is not undoable; may eventually go away.
    ''' </summary>
    ''' <remarks>Except for creating a cloned baseline-specification, this should be replaced by InitialProperties.</remarks>
    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of UPSSpec)

    ''' <summary>
    ''' The proposed name of the UPS.
    ''' </summary>
    Public ReadOnly Property UPSName As String
        Get
            Return StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)
        ' The created UPS is added to its bus through the supplied undoable add.
        Me.DoDropBusItemOntoDiagram(onto, evt, Function(b) MakeItem(b), Sub(b, i, u) b.UninterruptiblePowerSupplies.Add(i, u)) 'do drop
    End Sub

    Public Function MakeItem(forBus As Bus) As UninterruptiblePowerSupply
        ' The new name is generated from UPSName against the UPSs already on the bus.
        Dim usedName = GenerateTempName(UPSName, 1, forBus.UninterruptiblePowerSupplies, True, False) 'make a new name
        Dim newUPS As New UninterruptiblePowerSupply(forBus, usedName)
        ' The baseline spec is assigned directly, not through an undo pack. With the
        ' one-argument constructor it is Nothing.
        newUPS.BaselineSpecification = InitialBaselineSpec
        MakeItem = newUPS
        ' Allowable specs are copied only when given. The one-argument constructor leaves them
        ' Nothing, so nothing is copied.
        If InitialAllowableSpecs IsNot Nothing Then InitialAllowableSpecs.CopyTo(newUPS.Specifications)
    End Function

    Public Overrides Function IsDropEffectAllowed(onNode As GoObject, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function


    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.UninterruptiblePowerSupply_UPS
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return "UPS"
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeIsAcronym As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New(newUPSName As String)
        MyBase.New(newUPSName)
    End Sub

    Public Sub New(newGenName As String, initSpec As UPSSpec)
        MyBase.New(newGenName)
        Me.InitialBaselineSpec = initSpec
        ' The allowable set holds only the baseline spec, so the new UPS gets that spec as its
        ' allowable one.
        Me.InitialAllowableSpecs = {initSpec}
    End Sub

End Class
