Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Databinding
Imports Common.Wizard.GUI
Imports Common.GUI.Util

Public Class frmPropaneTankSpecs
   Inherits MDTForm

   Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
   Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

   ''' <summary>
   ''' Empty data source.
   ''' </summary>
   Private Shared ReadOnly EMPTY_DTSPEC_SRC As New UIDObservableKeyedBindingList(Of PropaneTankSpec)

   Private Shared ReadOnly DTSPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
      {NameOf(PropaneTankSpec.Capacity), "The maximum amount of fuel the propane tank can hold (gallons)."}
   }

   Protected WithEvents myDriver As Driver

   Private _specSortUndo As UndoableSort(Of PropaneTankSpec)
   Private _notesBinder As FlexGridNoteEditorTie

   Private _needGenBtn As Boolean


   Private Class MyDataTester
      Inherits DataTester

      Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
         ' Uses Driver.INSTANCE rather than a form's driver, so the tester needs no open form.
         Return ErrorTest(entry, Driver.INSTANCE)
      End Function

      Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
         Return ErrorTestUnreliables(entry, drv.PropaneTankSpecifications, "gridSpecs", AddressOf TestSpecNoFailModes, Nothing, "FailModes")
      End Function

      ''' <summary>
      ''' ErrorTestSpecification creates the log, and the capacity and failure-mode checks append to
      ''' that same log.
      ''' </summary>
      Protected Shared Function TestSpecNoFailModes(spec As PropaneTankSpec) As Log
         Dim rv As Log = ErrorTestSpecification(spec, Nothing)
         spec.CheckCapacity(rv)
         spec.CheckHasFailureModes(rv)
         Return rv
      End Function

      Public Shared Overloads Function Test(l As PropaneTankSpec) As Log
         ' need to see if using could promote an error
         Return l.VerifyUsability(Nothing)
      End Function

      ''' <summary>
      ''' This overload feeds task checks; the two-argument one above feeds error checks.
      ''' </summary>
      Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
         Return TaskTest(entry, Driver.INSTANCE)
      End Function

      Public Shared Overloads Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
         Return TaskTestUnreliables(entry, drv.PropaneTankSpecifications, "gridSpecs", Nothing, "FailModes")
      End Function

      Public Shared Overloads Function TaskTest(l As PropaneTankSpec) As Log
         ' need to see if using could promote a warning
         Return l.CheckNotesForToDos(Nothing, True)
      End Function

      Public Sub New()

      End Sub
   End Class


   Public Shared Function CreateDataTester() As IWizardGridEntryTester
      Return New MyDataTester()
   End Function


   Protected Overrides Sub OnLoad(e As EventArgs)
      MyBase.OnLoad(e)
      DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

      RebindGrid(gridSpecs, myDriver.PropaneTankSpecifications, EMPTY_DTSPEC_SRC, AddressOf list_SortApplied(Of PropaneTankSpec))
      ' Covers the specs already in the list; later additions get handlers in
      ' myDriver_AddedPropaneTankSpecification, and OnFormClosed removes them all.
      AddAllPropaneTankSpecHandlers()

      ' Created after rebinding and ties note editing to the "Notes" column; OnFormClosed closes
      ' it.
      _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")
   End Sub

   ''' <summary>
   ''' Public function to verify whether input C1FlexGird has errors and to highlight the appropriate rows.
   ''' </summary>
   ''' <param name="errLog">Optional log to register verification events to.</param>
   ''' <returns>A Log used for verification tracing purposes.</returns>
   ''' <remarks>
   ''' </remarks>
   Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
      ' The base result is kept so the row errors merge into the same log.
      errLog = MyBase.UpdateAllErrorIndicators(errLog)

      ' Highlight errors
      Return UpdateRowErrorIndicators(errLog)
   End Function


   Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
      MyBase.OnFormClosed(e)
      ' Need to do this to make this grid work well.  C1Grid doesn't really like to change its DataSource
      '  so rebind to the empty source.  If we don't, then it'll display the last grid's data if the last 
      '  grid had fewer rows than the current.
      tsGenerator.Parent = TopToolStripPanel

      RebindGrid(gridSpecs, EMPTY_DTSPEC_SRC, EMPTY_DTSPEC_SRC, AddressOf list_SortApplied(Of PropaneTankSpec))

      ' Solve the leak!!!
      RemoveAllPropaneTankSpecHandlers()
      ' Clearing myDriver must stay after RemoveAllPropaneTankSpecHandlers, which does nothing
      ' once myDriver is Nothing. Assigning Nothing to a WithEvents field also unhooks every
      ' Handles myDriver handler below.
      myDriver = Nothing
      _notesBinder.Close()
   End Sub


   Protected Overrides Sub ClearErrorIndicators()
      MyBase.ClearErrorIndicators()
      ClearRowErrors(gridSpecs, True, False)
   End Sub


   Protected Overloads Sub AddAllPropaneTankSpecHandlers()
      If (myDriver IsNot Nothing) Then
         Common.Threading.UtilFuncs.ExecuteForEach(Of PropaneTankSpec)(myDriver.PropaneTankSpecifications, Sub(b) AddPropaneTankSpecHandlers(b), 500)
      End If
   End Sub

   ''' <summary>
   ''' Overrides that add handlers must remove the same ones in RemovePropaneTankSpecHandlers,
   ''' because both run for every add, remove and close.
   ''' </summary>
   Protected Overridable Overloads Sub AddPropaneTankSpecHandlers(spec As PropaneTankSpec)
      If (spec Is Nothing) Then
         Return
      End If
      ' Handle appropriate events of this PropaneTankSpec object to ensure we are notified when its values change
      AddUnreliableHandlers(spec)
      ' Handle fields whose changing affects its being used
      AddAllAffiliatedValueEvents(spec, Me)
   End Sub

   Protected Overloads Sub RemoveAllPropaneTankSpecHandlers()
      If (myDriver IsNot Nothing) Then
         Common.Threading.UtilFuncs.ExecuteForEach(Of PropaneTankSpec)(myDriver.PropaneTankSpecifications, Sub(b) RemovePropaneTankSpecHandlers(b), 500)
      End If
   End Sub

   Protected Overridable Overloads Sub RemovePropaneTankSpecHandlers(spec As PropaneTankSpec)
      If (spec Is Nothing) Then
         Return
      End If
      ' Handle appropriate events of this PropaneTankSpec object to ensure we are notified when its values change
      RemoveUnreliableHandlers(spec)
      ' Handle fields whose changing affects its being used
      RemoveAllAffiliatedValueEvents(spec, Me)
   End Sub


   ''' <summary>
   ''' Ends any edit in progress once undo has changed the data under the grid.
   ''' </summary>
   Protected Overrides Sub OnAfterUndo(e As Undoing.UndoableEventArgs)
      MyBase.OnAfterUndo(e)
      gridSpecs.FinishEditing()
   End Sub

   ''' <summary>
   ''' Same as after undo.
   ''' </summary>
   Protected Overrides Sub OnAfterRedo(e As Undoing.UndoableEventArgs)
      MyBase.OnAfterRedo(e)
      gridSpecs.FinishEditing()
   End Sub

   Protected Overrides Sub OnApplicationIdle(e As EventArgs)
      MyBase.OnApplicationIdle(e)
      ' Set on each activation and cleared here, so placement happens once per activation, after
      ' the main form has laid out.
      If (_needGenBtn) Then
         ' Update the toolstrip
         tsGenerator.Visible = True
         PlaceToolStripRightMost(tsGenerator, ParentAppForm())
         _needGenBtn = False
      End If
   End Sub

   Private Sub HighlightAllUsedSpecRows()
      Dim usedPTanks = FindAllUsedMicrogridItemSpecifications(Of PropaneTankSpec, PropaneTank)(Function(mg As Microgrid) mg.PropaneTanks, Function(mdo As MicrogridDesignOption) mdo.PropaneTanks)
      HighlightAllItemRows(gridSpecs, usedPTanks, "Highlight")
   End Sub

#Region "Spec Sort/Copy/Paste/Delete Functions"

   Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
      Dim ctrlDown = e.Control

      Dim specs = myDriver.PropaneTankSpecifications

      ' Ctrl+C is marked handled only when bound rows are selected. Otherwise the key is left to
      ' the grid, which has AutoClipboard on.
      If (ctrlDown) AndAlso (e.KeyCode = Keys.C) Then
         ' Copy all selected Specs
         Dim selSpecs = gridSpecs.GetSelectedBoundRowItems(Of PropaneTankSpec)(True)
         If (selSpecs.Count > 0) Then
            CopyItemsToClipboard(selSpecs, "Archive", Nothing, Nothing)
            e.Handled = True
         End If
      ElseIf (ctrlDown) AndAlso (e.KeyCode = Keys.V) Then
         ' Paste Specs
         PasteItemsFromClipboard(specs, gridSpecs, True, "Propane Tank Specifications", String.Empty, MMPasteErrors)
         ' Paste is always marked handled, so items go through PasteItemsFromClipboard and the
         ' driver list rather than the grid's own paste.
         e.Handled = True
      ElseIf e.KeyCode = Keys.Delete Then
         ' Delete selected Specs
         DeleteSelectedItems(gridSpecs, specs, EachWordUpper(GetTypeName(Of PropaneTankSpec)("Name")), String.Empty, Nothing, True)
         ' Delete is always marked handled, so rows are removed through the driver list and its
         ' events, not by the grid's AllowDelete.
         e.Handled = True
      End If
   End Sub


   ' save current undoable state for the sort
   Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
      ' Saves the pre-sort state in _specSortUndo; AfterSort reads that field, so the two handlers
      ' must stay paired.
      BeforeGridSort(Of PropaneTankSpec)(gridSpecs, _specSortUndo, "propane tank specification", gridSpecs.Cols(e.Col).Caption)
   End Sub

   ' Add the undo operation that was completed in the sort
   Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
      ' Uses the state captured in BeforeSort to record the sort as an undoable step.
      Me.AfterGridSort(Of PropaneTankSpec)(gridSpecs, _specSortUndo)
   End Sub

#End Region

#Region "Input Validaiton"

   ''' <summary>
   ''' Public function to verify whether propane tank specifications are valid for their intended use.
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
      Common.Logging.UtilFuncs.ValidateLog(errLog)

      ' Row highlighting uses MyDataTester.Test, the usability check, not the ErrorTest used by
      ' the wizard tree.
      Return errLog.Merge({UpdateRowErrors(Of PropaneTankSpec)(gridSpecs, AddressOf MyDataTester.Test, True, False)})
   End Function

#End Region

#Region "Driver Event Handlers"

#Region "Propane Tank Specification Events"

   Private Sub myDriver_AddedPropaneTankSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) Handles myDriver.AddedPropaneTankSpecification
      ' Hook all the events that need to be watched on a new PropaneTankSpec object
      AddPropaneTankSpecHandlers(args.Item)

      ' Update the gui status
      Me(False, True, True, True) = True

      ' Push the UndoPack onto the undo stack - Make undoable.
      UndoStack.Push(args.UndoPack)
   End Sub

   Private Sub myDriver_AddPropaneTankSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of PropaneTankSpec)) Handles myDriver.AddPropaneTankSpecificationCanceled
      ' Display the reasons for the failure.
      Me.DisplayCancellationReasons(args, MMAddFailed, True)

      ' Update the gui status
      Me(False, True, False, True) = True

   End Sub

   Private Sub myDriver_RemovedPropaneTankSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec)) Handles myDriver.RemovedPropaneTankSpecification
      ' Handlers come off the removed spec before its undo pack is pushed.
      RemovePropaneTankSpecHandlers(args.Item)

      ' Update the gui status
      Me(False, True, True, True) = True

      ' Push the UndoPack onto the undo stack - Make undoable.
      UndoStack.Push(args.UndoPack)
   End Sub

   Private Sub myDriver_RemovePropaneTankSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of PropaneTankSpec)) Handles myDriver.RemovePropaneTankSpecificationCanceled
      ' Display the reasons for the failure.
      Me.DisplayCancellationReasons(args, MMRemoveFailed, True)

      ' Update the gui
      Me(False, True, False, True) = True

   End Sub

#End Region

#End Region

#Region "Grid Event Handlers"

   ''' <summary>
   ''' Handle both showing tooltips for gridSpecs or starting a drag to create a microgrid connection
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks>Algorithm adapted from http://stackoverflow.com/questions/7035148/drag-item-from-listview-to-treeview.</remarks>
   Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
      If (e.Button = Windows.Forms.MouseButtons.None) Then
         HandleAllToolTip(gridSpecs, DTSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
      ElseIf (e.Button = System.Windows.Forms.MouseButtons.Left) Then
         ' This DtSpecs portion should only fire if we're directly on the StringID cell (first column)
         Dim chr = gridSpecs.HitTest(e.X, e.Y)
         ' A drag starts only from column 0 with the left button; the drop target must read the
         ' "DropNode" format.
         If (chr.Column = 0) Then
            Dim pt = GetBoundRowItem(Of PropaneTankSpec)(gridSpecs, gridSpecs.Row)
            If (pt IsNot Nothing) Then
               Dim tpl As PropaneTankDropRep = New PropaneTankDropRep(pt.StringID, pt)
               gridSpecs.DoDragDrop(New DataObject("DropNode", tpl), DragDropEffects.Copy Or DragDropEffects.Link)
            End If
         End If
      End If
   End Sub


   Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of PropaneTankSpec, ValT), specSet As Action(Of PropaneTankSpec, ValT))
      UtilFuncs.DoCopyDown(GetBoundRowItem(Of PropaneTankSpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.PropaneTankSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
   End Sub


   Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
      Dim spec = GetBoundRowItem(Of PropaneTankSpec)(gridSpecs, gridSpecs.Row)
      If (spec Is Nothing) Then Return

      Dim rng = gridSpecs.Selection
      ' Columns are looked up by property name, so column names in ColumnInfo must stay equal to
      ' the PropaneTankSpec property names.
      Dim capacityCol As Integer = gridSpecs.Cols(NameOf(spec.Capacity)).Index
      Dim costCol As Integer = gridSpecs.Cols(NameOf(spec.Cost)).Index
      Dim weightCol As Integer = gridSpecs.Cols(NameOf(spec.Weight)).Index
      Dim volCol As Integer = gridSpecs.Cols(NameOf(spec.Volume)).Index
      Dim notesCol As Integer = gridSpecs.Cols(NameOf(spec.Notes)).Index

      ' The copy-down source is this spec's position in the driver's list, not its grid row, so
      ' rows below are taken in list order.
      Dim li = Driver.INSTANCE.PropaneTankSpecifications.IndexOf(spec)
      ' All five setters record onto this one serial UndoPack, so the whole copy-down forms a
      ' single undo step.
      Dim upk = New UndoPack($"Copy all selected items from {spec.GetTypeAndIDString} down to all propane tank specifications below.", ICompoundUndoable.BehaviorType.Sequential)

      DoCopyDown(capacityCol, li, Function(pts) pts.Capacity, Sub(pts, val) pts.Capacity(upk) = val)
      DoCopyDown(costCol, li, Function(pts) pts.Cost, Sub(pts, val) pts.Cost(upk) = val)
      DoCopyDown(weightCol, li, Function(pts) pts.Weight, Sub(pts, val) pts.Weight(upk) = val)
      DoCopyDown(volCol, li, Function(pts) pts.Volume, Sub(pts, val) pts.Volume(upk) = val)
      DoCopyDown(notesCol, li, Function(pts) pts.Notes, Sub(pts, val) pts.Notes(upk) = val)
      UndoStack.Push(upk)
   End Sub

   Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
      Using generateForm As New frmGenerateSpecs(Of PropaneTankSpecGenerator, ucFuelTankSpecGenerator)() With {.Height = 400}
         If (generateForm.ShowDialog() = DialogResult.OK) Then
            generateForm.SpecificationGenerator.Generate()
         End If
      End Using
   End Sub

   Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
      ' We want to wait until the whole main form is shown so go into the idle loop then show so the panel is adjusted properly
      _needGenBtn = True
   End Sub

   ''' <summary>
   ''' Hides the button and returns it to this form's panel whenever the form loses activation.
   ''' </summary>
   Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
      tsGenerator.Visible = False
      tsGenerator.Parent = tspTop
   End Sub

   Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening
      ' The menu opens only if CheckShouldCopyDown passes and the selection reaches past the
      ' StringID column. For example, with StringID at column 1, a selection ending at column 1
      ' gives c2 <= 1 and cancels, while one ending at column 3 opens the menu.
      e.Cancel = ((Not CheckShouldCopyDown(Me, gridSpecs)) OrElse (gridSpecs.Selection.c2 <= gridSpecs.Cols(NameOf(Specification.StringID)).Index))
   End Sub

#End Region

   Public Sub New(parent As Form)
      MyBase.New(parent)
      'Default value
      myDriver = Driver.INSTANCE
      ' Keeps the generator button hidden until the first Activated event.
      _needGenBtn = False

      Call InitializeComponent()
   End Sub

   Public Sub New(parent As Form, utils As SubformUtilities)
      MyBase.New(parent, utils)
      'Default value
      myDriver = Driver.INSTANCE
      _needGenBtn = False

      Call InitializeComponent()
   End Sub

   Shared Sub New()
      ' This runs once, after the shared field initializers, so DTSPEC_PROP_DESC already holds the
      ' Capacity entry when the common descriptions are added.
      AddSpecificationColumnDescriptions(DTSPEC_PROP_DESC, "propane tank")
   End Sub
End Class
