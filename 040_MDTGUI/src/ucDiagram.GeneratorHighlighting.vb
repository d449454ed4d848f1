' Handles the diagram toolbar's asset buttons in three ways. Hovering over an unchecked generation
' button, or checking it, paints every asset of that kind yellow, and un-hovering or unchecking
' paints it back with Color.Empty. Double-clicking a button scrolls the view onto the diagram
' objects of that kind, taken from myMicrogrid plus the realization ucDesOptSelector currently
' picks for each design option. Dragging a button with the left mouse button starts a drag-drop
' that carries a new element. All handlers share myMicrogrid and do nothing while it is Nothing;
' the drag handlers also stand down while IsResultsDiagram is true.
Imports System.Linq.Expressions
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Northwoods.Go

Partial Public Class ucDiagram
    Inherits MDTUserControl
#Region "Select and Configure Display Option"
    ''' <summary>
    ''' Gathers the end nodes of every line, because lines are located through the nodes they join
    ''' rather than as objects of their own. Both the base microgrid's lines and the lines of the
    ''' active realizations count.
    ''' </summary>
    Private Sub tsbHighlightLines_DoubleClick(sender As System.Object, e As System.EventArgs) Handles tsbHighlightLines.DoubleClick
        If myMicrogrid Is Nothing Then Return
        ' AddIfNotPresent keeps each node once. For example, lines A–B and B–C give the set {A, B,
        ' C}, so a node shared by two lines does not enter the bounds computation twice.
        Dim nodeSet As New UIDHashSet(Of IUniquelyIdentified)(24)
        'Add nodes from all Lines
        For Each l As Line In myMicrogrid.Lines
            ' A line whose end is not connected is skipped on that side only. Its other end can
            ' still contribute.
            If l.FirstNode IsNot Nothing Then nodeSet.AddIfNotPresent(l.FirstNode)
            If l.SecondNode IsNot Nothing Then nodeSet.AddIfNotPresent(l.SecondNode)
        Next
        'Add nodes from all Lines of each Realization
        For Each m As MicrogridDesignOption In myMicrogrid.DesignOptions
            ' Only the realization currently chosen in the design-option selector is considered,
            ' so other realizations' lines do not widen the scrolled area.
            Dim r As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(m)
            ' A missing realization, the empty realization, or one with no lines adds nothing.
            ' Such realizations are skipped before their Lines are enumerated.
            If r IsNot Nothing AndAlso Not r.IsTheEmptyRealization AndAlso r.Lines.Count > 0 Then
                For Each l As Line In r.Lines
                    If l.FirstNode IsNot Nothing Then nodeSet.AddIfNotPresent(l.FirstNode)
                    If l.SecondNode IsNot Nothing Then nodeSet.AddIfNotPresent(l.SecondNode)
                Next
            End If
        Next
        ' The view is scrolled to the combined bounds of the diagram objects found for the
        ' collected nodes. When no line has a connected end the set is empty, and the view stays
        ' where it is.
        If Not nodeSet.IsNullOrEmpty() Then Me.ScrollRectIntoView(UtilFuncs.ComputeBounds(FindGoObjects(nodeSet)), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
        ' If the button was checked, setting Checked to False raises CheckedChanged. If it was
        ' already unchecked, nothing further happens.
        tsbHighlightLines.Checked = False
    End Sub

#Region "Highlighting of Bus Assets"

    ''' <summary>
    ''' Gives a hover preview. The check guards against overwriting a highlight the user has pinned
    ''' by checking the button.
    ''' </summary>
    Private Sub tsbHighlightBatteries_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightBatteries.MouseEnter
        If Not tsbHighlightBatteries.Checked Then HighlightAllBatteries(Color.Yellow)
    End Sub

    ''' <summary>
    ''' Clears only the hover preview. A checked button keeps its yellow highlight after the mouse
    ''' leaves.
    ''' </summary>
    Private Sub tsbHighlightBatteries_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightBatteries.MouseLeave
        If Not tsbHighlightBatteries.Checked Then HighlightAllBatteries(Color.Empty)
    End Sub

    ''' <summary>
    ''' Checking pins the highlight and unchecking removes it. Together with the two hover handlers,
    ''' this keeps the colour in step with the button state in any order of events.
    ''' </summary>
    Private Sub tsbHighlightBatteries_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightBatteries.CheckedChanged
        HighlightAllBatteries(If(tsbHighlightBatteries.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Passes the asset type, two selectors and a display label to the shared highlighter. The
    ''' first selector works on a value named b and the second on a realization value named mdor.
    ''' </summary>
    Private Sub HighlightAllBatteries(withColor As Color)
        HighlightAllBusAssets(Of Battery)(withColor, Function(b) b.Batteries, Function(mdor) mdor.Batteries, "Batteries")
    End Sub

    ''' <summary>
    ''' Same hover-preview pattern as the battery button, applied to solar generators.
    ''' </summary>
    Private Sub tsbHighlightSolar_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightSolar.MouseEnter
        If Not tsbHighlightSolar.Checked Then HighlightAllSolarGens(Color.Yellow)
    End Sub

    Private Sub tsbHighlightSolar_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightSolar.MouseLeave
        If Not tsbHighlightSolar.Checked Then HighlightAllSolarGens(Color.Empty)
    End Sub

    ''' <summary>
    ''' Yellow when checked, Color.Empty when unchecked, the same pairing the hover handlers use.
    ''' </summary>
    Private Sub tsbHighlightSolar_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightSolar.CheckedChanged
        HighlightAllSolarGens(If(tsbHighlightSolar.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The label "Solar Generators" goes to the shared highlighter together with the two selectors.
    ''' </summary>
    Private Sub HighlightAllSolarGens(withColor As Color)
        HighlightAllBusAssets(Of SolarGenerator)(withColor, _
            Function(b) b.SolarGenerators, Function(mdor) mdor.SolarGenerators, _
            "Solar Generators")
    End Sub

    ''' <summary>
    ''' The wind button follows the same three-handler pattern: enter previews, leave clears, and
    ''' the checked state pins.
    ''' </summary>
    Private Sub tsbHighlightWind_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightWind.MouseEnter
        If Not tsbHighlightWind.Checked Then HighlightAllWindGens(Color.Yellow)
    End Sub

    Private Sub tsbHighlightWind_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightWind.MouseLeave
        If Not tsbHighlightWind.Checked Then HighlightAllWindGens(Color.Empty)
    End Sub

    Private Sub tsbHighlightWind_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightWind.CheckedChanged
        HighlightAllWindGens(If(tsbHighlightWind.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The selectors return WindGenerators from b and from mdor respectively.
    ''' </summary>
    Private Sub HighlightAllWindGens(withColor As Color)
        HighlightAllBusAssets(Of WindGenerator)(withColor, _
            Function(b) b.WindGenerators, Function(mdor) mdor.WindGenerators, _
            "Wind Generators")
    End Sub

    ''' <summary>
    ''' The hydro button uses the same hover preview, suppressed while the button is checked.
    ''' </summary>
    Private Sub tsbHighlightHydro_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightHydro.MouseEnter
        If Not tsbHighlightHydro.Checked Then HighlightAllHydroGens(Color.Yellow)
    End Sub

    Private Sub tsbHighlightHydro_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightHydro.MouseLeave
        If Not tsbHighlightHydro.Checked Then HighlightAllHydroGens(Color.Empty)
    End Sub

    Private Sub tsbHighlightHydro_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightHydro.CheckedChanged
        HighlightAllHydroGens(If(tsbHighlightHydro.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The generic argument HydroGenerator fixes the element type that both selectors must return.
    ''' </summary>
    Private Sub HighlightAllHydroGens(withColor As Color)
        HighlightAllBusAssets(Of HydroGenerator)(withColor, _
            Function(b) b.HydroGenerators, Function(mdor) mdor.HydroGenerators, _
            "Hydro Generators")
    End Sub

    ''' <summary>
    ''' The diesel button uses the same hover preview, suppressed while the button is checked.
    ''' </summary>
    Private Sub tsbHighlightDieselGens_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightDieselGens.MouseEnter
        If Not tsbHighlightDieselGens.Checked Then HighlightAllDieselGens(Color.Yellow)
    End Sub

    Private Sub tsbHighlightDieselGens_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightDieselGens.MouseLeave
        If Not tsbHighlightDieselGens.Checked Then HighlightAllDieselGens(Color.Empty)
    End Sub

    Private Sub tsbHighlightDieselGens_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightDieselGens.CheckedChanged
        HighlightAllDieselGens(If(tsbHighlightDieselGens.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The selectors pick DieselGenerators from b and from mdor.
    ''' </summary>
    Private Sub HighlightAllDieselGens(withColor As Color)
        HighlightAllBusAssets(Of DieselGenerator)(withColor, _
            Function(b) b.DieselGenerators, Function(mdor) mdor.DieselGenerators, _
            "Diesel Generators")
    End Sub

    ''' <summary>
    ''' The propane handlers are declared in a different order from the other buttons. Handles
    ''' clauses wire them by event name, so their position in the file has no effect.
    ''' </summary>
    Private Sub tsbHighlightPropaneGens_MouseLeave(sender As System.Object, e As System.EventArgs) Handles tsbHighlightPropaneGens.MouseLeave
        If Not tsbHighlightPropaneGens.Checked Then HighlightAllPropaneGens(Color.Empty)
    End Sub

    Private Sub tsbHighlightPropaneGens_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightPropaneGens.CheckedChanged
        HighlightAllPropaneGens(If(tsbHighlightPropaneGens.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The selectors pick PropaneGenerators from b and from mdor.
    ''' </summary>
    Private Sub HighlightAllPropaneGens(withColor As Color)
        HighlightAllBusAssets(Of PropaneGenerator)(withColor, _
            Function(b) b.PropaneGenerators, Function(mdor) mdor.PropaneGenerators, _
            "Propane Generators")
    End Sub

    ''' <summary>
    ''' The hover preview applies only while unchecked, matching the MouseLeave handler above.
    ''' </summary>
    Private Sub tsbHighlightPropaneGens_MouseEnter(sender As System.Object, e As System.EventArgs) Handles tsbHighlightPropaneGens.MouseEnter
        If Not tsbHighlightPropaneGens.Checked Then HighlightAllPropaneGens(Color.Yellow)
    End Sub

    ''' <summary>
    ''' The natural gas button follows the same pattern as the other generator buttons.
    ''' </summary>
    Private Sub tsbHighlightNatGasGens_MouseEnter(sender As Object, e As System.EventArgs) Handles tsbHighlightNatGasGens.MouseEnter
        If Not tsbHighlightNatGasGens.Checked Then HighlightAllNatGasGens(Color.Yellow)
    End Sub

    Private Sub tsbHighlightNatGasGens_MouseLeave(sender As Object, e As System.EventArgs) Handles tsbHighlightNatGasGens.MouseLeave
        If Not tsbHighlightNatGasGens.Checked Then HighlightAllNatGasGens(Color.Empty)
    End Sub

    Private Sub tsbHighlightNatGasGens_CheckedChanged(sender As Object, e As System.EventArgs) Handles tsbHighlightNatGasGens.CheckedChanged
        HighlightAllNatGasGens(If(tsbHighlightNatGasGens.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The label is "Natural Gas Generators", and the selectors pick NaturalGasGenerators from b
    ''' and from mdor.
    ''' </summary>
    Private Sub HighlightAllNatGasGens(withColor As Color)
        HighlightAllBusAssets(Of NaturalGasGenerator)(withColor, _
            Function(b) b.NaturalGasGenerators, Function(mdor) mdor.NaturalGasGenerators, _
            "Natural Gas Generators")
    End Sub

#End Region


#End Region
    ''' <summary>
    ''' MouseMove fires repeatedly, so the left-button test keeps a plain hover from starting a
    ''' drag. The other two conditions block insertion when no microgrid is loaded or when
    ''' IsResultsDiagram is true.
    ''' </summary>
    Private Sub tsbHighlightInverters_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightInverters.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        ' The generic pair names the element type and its drop representation. The string names
        ' what is being dragged.
        PerformDragDrop(Of Inverter, InverterDropRep)(tsbHighlightInverters, "Inverter")
    End Sub

    Private Sub tsbInsertFeeder_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tsbInsertFeeder.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        ' The drop side must look for the same "DropFeeder" format name to recognise this payload.
        ' DoDragDrop blocks until the drag ends, so repeated MouseMove events do not start a
        ' second drag. It starts from the button's tool strip, as in PerformDragDrop.
        tsbInsertFeeder.GetCurrentParent().DoDragDrop(New DataObject("DropFeeder", New FeederDragDropMarker()), DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' Uses the same guard as the feeder button, so a load/generation bus system can be dragged
    ''' only onto an editable diagram with a loaded microgrid.
    ''' </summary>
    Private Sub tsbInsertLBSystem_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tsbInsertLBSystem.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        ' As with the feeder, "DropLoadGenBusSystem" is the format name the drop side must match.
        ' The marker object only signals which insertion was requested.
        tsbInsertLBSystem.GetCurrentParent().DoDragDrop(New DataObject("DropLoadGenBusSystem", New LoadGenBusDragDropMarker()), DragDropEffects.All)
    End Sub

#Region "Highlighting of Microgrid Assets"
    ''' <summary>
    ''' True exactly when _mgr is set. Every drag handler in this file returns early in that case,
    ''' while the double-click scroll handlers do not check it.
    ''' </summary>
    Private ReadOnly Property IsResultsDiagram As Boolean
        Get
            Return (_mgr IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Guard order matters only for cost: the cheap Nothing test comes first, and OrElse stops at
    ''' the first true condition.
    ''' </summary>
    Private Sub tsbHighlightUPSs_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightUPSs.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of UninterruptiblePowerSupply, UPSDropRep)(tsbHighlightUPSs, "UPS")
    End Sub

    Private Sub tsbHighlightUPSs_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightUPSs.DoubleClick
        ' Hands the microgrid's UPS collection and a selector over realizations to the shared
        ' scroll routine. When myMicrogrid is Nothing the scroll is skipped, but the button is
        ' still unchecked.
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.UPSs, Function(mdor) mdor.UPSs)
        tsbHighlightUPSs.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for transformers, under the same three-part guard.
    ''' </summary>
    Private Sub tsbHighlightTransformers_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightTransformers.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of Transformer, TransformerDropRep)(tsbHighlightTransformers, "Transformer")
    End Sub

    ''' <summary>
    ''' Same double-click pattern: scroll to the transformers, then reset the button.
    ''' </summary>
    Private Sub tsbHighlightTransformers_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightTransformers.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.Transformers, Function(mdor) mdor.Transformers)
        tsbHighlightTransformers.Checked = False
    End Sub

    ''' <summary>
    ''' The battery button serves three roles: hover and check highlighting above, dragging here,
    ''' and double-click scrolling below.
    ''' </summary>
    Private Sub tsbHighlightBatteries_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightBatteries.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of Battery, BatteryDropRep)(tsbHighlightBatteries, "Battery")
    End Sub

    ''' <summary>
    ''' Unchecking after the scroll also raises CheckedChanged if the button was checked, which
    ''' clears the battery highlight.
    ''' </summary>
    Private Sub tsbHighlightBatteries_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightBatteries.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.Batteries, Function(mdor) mdor.Batteries)
        tsbHighlightBatteries.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for diesel generators, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightDieselGens_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightDieselGens.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of DieselGenerator, DieselGeneratorDropRep)(tsbHighlightDieselGens, "Diesel Generator")
    End Sub

    ''' <summary>
    ''' Resetting Checked after the scroll clears a pinned diesel highlight through CheckedChanged.
    ''' </summary>
    Private Sub tsbHighlightDieselGens_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightDieselGens.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.DieselGenerators, Function(mdor) mdor.DieselGenerators)
        tsbHighlightDieselGens.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for propane generators, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightPropaneGens_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightPropaneGens.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of PropaneGenerator, PropaneGeneratorDropRep)(tsbHighlightPropaneGens, "Propane Generator")
    End Sub

    ''' <summary>
    ''' Scrolls to the propane generators and then resets the button, clearing any pinned highlight.
    ''' </summary>
    Private Sub tsbHighlightPropaneGens_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightPropaneGens.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.PropaneGenerators, Function(mdor) mdor.PropaneGenerators)
        tsbHighlightPropaneGens.Checked = False
    End Sub

    ''' <summary>
    ''' The handler name says NaturalGasGens, but the Handles clause binds it to
    ''' tsbHighlightNatGasGens. The wiring comes from that clause, not from the name.
    ''' </summary>
    Private Sub tsbHighlightNaturalGasGens_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightNatGasGens.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of NaturalGasGenerator, NaturalGasGeneratorDropRep)(tsbHighlightNatGasGens, "Natural Gas Generator")
    End Sub

    ''' <summary>
    ''' Scrolls to the natural gas generators and then resets the button.
    ''' </summary>
    Private Sub tsbHighlightNatGasGens_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightNatGasGens.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.NaturalGasGenerators, Function(mdor) mdor.NaturalGasGenerators)
        tsbHighlightNatGasGens.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for solar generators, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightSolar_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightSolar.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of SolarGenerator, SolarGeneratorDropRep)(tsbHighlightSolar, "Solar Generator")
    End Sub

    ''' <summary>
    ''' Scrolls to the solar generators and then resets the button, clearing any pinned highlight.
    ''' </summary>
    Private Sub tsbHighlightSolar_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightSolar.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.SolarGenerators, Function(mdor) mdor.SolarGenerators)
        tsbHighlightSolar.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for wind generators, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightWind_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightWind.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of WindGenerator, WindGeneratorDropRep)(tsbHighlightWind, "Wind Generator")
    End Sub

    ''' <summary>
    ''' Scrolls to the wind generators and then resets the button.
    ''' </summary>
    Private Sub tsbHighlightWind_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightWind.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.WindGenerators, Function(mdor) mdor.WindGenerators)
        tsbHighlightWind.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for hydro generators, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightHydro_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightHydro.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of HydroGenerator, HydroGeneratorDropRep)(tsbHighlightHydro, "Hydro Generator")
    End Sub

    ''' <summary>
    ''' Scrolls to the hydro generators and then resets the button.
    ''' </summary>
    Private Sub tsbHighlightHydro_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightHydro.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.HydroGenerators, Function(mdor) mdor.HydroGenerators)
        tsbHighlightHydro.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for switches, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightSwitches_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightSwitches.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of Switch, SwitchDropRep)(tsbHighlightSwitches, "Switch")
    End Sub

    ''' <summary>
    ''' Switches get no hover highlight here, only scrolling and the unchecking reset.
    ''' </summary>
    Private Sub tsbHighlightSwitches_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightSwitches.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.Switches, Function(mdor) mdor.Switches)
        tsbHighlightSwitches.Checked = False
    End Sub

    Private Sub tsbHighlightBusses_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightBusses.MouseMove
        ' Unlike the other drag handlers, the button test sits inside the body rather than in the
        ' guard. This lets cstHints.Hide run on every mouse move over the button, not only while
        ' dragging.
        If myMicrogrid Is Nothing OrElse IsResultsDiagram Then Return
        If e.Button = MouseButtons.Left Then
            PerformDragDrop(Of Bus, BusDropRep)(tsbHighlightBusses, "Bus")
        End If
        'In addition, prevent the temporary tooltip that appears when the mouse lingers near a toolbar icon
        cstHints.Hide()
    End Sub

    ''' <summary>
    ''' Collects busses itself instead of using ScrollMGOnDoubleClick. It reads each realization's
    ''' UniqueBusses rather than a plain Busses selector.
    ''' </summary>
    Private Sub tsbHighlightBusses_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightBusses.DoubleClick
        If myMicrogrid Is Nothing Then Return
        ' The view starts with the microgrid's own busses. Realization bus collections are
        ' appended to it rather than copied into a new list.
        Dim allBusses As New MultiCollectionView(Of Bus)(myMicrogrid.Busses)
        'Add Busses from each Realization
        For Each m As MicrogridDesignOption In myMicrogrid.DesignOptions
            Dim r As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(m)
            ' The empty realization and a missing one contribute no busses.
            If r IsNot Nothing AndAlso Not r.IsTheEmptyRealization Then
                Dim busses As Common.Collections.IReadOnlyCollection(Of Bus) = r.UniqueBusses
                ' Empty collections are left out, so the view holds only collections that add
                ' busses.
                If busses.Count > 0 Then allBusses.Add(busses)
            End If
        Next
        ' When there are no busses at all, the view is not scrolled.
        If Not allBusses.IsNullOrEmpty() Then Me.ScrollRectIntoView(UtilFuncs.ComputeBounds(FindGoObjects(allBusses)), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
        tsbHighlightBusses.Checked = False
    End Sub

    ''' <summary>
    ''' Drag source for nodes, under the same guard.
    ''' </summary>
    Private Sub tsbHighlightNodes_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightNodes.MouseMove
        If myMicrogrid Is Nothing OrElse IsResultsDiagram OrElse e.Button <> MouseButtons.Left Then Return
        PerformDragDrop(Of Node, NodeDropRep)(tsbHighlightNodes, "Node")
    End Sub

    ''' <summary>
    ''' Scrolls to the nodes of the microgrid and of each realization's selector result, then resets
    ''' the button.
    ''' </summary>
    Private Sub tsbHighlightNodes_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightNodes.DoubleClick
        If myMicrogrid IsNot Nothing Then ScrollMGOnDoubleClick(myMicrogrid.Nodes, Function(mdor) mdor.Nodes)
        tsbHighlightNodes.Checked = False
    End Sub
#End Region
End Class
