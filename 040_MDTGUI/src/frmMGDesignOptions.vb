Imports C1.Framework
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO

''' <summary>
''' Top grid lists the site's microgrids; the editor below shows the design options of the one
''' microgrid selected there.
''' </summary>
Public Class frmMGDesignOptions
  ''' <summary>
  ''' Makes a data tester for this form.
  ''' </summary>
  Public Shared Function CreateDataTester(ByVal s As Site) _
      As  _
      IWizardGridEntryTester
    ' The tester keeps the given site, so later tests run against it and not against any site
    ' reachable from the tree entry.
    Return New MyDataTester(s)
  End Function

#Region "Private Types"

  ''' <summary>
  ''' Error tests go through TestEntry(entry, mgr) and to-do tests through TestEntry(entry); the two
  ''' walk the same microgrids but check different things.
  ''' </summary>
  Private Class MyDataTester
    Inherits DataTester

    ''' <summary>
    ''' GUI value for use during tests.
    ''' </summary>
    Private ReadOnly _site As Site

    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry,
                                        ByVal mgr As WizardTreeManager) _
        As Log

      ' The manager is not used; the check depends only on the entry and the stored site.
      Return ErrorTest(entry, _site)
    End Function

    ''' <summary>
    ''' Performs error checking on the given site and its entities.
    ''' </summary>
    ''' <param name="entry">given tree entry</param>
    ''' <param name="s">given site</param>
    ''' <returns>Log with errors</returns>
    Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry,
                                     ByVal s As Site) _
        As Log
      ' The site-level model check runs first, and its log is the one the per-option logs are
      ' merged into.
      Dim errLog = s.CheckHasModels(Nothing)

      ' Site-level entries point at row 0, column 0 of the microgrid grid, since they belong to no
      ' single microgrid.
      Dim nav = New C1FlexGridRowColNavigation(0, Nothing, 0)
      ' Navigation is attached before any merge, so at this point it tags only the site-level
      ' entries.
      DataTester.UpdateUserData(errLog, entry,
                                New Pair(Of String, BasicNavigation)(
                                    "gridMicrogrids", nav))

      ' The index i is the microgrid's position in Site.Microgrids and is used as the navigation
      ' row, so every option of one microgrid gets the same row.
      For i = 0 To s.Microgrids.Count - 1
        With s.Microgrids(i)
          ' Other Entity objects
          For Each opt In .DesignOptions
            ' Each option is tested into its own log so the navigation below tags only that
            ' option's entries before they join errLog.
            Dim lg = Test(opt)
            ' A new navigation object is made per option rather than shared across logs.
            nav = New C1FlexGridRowColNavigation(i, Nothing, 0)
            DataTester.UpdateUserData(lg, entry,
                                      New Pair(Of String, BasicNavigation) _
                                          ("gridDesOpts", nav))
            errLog.Merge(lg)
          Next
        End With
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' Tests a microgrid for proper data.
    ''' </summary>
    ''' <param name="mg">given microgrid</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal mg As Microgrid) As Log
      ' One log collects every option's results. This overload is the per-row test that
      ' UpdateRowErrorIndicators passes to UpdateRowErrors.
      Dim errLog As New Log

      ' Overloads are picked by the compile-time type of the argument, so an item typed as a base
      ' class will not reach these type-specific tests.
      For Each opt In mg.DesignOptions
        opt.VerifyUsability(errLog)
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' Tests a design option for proper data.
    ''' </summary>
    ''' <param name="opt">given design option</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal opt As MicrogridDesignOption) _
        As Log

      Return opt.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a line for proper data.
    ''' </summary>
    ''' <param name="l">given line</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal l As Line) As Log
      Return l.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a transformer for proper data.
    ''' </summary>
    ''' <param name="t">given transformer</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal t As Transformer) As Log
      Return t.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a diesel tank for proper data.
    ''' </summary>
    ''' <param name="t">given diesel tank</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal t As DieselTank) As Log
      Return t.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a thermal load for proper data.
    ''' </summary>
    ''' <param name="t">given thermal load</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal t As ThermalLoad) As Log
      Return t.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a switch for proper data.
    ''' </summary>
    ''' <param name="sw">given switch</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal sw As [Switch]) As Log
      Return sw.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a node for proper data.
    ''' </summary>
    ''' <param name="n">given node</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal n As Node) As Log
      Return n.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a bus design option for proper data.
    ''' </summary>
    ''' <param name="bdo">given bus design option</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal bdo As BusDesignOption) As Log
      ' The bus ID check is logged first; VerifyUsability then adds to this same log, which is
      ' what gets returned.
      Dim errLog As New Log

      ' With no bus assigned, only VerifyUsability runs.
      If bdo.Bus IsNot Nothing Then
        errLog.AddEntry(bdo.Bus.CheckStringID())
      End If

      Return bdo.VerifyUsability(errLog)
    End Function

    ''' <summary>
    ''' Tests a node insertion for proper data.
    ''' </summary>
    ''' <param name="ni">given node insertion</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal ni As MicrogridDesignOptionNodeInsertion) _
        As Log
      Return ni.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a diesel generator for proper data.
    ''' </summary>
    ''' <param name="gen">given diesel generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal gen As DieselGenerator) As Log
      Return gen.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a natural gas generator for proper data.
    ''' </summary>
    ''' <param name="gen">given natural gas generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal gen As NaturalGasGenerator) As Log
      Return gen.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a solar generator for proper data.
    ''' </summary>
    ''' <param name="gen">given solar generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal gen As SolarGenerator) As Log
      Return gen.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a wind generator for proper data.
    ''' </summary>
    ''' <param name="gen">given wind generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal gen As WindGenerator) As Log
      Return gen.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a hydro generator for proper data.
    ''' </summary>
    ''' <param name="gen">given hydro generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal gen As HydroGenerator) As Log
      Return gen.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a battery for proper data.
    ''' </summary>
    ''' <param name="bat">given battery</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal bat As Battery) As Log
      Return bat.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests an inverter for proper data.
    ''' </summary>
    ''' <param name="inv">given inverter</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal inv As Inverter) As Log
      Return inv.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a UPS for proper data.
    ''' </summary>
    ''' <param name="ups">given ups</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal ups As UninterruptiblePowerSupply) _
        As Log
      Return ups.VerifyUsability(Nothing)
    End Function

    ''' <summary>
    ''' Tests a load section for proper data.
    ''' </summary>
    ''' <param name="ls">given load parameters</param>
    ''' <returns>log of problems</returns>
    Public Shared Function Test(ByVal ls As LoadSection) As Log
      Return ls.VerifyUsability(Nothing)
    End Function

    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) _
        As Log
      ' Task checks look only for to-dos in notes, separate from the error checks.
      Return TaskTest(entry, _site)
    End Function

    ''' <summary>
    ''' Performs error checking on the given site and its entities.
    ''' </summary>
    ''' <param name="entry">given tree entry</param>
    ''' <param name="s">given site</param>
    ''' <returns>Log with errors</returns>
    Public Shared Function TaskTest(ByVal entry As WizardTreeEntry,
                                    ByVal s As Site) _
        As Log
      ' Unlike ErrorTest, no site-level model check runs here, so a site with no microgrids yields
      ' an empty log.
      Dim errLog As New Log

      For i = 0 To s.Microgrids.Count - 1
        With s.Microgrids(i)
          ' Other Entity objects
          For Each opt In .DesignOptions
            ' Each option's to-dos are tagged with the microgrid's row before merging, the same
            ' way ErrorTest tags errors.
            Dim lg = TaskTest(opt)
            Dim nav = New C1FlexGridRowColNavigation(i, Nothing, 0)
            DataTester.UpdateUserData(lg, entry,
                                      New Pair(Of String, BasicNavigation) _
                                          ("gridDesOpts", nav))
            errLog.Merge(lg)
          Next
        End With
      Next

      Return errLog
    End Function

    ''' <summary>
    ''' Tests a design option for proper data.
    ''' </summary>
    ''' <param name="opt">given design option</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal opt As MicrogridDesignOption) _
        As Log

      Return opt.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a line for proper data.
    ''' </summary>
    ''' <param name="l">given line</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal l As Line) As Log
      Return l.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a transformer for proper data.
    ''' </summary>
    ''' <param name="t">given transformer</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal t As Transformer) As Log
      Return t.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a diesel tank for proper data.
    ''' </summary>
    ''' <param name="t">given diesel tank</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal t As DieselTank) As Log
      Return t.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a switch for proper data.
    ''' </summary>
    ''' <param name="sw">given switch</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal sw As [Switch]) As Log
      Return sw.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a node for proper data.
    ''' </summary>
    ''' <param name="n">given node</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal n As Node) As Log
      Return n.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a bus design option for proper data.
    ''' </summary>
    ''' <param name="bdo">given bus design option</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal bdo As BusDesignOption) As Log
      Return bdo.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a node insertion for proper data.
    ''' </summary>
    ''' <param name="ni">given node insertion</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal ni As MicrogridDesignOptionNodeInsertion) _
        As Log
      Return ni.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a diesel generator for proper data.
    ''' </summary>
    ''' <param name="gen">given diesel generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal gen As DieselGenerator) As Log
      Return gen.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a natural gas generator for proper data.
    ''' </summary>
    ''' <param name="gen">given natural gas generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal gen As NaturalGasGenerator) As Log
      Return gen.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a solar generator for proper data.
    ''' </summary>
    ''' <param name="gen">given solar generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal gen As SolarGenerator) As Log
      Return gen.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a wind generator for proper data.
    ''' </summary>
    ''' <param name="gen">given wind generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal gen As WindGenerator) As Log
      Return gen.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a hydro generator for proper data.
    ''' </summary>
    ''' <param name="gen">given hydro generator</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal gen As HydroGenerator) As Log
      Return gen.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a battery for proper data.
    ''' </summary>
    ''' <param name="bat">given battery</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal bat As Battery) As Log
      Return bat.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a UPS for proper data.
    ''' </summary>
    ''' <param name="ups">given ups</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal ups As UninterruptiblePowerSupply) _
        As Log
      Return ups.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Tests a load section for proper data.
    ''' </summary>
    ''' <param name="ls">given load parameters</param>
    ''' <returns>log of problems</returns>
    Public Shared Function TaskTest(ByVal ls As LoadSection) As Log
      Return ls.CheckNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Creates a new DataTester.
    ''' </summary>
    ''' <param name="s">given site</param>
    Public Sub New(ByVal s As Site)
      ' Set once; every test this instance runs uses this site.
      _site = s
    End Sub
  End Class

