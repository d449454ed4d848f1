' Lists a site's water networks in a grid and edits the constraints of the one selected row
' through the ucEditWNCons control, which is enabled only when exactly one row is selected. Grid
' selection changes and site events that add models both lead to SetConEditWaterNetwork. Added and
' removed water networks also get affiliated-value handlers attached or detached, and their undo
' packs pushed. Error indicators are rebuilt by merging the base form's log, the editor's log and
' per-row results from MyDataTester, which runs VerifyUsability on each constraint. The docking
' tab layout is read from UI configuration on load and written back on closing and before saving
' changes.
Imports Common
Imports Common.Collections.CollectionUtilFuncs
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Files.UtilFuncs
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports C1Common.FlexGrid
Imports Common.Wizard.GUI
Imports C1Common.Command
Imports C1Common
Imports Common.Collections

Public Class frmWNConstraints
    Inherits MDTSiteForm

#Region "Constructors"
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)

        Me.InitializeComponent()
    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' Shared by every instance as an empty data source; OnFormClosed rebinds the grid to it so the
    ''' grid stops holding the site's models after the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WN_SRC As New UIDObservableKeyedBindingList(Of DRANONO.Model)
    ''' <summary>
    ''' Filled once by the shared constructor and read by the grid's MouseMove tooltip handler;
    ''' being shared, all instances show the same descriptions.
    ''' </summary>
    Private Shared ReadOnly WN_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

#End Region

#Region "Methods"

#Region "Logging Methods"

    ''' <summary>
    ''' Builds on the base log: the editor control adds its indicators to the same log, then row
    ''' errors for each bound water network are merged in and the combined log is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ucEditWNCons.UpdateAllErrorIndicators(errLog)
        Return Me.UpdateRowErrorIndicators(errLog)
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>Loads the screen and sets the default state of the screen.</summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid is initialized before it is bound and before the saved tab layout is applied,
        ' and the editor's tooltips are reset last against the form's tooltip component.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridWaterNets, True, True)
        Me.RebindWaterNetworkGrid()
        Me.LoadTabLayout()
        Me.ucEditWNCons.ResetToolTip(Me.toolTip)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ' Layout is saved here as well as in OnBeforeSaveChanges, so closing without saving still
        ' keeps the tab arrangement.
        Me.SaveTabLayout()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The selection handler is detached before the rebind so emptying the grid cannot reach
        ' SetConEditWaterNetwork through it.
        RemoveHandler gridWaterNets.SelChange, AddressOf gridWaterNets_SelChange
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of DRANONO.Model)(Me.gridWaterNets, EMPTY_WN_SRC, EMPTY_WN_SRC, AddressOf Me.list_SortApplied(Of DRANONO.Model))
        Return
    End Sub

    Protected Overrides Sub OnBeforeSaveChanges()
        MyBase.OnBeforeSaveChanges()

        Me.SaveTabLayout()
    End Sub

    Protected Sub LoadTabLayout()
        ' A missing configuration or missing entry returns quietly, and any exception from reading
        ' or applying the layout is swallowed, leaving the form's default layout in place.
        Try
            Dim sd As CustomSavedData = Utilities.UIConfiguration

            If sd Is Nothing Then Return

            ' This key must match the one written by SaveTabLayout.
            Dim tabLayout As Object = sd.ConfigurationEntry("frmMGListing:TabLayout")

            If tabLayout Is Nothing Then Return

            C1Common.Command.UtilFuncs.ApplyDockingTabLayout(Me, tabLayout.ToString())
        Catch

        End Try
    End Sub

    Protected Sub SaveTabLayout()
        ' Nothing is written when there is no UI configuration object.
        Dim sd As CustomSavedData = Utilities.UIConfiguration
        'Save the tab layout arrangment
        If sd IsNot Nothing Then sd.ConfigurationEntry("frmMGListing:TabLayout") = C1Common.Command.UtilFuncs.ExtractDockingTabLayout(Me)
    End Sub

    ''' <summary>
    ''' Clears the same three sources that UpdateAllErrorIndicators fills: the base form, the editor
    ''' control and the grid's row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        Me.ucEditWNCons.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridWaterNets, True, False)
    End Sub

#Region "Methods"

    Protected Overrides Sub AddSiteHandlers()
        MyBase.AddSiteHandlers()
        Dim mySite As Site = Me.mySite
    End Sub

    ''' <summary>Disables all legacy event handlers.</summary>
    Protected Overrides Sub RemoveSiteHandlers()
        MyBase.RemoveSiteHandlers()
        Dim mySite As Site = Me.mySite

    End Sub

    ''' <summary>
    ''' Null is ignored; otherwise all affiliated value events of the network are wired to this
    ''' form. They are added when the site adds a water network and removed by
    ''' RemoveWaterNetworkHandlers when it removes one.
    ''' </summary>
    Protected Overridable Sub AddWaterNetworkHandlers(wn As WaterNetwork)
        If wn Is Nothing Then Return

        AddAllAffiliatedValueEvents(Of frmWNConstraints, WaterNetwork)(wn, Me)
    End Sub

    Protected Overridable Sub RemoveWaterNetworkHandlers(wn As WaterNetwork)
        If wn Is Nothing Then Return

        RemoveAllAffiliatedValueEvents(Of frmWNConstraints, WaterNetwork)(wn, Me)
    End Sub

    Private Sub SetConEditWaterNetwork()
        Dim sirBoundRows = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WaterNetwork)(Me.gridWaterNets, False)
        ' Only a selection of exactly one bound row picks a network; with no rows or with two or
        ' more selected, wn is Nothing and the editor is disabled and cleared.
        Dim wn As WaterNetwork = If(sirBoundRows.Count = 1, sirBoundRows.First, Nothing)

        ' Comparing by reference skips reassigning the editor when the selection changes but still
        ' resolves to the same network, for example when another cell of the same row is clicked.
        If Not wn Is Me.ucEditWNCons.WaterNetwork Then
            Me.ucEditWNCons.Enabled = (wn IsNot Nothing)
            Me.ucEditWNCons.WaterNetwork = wn
        End If
    End Sub

    Private Sub gridWaterNets_SelChange(sender As Object, e As EventArgs) Handles gridWaterNets.SelChange
        SetConEditWaterNetwork()
    End Sub

    Private Sub RebindWaterNetworkGrid()

    End Sub

    ''' <summary>
    ''' Model moves on the site are forwarded to the inherited property-change handler, and canceled
    ''' moves to the inherited cancel handler.
    ''' </summary>
    Private Sub mySite_MovedModel(sender As DRANONO.SystemOfSystems, args As Common.Databinding.MovedListItemWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.MovedModel
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub mySite_MoveModelCanceled(sender As DRANONO.SystemOfSystems, args As Common.Databinding.MoveListItemCanceledEventArgs(Of DRANONO.Model)) Handles mySite.MoveModelCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each bound WaterNetwork row is checked with MyDataTester.Test(WaterNetwork), so a row's
        ' error marker reflects the VerifyUsability results of that network's constraints.
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of WaterNetwork)(gridWaterNets, Function(e) MyDataTester.Test(e), True, False))
    End Function

    Private Sub mySite_AddedWaterNetwork(sender As DRANONO.SystemOfSystems, args As Common.Events.ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
        ' Models that are not water networks are ignored before any handler, flag or undo entry is
        ' touched.
        Dim e As WaterNetwork = TryCast(args.Item, WaterNetwork)

        If e Is Nothing Then
            Return
        End If

        Me.AddWaterNetworkHandlers(e)
        Me(False, True, True, True) = True
        ' The site's undo pack for the addition goes on this form's undo stack, so undoing here
        ' reverses the add.
        Me.UndoStack.Push(args.UndoPack)

        ' The new network may now be the single selected row, so the editor target is recomputed.
        SetConEditWaterNetwork()
    End Sub

    Private Sub mySite_RemovedWaterNetwork(sender As DRANONO.SystemOfSystems, args As Common.Events.ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.RemovedModel
        Dim e As WaterNetwork = TryCast(args.Item, WaterNetwork)

        If e Is Nothing Then
            Return
        End If

        ' Mirrors the add handler: handlers are detached and the removal's undo pack is pushed.
        Me.RemoveWaterNetworkHandlers(e)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub
#End Region

#Region "Tool Tips"
    Private Sub gridWaterNets_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridWaterNets.MouseMove
        'Handle all tool tiptext.  This method checks a list of tooltip descriptions for entity properties and
        ' displays tooltip text accordingly
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridWaterNets, WN_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#End Region

#End Region

#Region "Form Initialization"
    ''' <summary>
    ''' Runs once before the first instance is created, so WN_PROP_DESC is filled before any form's
    ''' grid shows tooltips.
    ''' </summary>
    Shared Sub New()
        'Initialize a dictionary with property tooltip descriptions
        AddEntityColumnDescriptions(WN_PROP_DESC, "microgrid")
    End Sub


#End Region

#Region "Data Testing"

    ''' <summary>
    ''' Shared factory so callers can get a tester for a site without creating the form.
    ''' </summary>
    Public Shared Function CreateDataTester(s As Site) As Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function

    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' The overload that takes a tree manager runs the error check, while the one without it
        ''' runs the task check.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
            Dim errLog As New Log

            ' Each site constraint is tested on its own, and its log is tagged with an
            ' ObjectNavigation holding the constraint and its index before merging; with three
            ' constraints, the second one's entries carry index 1.
            For i As Integer = 0 To s.Constraints.Count - 1
                Dim c As DRANONO.SOSConstraint = s.Constraints.Item(i)
                Dim validSysLog As Log = Test(c)
                Dim objNav As New ObjectNavigation(c, i)

                UpdateUserData(validSysLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", objNav))
                errLog.Merge(validSysLog)
            Next

            Return errLog
        End Function

        Public Shared Function Test(wn As WaterNetwork) As Logging.Log
            Dim errLog As New Logging.Log

            ' Every constraint of the network, taken as a Model, writes into one shared log; a
            ' network with no constraints yields an empty log.
            For Each con As DRANONO.ModelConstraint In DirectCast(wn, DRANONO.Model).Constraints
                con.VerifyUsability(errLog)
            Next 'Con

            Return errLog
        End Function

        Public Shared Function Test(con As DRANONO.Constraint) As Logging.Log
            ' The constraint is cast to ResponseFunction, so a constraint that is not one makes
            ' CType throw InvalidCastException.
            Dim errLog As Log = CType(con, DRANONO.ResponseFunction).VerifyUsability(Nothing)


            Return errLog
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, s As Site) As Log
            'Create a place to hold all log entries
            Dim errLog As New Log

            Return errLog
        End Function

        Public Shared Function TaskTest(con As DRANONO.Constraint) As Log
            ' Cast to Entity to check the constraint's notes for to-do items.
            Return CType(con, Entity).CheckNotesForToDos(Nothing, True)
        End Function


        ''' <summary>
        ''' Set once by the constructor and read by both TestEntry overrides.
        ''' </summary>
        Private ReadOnly _site As Site
        Public Sub New(ByVal s As Site)
            _site = s
        End Sub
    End Class
#End Region

End Class
