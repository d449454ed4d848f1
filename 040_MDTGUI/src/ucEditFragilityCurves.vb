' Hosts a drop-down editor that lets the user edit the fragility curves of one IFragile object in
' a C1FlexGrid, with drop-down editors for the MTTR and probability-generator distributions and
' for the hazard. The grid is bound to myFragCurves, a local list that mirrors the values of
' myFragile.FragilityCurves. Edits flow both ways: AddingItem and RemovingItem on the list write
' into the fragile object, and the fragile object's Added and Removed events write back into the
' list with list events suspended. The _doingAddRem flag and the _cancelArgs field coordinate
' those two paths during one synchronous add or remove. Per-curve and per-distribution handlers
' are attached whenever a curve enters the fragile object and detached when it leaves, and they
' keep the grid's row error icons up to date.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports Common.Util
Imports Common.Entities

''' <summary>
''' Provides a UserControl for editing a set of fragility curves
''' </summary>
''' <remarks>Uses binding and does not allow undo.</remarks>

Partial Public Class ucEditFragilityCurves
    Inherits C1.Win.C1Input.DropDownForm

#Region "Class Types"

    ' Provides console for defining how to check for errors in entries
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Wraps one IFragile so the grid's row validator and the wizard-tree tests can check its
        ''' curves: Test checks a single curve through CheckFragilityCurve, TestEntry with a manager
        ''' runs the usability check, and TestEntry without one runs the to-do note check.
        ''' </summary>
        Public Sub New(unrel As IFragile)
            _frag = unrel
        End Sub

        ''' <summary>
        ''' Passes Nothing as the log, so the returned Log is whatever CheckFragilityCurve produces
        ''' for this one curve; UpdateRowErrorIndicators calls it once per grid row.
        ''' </summary>
        Public Function Test(fc As FragilityCurve) As Log
            Return _frag.CheckFragilityCurve(fc, Nothing)
        End Function

        ''' <summary>
        ''' The overload that takes a tree manager reports errors; the overload without one reports
        ''' outstanding tasks.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _frag)
        End Function

        Private ReadOnly _frag As IFragile

        ''' <summary>
        ''' Collects into one Log the usability problems of every curve of unrel, each tagged with
        ''' the owner's type-and-ID string so messages from different owners can be told apart.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, unrel As IFragile) As Log
            Dim result As New Log
            For Each fc In unrel.FragilityCurves
                fc.Value.VerifyUsability(Common.Entities.UtilFuncs.GetTypeAndIDString(unrel), result)
            Next
            Return result
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _frag)
        End Function

        ''' <summary>
        ''' Gathers the to-do items found in the notes of every curve of unrel into one new Log.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, unrel As IFragile) As Log
            Dim result As New Log
            For Each fc In unrel.FragilityCurves
                fc.Value.CheckFragilityCurveNotesForToDos(result, True)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Single-curve form of TaskTest; it hands Nothing as the log, so it returns whatever log
        ''' the curve's check builds.
        ''' </summary>
        Public Shared Function TaskTest(fm As FragilityCurve) As Log
            Return fm.CheckFragilityCurveNotesForToDos(Nothing, True)
        End Function

    End Class

    ''' <summary>
    ''' One shared prototype provider backs every message manager below, and the managers are
    ''' Shared, so all open instances of this editor use the same dialog settings and remembered
    ''' responses.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()
    Protected Shared ReadOnly MMPasteErrors As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, "The following messages were reported while pasting into the form:", "", -1, False, False, "Paste Messages")
    Protected Shared ReadOnly MMPropChangeCanceled As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Property Change Canceled")
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    ''' <summary>
    ''' The only manager with OK and Cancel buttons; DisplayChangeVerification uses it to let the
    ''' user veto a property change after reading the warnings.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCheck As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK_CANCEL, New Size(500, 125), Nothing, "", "Would you like to continue with the change?", -1, True, False, "Property Change Verification Needed")

    ' Empty list used to detach the grid from its data
    Private Shared ReadOnly EMPTY_FM_SRC As New UIDObservableKeyedBindingList(Of FragilityCurve)

#End Region