#End Region

  '''<inheritdoc/>
  Public Overrides Function UpdateAllErrorIndicators _
      (Optional ByVal errLog As Log = Nothing) As Log
    ' The base indicators come first, then the editor's, then the row indicators. All three add to
    ' the same log, which is returned.
    errLog = MyBase.UpdateAllErrorIndicators(errLog)

    ucEditDesOpts.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function

#Region "Data Broker"

#Region "Member Variables"

  ''' <summary>
  ''' Empty microgrid source.
  ''' </summary>
  Private Shared ReadOnly EMPTY_MG_SRC As _
      New UIDObservableKeyedBindingList(Of Model)()

  ''' <summary>
  ''' Dictionary of microgrid property names.
  ''' </summary>
  Private Shared ReadOnly MG_PROP_DESC As _
      Common.Collections.IDictionary(Of String, String) =
      New Common.Collections.Dictionary(Of String, String)

#End Region

#Region "Construction"

  ''' <summary>
  ''' Prepares the microgrid property names.
  ''' </summary>
  Shared Sub New()
    ' Runs once per type; every instance's tooltips read this shared table.
    AddEntityColumnDescriptions(MG_PROP_DESC, "microgrid")
  End Sub

#End Region

#Region "Load"

  ''' <summary>
  ''' Grid is loading, used to initialize custom grids.
  ''' </summary>
  ''' <param name="e">Empty Events Arguments</param>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    ' The base load runs first so the site and utilities it sets up exist before the grid is
    ' bound.
    MyBase.OnLoad(e)

    ' Initialize the grids
    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridMicrogrids, True, True)

    ' Load microgrids
    RebindMicrogridGrid()

    ' Load tab layout
    LoadTabLayout()

    ' Connect subform utilities
    ucEditDesOpts.SubformUtilities = Utilities

    ' Set tooltips
    ucEditDesOpts.ResetToolTip(toolTip)
  End Sub

  ''' <summary>
  ''' Responds to the form being closed, i.e. saving the layout size.
  ''' </summary>
  ''' <param name="e">Empty Event Arguments</param>
  Protected Overrides Sub OnFormClosing(
      ByVal e As System.Windows.Forms.FormClosingEventArgs)
    ' The layout is saved after the base handler even when the close ends up canceled, because
    ' e.Cancel is not checked.
    MyBase.OnFormClosing(e)

    ' Save tab layout
    SaveTabLayout()
  End Sub

  ''' <summary>
  ''' Responds to the form being closed.
  ''' </summary>
  ''' <param name="e">Empty Events Arguments</param>
  Protected Overrides Sub OnFormClosed(
      ByVal e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    ' Unbind cell changed from microgrid grid
    With gridMicrogrids
      ' The handler is detached before the grid is cleared below, so emptying the grid cannot call
      ' SetDesOptEditMicrogrid on a closed form.
      RemoveHandler .SelChange, AddressOf gridMicrogrids_SelChange
    End With

    ' Clear the Grid.
    C1Common.FlexGrid.RebindGrid(gridMicrogrids, EMPTY_MG_SRC, EMPTY_MG_SRC,
                                 AddressOf list_SortApplied)
  End Sub

  ''' <summary>
  ''' Responds to saving of changes.
  ''' </summary>
  Protected Overrides Sub OnBeforeSaveChanges()
    MyBase.OnBeforeSaveChanges()

    ' Save the tab layout
    SaveTabLayout()
  End Sub

  ''' <summary>
  ''' Loads the current tab layout from the configuration.
  ''' </summary>
  Protected Sub LoadTabLayout()
    ' Any exception while reading the configuration is swallowed so loading the form still goes
    ' on.
    Try
      ' Get UI config
      Dim cfg = Utilities.UIConfiguration
      ' Without a UI configuration, nothing is read.
      If cfg Is Nothing Then Exit Sub

      ' Extract the data
      Dim layout = cfg.ConfigurationEntry("frmMGListing:TabLayout")
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Saves the current tab layout into the configuration.
  ''' </summary>
  Protected Sub SaveTabLayout()
    ' Extract layout
    Dim cfg = Utilities.UIConfiguration
    ' Without a UI configuration, nothing is saved.
    If cfg Is Nothing Then Exit Sub

    ' This key must match the one read in LoadTabLayout.
    cfg.ConfigurationEntry("frmMGListing:TabLayout") =
      C1Common.Command.UtilFuncs.ExtractDockingTabLayout(Me)
  End Sub

  ''' <summary>
  ''' Clears all error indicators.
  ''' </summary>
  Protected Overrides Sub ClearErrorIndicators()
    ' The base indicators, the editor's and the grid rows are cleared in the same order that
    ' UpdateAllErrorIndicators sets them.
    MyBase.ClearErrorIndicators()

    ' Clear the edit item's error indicators
    ucEditDesOpts.ClearErrorIndicators()

    ' Clear the grids
    C1Common.FlexGrid.ClearRowErrors(gridMicrogrids, True, False)
  End Sub

  '''Adds additional handlers to the site or current form.
  Protected Overrides Sub AddSiteHandlers()
    MyBase.AddSiteHandlers()

    ' Before a site is set, there are no microgrids to attach to.
    If mySite Is Nothing Then Exit Sub

    ' Add microgrid handlers
    For Each mg In mySite.Microgrids
      ' Each microgrid attached here must be detached in RemoveSiteHandlers, or its events keep
      ' calling into this form.
      AddMicrogridHandlers(mg)
    Next
  End Sub

  '''Removes additional handlers from the data set, site or current form.
  Protected Overrides Sub RemoveSiteHandlers()
    MyBase.RemoveSiteHandlers()

    If mySite Is Nothing Then Exit Sub

    ' Remove microgrid handlers
    For Each mg In mySite.Microgrids
      RemoveMicrogridHandlers(mg)
    Next
  End Sub

  ''' <summary>
  ''' Adds handlers to the microgrid.
  ''' </summary>
  ''' <param name="mg">given microgrid</param>
  Protected Overridable Sub AddMicrogridHandlers(ByVal mg As Microgrid)
    ' Null guard lets callers pass TryCast results for models that are not microgrids.
    If mg Is Nothing Then Exit Sub

    ' Microgrid
    AddAllAffiliatedValueEvents(mg, Me)
  End Sub

  ''' <summary>
  ''' Removes handlers from the microgrid.
  ''' </summary>
  ''' <param name="mg">given microgrid</param>
  Protected Overridable Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)
    If mg Is Nothing Then Exit Sub

    ' Microgrid
    RemoveAllAffiliatedValueEvents(mg, Me)
  End Sub

  ''' <summary>
  ''' Adds handlers to the water and power network.
  ''' </summary>
  ''' <param name="wn">given water network</param>
  Protected Overridable Sub AddWaterNetworkHandlers(ByVal wn As WaterNetwork)
    ' Null guard lets callers pass TryCast results for models that are not water networks.
    If wn Is Nothing Then Exit Sub

    ' Water network
    AddAllAffiliatedValueEvents(wn, Me)
  End Sub

  ''' <summary>
  ''' Removes handlers from the water and power network.
  ''' </summary>
  ''' <param name="wn">given water network</param>
  Protected Overridable Sub RemoveWaterNetworkHandlers(ByVal wn As WaterNetwork)
    If wn Is Nothing Then Exit Sub

    ' Water network
    RemoveAllAffiliatedValueEvents(wn, Me)
  End Sub

  ''' <summary>
  ''' Sets the edit item's item to the selected microgrid.
  ''' </summary>
  Private Sub SetDesOptEditMicrogrid()
    Dim mgs = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)

    ' The editor gets a microgrid only when exactly one is selected; zero or several selected
    ' gives Nothing.
    Dim mg = If(mgs.Count = 1, mgs.First, Nothing)

    ' Keeping the same microgrid is a no-op, so selection changes within one row do not reload the
    ' editor.
    If mg Is ucEditDesOpts.Microgrid Then Exit Sub

    ' The editor is disabled whenever no single microgrid is selected.
    ucEditDesOpts.Enabled = mg IsNot Nothing

    ' Note: Must set edit item first in order for the design options to be
    ' configured properly.
    ucEditDesOpts.Microgrid = mg
  End Sub

  ''' <summary>
  ''' Handles selection change in microgrid grid.
  ''' </summary>
  ''' <param name="sender">Grid</param>
  ''' <param name="e">Empty Events Arguments</param>
  Private Sub gridMicrogrids_SelChange(ByVal sender As Object,
                                       ByVal e As System.EventArgs) _
      Handles gridMicrogrids.SelChange
    SetDesOptEditMicrogrid()
  End Sub

  ''' <summary>
  ''' Rebinds the microgrid grid.
  ''' </summary>
  Private Sub RebindMicrogridGrid()
    ' Requires mySite to be set; the microgrid list is bound directly, and EMPTY_MG_SRC is passed
    ' as the empty source.
    C1Common.FlexGrid.RebindGrid(gridMicrogrids, mySite.Microgrids,
                                 EMPTY_MG_SRC, AddressOf list_SortApplied)
  End Sub

  ''' <summary>
  ''' Responds to a microgrid moving in the site.
  ''' </summary>
  ''' <param name="sender">site</param>
  ''' <param name="args">event arguments</param>
  Private Sub mySite_MovedModel(sender As SystemOfSystems,
                                args As _
                                  MovedListItemWithUndoEventArgs(Of Model)) _
      Handles mySite.MovedModel
    ' A reorder of site models is handled like a property change on every entity.
    entity_ChangedProp_ForAll(sender, args)
  End Sub

  ''' <summary>
  ''' Responds to a microgrid move being canceled.
  ''' </summary>
  ''' <param name="sender">site</param>
  ''' <param name="args">event arguments</param>
  Private Sub mySite_MoveModelCanceled(sender As SystemOfSystems,
                                       args As _
                                         MoveListItemCanceledEventArgs(Of Model)) _
      Handles mySite.MoveModelCanceled
    ' A canceled move is handled like a canceled property change.
    entity_ChangePropCanceled(sender, args)
  End Sub

  ''' <summary>
  ''' Updates the error indicators for only the MG rows, not the detail pages.
  ''' </summary>
  ''' <param name="errLog">
  ''' (Optional, updated) the log to which to append; default to new log
  ''' </param>
  ''' <returns>the given log, for convenience</returns>
  Private Function UpdateRowErrorIndicators _
      (Optional ByVal errLog As Log = Nothing) As Log
    ' Update row error indicators
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' UpdateRowErrors runs MyDataTester.Test(Microgrid) per bound row; the merged log is kept as
    ' the return value.
    errLog = errLog.Merge _
        (UpdateRowErrors(Of Microgrid)(gridMicrogrids, AddressOf MyDataTester.Test,
                                       True, False))

    Return errLog
  End Function

  ''' <summary>
  ''' Responds to the addition of a microgrid.
  ''' </summary>
  ''' <param name="sender">site</param>
  ''' <param name="args">event data</param>
  Private Sub mySite_AddedModel _
      (ByVal sender As SystemOfSystems,
       ByVal args As ModifiedListWithUndoEventArgs(Of Model)) _
      Handles mySite.AddedModel
    ' Both handlers get a TryCast result. At most one is non-Nothing, and each returns early on
    ' Nothing, so other model types are ignored.
    OnAddedMicrogrid(TryCast(args.Item, Microgrid), args.UndoPack)

    OnAddedWaterNetwork(TryCast(args.Item, WaterNetwork), args.UndoPack)
  End Sub

  ''' <summary>
  ''' Responds to the removal of a microgrid.
  ''' </summary>
  ''' <param name="sender">site</param>
  ''' <param name="args">event data</param>
  Private Sub mySite_RemovedModel _
      (ByVal sender As SystemOfSystems,
       ByVal args As ModifiedListWithUndoEventArgs(Of Model)) _
      Handles mySite.RemovedModel
    ' Same split as for additions: only the handler whose type matches the removed model acts.
    OnRemovedMicrogrid(TryCast(args.Item, Microgrid), args.UndoPack)

    OnRemovedWaterNetwork(TryCast(args.Item, WaterNetwork), args.UndoPack)
  End Sub

  ''' <summary>
  ''' Response to a microgrid being added.
  ''' </summary>
  ''' <param name="mg">microgrid added</param>
  ''' <param name="undos">undo pack</param>
  Private Sub OnAddedMicrogrid(mg As Microgrid, undos As IUndoPack)
    If mg Is Nothing Then Exit Sub

    ' Add handlers to the microgrid
    AddMicrogridHandlers(mg)

    ' Only a microgrid or water network reaching this point marks the form changed and pushes an
    ' undo pack. Other model types push nothing.
    Me(False, True, True, True) = True

    ' The site's undo pack is kept on this form's stack so the addition can be undone here.
    UndoStack.Push(undos)

    ' Set the edited microgrid
    SetDesOptEditMicrogrid()
  End Sub

  ''' <summary>
  ''' Response to a microgrid being removed.
  ''' </summary>
  ''' <param name="mg">microgrid removed</param>
  ''' <param name="undos">undo pack</param>
  Private Sub OnRemovedMicrogrid(mg As Microgrid, undos As IUndoPack)
    If mg Is Nothing Then Exit Sub

    ' Remove handlers from the microgrid
    RemoveMicrogridHandlers(mg)

    ' Removal is recorded the same way as addition so undo can restore the microgrid.
    Me(False, True, True, True) = True

    UndoStack.Push(undos)
  End Sub

  ''' <summary>
  ''' Response to a water network being added.
  ''' </summary>
  ''' <param name="wn">water network added</param>
  ''' <param name="undos">undo pack</param>
  Private Sub OnAddedWaterNetwork(wn As WaterNetwork, undos As IUndoPack)
    If wn Is Nothing Then Exit Sub

    ' Add handlers to the water network
    AddWaterNetworkHandlers(wn)

    Me(False, True, True, True) = True

    UndoStack.Push(undos)
  End Sub

  ''' <summary>
  ''' Response to a water network being removed.
  ''' </summary>
  ''' <param name="wn">water network removed</param>
  ''' <param name="undos">undo pack</param>
  Private Sub OnRemovedWaterNetwork(wn As WaterNetwork, undos As IUndoPack)
    If wn Is Nothing Then Exit Sub

    ' Remove handlers from the water network
    RemoveWaterNetworkHandlers(wn)

    ' Removal is recorded the same way as addition so undo can restore the water network.
    Me(False, True, True, True) = True

    UndoStack.Push(undos)
  End Sub

#End Region

#Region "Tooltip"

  ''' <summary>
  ''' Shows descriptions for grid columns.
  ''' </summary>
  ''' <param name="sender">Grid</param>
  ''' <param name="e">Mouse Event Arguments</param>
  Private Sub gridMicrogrids_MouseMove _
      (ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
      Handles gridMicrogrids.MouseMove
    ' Column tooltips are looked up by column name in MG_PROP_DESC, shared with every instance.
    HandleAllToolTip(gridMicrogrids, MG_PROP_DESC, toolTip, 13, e,
                     True, False, True, 8, True)
  End Sub

#End Region

#End Region

#Region "Construction"

  ''' <summary>
  ''' Creates a new options form.
  ''' </summary>
  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub

  ''' <summary>
  ''' Creates a new options form.
  ''' </summary>
  ''' <param name="s">site</param>
  ''' <param name="parent">parent to this window</param>
  ''' <param name="utils">Utilities</param>
  Sub New(ByVal s As Site, ByVal parent As Form, utils As SubformUtilities)
    ' The base constructor runs before InitializeComponent, so the site, parent and utilities are
    ' set before the controls are built.
    MyBase.New(s, parent, utils)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub

#End Region
End Class
