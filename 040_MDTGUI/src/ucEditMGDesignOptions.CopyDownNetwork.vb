' Adds "copy down" context-menu actions to the equipment grids of a microgrid design option
' editor, binds the load-section grid's StringID and Notes columns by hand, and builds the
' class-wide message managers, empty binding lists and column tooltip dictionaries. Each Opening
' handler decides whether its menu may show: the shared check must pass and the selection must
' reach past the StringID column. Each Click handler then takes the item on the grid's current row
' as the source and finds its index in the matching list of the design option selected in
' gridDesOpts. For each property whose column falls inside the selected column range, it writes
' the source's value into every later item in that list. All of those writes go into a single
' UndoPack created at the start of the handler.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid.UtilFuncs

Imports Common
Imports Common.DateTimeUtil
Imports Common.GUI
Imports Common.GUI.ParallelCoordinates
Imports Common.Entities
Imports Common.Graph2DUtil
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Math
Imports Common.ManagedUnits
Imports Common.ManagedUnits.GUI
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Threading
Imports Common.Undoing
Imports Common.Undoing.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.GUI.FlexGrid
Imports Common.GUI.MNU
Imports Common.C1Util

Imports Common.Util
Imports Common.C2Util

Imports Miscellaneous


Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region "Other Equipment Context Menus"

        ''' <summary>
        ''' Handles the <see cref="cmsItemCopyDownDTanks"/>.<c>Click</c> by copying selection down from 
        ''' selected cell in <see cref="gridDTanks"/>.
        ''' </summary>
        Private Sub cmsItemCopyDownDTanks_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownDTanks.Click
            ' Only the selection's column bounds c1 and c2 are read; its rows are ignored, and the
            ' source row is gridDTanks.Row, the grid's current row.
            Dim sel As CellRange = gridDTanks.Selection

            ' Columns are looked up by name on every click, so the copy follows a column even
            ' after the grid has been rearranged; a renamed column breaks this lookup.
            Dim specCol As Integer = gridDTanks.Cols("SpecificationsCol").Index
            Dim blSpecCol As Integer = gridDTanks.Cols("BaselineSpecCol").Index
            Dim qtyCol As Integer = gridDTanks.Cols("InitialQuantity").Index
            Dim notesCol As Integer = gridDTanks.Cols("Notes").Index

            ' The grid item is the source whose values are copied to the items after it.
            Dim tbu As DieselTank = GetBoundRowItem(Of DieselTank)(gridDTanks, gridDTanks.Row)
            ' The tank list is taken from the design option currently selected in gridDesOpts, not
            ' from the grid's data source.
            Dim des As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
            ' The position in the model list, not the grid row number, decides which tanks count
            ' as "below".
            Dim start As Integer = des.DieselTanks.IndexOf(tbu)

            ' A single Sequential pack is passed to every setter and copy helper below, so all the
            ' properties copied in one click are recorded in this one pack.
            Dim ut As New UndoPack("Copy all selected items from " & tbu.GetTypeAndIDString() & " down to all tanks below.", ICompoundUndoable.BehaviorType.Sequential)

            ' A column is copied when it lies inside the selected range. For example, with a
            ' selection over columns 3 to 6 and specCol = 4, specifications are copied; a Notes
            ' column at 7 is skipped. Specs are handled before the baseline spec on the next line.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then CopySpecsDown(Of DieselTankSpec, DieselTank)(des.DieselTanks, start, True, ut)
            If sel.c1 <= blSpecCol AndAlso sel.c2 >= blSpecCol Then CopyBaselineSpecDown(Of DieselTankSpec, DieselTank)(des.DieselTanks, start, ut)

            ' When the source is the last tank, start + 1 equals Count and this loop and the later
            ' ones run zero times, so nothing changes.
            If sel.c1 <= qtyCol AndAlso sel.c2 >= qtyCol Then
                For x As Integer = start + 1 To des.DieselTanks.Count - 1
                    ' The indexed setter takes the undo pack, so each overwritten quantity is
                    ' recorded in ut.
                    des.DieselTanks(x).InitialQuantity(ut) = tbu.InitialQuantity
                Next
            End If

            ' Notes are copied as the same value from the source into every later tank.
            If sel.c1 <= notesCol AndAlso sel.c2 >= notesCol Then
                For x As Integer = start + 1 To des.DieselTanks.Count - 1
                    des.DieselTanks(x).Notes(ut) = tbu.Notes
                Next
            End If
        End Sub

        ''' <summary>
        ''' Handles the <see cref="cmsPTanks"/>.<c>Opening</c> by enabling the control if there is 
        ''' appropriate copy down instances available for copying down at the clk location.
        ''' </summary>
        Private Sub cmsPTanks_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPTanks.Opening
            ' The shared check decides first. The second test can only add a cancel and never
            ' clears one.
            e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridPTanks)
            ' The menu is also cancelled when the selection ends at or left of StringID. With
            ' StringID at index 2, selecting columns 1 to 2 cancels it, while 1 to 3 lets it open.
            If Not e.Cancel AndAlso gridPTanks.Selection.c2 <= gridPTanks.Cols("StringID").Index Then e.Cancel = True
        End Sub

        ''' <summary>
        ''' Handles the <see cref="cmsItemCopyDownPTanks"/>.<c>Click</c> by copying selection down from 
        ''' selected cell in <see cref="gridPTanks"/>.
        ''' </summary>
        Private Sub cmsItemCopyDownPTanks_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownPTanks.Click
            ' Same flow as the diesel tank handler, applied to the PropaneTanks list and
            ' gridPTanks.
            Dim sel As CellRange = gridPTanks.Selection

            Dim specCol As Integer = gridPTanks.Cols("SpecificationsCol").Index
            Dim blSpecCol As Integer = gridPTanks.Cols("BaselineSpecCol").Index
            Dim qtyCol As Integer = gridPTanks.Cols("InitialQuantity").Index
            Dim notesCol As Integer = gridPTanks.Cols("Notes").Index

            ' The current row's item is the copy source; the selection's top row plays no part.
            Dim tbu As PropaneTank = GetBoundRowItem(Of PropaneTank)(gridPTanks, gridPTanks.Row)
            Dim des As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
            ' Tanks after this index in the selected design option's PropaneTanks list receive the
            ' copied values.
            Dim start As Integer = des.PropaneTanks.IndexOf(tbu)

            Dim ut As New UndoPack("Copy all selected items from " & tbu.GetTypeAndIDString() & " down to all tanks below.", ICompoundUndoable.BehaviorType.Sequential)

            ' Propane tanks have only spec, baseline spec, quantity and notes columns to copy,
            ' with no failure-mode or fragility-curve handling.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then CopySpecsDown(Of PropaneTankSpec, PropaneTank)(des.PropaneTanks, start, True, ut)
            If sel.c1 <= blSpecCol AndAlso sel.c2 >= blSpecCol Then CopyBaselineSpecDown(Of PropaneTankSpec, PropaneTank)(des.PropaneTanks, start, ut)

            ' Each matching column gets its own pass over the later tanks, all writing into the
            ' same undo pack.
            If sel.c1 <= qtyCol AndAlso sel.c2 >= qtyCol Then
                For x As Integer = start + 1 To des.PropaneTanks.Count - 1
                    des.PropaneTanks(x).InitialQuantity(ut) = tbu.InitialQuantity
                Next
            End If

            If sel.c1 <= notesCol AndAlso sel.c2 >= notesCol Then
                For x As Integer = start + 1 To des.PropaneTanks.Count - 1
                    des.PropaneTanks(x).Notes(ut) = tbu.Notes
                Next
            End If
        End Sub