#Region "Fields"

    ' Defines column descriptions based upon property descriptions
    Private Shared ReadOnly FC_PROP_DESC As Common.Collections.IDictionary(Of String, String)

    ''' <summary>
    ''' The object being edited; its Added and Removed curve events are handled through Handles
    ''' clauses, so setting this field wires or unwires those handlers automatically.
    ''' </summary>
    Protected WithEvents myFragile As IFragile

    ''' <summary>
    ''' Local binding list shown by the grid; it holds the same FragilityCurve instances as the
    ''' values of myFragile.FragilityCurves, not copies keyed by hazard.
    ''' </summary>
    Private WithEvents myFragCurves As UIDObservableKeyedBindingListWithUndo(Of FragilityCurve)

    Private WithEvents ucDistEdit As ucEditDistribution
    Private WithEvents ucSelHaz As ucHazardSelector

    ''' <summary>
    ''' Ties the grid's "Notes" column to a note editor; it is created in OnLoad and closed and
    ''' disposed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

    ''' <summary>
    ''' Set by myFragile_AddFragilityCurveCanceled while an add into the fragile object is in
    ''' progress, and read right after that add returns; it is Nothing outside those calls.
    ''' </summary>
    Private _cancelArgs As ReasonedCancelEventArgs

    ''' <summary>
    ''' True only while a list-driven add or remove is writing into myFragile, so the fragile
    ''' object's echo events do not change myFragCurves a second time.
    ''' </summary>
    Private _doingAddRem As Boolean

#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the fragile object whose fragility curves are being edited
    ''' </summary>
    Public Property Fragile As IFragile
        Set(value As IFragile)
            ' Handlers must come off the old curves while myFragile still refers to the old
            ' object; reversing these two lines would leave the old curves still calling into this
            ' control.
            RemoveAllFragilityCurveHandlers()
            myFragile = value
            AddAllFragilityCurveHandlers()
            ' Rebuilds the list and rebinds the grid so the rows show the new object's curves; if
            ' the value is Nothing, the grid is left bound to the empty list.
            RebindFragilityCurveGrid()
        End Set
        Get
            Return myFragile
        End Get
    End Property

#End Region

