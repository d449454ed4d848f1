' Shows one natural gas generator as a node on a microgrid diagram and keeps the node's label,
' specification and location in step with the generator through WithEvents handlers. It decides
' which nodes the generator may be linked to and which dragged items may land on it. It then
' carries out those drops in one of three ways: by swapping the generator on its bus for the new
' item, by creating and attaching a thermal load, or by handing the drop to the base class. After
' a solution is computed it builds result indicators from the generator's fuel statistics and the
' microgrid's natural gas totals. Model edits are recorded in undo packs.
Imports C1.Win.C1FlexGrid
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.GUI
Imports Common.Logging
Imports Common.Undoing
Imports Northwoods.Go

''' <summary>
''' A <see cref="FossilGeneratorDiagramNode">FossilGeneratorDiagramNode</see> 
''' associated with a natural gas generator.
'''</summary>
Public Class NaturalGasGeneratorDiagramNode
    Inherits FossilGeneratorDiagramNode

    ''' <summary>
    ''' The spec and statistics are optional, so a node can be built for a bare generator.
    ''' Initialize is called only after the generator, spec and statistics are assigned, so whatever
    ''' it reads from them is already in place.
    ''' </summary>
    Public Sub New(ByVal forNGGen As NaturalGasGenerator, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False,
                   Optional ByVal spec As NaturalGasGeneratorSpec = Nothing, Optional ByVal stats As FuelBasedGeneratorStatistics = Nothing)
        ' The base node is built before myNGGen is assigned. Assigning the WithEvents field is
        ' what attaches the handlers below, so generator events raised during base construction do
        ' not reach this class.
        MyBase.New(forNGGen, onView, [readOnly])
        myNGGen = forNGGen
        ' A Nothing spec is allowed; the label then leaves out the capacity line.
        mySpec = spec
        Me.Statistics = stats
        Initialize()
    End Sub

#Region "Property Chnaged/Proxy Event Handlers"

    ''' <summary>
    ''' Reacts only to changes of the Specifications collection, and only while the node is in a
    ''' document. The node shows a spec only when exactly one exists, so the label never suggests a
    ''' capacity when the choice is ambiguous.
    ''' </summary>
    Private Sub myNGGen_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myNGGen.PropertyChanged
        If Me.IsInDocument AndAlso e.PropertyName = NameOf(myNGGen.Specifications) Then
            Dim specs As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec) = myNGGen.Specifications
            ' For example, one spec makes specs(0) current, while zero or two specs give Nothing.
            ' Because mySpec is WithEvents, this assignment also moves the PropertyChanged hook
            ' from the old spec to the new one.
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            ResetText()
        End If
    End Sub

    ''' <summary>
    ''' Any property change on the current spec, such as its capacity, rebuilds the text so the "(…
    ''' kW)" line stays current.
    ''' </summary>
    Private Sub mySpec_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ResetText()
    End Sub

    Private Sub myNGGen_ChangedLocation(ByVal sender As ILocated,
                                        ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) _
                                        Handles myNGGen.ChangedLocation
        ' The model's new location is pushed to the node only when it differs, which skips a
        ' redundant assignment when both already agree.
        If args.NewValue <> MyBase.Location Then
            MyBase.Location = args.NewValue
        End If
    End Sub