#End Region

#Region "Lines Context Menus"

        ''' <summary>
        ''' Handles the <see cref="cmsLines"/>.<c>Opening</c> by enabling the control if there is 
        ''' appropriate copy down instances available for copying down at the click location.
        ''' </summary>
        Private Sub cmsLines_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLines.Opening
            ' Uses the same two-step test as the tank menu: the shared copy-down check, then the
            ' StringID bound.
            e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridLines)
            ' The selection has to include some column right of StringID, so a selection on the
            ' identifier alone shows no menu.
            If Not e.Cancel AndAlso gridLines.Selection.c2 <= gridLines.Cols("StringID").Index Then e.Cancel = True
        End Sub

        ''' <summary>
        ''' Handles the <see cref="cmsItemCopyDownLines"/>.<c>Click</c> by copying selection down from 
        ''' selected cell in <see cref="gridLines"/>.
        ''' </summary>
        Private Sub cmsItemCopyDownLines_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownLines.Click
            ' Lines support the widest set of copyable columns in this file: specs, baseline spec,
            ' failure modes, fragility curves, length, both end nodes and notes.
            Dim sel As CellRange = gridLines.Selection

            Dim specCol As Integer = gridLines.Cols("SpecificationsCol").Index
            Dim blSpecCol As Integer = gridLines.Cols("BaselineSpecCol").Index
            ' The "FirstNodeCol" and "SecondNodeCol" names match the keys of LINE_PROP_DESC built
            ' in the shared constructor.
            Dim fmCol As Integer = gridLines.Cols("FailModes").Index
            Dim startNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
            Dim endNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index
            Dim lengthCol As Integer = gridLines.Cols("Length").Index
            Dim notesCol As Integer = gridLines.Cols("Notes").Index
            Dim fragCurveCol As Integer = gridLines.Cols("FragCurves").Index

            ' The line on the grid's current row is the source for every selected property.
            Dim tbu As Line = GetBoundRowItem(Of Line)(gridLines, gridLines.Row)
            Dim des As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
            Dim start As Integer = des.Lines.IndexOf(tbu)

            Dim ut As New UndoPack("Copy all selected items from " & tbu.GetTypeAndIDString() & " down to all lines below.", ICompoundUndoable.BehaviorType.Sequential)

            ' The helper calls run in a fixed order: specs, baseline spec, failure modes,
            ' fragility curves. The loops for plain properties follow.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then CopySpecsDown(Of LineSpec, Line)(des.Lines, start, True, ut)
            If sel.c1 <= blSpecCol AndAlso sel.c2 >= blSpecCol Then CopyBaselineSpecDown(Of LineSpec, Line)(des.Lines, start, ut)
            ' Failure modes and fragility curves are copied through generic helpers typed only by
            ' the element type Line, unlike the spec helpers, which also take the spec type.
            If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then CopyFailureModesDown(Of Line)(des.Lines, start, True, ut)
            If sel.c1 <= fragCurveCol AndAlso sel.c2 >= fragCurveCol Then CopyFragilityCurvesDown(Of Line)(des.Lines, start, True, ut)

            ' Every line after the source takes the source's length.
            If sel.c1 <= lengthCol AndAlso sel.c2 >= lengthCol Then
                For x As Integer = start + 1 To des.Lines.Count - 1
                    des.Lines(x).Length(ut) = tbu.Length
                Next
            End If

            ' After this step, every later line starts at the same node as the source line.
            If sel.c1 <= startNodeCol AndAlso sel.c2 >= startNodeCol Then
                For x As Integer = start + 1 To des.Lines.Count - 1
                    des.Lines(x).FirstNode(ut) = tbu.FirstNode
                Next
            End If

            ' Combined with the previous block, selecting both node columns makes every later line
            ' connect the same two nodes as the source.
            If sel.c1 <= endNodeCol AndAlso sel.c2 >= endNodeCol Then
                For x As Integer = start + 1 To des.Lines.Count - 1
                    des.Lines(x).SecondNode(ut) = tbu.SecondNode
                Next
            End If

            ' Notes overwrite the existing text of each later line in full.
            If sel.c1 <= notesCol AndAlso sel.c2 >= notesCol Then
                For x As Integer = start + 1 To des.Lines.Count - 1
                    des.Lines(x).Notes(ut) = tbu.Notes
                Next
            End If
        End Sub