#Region "Form Overrides"

    Public Sub GrabFocus()
        gridFragCurves.Focus()
    End Sub

    ''' <summary>
    ''' Grid setup must come before the rebind so the bound columns get the default initialization;
    ''' the editors are wired afterwards because they look the columns up by name.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFragCurves, True, True)
        RebindFragilityCurveGrid()
        C1Common.UtilFuncs.InstallErrorIcons(toolTip, 12, 12)
        Dim entityName As String = GetEntityNameString()
        Me.Text = "Edit Fragility Curves"
        If Not String.IsNullOrEmpty(entityName) Then
            Me.Text = Me.Text & " of " & entityName
        End If
        ' The hazard selector needs the site to offer its hazards; it and the distribution editor
        ' become the contents of the two drop-down cell editors.
        ucSelHaz.Site = Driver.INSTANCE.Site
        cddcHazardSel.DropDownForm = ucSelHaz
        cddcDistEdit.DropDownForm = ucDistEdit
        ' Both distribution columns share the same drop-down and the same ucEditDistribution;
        ' BeforeEdit and BeforeDropDownOpen configure it for whichever column is active.
        gridFragCurves.Cols("MTTRCol").Editor = cddcDistEdit
        gridFragCurves.Cols("ProbGenCol").Editor = cddcDistEdit
        gridFragCurves.Cols("HazardCol").Editor = cddcHazardSel
        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridFragCurves, "Notes")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Detaching the grid first stops it from reacting while the list is emptied below.
        gridFragCurves.DataSource = EMPTY_FM_SRC
        ' Removed before myFragile is set to Nothing, because the loop finds the curves through
        ' myFragile.
        RemoveAllFragilityCurveHandlers()
        myFragile = Nothing
        ' ClearCurves suspends list events, so the RemovingItem handler does not run and the
        ' fragile object keeps all its curves when the editor closes.
        ClearCurves()
        _notesBinder.Close()
        _notesBinder.Dispose()
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' called before a row/col transitions into edit mode... allows override of starting 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridFragCurves_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFragCurves.BeforeEdit
        ' Column indexes are looked up by name on each call rather than cached, so they follow any
        ' reordering of the grid's columns.
        Dim colMTTR As Integer = gridFragCurves.Cols("MTTRCol").Index
        Dim colProbGen As Integer = gridFragCurves.Cols("ProbGenCol").Index
        Dim fc As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, e.Row)
        ' A row with no bound curve (for example the new-item row) cannot open the distribution
        ' editors, because there is no curve to read from or write to; other columns stay editable
        ' so the user can still start a new row.
        If fc Is Nothing Then ' cancel edit if no more entries to edit.
            e.Cancel = (e.Col = colMTTR) OrElse (e.Col = colProbGen)
        Else
            If e.Col = colMTTR Then
                ' Loads the current distribution into the shared editor before it opens, so the
                ' drop-down starts from the curve's own value.
                ucDistEdit.Distribution = fc.MTTR
            ElseIf e.Col = colProbGen Then
                ucDistEdit.Distribution = fc.ProbabilityGenerator
            End If
        End If
    End Sub

    ''' <summary>
    ''' event handler for the drop down control when it opens, just sets up which type of dist is in there for distributions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cddcDistEdit_BeforeDropDownOpen(sender As Object, e As EventArgs) Handles cddcDistEdit.BeforeDropDownOpen
        ' Uses the grid's current cell, because the drop-down event carries no row or column of
        ' its own.
        Dim row As Integer = gridFragCurves.Row
        Dim col As Integer = gridFragCurves.Col
        Dim fc As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, row)
        If col = gridFragCurves.Cols("MTTRCol").Index Then
            ' MTTR is edited as a PDF in hours, matching the column description set in the shared
            ' constructor, while the probability generator is edited as a CDF over the hazard's
            ' units.
            ucDistEdit.AllowedDistributions = FragilityCurve.MTTR_DISTS
            ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
            ucDistEdit.ParamUnits = "hrs"
        ElseIf col = gridFragCurves.Cols("ProbGenCol").Index Then
            ' A probability generator's parameters are in the units of the curve's hazard, so the
            ' hazard is looked up first; with no hazard, the units are left as Nothing.
            Dim hz As Hazard = myFragile.FindHazard(fc)
            ucDistEdit.AllowedDistributions = FragilityCurve.PG_DISTS
            ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.CDF
            ucDistEdit.ParamUnits = If(hz Is Nothing, Nothing, hz.Units)
        End If
    End Sub

    ''' <summary>
    ''' event handler for the drop down control when it closes, stores the edited distribution
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
        Dim row As Integer = gridFragCurves.Row
        Dim col As Integer = gridFragCurves.Col
        Dim fc As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, row)
        Dim ev As UnboundValueEventArgs

        ' Commits whatever the user typed in the editor into its Distribution property before it
        ' is read; without this, the last edit could be lost.
        ucDistEdit.StoreInput()
        If col = gridFragCurves.Cols("MTTRCol").Index Then
            ' Assigning the property raises ChangedMTTR or ChangedProbabilityGenerator, which
            ' moves the distribution handlers and refreshes the error icons.
            fc.MTTR = ucDistEdit.Distribution
        ElseIf col = gridFragCurves.Cols("ProbGenCol").Index Then
            fc.ProbabilityGenerator = ucDistEdit.Distribution
        End If
        ' Reads the value back through the unbound-value handler so the cell shows what the curve
        ' actually holds, which is the old value if the change was canceled.
        ev = New UnboundValueEventArgs(row, col, Nothing)
        gridFragCurves_GetUnboundValue(gridFragCurves, ev)
        cddcDistEdit.Value = ev.Value

    End Sub

    ''' <summary>
    ''' event handler for the drop down control for the hazard selector
    ''' Changes the hazard 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Upon this happening, verifies that there are no replicates</remarks>
    Private Sub cddcHazardSel_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcHazardSel.DropDownClosed
        Dim row As Integer = gridFragCurves.Row
        Dim col As Integer = gridFragCurves.Col
        Dim fc As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, row)
        Dim ev As UnboundValueEventArgs

        ' Acts only when the hazard column is current and the row has a curve; in every case the
        ' cell is refreshed below.
        If fc IsNot Nothing AndAlso col = gridFragCurves.Cols("HazardCol").Index Then
            Dim h1 As Hazard = myFragile.FindHazard(fc)
            ' NullHazard stands in for "no hazard", so the undo text can say "None" and the
            ' collection can be keyed on it.
            If h1 Is Nothing Then h1 = New NullHazard
            Dim h2 As Hazard = ucSelHaz.Selection
            If h2 Is Nothing Then h2 = New NullHazard
            ' One sequential undo pack holds both the add under the new hazard and the removal of
            ' the old key, so undo treats the re-key as one step.
            Dim pack As New UndoPack("Change Hazard for " & fc.GetTypeAndIDString & " from """ & If(h1.IsNull, "None", h1.StringID) & """ to " & If(h2.IsNull, "None", h2.StringID), ICompoundUndoable.BehaviorType.Sequential)
            With myFragile.FragilityCurves
                ' The echo handlers are detached for the re-key: otherwise the removal would drop
                ' the curve from myFragCurves and strip its handlers, while the add would attach a
                ' second set of handlers to the same curve.
                RemoveHandler myFragile.AddedFragilityCurve, AddressOf myFragile_AddedFragilityCurve
                RemoveHandler myFragile.RemovedFragilityCurve, AddressOf myFragile_RemovedFragilityCurve
                Try
                    ' The old key is removed only if the add grew the collection. For example,
                    ' with 3 curves, a successful add gives 4 and removing the old hazard brings
                    ' it back to 3; if the add leaves the count at 3, the curve stays under its
                    ' old hazard.
                    Dim startCount As Integer = .Count
                    .Add(h2, fc, pack)
                    If startCount <> .Count Then .Remove(h1, pack)
                Finally
                    AddHandler myFragile.AddedFragilityCurve, AddressOf myFragile_AddedFragilityCurve
                    AddHandler myFragile.RemovedFragilityCurve, AddressOf myFragile_RemovedFragilityCurve
                End Try
            End With
            ' The hazard column is unbound, so the grid is invalidated to repaint it and the error
            ' icons are recomputed for the new keying.
            UpdateAllErrorIndicators()
            gridFragCurves.Invalidate()
        End If

        ev = New UnboundValueEventArgs(row, col, Nothing)
        gridFragCurves_GetUnboundValue(gridFragCurves, ev)
        cddcHazardSel.Value = ev.Value
    End Sub

    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Ends any cell edit still open when this form is shown or hidden, so it is not left
        ' pending on a grid that is going away.
        gridFragCurves.FinishEditing()
    End Sub

#End Region

#Region "grid management"

    Protected Sub RebindFragilityCurveGrid()
        ' The grid is detached while the list is rebuilt, and is only rebound when there is a
        ' fragile object.
        gridFragCurves.DataSource = EMPTY_FM_SRC
        If myFragile IsNot Nothing Then
            ' Events are suspended so the AddingItem handler, which writes into myFragile, does
            ' not fire for curves that are only being copied out of it.
            myFragCurves.SuspendEvents()
            Try
                myFragCurves.Clear()
                Common.Collections.UtilFuncs.CopyTo(myFragile.FragilityCurves.Values, myFragCurves)
            Finally
                myFragCurves.ResumeEvents()
            End Try
            ' Rebinding after the copy gives the grid the complete list in one step; the error
            ' icons are then computed for every row.
            gridFragCurves.DataSource = myFragCurves
            UpdateAllErrorIndicators()
        End If
    End Sub

#End Region

#Region "Error Management"

    ''' <summary>
    ''' errLog may be Nothing; the returned log contains the current row errors merged into it.
    ''' </summary>
    Public Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Public Sub ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridFragCurves, True, False)
    End Sub

#End Region

#Region "Entity Add/Remove Management"
    ''' <summary>
    ''' Adds all handlers needed to handle events on the repair selected entity, all failure modes
    ''' </summary>
    ''' <remarks>Assumes dependent handlers hazards and failures can be added</remarks>
    Protected Overridable Sub AddAllFragilityCurveHandlers()
        ' Attaches per-curve handlers to every curve currently in the fragile object; with no
        ' fragile object, nothing is done.
        If myFragile IsNot Nothing Then ' update selected mode handlers
            For Each hz As KeyValuePair(Of Hazard, FragilityCurve) In myFragile.FragilityCurves
                AddFragilityCurveHandlers(hz.Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds all handlers needed to handle events on the repair selected entity
    ''' </summary>
    ''' <remarks>Assumes dependent handlers hazards and failures can be added</remarks>
    Protected Overridable Sub AddFragilityCurveHandlers(fc As FragilityCurve)
        ' Must stay an exact mirror of RemoveFragilityCurveHandlers: each AddHandler here needs
        ' the same delegate removed there, including the same generic type argument, or the
        ' removal will not match.
        If fc Is Nothing Then Return
        AddHandler fc.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled(Of IEntity)
        AddHandler fc.AfterChangingNotes, AddressOf entity_AfterChangingProp(Of IEntity)
        AddHandler fc.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled(Of IStringIdentified)
        AddHandler fc.AfterChangingStringID, AddressOf entity_AfterChangingProp(Of IStringIdentified)

        AddHandler fc.ChangeMTTRCanceled, AddressOf entity_ChangePropCanceled(Of FragilityCurve)
        AddHandler fc.ChangeProbabilityGeneratorCanceled, AddressOf entity_ChangePropCanceled(Of FragilityCurve)

        AddHandler fc.ChangedMTTR, AddressOf ChangedMTTR
        AddHandler fc.ChangedProbabilityGenerator, AddressOf ChangedProbabilityGenerator

        AddHandler fc.AfterChangingMTTR, AddressOf entity_AfterChangingProp(Of FragilityCurve)
        AddHandler fc.AfterChangingProbabilityGenerator, AddressOf entity_AfterChangingProp(Of FragilityCurve)

        ' Handlers go on the distributions the curve holds now; ChangedMTTR and
        ' ChangedProbabilityGenerator move them when a distribution is replaced.
        AddAllDistributionHandlers(fc.ProbabilityGenerator)
        AddAllDistributionHandlers(fc.MTTR)

    End Sub

    ''' <summary>
    ''' Refreshes error icons, then moves the distribution listener from the replaced MTTR to the
    ''' new one, so later edits to the new distribution's parameters still refresh the icons.
    ''' </summary>
    Protected Overridable Sub ChangedMTTR(fm As FragilityCurve, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
        entity_ChangedProp_ForErrors(Of FragilityCurve)(fm, args)
        RemoveAllDistributionHandlers(args.OldValue)
        AddAllDistributionHandlers(args.NewValue)
    End Sub

    Protected Overridable Sub ChangedProbabilityGenerator(fm As FragilityCurve, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
        entity_ChangedProp_ForErrors(Of FragilityCurve)(fm, args)
        RemoveAllDistributionHandlers(args.OldValue)
        AddAllDistributionHandlers(args.NewValue)
    End Sub

    ''' <summary>
    ''' Listens for parameter changes inside a distribution; a Nothing distribution is skipped.
    ''' </summary>
    Protected Overridable Sub AddAllDistributionHandlers(dist As IDistribution)
        If dist Is Nothing Then Return
        ' The Of Object instantiation must match the one used in RemoveAllDistributionHandlers, or
        ' the removal will not find this delegate.
        AddHandler dist.PropertyChanged, AddressOf entity_ChangedProp_ForErrors(Of Object)
    End Sub

    Protected Overridable Sub RemoveAllDistributionHandlers(dist As IDistribution)
        If dist Is Nothing Then Return
        RemoveHandler dist.PropertyChanged, AddressOf entity_ChangedProp_ForErrors(Of Object)
    End Sub

    ''' <summary>
    ''' Removes handlers for the unreliable object and all dependent value stuff
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveAllFragilityCurveHandlers()
        ' Relies on myFragile still holding the same curves the handlers were attached to, so it
        ' must run before myFragile is replaced or cleared.
        If myFragile IsNot Nothing Then
            For Each hz As KeyValuePair(Of Hazard, FragilityCurve) In myFragile.FragilityCurves
                RemoveFragilityCurveHandlers(hz.Value)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Removes the handlers for a particular fragility curve
    ''' </summary>
    ''' <param name="fc"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveFragilityCurveHandlers(fc As FragilityCurve)
        ' Also detaches from the curve's current distributions, which are the ones ChangedMTTR and
        ' ChangedProbabilityGenerator last attached to.
        If fc Is Nothing Then Return
        RemoveHandler fc.ChangeNotesCanceled, AddressOf entity_ChangePropCanceled(Of IEntity)
        RemoveHandler fc.AfterChangingNotes, AddressOf entity_AfterChangingProp(Of IEntity)
        RemoveHandler fc.ChangeStringIDCanceled, AddressOf entity_ChangePropCanceled(Of IStringIdentified)
        RemoveHandler fc.AfterChangingStringID, AddressOf entity_AfterChangingProp(Of IStringIdentified)

        RemoveHandler fc.ChangeMTTRCanceled, AddressOf entity_ChangePropCanceled(Of FragilityCurve)
        RemoveHandler fc.ChangeProbabilityGeneratorCanceled, AddressOf entity_ChangePropCanceled(Of FragilityCurve)

        RemoveHandler fc.ChangedMTTR, AddressOf ChangedMTTR
        RemoveHandler fc.ChangedProbabilityGenerator, AddressOf ChangedProbabilityGenerator

        RemoveHandler fc.AfterChangingMTTR, AddressOf entity_AfterChangingProp(Of FragilityCurve)
        RemoveHandler fc.AfterChangingProbabilityGenerator, AddressOf entity_AfterChangingProp(Of FragilityCurve)

        RemoveAllDistributionHandlers(fc.ProbabilityGenerator)
        RemoveAllDistributionHandlers(fc.MTTR)
    End Sub

    ''' <summary>
    ''' Handler for myFragCurves adding item - assigns hazard
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub myFragCurves_AddingItem(sender As Object, args As ModifyingListEventArgs(Of FragilityCurve)) Handles myFragCurves.AddingItem
        ' Clears any cancellation left over from an earlier operation, then marks the add as
        ' list-driven so myFragile_AddedFragilityCurve does not insert the curve into the list a
        ' second time.
        _cancelArgs = Nothing
        _doingAddRem = True
        ' Picks a default hazard only when exactly one design basis threat has hazards and that
        ' threat has exactly one. For example, hazard counts [0, 1, 0] give that single hazard,
        ' while [1, 1] or [2] give no hazard.
        Dim dbta = Driver.INSTANCE.Site.PowerUtility.FailureModes
        Dim hz As Hazard = Nothing
        For Each dbt As DesignBasisThreat In dbta
            If dbt.Hazards.Count = 0 Then Continue For
            If hz IsNot Nothing Then
                hz = Nothing
                Exit For
            ElseIf dbt.Hazards.Count > 1 Then
                Exit For
            Else
                hz = dbt.Hazards(0)
            End If
        Next
        ' With no unique default, the curve is keyed under a NullHazard.
        If hz Is Nothing Then hz = New NullHazard
        ' The add runs synchronously; if the fragile object cancels it,
        ' myFragile_AddFragilityCurveCanceled stores its args in _cancelArgs before this call
        ' returns.
        myFragile.FragilityCurves.Add(hz, args.Item, New UndoPack(""))
        ' Passing the captured reasons to the list's cancellation keeps the rejected curve out of
        ' the grid, so the grid and the fragile object stay in step.
        If _cancelArgs IsNot Nothing Then
            args.CancelWithReason(_cancelArgs.Log)
        End If
        _cancelArgs = Nothing
        _doingAddRem = False
    End Sub

    ''' <summary>
    ''' Handler for myFragCurves removing item - removes the curve from the fragile object
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub myFragCurves_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of FragilityCurve)) Handles myFragCurves.RemovingItem
        ' Same flag protocol as AddingItem: the fragile object's Removed echo must not remove the
        ' item from the list a second time.
        _cancelArgs = Nothing
        _doingAddRem = True
        ' A curve with no hazard key is not in the fragile object, so only the list removal
        ' happens.
        Dim hz As Hazard = myFragile.FindHazard(args.Item)
        If hz IsNot Nothing Then
            myFragile.FragilityCurves.Remove(hz, New UndoPack(""))
            ' If a cancellation has been captured into _cancelArgs by this point, the list removal
            ' is canceled with its log.
            If _cancelArgs IsNot Nothing Then args.CancelWithReason(_cancelArgs.Log)
        End If
        _cancelArgs = Nothing
        _doingAddRem = False
    End Sub

    Private Sub ClearCurves()
        ' Empties only the local list; with events suspended, RemovingItem does not run, so the
        ' curves stay in the fragile object.
        myFragCurves.SuspendEvents()
        Try
            myFragCurves.Clear()
        Finally
            myFragCurves.ResumeEvents()
        End Try
    End Sub

#End Region

#Region "Handlers"

    ' Handles dispose event
    Private Sub me_Dispose(sender As Object, e As EventArgs) Handles Me.Disposed

        ' Make sure you remove all handlers & dependent value stuff
        RemoveAllFragilityCurveHandlers()

        ' Make sure you remove the coll stuff
        ClearCurves()

        ' Set to Nothing after the handlers are removed, because RemoveAllFragilityCurveHandlers
        ' finds the curves through myFragile.
        myFragile = Nothing

    End Sub

#End Region

#Region "Control Utilities"

    ' Gets a string giving the type and ID of the fragile object, or "" if there is none.
    Private Function GetEntityNameString() As String
        ' Also used by OnLoad for the window title, which gains " of " and this name only when the
        ' name is not empty.
        If myFragile Is Nothing Then Return String.Empty
        Return Common.Entities.UtilFuncs.GetTypeAndIDString(myFragile)
    End Function

#End Region

#Region "Change Notifications"

#Region "Change Verifications & Cancellations"

    ' All properties that can be phrased as from and XXX to YYY is done by catching the AfterChanging events (will be raised even if there is no change, but not if cancel)
    Private Sub entity_AfterChangingProp(Of T)(who As T, args As ReasonedCancelEventArgs)
        ' Shows the warnings gathered for the change and lets the user cancel it through the same
        ' args, which the entity reads after raising the event.
        DisplayChangeVerification(args, MMPropChangeCheck)
    End Sub

    Private Function DisplayChangeVerification(reason As ReasonedCancelEventArgs, mgr As Common.Logging.GUI.LogMessageManager) As Boolean
        ' Captured before Show: the cancel state is used to report whether this call itself caused
        ' the cancellation, and WillShow to tell a fresh answer from a remembered one.
        Dim wasCanceled As Boolean = reason.Cancel
        Dim willShow As Boolean = mgr.WillShow
        ' Nothing is shown for a change that is already canceled or has no messages.
        If reason.Cancel OrElse reason.Log.IsEmpty Then Return False
        mgr.Show(reason.Log)
        ' A Cancel answer on a dialog that was actually shown replaces the warnings with "User
        ' canceled."; a Cancel that the manager repeated from an earlier answer without showing
        ' the dialog is labeled as based on the prior response.
        If mgr.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Cancel Then
            If willShow Then
                reason.Log.Clear()
                reason.CancelWithReason("User canceled.", LogCategories.Error)
            Else
                reason.CancelWithReason("Canceled based on prior user response.", LogCategories.Error)
            End If
        End If
        ' True only when the change went from not canceled to canceled within this call.
        Return reason.Cancel AndAlso Not (reason.Cancel = wasCanceled)
    End Function

    ''' <summary>
    ''' Used by name, MTTR, probabilty gen pahses 
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub entity_ChangedProp_ForErrors(Of T)(who As T, args As EventArgs)
        ' The sender and args are ignored; every change just recomputes the error icons for all
        ' rows.
        UpdateAllErrorIndicators()
    End Sub

    ''' <summary>
    ''' Used by name, MTTR, probabilty gen pahses 
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub entity_ChangePropCanceled(Of T)(who As T, args As ReasonedCancelEventArgs)
        ' Reports why an entity rejected a property change; the user cannot respond other than by
        ' acknowledging it.
        DisplayCancellationReasons(args, MMPropChangeCanceled)
    End Sub

    Private Sub DisplayCancellationReasons(reason As ReasonedCancelEventArgs, mgr As Common.Logging.GUI.LogMessageManager)
        ' When the manager is set not to show, it returns before the header is built.
        If Not mgr.WillShow Then Return
        mgr.HeaderText = reason.CreateReasonHeader()
        mgr.Show(reason.Log)
    End Sub

#End Region

#Region "Distribution-specific"

    ''' <summary>
    ''' Updates error flags for all rows in the grid to show which parameters are in error.
    ''' </summary>
    ''' <param name="errLog">An optional log in which to store errors; if left blank a new log will be created.</param>
    ''' <returns>Log containing generated errors.</returns>
    ''' <remarks></remarks>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log

        ' A Nothing errLog is validated here before Merge is called on it at the end.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Do this so unused variables referenced in lambda expression below are fetched here.
        Dim dtv As MyDataTester = New MyDataTester(myFragile)

        ' Update errors on all rows
        Dim result As Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of FragilityCurve)(gridFragCurves, Function(f As FragilityCurve) dtv.Test(f), True, False)
        ' Return merged log
        Return errLog.Merge(result)

    End Function

#End Region

#End Region

#Region "State Changed"

    ''' <summary>
    ''' Handles adding a fragility curve to the fragile object
    ''' </summary>
    Private Sub myFragile_AddedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles myFragile.AddedFragilityCurve
        ' Only adds changes that came from outside the grid and curves not already listed; events
        ' are suspended so AddingItem does not write the curve back into myFragile.
        If Not _doingAddRem AndAlso Not myFragCurves.Contains(args.NewValue) Then
            myFragCurves.SuspendEvents()
            Try
                myFragCurves.Add(args.NewValue)
            Finally
                myFragCurves.ResumeEvents()
            End Try
        End If
        ' Handlers are attached even for grid-driven adds, because AddingItem does not attach them
        ' itself.
        AddFragilityCurveHandlers(args.NewValue)
        UpdateAllErrorIndicators()
    End Sub

    ''' <summary>
    ''' Handles canceling adding a fragility curve to the fragile object
    ''' </summary>
    Private Sub myFragile_AddFragilityCurveCanceled(sender As IFragile, args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragile.AddFragilityCurveCanceled
        ' Only stores the args; myFragCurves_AddingItem reads them right after its Add call
        ' returns, in the same call chain.
        _cancelArgs = args
    End Sub

    ''' <summary>
    ''' Handles removing a fragility curve from the fragile object
    ''' </summary>
    Private Sub myFragile_RemovedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles myFragile.RemovedFragilityCurve
        ' For a removal started outside the grid, the curve leaves the list with events suspended,
        ' so RemovingItem does not try to remove it from myFragile again.
        If Not _doingAddRem Then
            myFragCurves.SuspendEvents()
            Try
                myFragCurves.Remove(args.OldValue)
            Finally
                myFragCurves.ResumeEvents()
            End Try
        End If
        ' Handlers are detached for every removal, whether or not it started in the grid.
        RemoveFragilityCurveHandlers(args.OldValue)
        UpdateAllErrorIndicators()
    End Sub

    ''' <summary>
    ''' Handles canceling removing a fragility curve from the fragile object
    ''' </summary>
    Private Sub myFragile_RemoveFragilityCurveCanceled(sender As IFragile, args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragile.RemoveFragilityCurveCanceled
        ' Shows the removal's reasons in the "Deletion Failed" dialog, unless that manager is set
        ' not to show.
        DisplayCancellationReasons(args, MMRemoveFailed)
    End Sub

#End Region

#Region "Setup"
    Private Sub gridFragCurves_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFragCurves.GetUnboundValue

        ' Rows with no bound curve get no value, which leaves the new-item row's unbound cells
        ' empty.
        Dim f As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, e.Row)
        If f Is Nothing Then Return
        If e.Col = gridFragCurves.Cols("MTTRCol").Index Then
            e.Value = f.MTTR
        ElseIf e.Col = gridFragCurves.Cols("ProbGenCol").Index Then
            e.Value = f.ProbabilityGenerator
        ElseIf e.Col = gridFragCurves.Cols("HazardCol").Index Then
            ' The hazard is not a property of the curve; it is found as the key the fragile object
            ' stores the curve under.
            e.Value = myFragile.FindHazard(f)
        End If
    End Sub

    Private Sub gridFragCurves_MouseMove(sender As Object, e As MouseEventArgs) Handles gridFragCurves.MouseMove
        ' Shows the column descriptions from FC_PROP_DESC as tooltips over the grid's headers and
        ' cells.
        C1Common.UtilFuncs.HandleAllToolTip(gridFragCurves, FC_PROP_DESC, toolTip, 12 + 1, e, True, False, True, 8, True)
    End Sub

#Region "Grid handlers & operations"

    ''' <summary>
    ''' process keydown to see if it was a copy or paste
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridFragCurves_KeyDown(sender As Object, e As KeyEventArgs) Handles gridFragCurves.KeyDown
        ' Ctrl+C copies, Ctrl+V is swallowed, and Delete removes the selected rows; any other key
        ' keeps the grid's default behavior.
        Dim ctlDown As Boolean = e.Control
        If ctlDown AndAlso (e.KeyCode = Keys.C) Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctlDown AndAlso (e.KeyCode = Keys.V) Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        Dim name As String = Common.Entities.UtilFuncs.GetTypeAndIDString(myFragile)
        ' Deletion goes through myFragCurves, so each removed row raises RemovingItem and leaves
        ' the fragile object as well; the key counts as handled only if at least one item was
        ' deleted.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, FragilityCurve)(gridFragCurves, myFragCurves, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of FragilityCurve)("Name")), name, Nothing, False) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        ' Marking the key handled without pasting stops the grid's built-in paste from writing
        ' clipboard text into the cells.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim items = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of FragilityCurve)(gridFragCurves, True)
        ' With no rows selected, the key is left unhandled so the grid can apply its own copy.
        If items.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(Of FragilityCurve)(items, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridFragCurves_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridFragCurves.SetUnboundValue
        Dim cProbGen As Column = gridFragCurves.Cols("ProbGenCol")
        Dim colMTTR As Integer = gridFragCurves.Cols("MTTRCol").Index
        Dim colProbGen As Integer = cProbGen.Index
        Dim fc As FragilityCurve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FragilityCurve)(gridFragCurves, e.Row)
        If e.Col = colMTTR Then
            ' Typed text is parsed into a distribution; text that does not parse, or that equals
            ' the current value, is ignored so no change event or undo entry is raised.
            Dim d As IDistribution = MDT.UtilFuncs.ParseDistributionString(e.Value.ToString, False)
            If d Is Nothing OrElse d.Equals(fc.MTTR) Then Exit Sub
            fc.MTTR = d
        ElseIf e.Col = colProbGen Then
            Dim d As IDistribution = MDT.UtilFuncs.ParseDistributionString(e.Value.ToString, False)
            If d Is Nothing OrElse d.Equals(fc.ProbabilityGenerator) Then Exit Sub
            fc.ProbabilityGenerator = d
        End If
    End Sub

#End Region

#Region "myFragCureves  binding list management"
    Private Sub myFragCurves_CreateNewItem(sender As Object, ByRef item As FragilityCurve) Handles myFragCurves.CreateNewItem
        ' Gives each new row a temporary name built from "Fragility" and checked against the
        ' curves already in the list, so a fresh row does not repeat an existing name.
        item = New FragilityCurve(Common.Identified.UtilFuncs.GenerateTempName(Of FragilityCurve)("Fragility", 1, myFragCurves, True, False))
    End Sub

    Private Sub myFragCurves_AddedItem(sender As Object, args As ModifiedListEventArgs(Of FragilityCurve)) Handles myFragCurves.AddedItem
        ' Adding or removing a row changes which rows need icons, so all row errors are
        ' recomputed.
        UpdateRowErrorIndicators()
    End Sub

    Private Sub myFragCurves_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of FragilityCurve)) Handles myFragCurves.RemovedItem
        UpdateRowErrorIndicators()
    End Sub
#End Region

#End Region

#Region "Constructors & Destructor"

    Shared Sub New()
        ' Keys are the grid column names, so HandleAllToolTip can match a column to its
        ' description.
        Dim d As New Common.Collections.Dictionary(Of String, String)
        d.Add("ProbGenCol", "A distribution describing the likelihood of activation for this fragility curve given an occurrence of the indicated hazard.")
        d.Add("MTTRCol", "A distribution describing the <b>mean time to repair</b> of this fragility curve (hrs).")
        FC_PROP_DESC = d
        ' Adds the descriptions of the columns common to entities, labeled as belonging to a
        ' fragility curve.
        UtilFuncs.AddEntityColumnDescriptions(FC_PROP_DESC, "fragility curve")
    End Sub

    Public Sub New()

        MyBase.New()
        ' The list and both drop-down editors are created before InitializeComponent, so the
        ' Handles clauses on these WithEvents fields are wired before the designer code and OnLoad
        ' use them.
        myFragCurves = New UIDObservableKeyedBindingListWithUndo(Of FragilityCurve)(4, Common.Collections.SortType.Default)
        ucDistEdit = New ucEditDistribution
        ucSelHaz = New ucHazardSelector()

        ' Starts with no list-driven add or remove in progress, so the first echo events from
        ' myFragile are applied to the list.
        _doingAddRem = False
        InitializeComponent()

    End Sub

#End Region

End Class