#End Region ' Property Chnaged/Proxy Event Handlers

    ''' <summary>
    ''' Builds an empty root entry and lets the generator fill it for the given site realization,
    ''' which may be Nothing.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        ' The function name serves as the result variable, so the entry handed to
        ' LoadPropertyEntries is the one returned.
        GetDisplayProperties = New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        Me.NaturalGasGenerator.LoadPropertyEntries(GetDisplayProperties, sr)
    End Function

    ''' <summary>
    ''' Adds the base indicators first, then this class's own. Each indicator takes its place from
    ''' ComputeNextIndicatorLocation, so the order of the AddIndicator calls sets the order in which
    ''' they are stacked.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)

        ' Without statistics there is nothing to evaluate. A read-only node still gets a marker
        ' saying so, while an editable node keeps only the base indicators.
        If Me.Statistics Is Nothing Then
            If Me.IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If

            Exit Sub
        End If

        If Me.Statistics.HasReliabilityFailures Then
            AddIndicator(New UnreliableIndicator(Me.Statistics, ComputeNextIndicatorLocation()))
        End If

        AddIndicator(New FossilGeneratorStatIndicator(Me.Statistics, Driver.Units.MMBTU, ComputeNextIndicatorLocation()))

        ' The performance check compares two ratios. One is this generator's share of all natural
        ' gas energy produced in the microgrid. The other is its capacity's share of the
        ' microgrid's fixed natural gas generation.
        Dim mgReal As MicrogridRealization = forSol.RealizedSite.MicrogridRealization(Me.myNGGen.Microgrid)
        Dim bRel As BusRealization = mgReal.BusRealization(Me.myNGGen.Bus)
        Dim mgTotalNatGas As Double = mgReal.TotalNaturalGasEnergyProduced
        Dim genTotalNatGas As Double = Me.Statistics.Energy.Sum
        Dim totalFixedNatGasGen As Double = mgReal.FixedNaturalGasGeneration
        ' The bus realization may hold no spec for this generator; the size then counts as 0.
        Dim curGen As NaturalGasGeneratorSpec = bRel.NaturalGasGeneratorSpecification(Me.myNGGen)
        Dim curSize As Double = If(curGen Is Nothing, 0, curGen.Capacity)
        ' For example, a 200 kW spec against 800 of fixed generation gives 0.25. A zero total
        ' yields 0 instead of dividing by zero.
        Dim fullPossEnergy As Double = If(totalFixedNatGasGen = 0, 0, curSize / totalFixedNatGasGen)
        ' For example, an energy sum of 300 against a microgrid total of 1000 gives 0.3, and a
        ' zero total gives 0. If both totals are zero, both ratios are 0 and the check below
        ' passes.
        Dim contribToTotal As Double = If(mgTotalNatGas = 0, 0, genTotalNatGas / mgTotalNatGas)

        ' The indicator is flagged good when the share of energy reaches the share of capacity.
        ' Both ratios are rounded to three places, so 0.3 against 0.25 passes and 0.2499 against
        ' 0.25 still fails, while tiny floating-point gaps do not decide the result.
        AddIndicator(New PerformanceIndicator(GetGeneratorUsagePerformanceMsg("natural gas", contribToTotal, fullPossEnergy), ComputeNextIndicatorLocation, Math.Round(contribToTotal, 3) >= Math.Round(fullPossEnergy, 3)))

        ' The voltage indicator is added only when the statistics carry voltage results.
        If Me.Statistics.HasVoltageResults Then
            AddIndicator(New VoltageIndicator(Me.Statistics, ComputeNextIndicatorLocation))
        End If
    End Sub

#Region "Properties"

    ''' <summary>
    ''' As a WithEvents field, its PropertyChanged and ChangedLocation events are handled above.
    ''' Reassigning it, including to Nothing in Dispose, moves or removes those handlers.
    ''' </summary>
    Private WithEvents myNGGen As NaturalGasGenerator

    ''' <summary>
    ''' Holds the generator's only spec, or Nothing when there are zero or several; the label and
    ''' GetSpecification read it.
    ''' </summary>
    Private WithEvents mySpec As NaturalGasGeneratorSpec

    ''' <summary>
    ''' Stays Nothing until statistics are supplied; CreateResultIndicators uses it to choose which
    ''' indicators appear.
    ''' </summary>
    Public Property Statistics As FuelBasedGeneratorStatistics

    ''' <summary>
    ''' Gets the natural gas generator associated with this node.
    ''' </summary>
    Public ReadOnly Property NaturalGasGenerator As NaturalGasGenerator
        Get
            Return myNGGen
        End Get
    End Property

    ''' <summary>
    ''' Gets the natural gas generator specification, if any, showing 
    ''' the versions of this natural gas generator.
    ''' </summary>
    Public ReadOnly Property Specification As NaturalGasGeneratorSpec
        Get
            Return mySpec
        End Get
    End Property

    ''' <summary>
    ''' Returns the typed spec through the general Specification type, so callers of the base API
    ''' get Nothing when the generator has no single spec.
    ''' </summary>
    Public Overrides Function GetSpecification() As Specification
        Return Me.Specification
    End Function

    Public Overrides Function GetLabelText() As String
        ' The label is the generator's ToString text. When a spec is current, a second line
        ' follows with its capacity in parentheses; a capacity of 150 adds "(150 kW)".
        Return Me.myNGGen.ToString() & If(Me.mySpec Is Nothing, String.Empty, vbCrLf & "(" & Me.mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        ' A fixed key that selects this node's image.
        Return "NaturalGasGen"
    End Function

    Public Overrides Function GetTooltipText(ByVal dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing,
                                             Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' Defers to the shared voltage-aware tooltip builder, typed for natural gas generators and
        ' their specs.
        Return ExtractVoltageSpecifiedTooltipText(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(Me.myNGGen, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <summary>
    ''' Removes the generator from its bus's natural gas generator collection and records the
    ''' removal in the caller's undo pack. A node with no generator does nothing.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        If Me.myNGGen IsNot Nothing Then
            Me.myNGGen.Bus.NaturalGasGenerators.Remove(Me.myNGGen, undos)
        End If
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If Me.myNGGen Is Nothing Then Return Nothing
        ' Opens the bus-wide natural gas generator editor with this generator preselected and the
        ' toolbar shown; a node with no generator gets no editor.
        Dim frm = New frmNatGasGens(Me.myNGGen.Bus, Nothing, sfUtils) With {.InitialSelection = Me.myNGGen, .ShowToolBar = True}
        frm.Text = "Edit Natural Gas Generators of Bus " & Me.myNGGen.Bus.StringID
        Return frm
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, ByVal type As MDTGoNode.PARAM_STUDY_TYPE) As Form
        If Me.myNGGen Is Nothing Then Return Nothing
        ' The shared bus-entity helper builds the study selector from the generator and this
        ' node's entity type.
        Return GetParameterStudySelectionControlForBusEntity(myNGGen, Me.EntityType, sfUtils, type)
    End Function

#End Region ' Properties

#Region "Log Messages"

    ''' <summary>
    ''' One prototype provider is shared by both message managers below.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As LogEntryPrototypeProvider = New LogEntryPrototypeProvider()

    ''' <summary>
    ''' Shadows hides the base class fields of the same name, so references from this class use
    ''' these managers and their natural gas wording. This one offers only an OK button.
    ''' </summary>
    Protected Shadows Shared ReadOnly MMDroppedOnMG As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(450, 100), Nothing,
                              "The following messages were reported while dropping on a natural gas generator:",
                              "", -1, True, False, "Diagram Modification")

    ''' <summary>
    ''' Asks yes or no. ExecuteDrop for thermal loads reads its LastResponse to choose where a new
    ''' load is installed.
    ''' </summary>
    Protected Shadows Shared ReadOnly MMInstallOnCDOOrMG As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(450, 100),
                              Nothing, "The following messages were reported while dropping on a natural gas generator:",
                              "", -1, True, False, "Diagram Modification")

#End Region ' Log Messages

#Region "Connectability"

    ''' <summary>
    ''' Thermal load nodes are checked by TestForThermalLineConnection; every other type goes to the
    ''' base implementation.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As MDTGoNode) As Common.Logging.Log
        If TypeOf other Is ThermalLoadDiagramNode Then
            Return TestForThermalLineConnection(other)
        End If

        Return MyBase.CanBeConnectedTo(other)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BusDiagramNode) As Log
        ' Whether a bus link is allowed is decided entirely by the shared bus-asset test.
        Return TestBusAssetCanBeConnectedToBus(myNGGen, other)
    End Function

    ''' <summary>
    ''' Direct links between the generator and plain nodes are refused with the shared rejection
    ''' log. The battery, generator, load section and UPS overloads below use the same helper.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As NodeDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As PropaneGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Log
        ' Inverters, switches and transformers are intermediates, and all three go through the
        ' same intermediate test with the same False argument.
        Return TestCanConnectBusAssetToIntermediate(myNGGen, other.Inverter, False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As LoadSectionDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' Gets a value indicating whether a the underlying generator may
    ''' be connected to a given node.
    ''' </summary>
    ''' <param name="other">The node to be tested.</param>
    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myNGGen, other.Switch, False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myNGGen, other.Transformer, False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' A generator holds at most one thermal load. The rule passes while a relink is under way or
    ''' while no load is attached, and otherwise returns an error. That error names the load when it
    ''' is the same one or says only one is allowed when it is a different one.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As ThermalLoadDiagramNode) As Log
        ' An empty log reports no objection, so relinking the existing thermal load is not blocked
        ' by the checks that follow.
        If Me.IsRelinkingThermalLoad Then Return EMPTY_LOG
        Dim thLoad As ThermalLoad = Me.myNGGen.ThermalLoad
        If Me.myNGGen.ThermalLoad Is Nothing Then Return EMPTY_LOG
        ' Reference equality tells apart a repeat link to the same load from an attempt to add a
        ' second one, and the two get different messages.
        If other.ThermalLoad Is thLoad Then
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(Me.myNGGen.GetTypeAndIDString) & " is already connected to " & thLoad.GetTypeAndIDString & ".")
        End If

        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(Me.myNGGen.GetTypeAndIDString) & " is already connected to " & Me.myNGGen.ThermalLoad.GetTypeAndIDString & " and cannot be connected to more than one.")
    End Function

#End Region ' Connectability

#Region "Drop Eligibility"

#Region "Bus assets"

    ''' <summary>
    ''' A copy gesture means replacing the generator with a new bus, so the replacement test
    ''' applies. Any other gesture is judged by the generic drop test for natural gas generators.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BusDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Return Me.TestDropReplaceBusAssetWithNode(Of NaturalGasGenerator)(Me.myNGGen, droppable)
        End If

        Return Me.TestDropEffect(Of NaturalGasGenerator)(Me.myNGGen)
    End Function

    ''' <summary>
    ''' A thermal load can be attached but cannot replace the generator. The drop is allowed, with
    ''' the Copy effect, only while no load is attached; otherwise it gets None and a message naming
    ''' the current load.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As ThermalLoadDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Return MakeNoReplaceAllowedPair(droppable)
        End If

        If Me.myNGGen.ThermalLoad Is Nothing Then
            Return GetAllowedDropLog(System.Windows.Forms.DragDropEffects.Copy)
        End If

        Return UtilFuncs.MakeNonePair(Me.myNGGen.GetTypeAndIDString & " is already connected to " & Me.myNGGen.ThermalLoad.GetTypeAndIDString)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        ' TestAllowability receives the drop together with the base class's own check as a
        ' delegate. The same pattern serves the solar, hydro, diesel, propane, battery and load
        ' section overloads.
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As SolarGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As DieselGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As PropaneGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As NaturalGasGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        ' Replacing a natural gas generator with another one is refused, while other gestures
        ' follow the base rules.
        If MDTGoNode.IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        End If
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return Me.TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

#End Region ' Bus assets

    ''' <summary>
    ''' A copy gesture replaces the generator with a node, so the bus-asset replacement test
    ''' applies; other gestures follow the base rules.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As NodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        If MDTGoNode.IsCopyAction(evt) Then
            Return TestDropReplaceBusAssetWithNode(Of NaturalGasGenerator)(Me.myNGGen, droppable)
        End If

        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' which requires an intermediate node be automatically
    ''' created to connect a (transfomer, catcher, fault, ...).
    ''' </summary>
    ''' <returns>The <see cref="IMicrogridEntity"/> that was created to perform the connection, the
    ''' link between this item and that node, and the undo pack describing the creation.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As SwitchDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' A Copy effect swaps the generator for a new switch. Switches belong to the microgrid
        ' rather than the bus, so the item is made from b.Microgrid and stored in the microgrid's
        ' Switches. No link is returned; the undo pack comes back as data.Item2.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim mgSol As Microgrid = Me.myNGGen.Microgrid
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b.Microgrid)), bus.NaturalGasGenerators,
                                                         mgSol.Switches, undos)
            Return (data.Item1, Nothing, data.Item2)
        Else
            ' Any other effect creates the switch in the target diagram's microgrid through the
            ' shared cross-microgrid drop routine.
            Return MDTGoNode.DoDropOnOtherMG(onto, Me.myNGGen, (Function(mg) droppable.MakeItem(mg)), onto.Microgrid.Switches)
        End If
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' which requires an intermediate node be automatically
    ''' created to connect a (transfomer, catcher, fault, ...).
    ''' </summary>
    ''' <returns>The <see cref="IMicrogridEntity"/> that was created to perform the connection, the
    ''' link between this item and that node, and the undo pack describing the creation.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As TransformerDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Follows the switch overload, but stores the new transformer in the microgrid's
        ' Transformers.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim mgSol As Microgrid = Me.myNGGen.Microgrid
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b.Microgrid)), bus.NaturalGasGenerators,
                                                         mgSol.Transformers, undos)
            Return (data.Item1, Nothing, data.Item2)
        Else
            Return MDTGoNode.DoDropOnOtherMG(onto, Me.myNGGen, (Function(mg) droppable.MakeItem(mg)), onto.Microgrid.Transformers)
        End If
    End Function

#Region "Bus assets"

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' of another type onto/into this node by replacing
    ''' this node with the given item of that type.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' A Copy effect swaps the generator for a wind generator made directly on the bus and
        ' placed in the bus's WindGenerators. Any other effect falls through to the base drop.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.WindGenerators, undos)
            Return (data.Item1, Nothing, data.Item2)
        End If

        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' of another type onto/into this node by replacing
    ''' this node with the given item of that type.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As SolarGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap as the wind case, using the bus's SolarGenerators.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.SolarGenerators, undos)
            Return (data.Item1, Nothing, data.Item2)
        End If

        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' of another type onto/into this node by replacing
    ''' this node with the given item of that type.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap as the wind case, using the bus's HydroGenerators.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.HydroGenerators, undos)
            Return (data.Item1, Nothing, data.Item2)
        End If

        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As DieselGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap, using the bus's DieselGenerators.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.DieselGenerators, undos)
            Return (data.Item1, Nothing, data.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As PropaneGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap, using the bus's PropaneGenerators.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.PropaneGenerators, undos)
            Return (data.Item1, Nothing, data.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' of another type onto/into this node by replacing
    ''' this node with the given item of that type.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As BatteryDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap, using the bus's Batteries.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.Batteries, undos)
            Return (data.Item1, Nothing, data.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' of another type onto/into this node by replacing
    ''' this node with the given item of that type.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Same swap, using the bus's LoadSections.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b)), bus.NaturalGasGenerators,
                                                         bus.LoadSections, undos)
            Return (data.Item1, Nothing, data.Item2)
        End If

        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Creates a thermal load from the <paramref name="droppable">droppable</paramref> item
    ''' and connects it to the generator of this node.
    ''' </summary>
    ''' <returns>The created thermal load and the undo pack describing the creation.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As ThermalLoadDropRep,
                                          ByVal evt As System.Windows.Forms.DragEventArgs) _
        As ValueTuple(Of IMicrogridEntity, IUndoPack)
        ' The load is created in the target diagram's microgrid and placed next to the generator.
        ' It is added to a model collection, attached to the generator, and then given the stored
        ' settings. Every step is recorded in one sequential undo pack, so undo reverses them in
        ' order. This overload does not look at evt.Effect.
        Dim mg As Microgrid = onto.Microgrid
        Dim newLoad As ThermalLoad = droppable.MakeItem(mg)
        newLoad.Location = UtilFuncs.ComputeDropLocation(newLoad, Me.myNGGen, onto.gvDiagram)
        Dim undos As IUndoPack = MDTGoNode.MakeDropCreateUndoPack(newLoad, myNGGen, ICompoundUndoable.BehaviorType.Sequential)
        ' EntityComplexOption is Nothing unless it is a microgrid design option, and in that case
        ' the load always goes onto the microgrid.
        Dim cdo = TryCast(EntityComplexOption, MicrogridDesignOption)
        Dim installInCDO As Boolean = False

        If cdo IsNot Nothing Then
            ' The question is asked only when the manager will show it. installInCDO is read from
            ' LastResponse either way, so a response kept from an earlier prompt also decides the
            ' placement.
            If MMInstallOnCDOOrMG.WillShow Then
                MMInstallOnCDOOrMG.Show(
                    New Log(LogCategories.Information,
                            "Would you like the resulting thermal load " &
                            "to be part of the complex option " &
                            "(if no, it will be installed directly onto the microgrid)?"))
            End If

            installInCDO = MMInstallOnCDOOrMG.LastResponse = GraphicalMessageManager.OperationResult.Yes
        End If

        If installInCDO Then
            ' The load is added to a collection before it is attached to the generator, so the
            ' generator points to a load that already belongs to the model.
            cdo.ThermalLoads.Add(newLoad, undos)
        Else
            mg.ThermalLoads.Add(newLoad, undos)
        End If

        ' Setting the load through the undo-aware property records the attachment, so undo also
        ' detaches it from the generator.
        Me.NaturalGasGenerator.ThermalLoad(undos) = newLoad

        ' Stored settings from the dragged item are applied last, inside the same undo pack.
        UtilFuncs.ApplyStoredConfiguration(droppable, newLoad, undos)

        Return (newLoad, undos)
    End Function

    ''' <summary>
    ''' Executes the <paramref name="droppable">droppable</paramref> item
    ''' onto/into this node by replacing
    ''' this node with the given node.
    ''' </summary>
    ''' <returns>The created entity, no link, and the undo pack describing the replacement.</returns>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As NodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            ' Nodes belong to the microgrid, so the replacement removes the generator from its bus
            ' and adds a new node to the microgrid's Nodes. No link is returned.
            Dim myData = Me.DoReplaceWithOtherMG(Me.myNGGen, (Function(mg) droppable.MakeItem(mg)), Me.myNGGen.Bus.NaturalGasGenerators, Me.myNGGen.Microgrid.Nodes)
            Return (myData.Item1, Nothing, myData.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As BusDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim bus As Bus = Me.myNGGen.Bus
            Dim undos As IUndoPack = Nothing
            ' A Copy effect replaces the generator with a new bus created in the microgrid and
            ' added to its Busses.
            Dim data = MyBase.DoReplaceBusAssetWithOther(Me.myNGGen, (Function(b) droppable.MakeItem(b.Microgrid)), bus.NaturalGasGenerators,
                                                         bus.Microgrid.Busses, undos)
            Return (data.Item1, Nothing, data.Item2)
        End If

        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

#End Region ' Bus assets

#End Region ' Drop Eligibility

#Region "Connections"

    ''' <summary>
    ''' Executes the connection of this natural gas generator to a given transformer node.
    ''' </summary>
    ''' <param name="oNode">The node to be connected to.</param>
    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' The shared helper receives delegates that remove the generator from a bus and add it to
        ' one. This lets it move the generator while connecting through the transformer; the
        ' switch and inverter overloads pass the same pair.
        Me.ExecuteBusAssetConnectToIntermediate(Of NaturalGasGenerator)(Me.myNGGen, oNode, connectingLink,
                                                                        Function(b, a, u) b.NaturalGasGenerators.Remove(a, u),
                                                                        Sub(b, a, u) b.NaturalGasGenerators.Add(a, u),
                                                                        undos:=undos)
    End Sub

    ''' <summary>
    ''' Executes the connection of this natural gas generator to a given switch node.
    ''' </summary>
    ''' <param name="oNode">The node to be connected to.</param>
    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of NaturalGasGenerator)(Me.myNGGen, oNode, connectingLink,
                                                                        Function(b, a, u) b.NaturalGasGenerators.Remove(a, u),
                                                                        Sub(b, a, u) b.NaturalGasGenerators.Add(a, u),
                                                                        undos:=undos)
    End Sub

    ''' <summary>
    ''' Executes the connection of this natural gas generator to a given inverter node.
    ''' </summary>
    ''' <param name="oNode">The node to be connected to.</param>
    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of NaturalGasGenerator)(Me.myNGGen, oNode, connectingLink,
                                                                        Function(b, a, u) b.NaturalGasGenerators.Remove(a, u),
                                                                        Sub(b, a, u) b.NaturalGasGenerators.Add(a, u),
                                                                        undos:=undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Connecting to a bus uses the bus-specific helper with the same remove and add delegates,
        ' recorded in the caller's undo pack if one is given.
        Me.ExecuteBusAssetConnectToBus(Me.myNGGen, oNode, connectingLink,
                                       Function(b, a, u) b.NaturalGasGenerators.Remove(a, u),
                                       Sub(b, a, u) b.NaturalGasGenerators.Add(a, u),
                                       undos:=undos)
    End Sub

#End Region ' Connections

#Region "Editing"

    Public Overrides ReadOnly Property IsDropEnabled As Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Get
            ' A generator inside a complex option refuses all drops with a message naming it;
            ' otherwise the base rules apply.
            If Me.myNGGen.IsInComplexOption Then
                Return MDTGoNode.MakeNoDropOnOptionNode(Me.myNGGen)
            End If
            Return MyBase.IsDropEnabled
        End Get
    End Property

#End Region ' Editing

#Region "Overrides"

    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        ' A label edited on the diagram is written back as the generator's StringID.
        Me.myNGGen.StringID = Me.Label.Text
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Base cleanup runs first. Clearing the WithEvents fields then detaches the handlers, so
        ' the generator and spec stop raising events into this node.
        MyBase.Dispose(disposing)

        Me.myNGGen = Nothing
        Me.mySpec = Nothing
    End Sub

#End Region ' Overrides

End Class