#End Region

#Region "Switches Context Menus"

        ''' <summary>
        ''' Handles the <see cref="cmsSwitches"/>.<c>Opening</c> by enabling the control if there is 
        ''' appropriate copy down instances available for copying down at the click location.
        ''' </summary>
        Private Sub cmsSwitches_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSwitches.Opening
            ' Switch menu gating works the same way: cancelled unless the shared check passes and
            ' the selection extends right of StringID.
            e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridSwitches)
            ' With c2 at or before the StringID index, only identifying columns are selected, so
            ' the menu stays closed.
            If Not e.Cancel AndAlso gridSwitches.Selection.c2 <= gridSwitches.Cols("StringID").Index Then e.Cancel = True
        End Sub

        ''' <summary>
        ''' Handles the <see cref="cmsItemCopyDownSwitches"/>.<c>Click</c> by copying selection down from 
        ''' selected cell in <see cref="gridSwitches"/>.
        ''' </summary>
        Private Sub cmsItemCopyDownSwitches_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownSwitches.Click
            ' Switches copy specs, baseline spec, failure modes, fragility curves, default state
            ' and notes.
            Dim sel As CellRange = gridSwitches.Selection

            Dim specCol As Integer = gridSwitches.Cols("SpecificationsCol").Index
            Dim blSpecCol As Integer = gridSwitches.Cols("BaselineSpecCol").Index
            Dim fmCol As Integer = gridSwitches.Cols("FailModes").Index
            ' The "DefaultState" column name matches the key used in SWITCH_PROP_DESC.
            Dim defStateCol As Integer = gridSwitches.Cols("DefaultState").Index
            Dim notesCol As Integer = gridSwitches.Cols("Notes").Index
            Dim fragCurveCol As Integer = gridSwitches.Cols("FragCurves").Index

            ' The source is the switch on the current grid row. Later switches in the selected
            ' design option's Switches list are the targets.
            Dim tbu As Switch = GetBoundRowItem(Of Switch)(gridSwitches, gridSwitches.Row)
            Dim des As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
            Dim start As Integer = des.Switches.IndexOf(tbu)

            Dim ut As New UndoPack("Copy all selected items from " & tbu.GetTypeAndIDString() & " down to all switches below.", ICompoundUndoable.BehaviorType.Sequential)

            ' Each helper receives the list, the source index and the shared undo pack, and works
            ' on the items after start.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then CopySpecsDown(Of SwitchSpec, Switch)(des.Switches, start, True, ut)
            If sel.c1 <= blSpecCol AndAlso sel.c2 >= blSpecCol Then CopyBaselineSpecDown(Of SwitchSpec, Switch)(des.Switches, start, ut)
            If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then CopyFailureModesDown(Of Switch)(des.Switches, start, True, ut)
            If sel.c1 <= fragCurveCol AndAlso sel.c2 >= fragCurveCol Then CopyFragilityCurvesDown(Of Switch)(des.Switches, start, True, ut)

            ' Each later switch takes the source's default state, recorded through the undo pack.
            If sel.c1 <= defStateCol AndAlso sel.c2 >= defStateCol Then
                For x As Integer = start + 1 To des.Switches.Count - 1
                    des.Switches(x).DefaultState(ut) = tbu.DefaultState
                Next
            End If

            ' Notes are copied last. Because every step writes to a different property, the order
            ' of these blocks does not change the result.
            If sel.c1 <= notesCol AndAlso sel.c2 >= notesCol Then
                For x As Integer = start + 1 To des.Switches.Count - 1
                    des.Switches(x).Notes(ut) = tbu.Notes
                Next
            End If
        End Sub

#End Region

#Region "Transformers Context Menus"

        ''' <summary>
        ''' Handles the <see cref="cmsTransformers"/>.<c>Opening</c> by enabling the control if there is 
        ''' appropriate copy down instances available for copying down at the click location.
        ''' </summary>
        Private Sub cmsTransformers_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTransformers.Opening
            ' Transformer menus follow the same rule: no menu unless the shared check passes and
            ' the selection reaches beyond StringID.
            e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridTransformers)
            If Not e.Cancel AndAlso gridTransformers.Selection.c2 <= gridTransformers.Cols("StringID").Index Then e.Cancel = True
        End Sub

        ''' <summary>
        ''' Handles the <see cref="cmsItemCopyDownTrans"/>.<c>Click</c> by copying selection down from 
        ''' selected cell in <see cref="gridTransformers"/>.
        ''' </summary>
        Private Sub cmsItemCopyDownTrans_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDownTrans.Click
            ' Transformers have spec, baseline spec, failure-mode, fragility-curve and notes
            ' columns to copy, and no scalar fields beyond notes.
            Dim sel As CellRange = gridTransformers.Selection

            Dim specCol As Integer = gridTransformers.Cols("SpecificationsCol").Index
            Dim blSpecCol As Integer = gridTransformers.Cols("BaselineSpecCol").Index
            Dim fmCol As Integer = gridTransformers.Cols("FailModes").Index
            Dim notesCol As Integer = gridTransformers.Cols("Notes").Index
            Dim fragCurveCol As Integer = gridTransformers.Cols("FragCurves").Index

            ' The item on the current row becomes the source for all later transformers in the
            ' selected design option.
            Dim tbu As Transformer = GetBoundRowItem(Of Transformer)(gridTransformers, gridTransformers.Row)
            Dim des As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
            Dim start As Integer = des.Transformers.IndexOf(tbu)

            Dim ut As New UndoPack("Copy all selected items from " & tbu.GetTypeAndIDString() & " down to all transformers below.", ICompoundUndoable.BehaviorType.Sequential)

            ' The copy helpers run in the same order used for lines and switches.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then CopySpecsDown(Of TransformerSpec, Transformer)(des.Transformers, start, True, ut)
            If sel.c1 <= blSpecCol AndAlso sel.c2 >= blSpecCol Then CopyBaselineSpecDown(Of TransformerSpec, Transformer)(des.Transformers, start, ut)
            If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then CopyFailureModesDown(Of Transformer)(des.Transformers, start, True, ut)
            If sel.c1 <= fragCurveCol AndAlso sel.c2 >= fragCurveCol Then CopyFragilityCurvesDown(Of Transformer)(des.Transformers, start, True, ut)

            ' Notes is the only property copied by a loop here, since transformers have no length,
            ' node or state columns in this handler.
            If sel.c1 <= notesCol AndAlso sel.c2 >= notesCol Then
                For x As Integer = start + 1 To des.Transformers.Count - 1
                    des.Transformers(x).Notes(ut) = tbu.Notes
                Next
            End If
        End Sub

#End Region

#Region "Load Section Grid Binding Events"

        ''' <summary>
        ''' Handles the <see cref="gridLoadSects"/>.<c>GetUnboundValue</c> by users manually binding the 
        ''' <see cref="Common.Entities.IEntity.Notes"/> and <see cref="Common.Identified.IStringIdentified.StringID"/> 
        ''' columns.
        ''' </summary>
        Private Sub gridLoadSects_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLoadSects.GetUnboundValue
            ' The row's bound item supplies the values, so e.Row must map to a bound load section.
            Dim ls As ILoadSection = GetBoundRowItem(Of ILoadSection)(gridLoadSects, e.Row)
            Dim stringIDCol As Integer = gridLoadSects.Cols("StringID").Index
            ' Only StringID and Notes are supplied here. For any other column e.Value is left as
            ' the event delivered it.
            If e.Col = stringIDCol Then
                e.Value = ls.StringID
            Else
                ' The Notes index is looked up only when the column is not StringID.
                Dim notesCol As Integer = gridLoadSects.Cols("Notes").Index
                If e.Col = notesCol Then e.Value = ls.Notes
            End If
        End Sub

        ''' <summary>
        ''' Handles the <see cref="gridLoadSects"/>.<c>SetUnboundValue</c> by users manually binding the 
        ''' <see cref="Common.Entities.IEntity.Notes"/> and <see cref="Common.Identified.IStringIdentified.StringID"/> 
        ''' columns.
        ''' </summary>
        Private Sub gridLoadSects_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLoadSects.SetUnboundValue
            ' Edits go straight to the bound load section's properties. No undo pack is passed
            ' here, unlike the copy-down handlers.
            Dim ls As ILoadSection = GetBoundRowItem(Of ILoadSection)(gridLoadSects, e.Row)
            Dim stringIDCol As Integer = gridLoadSects.Cols("StringID").Index
            If e.Col = stringIDCol Then
                ' A cleared cell arrives as Nothing and is stored as String.Empty; any other value
                ' is stored through ToString.
                ls.StringID = If(e.Value Is Nothing, String.Empty, e.Value.ToString())
            Else
                Dim notesCol As Integer = gridLoadSects.Cols("Notes").Index
                ' Notes follows the same Nothing-to-empty rule. Edits to other columns are ignored
                ' by this handler.
                If e.Col = notesCol Then ls.Notes = If(e.Value Is Nothing, String.Empty, e.Value.ToString())
            End If
        End Sub

#End Region

#Region "Shared Initialization"

        ''' <summary>
        ''' Initializes the shared message managers, empty binding sources and column descriptions.
        ''' </summary>
        Shared Sub New()
            ' The shared constructor runs once, before the class's shared members are first used.
            ' These three managers use identical settings and differ only in their titles.
            MMRemoveFailed = New LogMessageManager(MDTUserControl.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
            MMAddFailed = New LogMessageManager(MDTUserControl.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
            MMMoveFailed = New LogMessageManager(MDTUserControl.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Move Failed")

            ' One empty list per entity type is created once and shared by every instance of the
            ' control.
            EMPTY_OPT_SRC = New UIDObservableKeyedBindingList(Of MicrogridDesignOption)()
            EMPTY_LINE_SRC = New UIDObservableKeyedBindingList(Of Line)()
            EMPTY_TRANS_SRC = New UIDObservableKeyedBindingList(Of Transformer)()
            EMPTY_DTANK_SRC = New UIDObservableKeyedBindingList(Of DieselTank)()
            EMPTY_PTANK_SRC = New UIDObservableKeyedBindingList(Of PropaneTank)()
            EMPTY_TLOAD_SRC = New UIDObservableKeyedBindingList(Of ThermalLoad)()
            EMPTY_NODE_SRC = New UIDObservableKeyedBindingList(Of Node)()
            EMPTY_BUS_OPT_SRC = New UIDObservableKeyedBindingList(Of BusDesignOption)()
            EMPTY_INSERT_OPT_SRC = New UIDObservableKeyedBindingList(Of MicrogridDesignOptionNodeInsertion)()
            EMPTY_DGEN_SRC = New UIDObservableKeyedBindingList(Of DieselGenerator)()
            EMPTY_PGEN_SRC = New UIDObservableKeyedBindingList(Of PropaneGenerator)()
            EMPTY_NGGEN_SRC = New UIDObservableKeyedBindingList(Of NaturalGasGenerator)()
            EMPTY_SGEN_SRC = New UIDObservableKeyedBindingList(Of SolarGenerator)()
            EMPTY_WGEN_SRC = New UIDObservableKeyedBindingList(Of WindGenerator)()
            EMPTY_HGEN_SRC = New UIDObservableKeyedBindingList(Of HydroGenerator)()
            EMPTY_BAT_SRC = New UIDObservableKeyedBindingList(Of Battery)()
            EMPTY_INV_SRC = New UIDObservableKeyedBindingList(Of Inverter)()
            EMPTY_UPS_SRC = New UIDObservableKeyedBindingList(Of UninterruptiblePowerSupply)()
            EMPTY_LOAD_SRC = New UIDObservableKeyedBindingList(Of ILoadSection)()
            EMPTY_SWITCH_SRC = New UIDObservableKeyedBindingList(Of Switch)()

            ' This fourth manager uses the same settings as the three above, with its own title.
            MMStoredThermalConfigReadFailed = New LogMessageManager(MDTUserControl.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Stored Configuration Read Failed")

            ' Keys are grid column names mapped to description text. The literal entries go in
            ' first, and the shared helper then adds the general entity columns.
            OPT_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"EnumeratedSize", MicrogridDesignOption.EnumeratedSizeDescription},
                {"Realizations", "Use the buttons in this column to view and select from the possible ways this design option can be realized."}
            }
            ' Design options get only the entity-level descriptions on top of their size and
            ' realization entries.
            UtilFuncs.AddEntityColumnDescriptions(OPT_PROP_DESC, "design option")

            ' These keys match the gridLines column names used by the line copy-down handler.
            LINE_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"FirstNodeCol", Line.FirstNodeDescription},
                {"SecondNodeCol", Line.SecondNodeDescription},
                {"Length", Line.LengthDescription}
            }
            ' Lines, transformers, switches, generators, batteries, inverters and UPS use the
            ' "Unreliable" variant. Of the copy-down grids here, that covers exactly the ones with
            ' FailModes and FragCurves columns.
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(LINE_PROP_DESC, "line")

            ' Transformers get no entries of their own, only those the helper adds.
            TRANS_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(TRANS_PROP_DESC, "transformer")

            DTANK_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            ' The tank dictionaries use the plain "Specified" helper, matching tank grids that
            ' offer no failure-mode or fragility-curve copying.
            UtilFuncs.AddSpecifiedColumnDescriptions(DTANK_PROP_DESC, "diesel tank")

            PTANK_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            UtilFuncs.AddSpecifiedColumnDescriptions(PTANK_PROP_DESC, "propane tank")

            ' Nodes get entity descriptions and then voltage descriptions; the voltage helper is
            ' called with Nothing as its last argument.
            NODE_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            UtilFuncs.AddEntityColumnDescriptions(NODE_PROP_DESC, "node")
            ' The voltage helper runs after the entity helper and works on the same dictionary.
            UtilFuncs.AddVoltageColumnDescriptions(NODE_PROP_DESC, "node", Nothing)

            ' Bus design options carry a bus reference and size description along with the entity
            ' columns.
            BUS_OPT_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"BusStringID", "The Bus (new or existing) to which this bus design option applies."},
                {"EnumeratedSize", BusDesignOption.EnumeratedSizeDescription}
            }
            UtilFuncs.AddEntityColumnDescriptions(BUS_OPT_PROP_DESC, "bus design option")

            ' Node insertion descriptions come from shared members of
            ' MicrogridDesignOptionNodeInsertion, keyed by its grid column names.
            INSERT_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"NodeCol", MicrogridDesignOptionNodeInsertion.NodeDescription},
                {"LineCol", MicrogridDesignOptionNodeInsertion.LineDescription},
                {"BreakPoint", MicrogridDesignOptionNodeInsertion.BreakPointDescription}
            }
            UtilFuncs.AddEntityColumnDescriptions(INSERT_PROP_DESC, "node insertion")

            ' Diesel and propane generators both describe ThermalLoad, TanksCol and Networked,
            ' each with text from its own generator type.
            DGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"ThermalLoad", "The thermal load connected to this generator (if one)."},
                {"TanksCol", DieselGenerator.TanksDescription},
                {"Networked", Generator(Of DieselGeneratorSpec).NetworkedDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(DGEN_PROP_DESC, "diesel generator")

            PGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"ThermalLoad", "The thermal load connected to this generator (if one)."},
                {"TanksCol", PropaneGenerator.TanksDescription},
                {"Networked", Generator(Of PropaneGeneratorSpec).NetworkedDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(PGEN_PROP_DESC, "propane generator")

            ' Natural gas generators have ThermalLoad and Networked entries but no TanksCol.
            NGGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"ThermalLoad", "The thermal load connected to this generator (if one)."},
                {"Networked", Generator(Of NaturalGasGeneratorSpec).NetworkedDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(NGGEN_PROP_DESC, "natural gas generator")

            ' Solar, wind and hydro generators pair Networked with their own resource column and
            ' have no ThermalLoad entry.
            SGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"Networked", Generator(Of SolarGeneratorSpec).NetworkedDescription},
                {"SolarResource", SolarGenerator.SolarResourceDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(SGEN_PROP_DESC, "solar generator")

            WGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"Networked", Generator(Of WindGeneratorSpec).NetworkedDescription},
                {"WindResource", WindGenerator.WindResourceDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(WGEN_PROP_DESC, "wind generator")

            HGEN_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"Networked", Generator(Of HydroGeneratorSpec).NetworkedDescription},
                {"HydroResource", HydroGenerator.HydroResourceDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(HGEN_PROP_DESC, "hydro generator")

            ' Batteries and inverters rely only on the helper's entries.
            BAT_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(BAT_PROP_DESC, "battery")

            INV_PROP_DESC = New Common.Collections.Dictionary(Of String, String)()
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(INV_PROP_DESC, "inverter")

            ' The UPS dictionary adds its load-section column description before the helper
            ' entries.
            UPS_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"LoadSectionCol", UninterruptiblePowerSupply.LoadSectionDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(UPS_PROP_DESC, "UPS")

            ' Load sections use the entity helper, not a specified one, along with a Priority
            ' description.
            LOAD_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"Priority", LoadSection.PriorityDescription}
            }
            UtilFuncs.AddEntityColumnDescriptions(LOAD_PROP_DESC, "load section")

            ' The "DefaultState" key matches the column copied by the switch copy-down handler.
            SWITCH_PROP_DESC = New Common.Collections.Dictionary(Of String, String) From {
                {"DefaultState", Switch.DefaultStateDescription}
            }
            UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(SWITCH_PROP_DESC, "switch")

            ' Thermal loads describe their data-set timing columns, average load and
            ' stored-configuration selection with literal text.
            TL_PROP_DESCS = New Common.Collections.Dictionary(Of String, String) From {
                {"Interval", "The total number of time units of the overall data set."},
                {"IntervalUnits", "The time units that describe the duration of the overall data set."},
                {"Period", "The number of units of time between data samples of this data set."},
                {"PeriodUnits", "The units of time between data samples of this data set."},
                {"AvgLoadCol", "The time weighted average of this thermal load."},
                {"StoredConfigCol", "The selected stored pre-defined load if there is one chosen."}
            }
            ' The thermal load dictionary is completed with the general entity column
            ' descriptions.
            UtilFuncs.AddEntityColumnDescriptions(TL_PROP_DESCS, "thermal load")
        End Sub

#End Region

End Class
