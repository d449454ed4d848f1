' Lets the user edit technology options and their suboptions across many models of a system of
' systems at once. Models checked in gridModels supply the rows of gridOptions, and options
' checked there supply the rows of gridSuboptions. Each row is a proxy that groups entities from
' different models that match on the chosen property keys, built as a union or an intersection
' depending on the radio buttons. Events, button clicks and check changes mostly set
' NeedsProxyReload for a tag rather than rebuilding at once, and ReloadProxies does the rebuild
' for that tag. Adds and deletes are gathered in UndoPacks, and sorts become undoable records that
' also restore checks and selection. Listeners attached in OnLoad, to options and to each proxy
' are detached before each rebuild and on close.
Option Explicit On
Option Strict On
Imports Common.Collections
Imports Common.Entities
Imports Common.UtilFuncs
Imports Common.Util.UtilFuncs
Imports Common.Events
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Collections.UtilFuncs
Imports Common.Serialization
Imports Common.Wizard.GUI
Imports Common.Logging
Imports Common.Application
Imports Common.Identified
Imports C1.Win.C1FlexGrid
Imports DRANONO.UtilFuncs
Imports C1Common.FlexGrid.UtilFuncs

Partial Public Class frmEditSOSModelTechnologyOptions
    Inherits frmBulkModelEditBase

    ''' <summary>
    ''' Validator for this editor. TestEntry checks the whole system of systems, and the shared Test
    ''' overloads serve as per-row testers for the three grids in UpdateRowErrorIndicators.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

        ''' <summary>
        ''' Ignores both the entry and the manager and always tests the system of systems the tester
        ''' was built with.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Merges the log of every model in sos.Models into one Log, in the order the collection
        ''' yields them.
        ''' </summary>
        Public Shared Function Test(ByVal sos As SystemOfSystems) As Log
            Dim toRet As New Log()

            For Each mdl As Model In sos.Models

                toRet.Merge(Test(mdl))
            Next

            Return toRet
        End Function

        Public Shared Function Test(ByVal m As Model) As Log
            Dim toRet As New Log()
            Return toRet
        End Function

        ''' <summary>
        ''' Passes Nothing to VerifyUsability, so the proxy's own usability log becomes the row's
        ''' error result.
        ''' </summary>
        Public Shared Function Test(ByVal optProxy As ModelTechnologyOptionProxy) As Log
            Return optProxy.VerifyUsability(Nothing)
        End Function

        Public Shared Function Test(ByVal subOptProxy As ModelTechnologySuboptionProxy) As Log
            Return subOptProxy.VerifyUsability(Nothing)
        End Function
    End Class

    ''' <summary>
    ''' Shared factory, so a tester can be made without a form instance; GetSOSDataTester routes
    ''' through it so both paths give the same tester type.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Order matters: the base handles the model selection part first and returns the log that the
    ''' row errors are then merged into, and the fixed columns are autosized before the row
    ''' indicators are redrawn.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        'first handle model selection portion
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'resize the columns so that they don't look silly
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(Me.gridModels)

        'do error handling for grids
        Return Me.UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the row errors of all three grids after the base clears its own indicators, so a
    ''' later UpdateAllErrorIndicators starts from clean rows.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        'clear grid errors
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridModels, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridOptions, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridSuboptions, True, False)
    End Sub

    ''' <summary>
    ''' Order: base load, grid setup, event wiring, column style, count boxes, header checks, tag
    ''' registration, button states, and finally option handlers for the options that already exist.
    ''' Options added later get handlers in model_AddedTechnologyOption.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'initialize technologoy option grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridOptions, True, True)

        ' Both proxy grids get the same default setup before any handler is attached to them.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSuboptions, True, True)

        'handle mouse move to select entity's models
        AddHandler Me.gridOptions.MouseMove, AddressOf proxyGrid_MouseMove_SelectModels(Of ModelTechnologyOption)
        ' Leaving the option grid undoes whatever the hover handler marked.
        AddHandler Me.gridOptions.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectModels

        'handle clicking on notes
        AddHandler Me.gridOptions.CellButtonClick, AddressOf Me.proxyGrid_CellButtonClick_EditNotes(Of ModelTechnologyOption)
        ' Note buttons in both grids open the notes editor, typed to the entity kind of that grid.
        AddHandler Me.gridSuboptions.CellButtonClick, AddressOf Me.proxyGrid_CellButtonClick_EditNotes(Of ModelTechnologySuboption)

        'handle mouse move to select booleans
        AddHandler Me.gridSuboptions.MouseMove, AddressOf proxyGrid_MouseMove_SelectOptions(Of ModelTechnologySuboption)
        AddHandler Me.gridSuboptions.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectOptions

        'need to help newbie programmers out with set/get vs set/stringget
        Me.gridOptions.Cols("Notes").Style = Me.gridOptions.Styles("NotesStyle")

        'set the add count text boxes
        Me.txtNumOpt2Add.Text = _numOpt2Add.ToString()
        ' The boxes show the counts the add buttons will use, which start at 1 and change only
        ' through txt_Validating.
        Me.txtNumSubOpt2Add.Text = _numSubOpt2Add.ToString()

        'add header checks
        Me.AddColumnHeaderChecks(Me.gridOptions, CheckEnum.Unchecked)
        ' Header checks start unchecked on both proxy grids.
        Me.AddColumnHeaderChecks(Me.gridSuboptions, CheckEnum.Unchecked)

        'set proxy tags and add event handlers
        Me.RegisterProxyTag(OPTION_TAG, True, gridOptions)
        ' Ties each grid to its tag. The same tag objects are later passed to NeedsProxyReload,
        ' used to index the property key sets, and compared in ReloadProxies.
        Me.RegisterProxyTag(SUBOPTION_TAG, True, gridSuboptions)

        'update button usability
        ManageAddOptionsButton()
        ManageDeleteOptionsButton()
        ManageAddSuboptionsButton()
        ' Button states are computed once here from the initial checks and selection. After this
        ' they follow the check and selection events.
        ManageDeleteSuboptionsButton()

        'add model technology option handlers here
        For Each mdl As Model In Me.mySOS.Models
            ' Only LocalTechnologyOptions get handlers, and OnFormClosed walks the same
            ' collections to remove them.
            For Each tecOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
                Me.AddTecOptHandlers(tecOpt)
            Next
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'remove model technology option handlers here
        For Each mdl As Model In Me.mySOS.Models
            For Each tecOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
                ' Detaches the suboption handlers from every local option before the base close
                ' runs, mirroring the loop in OnLoad.
                Me.RemoveTecOptHandlers(tecOpt)
            Next
        Next

        ' The proxy listeners are removed after the base close. They are reached through the grid
        ' DataSource, which still holds the last built list at this point.
        MyBase.OnFormClosed(e)

        'remove any other listeners here
        Me.RemoveAllOptionProxyListeners()

        'remove any other listeners here
        Me.RemoveAllSuboptionProxyListeners()
    End Sub

#Region " Option/Suboption Proxy Helpers "

    ''' <summary>
    ''' Each handler added here has a RemoveHandler in RemoveOptionProxyListeners. Proxies are
    ''' thrown away on every reload, and a listener left attached would keep forwarding changes from
    ''' a discarded proxy.
    ''' </summary>
    Protected Overridable Sub AddOptionProxyListeners(ByVal proxy As ModelTechnologyOptionProxy)
        If proxy IsNot Nothing Then
            ' Base entity listeners first, then IsSelected and IsSingleUpdate, each with its
            ' partial, changed and canceled event.
            MyBase.AddEntityProxyListeners(Of ModelTechnologyOption)(proxy)

            AddHandler proxy.PartialIsSelectedChange, AddressOf tecOptProxy_PartialIsSelectedChange
            AddHandler proxy.ChangedIsSelected, AddressOf tecOptProxy_ChangedIsSelected
            AddHandler proxy.ChangeIsSelectedCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologyOptionProxy, Boolean)

            AddHandler proxy.PartialIsSingleUpdateChange, AddressOf tecOptProxy_PartialIsSingleUpdateChange
            AddHandler proxy.ChangedIsSingleUpdate, AddressOf tecOptProxy_ChangedIsSingleUpdate
            AddHandler proxy.ChangeIsSingleUpdateCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologyOptionProxy, Boolean)
        End If
    End Sub

    ''' <summary>
    ''' Finds the proxies through the current DataSource. If the source is not an enumerable of
    ''' option proxies, nothing is removed, so a proxy taken out of the list earlier must be
    ''' detached at that time, as LoadOptionProxies does before RemoveAt.
    ''' </summary>
    Protected Sub RemoveAllOptionProxyListeners()
        'remove any other listeners here
        Dim l As System.Collections.Generic.IEnumerable(Of ModelTechnologyOptionProxy) = TryCast(Me.gridOptions.DataSource, System.Collections.Generic.IEnumerable(Of ModelTechnologyOptionProxy))

        If l IsNot Nothing Then
            For Each proxy As ModelTechnologyOptionProxy In l
                Me.RemoveOptionProxyListeners(proxy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Exact mirror of AddOptionProxyListeners. A handler added there without a matching removal
    ''' here would stay subscribed.
    ''' </summary>
    Protected Overridable Sub RemoveOptionProxyListeners(ByVal proxy As ModelTechnologyOptionProxy)
        If proxy IsNot Nothing Then
            MyBase.RemoveEntityProxyListeners(Of ModelTechnologyOption)(proxy)

            RemoveHandler proxy.PartialIsSelectedChange, AddressOf tecOptProxy_PartialIsSelectedChange
            RemoveHandler proxy.ChangedIsSelected, AddressOf tecOptProxy_ChangedIsSelected
            RemoveHandler proxy.ChangeIsSelectedCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologyOptionProxy, Boolean)

            RemoveHandler proxy.PartialIsSingleUpdateChange, AddressOf tecOptProxy_PartialIsSingleUpdateChange
            RemoveHandler proxy.ChangedIsSingleUpdate, AddressOf tecOptProxy_ChangedIsSingleUpdate
            RemoveHandler proxy.ChangeIsSingleUpdateCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologyOptionProxy, Boolean)
        End If
    End Sub

    ''' <summary>
    ''' Suboption proxies track only IsSelected. There is no IsSingleUpdate wiring, unlike the
    ''' option proxies.
    ''' </summary>
    Protected Overridable Sub AddSuboptionProxyListeners(ByVal proxy As ModelTechnologySuboptionProxy)
        If proxy IsNot Nothing Then
            MyBase.AddEntityProxyListeners(Of ModelTechnologySuboption)(proxy)

            AddHandler proxy.PartialIsSelectedChange, AddressOf subOptProxy_PartialIsSelectedChange
            AddHandler proxy.ChangedIsSelected, AddressOf subOptProxy_ChangedIsSelected
            AddHandler proxy.ChangeIsSelectedCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologySuboptionProxy, Boolean)
        End If
    End Sub

    ''' <summary>
    ''' Same approach as RemoveAllOptionProxyListeners, but for the suboption grid's current
    ''' DataSource.
    ''' </summary>
    Protected Sub RemoveAllSuboptionProxyListeners()
        'remove any other listeners here
        Dim l As System.Collections.Generic.IEnumerable(Of ModelTechnologySuboptionProxy) = TryCast(Me.gridSuboptions.DataSource, System.Collections.Generic.IEnumerable(Of ModelTechnologySuboptionProxy))

        If l IsNot Nothing Then
            For Each proxy As ModelTechnologySuboptionProxy In l
                Me.RemoveSuboptionProxyListeners(proxy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddSuboptionProxyListeners.
    ''' </summary>
    Protected Overridable Sub RemoveSuboptionProxyListeners(ByVal proxy As ModelTechnologySuboptionProxy)
        If proxy IsNot Nothing Then
            MyBase.RemoveEntityProxyListeners(Of ModelTechnologySuboption)(proxy)

            RemoveHandler proxy.PartialIsSelectedChange, AddressOf subOptProxy_PartialIsSelectedChange
            RemoveHandler proxy.ChangedIsSelected, AddressOf subOptProxy_ChangedIsSelected
            RemoveHandler proxy.ChangeIsSelectedCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of ModelTechnologySuboptionProxy, Boolean)
        End If
    End Sub

    ''' <summary>
    ''' Tags are compared with Is, so only the shared OPTION_TAG and SUBOPTION_TAG objects
    ''' themselves match. Another string with equal text would fall through both branches, and
    ''' nothing would reload.
    ''' </summary>
    Protected Overrides Sub ReloadProxies(ByVal forTag As Object)
        If forTag Is OPTION_TAG Then
            ' A checked intersection button means the rows show only options shared by every
            ' checked model. Otherwise the rows show the union of all their options.
            If Me.rbOptIntersection.Checked Then
                'call reload for textbox entities
                LoadOptionProxies()
            Else
                LoadUnionOptionProxies()
            End If

            ' Columns are resized after every rebuild because the new rows can hold text of
            ' different widths.
            Me.gridOptions.AutoSizeCols()
        ElseIf forTag Is SUBOPTION_TAG Then
            ' Same choice for suboptions, driven by their own radio buttons.
            If Me.rbSuboptIntersection.Checked Then
                LoadSuboptionProxies()
            Else
                LoadUnionSuboptionProxies()
            End If

            Me.gridSuboptions.AutoSizeCols()
        End If
    End Sub

    ''' <summary>
    ''' The four option handlers and two suboption handlers below forward to the shared base
    ''' routines and pass the changed property's name as a string.
    ''' </summary>
    Protected Overridable Sub tecOptProxy_PartialIsSelectedChange(ByVal sender As ModelTechnologyOptionProxy, ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        Me.OnProxyPartialPropertyChange(Of ModelTechnologyOptionProxy, Boolean)(sender, undos, args, "IsSelected")
    End Sub

    Protected Overridable Sub tecOptProxy_ChangedIsSelected(ByVal sender As ModelTechnologyOptionProxy, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        Me.OnProxyPropertyChange(Of ModelTechnologyOptionProxy, Boolean)(sender, args, "IsSelected")
    End Sub

    Protected Overridable Sub tecOptProxy_PartialIsSingleUpdateChange(ByVal sender As ModelTechnologyOptionProxy, ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        Me.OnProxyPartialPropertyChange(Of ModelTechnologyOptionProxy, Boolean)(sender, undos, args, "IsSingleUpdate")
    End Sub

    Protected Overridable Sub tecOptProxy_ChangedIsSingleUpdate(ByVal sender As ModelTechnologyOptionProxy, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        Me.OnProxyPropertyChange(Of ModelTechnologyOptionProxy, Boolean)(sender, args, "IsSingleUpdate")
    End Sub

    Protected Overridable Sub subOptProxy_PartialIsSelectedChange(ByVal sender As ModelTechnologySuboptionProxy, ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        Me.OnProxyPartialPropertyChange(Of ModelTechnologySuboptionProxy, Boolean)(sender, undos, args, "IsSelected")
    End Sub

    Protected Overridable Sub subOptProxy_ChangedIsSelected(ByVal sender As ModelTechnologySuboptionProxy, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        Me.OnProxyPropertyChange(Of ModelTechnologySuboptionProxy, Boolean)(sender, args, "IsSelected")
    End Sub

    ''' <summary>
    ''' Both tags, option first, returned as the shared array itself.
    ''' </summary>
    Protected Overrides ReadOnly Property AllProxyTags As Object()
        Get
            Return TAGS
        End Get
    End Property

    ''' <summary>
    ''' A model's row can be selected only while UseTechnologyOptions is set.
    ''' model_ChangedUseTechnologyOptions re-runs ManageModelRow when that flag changes.
    ''' </summary>
    Protected Overrides Function AllowModelSelection(ByVal m As Model) As Boolean
        Return m.UseTechnologyOptions
    End Function

    ''' <summary>
    ''' Adds option add and remove listeners and the UseTechnologyOptions listener on top of the
    ''' base model handlers. A null model is ignored.
    ''' </summary>
    Protected Overrides Sub AddModelHandlers(ByVal m As Model)
        If m IsNot Nothing Then
            MyBase.AddModelHandlers(m)

            AddHandler m.AddedTechnologyOption, AddressOf model_AddedTechnologyOption
            AddHandler m.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
            AddHandler m.ChangedUseTechnologyOptions, AddressOf model_ChangedUseTechnologyOptions
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddModelHandlers, so a model dropped from the editor stops flagging reloads.
    ''' </summary>
    Protected Overrides Sub RemoveModelHandlers(ByVal m As Model)
        If m IsNot Nothing Then
            MyBase.RemoveModelHandlers(m)

            RemoveHandler m.AddedTechnologyOption, AddressOf model_AddedTechnologyOption
            RemoveHandler m.RemovedTechnologyOption, AddressOf model_RemovedTechnologyOption
            RemoveHandler m.ChangedUseTechnologyOptions, AddressOf model_ChangedUseTechnologyOptions
        End If
    End Sub

    ''' <summary>
    ''' Suboption adds and removes on this option only set the SUBOPTION_TAG reload flag. A null
    ''' option is ignored.
    ''' </summary>
    Protected Sub AddTecOptHandlers(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            AddHandler tecOpt.AddedSuboption, AddressOf tecOpt_AddedTechnologySuboption
            AddHandler tecOpt.RemovedSuboption, AddressOf tecOpt_RemovedTechnologySuboption
        End If
    End Sub

    Protected Sub RemoveTecOptHandlers(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            RemoveHandler tecOpt.AddedSuboption, AddressOf tecOpt_AddedTechnologySuboption
            RemoveHandler tecOpt.RemovedSuboption, AddressOf tecOpt_RemovedTechnologySuboption
        End If
    End Sub
#End Region

#Region " Option/Suboption Grid Helpers "

    ''' <summary>
    ''' Shows tooltips for the option grid. This runs alongside the hover handler added in OnLoad
    ''' for the same event.
    ''' </summary>
    Private Sub gridOptions_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles gridOptions.MouseMove
        'handle tooltip
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridOptions, Nothing, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Same tooltip handling for the suboption grid.
    ''' </summary>
    Private Sub gridSuboptions_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles gridSuboptions.MouseMove
        'handle tooltip
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridSuboptions, Nothing, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    'The function marks validation errors on rows.
    'This is separated from the main error indicater function as some occur on multiple grids
    'per datasource
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' errLog may come in as Nothing through the optional parameter, and it goes through
        ' ValidateLog before Merge is called on it.
        ValidateLog(errLog)

        ' Each grid is given a per-row tester: model rows use Test(Model), and proxy rows use the
        ' proxy's VerifyUsability. All results merge into one log. Column 0 of each proxy grid is
        ' resized after its rows are marked.
        errLog.Merge(UpdateRowErrors(Of Model)(Me.gridModels, Function(e) MySOSDataTester.Test(e), True, False))
        errLog.Merge(UpdateRowErrors(Of ModelTechnologyOptionProxy)(Me.gridOptions, Function(e) MySOSDataTester.Test(e), True, False))
        Me.gridOptions.AutoSizeCol(0)
        errLog.Merge(UpdateRowErrors(Of ModelTechnologySuboptionProxy)(Me.gridSuboptions, Function(e) MySOSDataTester.Test(e), True, False))
        Me.gridSuboptions.AutoSizeCol(0)

        Return errLog
    End Function

#End Region

    ''' <summary>
    ''' AllowModelSelection depends on UseTechnologyOptions, so the model's row is re-evaluated
    ''' whenever that flag changes.
    ''' </summary>
    Private Sub model_ChangedUseTechnologyOptions(ByVal sender As Model, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        ManageModelRow(sender)
    End Sub

    ''' <summary>
    ''' A newly added option gets suboption handlers, so OnFormClosed later finds a matching set to
    ''' remove. The option grid rebuilds when the flag is acted on, not here.
    ''' </summary>
    Private Sub model_AddedTechnologyOption(ByVal sender As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
        'add technology optio handlers
        Me.AddTecOptHandlers(args.Item)

        'set the flag
        Me.NeedsProxyReload(OPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Detaches from the removed option before the rebuild drops it from the grid.
    ''' </summary>
    Private Sub model_RemovedTechnologyOption(ByVal sender As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
        'remove technology optio handlers
        Me.RemoveTecOptHandlers(args.Item)

        'set the flag
        Me.NeedsProxyReload(OPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Any suboption change on a watched option invalidates the suboption grid.
    ''' </summary>
    Private Sub tecOpt_AddedTechnologySuboption(ByVal sender As ModelTechnologyOption, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        'set the flag
        Me.NeedsProxyReload(SUBOPTION_TAG) = True
    End Sub

    Private Sub tecOpt_RemovedTechnologySuboption(ByVal sender As ModelTechnologyOption, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        'set the flag
        Me.NeedsProxyReload(SUBOPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Adds _numOpt2Add new options to every checked model. With 3 checked models and a count of 2,
    ''' the progress maximum is 3 × 2 = 6, and 6 options are created in two name passes. All 6 adds
    ''' go into one UndoPack, so a single undo removes them all.
    ''' </summary>
    Private Sub btnAddTecOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTecOpt.Click
        Me.SetEnabled(False)

        'get the option list
        Dim options As New StringIDKeyedCollection(Of ModelTechnologyOption)()

        'loop over each selected model and build the set of options associated with them
        Dim selMdls As IReadOnlyCollection(Of Model) = Me.GetCheckedModels("Selection")
        Dim tmp As RowCollection = Me.gridModels.Rows

        For Each mdl As Model In selMdls
            For Each tecOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
                If Not options.ContainsKey(tecOpt.StringID) Then
                    options.Add(tecOpt)
                End If
            Next
        Next

        'init the progress bar min/max
        Me.ResetGeneralProgressBar(selMdls.Count * Me._numOpt2Add, 0, 0, True, 1000, "Adding")

        'temp variable declarations
        tmp = Me.gridModels.Rows

        'get the undo pack
        Dim undos As New UndoPack("Add " & MakePluralPhrase("Technology Option", Me._numOpt2Add, False, True) & " to " & MakePluralPhrase(" selected Model", selMdls.Count, False, True) & ".", CType(1, ICompoundUndoable.BehaviorType))

        'start to create options and add them to the gridd
        Dim optName As String = "Option"
        ' Each pass makes one name, seeded with the previous name, and that same name is given to
        ' an option in every checked model.
        For j As Integer = 1 To Me._numOpt2Add

            'increment option
            optName = GenerateTempName(optName, 1, options, False, False)

            'update status
            Me.sslStatus.Text = "Adding """ & optName & """"
            ' DoEvents lets the status text and progress bar repaint during the loop. The form was
            ' passed SetEnabled(False) before the loop began.
            Application.DoEvents()

            'Add the option and it's suboptions
            For Each mdl As Model In selMdls
                ' Passing undos records the add in the pack. The model's AddedTechnologyOption
                ' event then attaches suboption handlers and flags the option reload.
                mdl.LocalTechnologyOptions.Add(New ModelTechnologyOption(mdl, optName), undos)

                'Update the progress bar by one
                Me.sspbProgress.Value += 1
            Next
        Next

        'push undo pack
        Me.myUndoStack.Push(undos)

        'hide progress bar
        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        ' Restores the form and focuses the option grid, where the new rows will appear once the
        ' flag is acted on.
        Me.SetEnabled(True)
        Me.gridOptions.Focus()

        'reload suboptions
        Me.NeedsProxyReload(OPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Adds suboptions to every entity of every checked option proxy. Checked rows are used here,
    ''' not selected ones. With two checked proxies holding 3 and 1 entities and a count of 2, the
    ''' progress maximum is 2 × 3 + 2 × 1 = 8.
    ''' </summary>
    Private Sub btnAddSubOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSubOpt.Click
        Me.SetEnabled(False)

        'get the option list
        Dim selOpts As IReadOnlyList(Of ModelTechnologyOptionProxy) = Me.GetCheckedOptions()

        'check for 0 selection
        If selOpts.Count = 0 Then
            Me.SetEnabled(True)
            Return
        End If

        'get the current list of suboptions on the options being augmented
        Dim subOpts As New StringIDKeyedCollection(Of ModelTechnologySuboption)()
        ' Collects the existing suboptions of every affected option entity, one per StringID, as
        ' the set GenerateTempName is given.
        For Each optProxy As ModelTechnologyOptionProxy In selOpts
            For Each opt As ModelTechnologyOption In optProxy.Entities
                For Each subOpt As ModelTechnologySuboption In opt.Suboptions
                    If Not subOpts.ContainsKey(subOpt.StringID) Then
                        subOpts.Add(subOpt)
                    End If
                Next
            Next
        Next

        'init the progress bar min/max
        Dim maxCount As Integer = 0
        ' The maximum counts one step per suboption to be created: the count to add times each
        ' checked proxy's entity count.
        For Each ctrl As ModelTechnologyOptionProxy In selOpts
            maxCount += Me._numSubOpt2Add * ctrl.Entities.Count
        Next
        Me.ResetGeneralProgressBar(maxCount, 0, 0, True, 1000, "Adding")

        'get the undo pack
        Dim undos As New UndoPack("Add " & MakePluralPhrase("Suboption", Me._numSubOpt2Add, False, True) & " to " & MakePluralPhrase("selected Technology Option", selOpts.Count, False, True) & ".", CType(1, ICompoundUndoable.BehaviorType))

        'start to create options and add them to the gridd
        Dim suboptName As String = "Suboption"
        ' Each pass makes one name, and the same name is added to every option entity behind the
        ' checked proxies.
        For j As Integer = 1 To Me._numSubOpt2Add

            'increment option
            suboptName = GenerateTempName(suboptName, 1, subOpts, False, False)

            'update status
            Me.sslStatus.Text = "Adding """ & suboptName & """"
            Application.DoEvents()

            'Add the option and it's suboptions
            For Each optProxy As ModelTechnologyOptionProxy In selOpts
                For Each opt As ModelTechnologyOption In optProxy.Entities
                    ' New suboptions go into the option's ModelSuboptions with the shared pack, so
                    ' one undo reverses the whole batch.
                    opt.ModelSuboptions.Add(New ModelTechnologySuboption(opt, Me.mySOS, suboptName), undos)

                    'Update the progress bar by one
                    Me.sspbProgress.Value += 1
                Next
            Next
        Next

        'add to the undo stack
        Me.myUndoStack.Push(undos)

        'remove progress bar
        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        Me.SetEnabled(True)
        Me.gridSuboptions.Focus()

        'reload suboptions
        Me.NeedsProxyReload(SUBOPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' The Delete key does the same as the delete button for each grid.
    ''' </summary>
    Private Sub gridOptions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles gridOptions.KeyDown
        If e.KeyCode = Keys.Delete Then
            Me.DelTecOpts()
        End If
    End Sub

    Private Sub gridSuboptions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles gridSuboptions.KeyDown
        If e.KeyCode = Keys.Delete Then
            Me.DelSubOpts()
        End If
    End Sub

    Private Sub btnDelTecOpts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelTecOpts.Click
        Me.DelTecOpts()
    End Sub

    ''' <summary>
    ''' DeleteEntities does the work. GetOptions tells it which collection of each model holds the
    ''' option entities to delete.
    ''' </summary>
    Private Sub DelTecOpts()
        Me.DeleteEntities(Of ModelTechnologyOption, ModelTechnologyOptionProxy)(Me.gridOptions, _
            AddressOf GetOptions, "Technology Option")
    End Sub

    ''' <summary>
    ''' Returns the model's local options keyed by Guid, the collection that deletions go through.
    ''' </summary>
    Private Function GetOptions(ByVal m As Model) As IKeyedCollectionWithUndo(Of Guid, ModelTechnologyOption)
        Return m.LocalTechnologyOptions
    End Function

    Private Sub btnDelSubOpts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelSubOpts.Click
        Me.DelSubOpts()
    End Sub

    ''' <summary>
    ''' Deletes the suboptions behind the selected rows, not the checked ones. Proxies from two rows
    ''' share no entity, so every entity is removed once, and the counts below only shape the undo
    ''' text and progress bar.
    ''' </summary>
    Protected Sub DelSubOpts()
        'get the list of options
        Dim toDel As IReadOnlyCollection(Of ModelTechnologySuboptionProxy) = GetSelectedBoundRowItems(Of ModelTechnologySuboptionProxy)(Me.gridSuboptions, Nothing, False)

        'check to make sure items are selected
        If toDel.Count = 0 Then
            ' With nothing selected, the form is left untouched and not disabled.
            Return
        End If

        'control the screen
        Me.SetEnabled(False)

        'compute progress bar count
        Dim numMdls As Integer = 0
        ' Distinct models, options and suboptions are counted by StringID for the undo text, while
        ' totSubOpts counts every entity for the progress bar. Two rows holding a1 and a2, and b1
        ' and b2, spread over opt1 and opt2 of one model, give 1 model, 2 options, 4 suboptions
        ' and 4 steps.
        Dim numOpts As Integer = 0
        Dim numSubOpts As Integer = 0
        Dim totSubOpts As Integer = 0

        Dim tmpIDs1 As New HashSet(Of String)()
        Dim tmpIDs2 As New HashSet(Of String)()
        Dim tmpIDs3 As New HashSet(Of String)()

        ' The tag is read from the first proxy before any removal. Both suboption loaders create
        ' proxies with SUBOPTION_TAG, so this flags the suboption grid.
        Dim o As Object = toDel.First.Tag

        For Each ctrl As ModelTechnologySuboptionProxy In toDel
            For Each subOpt As ModelTechnologySuboption In ctrl.Entities
                If Not tmpIDs1.Contains(subOpt.Model.StringID) Then
                    tmpIDs1.Add(subOpt.Model.StringID)
                    numMdls += 1
                End If

                If Not tmpIDs2.Contains(subOpt.ModelOption.StringID) Then
                    tmpIDs2.Add(subOpt.ModelOption.StringID)
                    numOpts += 1
                End If

                If Not tmpIDs3.Contains(subOpt.StringID) Then
                    tmpIDs3.Add(subOpt.StringID)
                    numSubOpts += 1
                End If
            Next

            totSubOpts += ctrl.Entities.Count
        Next

        'get the undo pack
        Dim undos As New UndoPack("Remove " & MakePluralPhrase("Suboption", numSubOpts, False, True) & _
            " in " & MakePluralPhrase("Option", numOpts, False, True) & _
            " across " & MakePluralPhrase("Model", numMdls, False, True) & ".", CType(1, ICompoundUndoable.BehaviorType))

        'update progress bar
        Me.ResetGeneralProgressBar(totSubOpts, 0, 0, True, 1000, "Deleting")

        'update status
        Me.sslStatus.Text = "Deleting " & Pluralize("Suboption", False, True)
        Application.DoEvents()

        For Each ctrl As ModelTechnologySuboptionProxy In toDel
            For Each subOpt As ModelTechnologySuboption In ctrl.Entities
                'remove the suboption
                subOpt.ModelOption.ModelSuboptions.Remove(subOpt, undos)

                'Update the progress bar by one
                Me.sspbProgress.Value += 1
            Next
        Next

        'push undo
        Me.myUndoStack.Push(undos)

        'remove progress bar
        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        'back to a normal screen
        Me.SetEnabled(True)
        Me.gridSuboptions.Focus()

        'reload suboptions
        Me.NeedsProxyReload(o) = True
    End Sub

    ''' <summary>
    ''' The StringID column doubles as the check column. Rows are scanned top to bottom over
    ''' non-fixed rows, so the result follows the current sort order, and LoadSuboptionProxies takes
    ''' its seed from the first entry.
    ''' </summary>
    Private Function GetCheckedOptions() As IReadOnlyList(Of ModelTechnologyOptionProxy)
        Dim toRet As New List(Of ModelTechnologyOptionProxy)

        'get the set of rows that are within the range and are also checked
        Dim checkCol As Integer = Me.gridOptions.Cols("StringID").Index
        With Me.gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                If Me.gridOptions.GetCellCheck(i, checkCol) = CheckEnum.Checked Then
                    toRet.Add(GetBoundRowItem(Of ModelTechnologyOptionProxy)(Me.gridOptions, i))
                End If
            Next
        End With

        Return toRet
    End Function

    ''' <summary>
    ''' Selection and checks are separate in this form: checks drive the suboption grid and the add
    ''' buttons, while selection drives deletes and the delete buttons.
    ''' </summary>
    Private Function GetSelectedOptions() As IReadOnlyCollection(Of ModelTechnologyOptionProxy)
        Return GetSelectedBoundRowItems(Of ModelTechnologyOptionProxy)(Me.gridOptions, Nothing, False)
    End Function

    Private Function GetSelectedSubopts() As IReadOnlyCollection(Of ModelTechnologySuboptionProxy)
        Return GetSelectedBoundRowItems(Of ModelTechnologySuboptionProxy)(Me.gridSuboptions, Nothing, False)
    End Function

    ''' <summary>
    ''' Enter validates the box and adds only when the value is accepted. It marks the key handled
    ''' either way. Escape restores the last accepted count.
    ''' </summary>
    Private Sub txtNumOpt2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles txtNumOpt2Add.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            'add if we have a return key
            Dim args As New System.ComponentModel.CancelEventArgs()
            Me.txtNumOpt2Add_Validating(sender, args)

            If Not args.Cancel Then
                ' The key event args are passed on as the click's EventArgs, and the click handler
                ' does not read them.
                Me.btnAddTecOpt_Click(sender, e)
            End If

            e.Handled = True
        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            'reset the box on an escape
            Me.txtNumOpt2Add.Text = Me._numOpt2Add.ToString()
        End If
    End Sub

    ''' <summary>
    ''' The ByRef argument lets txt_Validating write straight into _numOpt2Add when the value is
    ''' accepted.
    ''' </summary>
    Private Sub txtNumOpt2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles txtNumOpt2Add.Validating
        txt_Validating(CType(sender, TextBox), e, Me._numOpt2Add)
    End Sub

    ''' <summary>
    ''' Same Enter and Escape handling for the suboption count box.
    ''' </summary>
    Private Sub txtNumSubOpt2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
     Handles txtNumSubOpt2Add.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            'add if we have a return key
            Dim args As New System.ComponentModel.CancelEventArgs()
            Me.txtNumSubOpt2Add_Validating(sender, args)

            If Not args.Cancel Then
                Me.btnAddSubOpt_Click(sender, e)
            End If

            e.Handled = True
        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            'reset the box on an escape
            Me.txtNumSubOpt2Add.Text = Me._numSubOpt2Add.ToString()
        End If
    End Sub

    Private Sub txtNumSubOpt2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles txtNumSubOpt2Add.Validating
        txt_Validating(CType(sender, TextBox), e, Me._numSubOpt2Add)
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 500 and writes them through toUpdate. "abc" fails parsing,
    ''' so cnt stays 0 and good is False. "0" and "501" parse but are out of range. Any rejection
    ''' leaves the field unchanged, sets Cancel, and passes cnt, good and the 500 limit to the error
    ''' display.
    ''' </summary>
    Private Sub txt_Validating(ByVal sender As TextBox, ByVal e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Integer)
        Dim cnt As Integer = 0
        Dim good As Boolean = Integer.TryParse(sender.Text, cnt)

        'validate options
        e.Cancel = Not good OrElse cnt < 1 OrElse cnt > 500

        If Not e.Cancel Then
            'update variables
            toUpdate = cnt
        Else
            'give warning messages
            DisplayAddCountFieldErrorReasons(cnt, good, 500, Common.Application.GUI.frmBase.MMPropChangeCanceled)
        End If
    End Sub

    ''' <summary>
    ''' Builds the option union. Every local option of every checked model joins the first proxy
    ''' whose first entity matches it on all property keys, and otherwise starts a new proxy. If
    ''' models A {X, Y} and B {X', Z} have X and X' matching, the result is three rows: X with 2
    ''' entities, Y and Z.
    ''' </summary>
    Private Sub LoadUnionOptionProxies()
        'remove all listeners here
        RemoveAllOptionProxyListeners()

        ' The old proxies are detached and the grid is bound to the shared empty list first, so an
        ' early return leaves an empty grid with no stale listeners.
        Me.gridOptions.DataSource = frmEditSOSModelTechnologyOptions.EMPTY_OPT_PROXY_SRC

        Dim properties As HashSet(Of String) = Me(OPTION_TAG)

        'if we have nothing to do, just exit
        If Me.gridModels.Rows.Count = Me.gridModels.Rows.Fixed OrElse properties.Count = 0 Then
            Return
        End If
        Me.SetEnabled(False)

        'recreate the option list using the selected list of models
        Dim selMdls As IReadOnlyCollection(Of Model) = Me.GetCheckedModels("Selection")

        'build up a list of options to load by looping through each model with checks
        Dim unionOpts As New Common.Databinding.ObservableBindingList(Of ModelTechnologyOptionProxy)()
        With Me.gridModels.Rows

            'set the description of the progress bar
            Dim totItems As Integer = 0
            For Each mdl As Model In selMdls
                ' The progress maximum is the total number of local options across the checked
                ' models, one step per option placed.
                totItems += mdl.LocalTechnologyOptions.Count
            Next

            'initialize the progress bar
            Me.ResetGeneralProgressBar(totItems, 0, 0, True, 1500, "Rebuilding Option Rows")

            For Each mdl As Model In selMdls
                For Each tecOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
                    Dim toAdd As ModelTechnologyOptionProxy = Nothing

                    For Each proxy As ModelTechnologyOptionProxy In unionOpts
                        ' A group is represented by its first entity alone, so a new option is
                        ' compared only with that member.
                        If SpecificPropertyEquals(proxy.Entities(0), tecOpt, properties, Nothing) Then
                            toAdd = proxy
                            Exit For
                        End If
                    Next

                    If toAdd Is Nothing Then
                        toAdd = New ModelTechnologyOptionProxy(OPTION_TAG)
                        unionOpts.Add(toAdd)

                        'add listeners
                        Me.AddOptionProxyListeners(toAdd)
                    End If

                    toAdd.Entities.Add(tecOpt)

                    Me.sspbProgress.Value += 1
                    Application.DoEvents()
                Next
            Next
        End With

        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        Me.SetEnabled(True)

        'bind to the grid and clear the checks for all values
        Me.gridOptions.DataSource = unionOpts

        Dim checkCol As Integer = Me.gridOptions.Cols("StringID").Index
        With Me.gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Me.gridOptions.SetCellCheck(i, checkCol, CheckEnum.Unchecked)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds the option intersection. Proxies are seeded from the first checked model, and each
    ''' later model keeps a proxy only if at least one of its options matches, adding every matching
    ''' option to that proxy. For A {X, Y}, B {X, Z} and C {X}, model B drops Y and model C leaves X
    ''' with 3 entities.
    ''' </summary>
    Private Sub LoadOptionProxies()
        'remove all listeners here
        RemoveAllOptionProxyListeners()

        Me.gridOptions.DataSource = frmEditSOSModelTechnologyOptions.EMPTY_OPT_PROXY_SRC

        Dim properties As HashSet(Of String) = Me(OPTION_TAG)
        ' With no property keys, the grid stays bound to the empty list.
        If properties.Count = 0 Then
            Return
        End If

        'recreate the option list using the selected list of models
        Dim selMdls As IReadOnlyCollection(Of Model) = Me.GetCheckedModels("Selection")
        ' With no checked model, there is no first model to seed from.
        If selMdls.Count = 0 Then
            Return
        End If
        Me.SetEnabled(False)

        'build up a list of options to load by looping through each model with checks
        Dim sharedOpts As New Common.Databinding.ObservableBindingList(Of ModelTechnologyOptionProxy)()

        'init the progress bar min/max
        Dim ttlCnt As Integer = 0
        For Each mdl As Model In selMdls
            ttlCnt += mdl.LocalTechnologyOptions.Count
        Next

        'We are taking the intersection of the options across the models. 
        For Each tecOpt As ModelTechnologyOption In selMdls(0).LocalTechnologyOptions
            Dim toAdd As ModelTechnologyOptionProxy = Nothing

            For Each proxy As ModelTechnologyOptionProxy In sharedOpts
                If SpecificPropertyEquals(proxy.Entities(0), tecOpt, properties, Nothing) Then
                    toAdd = proxy
                    Exit For
                End If
            Next

            If toAdd Is Nothing Then
                toAdd = New ModelTechnologyOptionProxy(OPTION_TAG)
                sharedOpts.Add(toAdd)

                'add listeners
                Me.AddOptionProxyListeners(toAdd)
            End If

            toAdd.Entities.Add(tecOpt)
        Next

        'prescrub list of options
        Dim tmpTot As Integer = ttlCnt - selMdls(0).LocalTechnologyOptions.Count

        'initialize the progress bar
        Me.ResetGeneralProgressBar(sharedOpts.Count * tmpTot, 0, 0, True, 1500, "Rebuilding Option Rows")

        'upvdate the list of options for the other models 
        For mdlIndex As Integer = 1 To selMdls.Count - 1
            Dim i As Integer = 0
            ' maxInd records the count before this model prunes, so the loss can be computed after
            ' the loop.
            Dim maxInd As Integer = sharedOpts.Count

            ' A While loop with a hand-kept index, since RemoveAt shifts the later items down. i
            ' moves on only when the proxy is kept.
            While i < sharedOpts.Count
                Dim proxy As ModelTechnologyOptionProxy = sharedOpts(i)

                'add the options in the list upon finidng a condition
                Dim found As Boolean = False
                For Each tecOpt As ModelTechnologyOption In selMdls(mdlIndex).LocalTechnologyOptions
                    If SpecificPropertyEquals(proxy.Entities(0), tecOpt, properties, Nothing) Then
                        proxy.Entities.Add(tecOpt)
                        found = True
                    End If
                Next

                'update progress bar
                Me.sspbProgress.Value += selMdls(mdlIndex).LocalTechnologyOptions.Count
                Application.DoEvents()

                If found Then
                    'mark success and increment
                    i += 1
                Else
                    'Unbind the listeners and then remove the data frm the list
                    RemoveOptionProxyListeners(proxy)
                    sharedOpts.RemoveAt(i)
                End If
            End While

            'prescrub list of options
            tmpTot -= selMdls(mdlIndex).LocalTechnologyOptions.Count
            ' Dropped proxies will not be checked against the remaining models, so their steps
            ' come off the maximum. In the 2, 2, 1 example, model B uses 4 steps and drops Y,
            ' tmpTot becomes 1 and the maximum falls 6 − 1 = 5, which model C's single step then
            ' reaches.
            Me.sspbProgress.Maximum -= tmpTot * (maxInd - sharedOpts.Count)
        Next

        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        Me.SetEnabled(True)

        'bind to the grid and clear the checks for all values
        Me.gridOptions.DataSource = sharedOpts

        Dim checkCol As Integer = Me.gridOptions.Cols("StringID").Index
        With Me.gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Me.gridOptions.SetCellCheck(i, checkCol, CheckEnum.Unchecked)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds the suboption union over every ModelSuboptions entry of every entity in each checked
    ''' option proxy. It groups the same way as the option union, but passes CUSTOM_SUBOPT_COMPS for
    ''' the comparison.
    ''' </summary>
    Private Sub LoadUnionSuboptionProxies()
        'remove all listeners here
        RemoveAllSuboptionProxyListeners()

        Me.gridSuboptions.DataSource = frmEditSOSModelTechnologyOptions.EMPTY_SUBOPT_PROXY_SRC

        Dim properties As HashSet(Of String) = Me(SUBOPTION_TAG)

        'if we have nothing to do, just exit
        If Me.gridOptions.Rows.Count = Me.gridOptions.Rows.Fixed OrElse properties.Count = 0 Then
            Return
        End If

        Dim selOpts As IReadOnlyList(Of ModelTechnologyOptionProxy) = Me.GetCheckedOptions()
        If selOpts.Count = 0 Then
            Return
        End If
        Me.SetEnabled(False)

        'recreate the suboption list using the selected list of options
        Dim unionSubOpts As New Common.Databinding.ObservableBindingList(Of ModelTechnologySuboptionProxy)()
        With Me.gridOptions.Rows

            'set the desc of the progress bar
            Dim totItems As Integer = 0
            For Each proxy As ModelTechnologyOptionProxy In selOpts
                For Each opt As ModelTechnologyOption In proxy.Entities
                    totItems += opt.Suboptions.Count
                Next
            Next

            'initialize the progress bar
            Me.ResetGeneralProgressBar(totItems, 0, 0, True, 1500, "Rebuilding Suboption Rows")

            'start looking for entities
            For Each proxy As ModelTechnologyOptionProxy In selOpts
                For Each opt As ModelTechnologyOption In proxy.Entities
                    For Each subOpt As ModelTechnologySuboption In opt.ModelSuboptions
                        Dim toAdd As ModelTechnologySuboptionProxy = Nothing

                        For Each proxy2 As ModelTechnologySuboptionProxy In unionSubOpts
                            ' CUSTOM_SUBOPT_COMPS supplies comparers keyed by property name, so
                            ' the two probability dictionaries compare entry by entry through
                            ' ItemDictionaryEquality.
                            If SpecificPropertyEquals(proxy2.Entities(0), subOpt, properties, CUSTOM_SUBOPT_COMPS) Then
                                toAdd = proxy2
                                Exit For
                            End If
                        Next

                        If toAdd Is Nothing Then
                            toAdd = New ModelTechnologySuboptionProxy(SUBOPTION_TAG)
                            unionSubOpts.Add(toAdd)

                            'add listeners
                            Me.AddSuboptionProxyListeners(toAdd)
                        End If

                        toAdd.Entities.Add(subOpt)

                        'Update the progress bar by one and process any UI interactions
                        Me.sspbProgress.Value += 1
                        Application.DoEvents()
                    Next
                Next
            Next
        End With

        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        Me.SetEnabled(True)

        ' Unlike the option loaders, this one sets no checks after binding.
        Me.gridSuboptions.DataSource = unionSubOpts
    End Sub

    ''' <summary>
    ''' Builds the suboption intersection. Proxies are seeded from the first entity of the first
    ''' checked option proxy, then pruned against every other entity of every checked proxy. If P1
    ''' holds o1 {s, t} and o2 {s'}, and P2 holds o3 {s'', u}, with the s entries matching, only the
    ''' s row remains, with 3 entities.
    ''' </summary>
    Private Sub LoadSuboptionProxies()
        'remove all listeners here
        RemoveAllSuboptionProxyListeners()

        Me.gridSuboptions.DataSource = frmEditSOSModelTechnologyOptions.EMPTY_SUBOPT_PROXY_SRC

        Dim properties As HashSet(Of String) = Me(SUBOPTION_TAG)

        ' With no property keys, the grid stays bound to the empty suboption list.
        If properties.Count = 0 Then
            Return
        End If

        Dim selOpts As IReadOnlyList(Of ModelTechnologyOptionProxy) = Me.GetCheckedOptions()
        If selOpts.Count = 0 Then
            Return
        End If
        Me.SetEnabled(False)

        'recreate the suboption list using the selected list of options
        Dim sharedSubOpts As New Common.Databinding.ObservableBindingList(Of ModelTechnologySuboptionProxy)()

        'We are taking the intersection of the suboptions across the options. 
        For Each subOpt As ModelTechnologySuboption In selOpts(0).Entities(0).ModelSuboptions
            Dim toAdd As ModelTechnologySuboptionProxy = Nothing

            For Each proxy As ModelTechnologySuboptionProxy In sharedSubOpts
                If SpecificPropertyEquals(proxy.Entities(0), subOpt, properties, CUSTOM_SUBOPT_COMPS) Then
                    toAdd = proxy
                    Exit For
                End If
            Next

            If toAdd Is Nothing Then
                toAdd = New ModelTechnologySuboptionProxy(SUBOPTION_TAG)
                sharedSubOpts.Add(toAdd)

                'add listeners
                Me.AddSuboptionProxyListeners(toAdd)
            End If

            toAdd.Entities.Add(subOpt)
        Next

        'set the desc of the progress bar
        Dim totItems As Integer = 0
        For Each proxy As ModelTechnologyOptionProxy In selOpts
            For Each opt As ModelTechnologyOption In proxy.Entities
                totItems += opt.Suboptions.Count
            Next
        Next

        'prescrub list of options
        Dim tmpTot As Integer = totItems - selOpts(0).Entities(0).Suboptions.Count

        'initialize the progress bar
        Me.ResetGeneralProgressBar(sharedSubOpts.Count * tmpTot, 0, 0, True, 1500, "Rebuilding Suboption Rows:")

        'Now update the list of suboptions across all other options 
        For i As Integer = 0 To selOpts.Count - 1
            For opInd As Integer = 0 To selOpts(i).Entities.Count - 1
                'skip initial
                If Not (i = 0 And opInd = 0) Then

                    'prescrub list of suboptions and temp indices
                    Dim j As Integer = 0
                    ' Count before pruning, so the steps of dropped proxies can be taken off after
                    ' this entity.
                    Dim maxInd As Integer = sharedSubOpts.Count

                    ' Same shift-aware loop as the option intersection. j moves on only when the
                    ' proxy is kept.
                    While j < sharedSubOpts.Count
                        Dim subOptProxy As ModelTechnologySuboptionProxy = sharedSubOpts(j)
                        Dim found As Boolean = False

                        'add the suboptions in the options till we find a condition that is not met
                        For Each subOpt As ModelTechnologySuboption In selOpts(i).Entities(opInd).ModelSuboptions
                            If SpecificPropertyEquals(subOptProxy.Entities(0), subOpt, properties, CUSTOM_SUBOPT_COMPS) Then
                                subOptProxy.Entities.Add(subOpt)
                                found = True
                            End If
                        Next

                        'update progress bar
                        Me.sspbProgress.Value += selOpts(i).Entities(opInd).Suboptions.Count
                        Application.DoEvents()

                        If found Then
                            'mark success and increment
                            j += 1
                        Else
                            'Unbind the listeners (which includes the sorter) and then remove the data frm the list
                            RemoveSuboptionProxyListeners(subOptProxy)
                            sharedSubOpts.RemoveAt(j)
                        End If
                    End While

                    'prescrub list of suboptions
                    tmpTot -= selOpts(i).Entities(opInd).Suboptions.Count
                    ' Takes the remaining steps of each proxy dropped for this entity off the
                    ' maximum.
                    Me.sspbProgress.Maximum -= tmpTot * (maxInd - sharedSubOpts.Count)
                End If
            Next
        Next

        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        Me.SetEnabled(True)

        'bind to the grid
        Me.gridSuboptions.DataSource = sharedSubOpts
    End Sub

    ''' <summary>
    ''' Adding options needs at least one checked model, so any model check change re-evaluates that
    ''' button.
    ''' </summary>
    Private Sub gridModels_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridModels.CellChecked
        ManageAddOptionsButton()
    End Sub

    ''' <summary>
    ''' Reacts only to data rows in the check column. A change there alters the source of the
    ''' suboption grid, so both buttons are re-evaluated and the suboption rows are flagged for
    ''' rebuild.
    ''' </summary>
    Private Sub gridOptions_CellChecked(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridOptions.CellChecked
        Dim checkCol As Integer = Me.gridOptions.Cols("StringID").Index
        If e.Row >= Me.gridOptions.Rows.Fixed AndAlso e.Col = checkCol Then
            Me.ManageDeleteOptionsButton()
            Me.ManageAddSuboptionsButton()

            'reload suboptions
            Me.NeedsProxyReload(SUBOPTION_TAG) = True
        End If
    End Sub

    ''' <summary>
    ''' The suboption delete button follows row selection, not checks.
    ''' </summary>
    Private Sub gridSuboptions_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridSuboptions.SelChange
        ManageDeleteSuboptionsButton()
    End Sub

    ''' <summary>
    ''' Adds or removes the two probability property names in the suboption key set by editing the
    ''' HashSet returned by Me(SUBOPTION_TAG). With them present, suboptions group only when their
    ''' probability dictionaries also match, compared through CUSTOM_SUBOPT_COMPS.
    ''' </summary>
    Private Sub ckbProbabilities_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbProbabilities.CheckedChanged
        Dim propKeys As HashSet(Of String) = Me(SUBOPTION_TAG)

        If Me.ckbProbabilities.Checked Then
            If Not propKeys.Contains("CustomUsabilityProbabilities") Then
                propKeys.Add("CustomUsabilityProbabilities")
            End If
            If Not propKeys.Contains("CustomImplementabilityProbabilities") Then
                propKeys.Add("CustomImplementabilityProbabilities")
            End If
        Else
            propKeys.Remove("CustomUsabilityProbabilities")
            propKeys.Remove("CustomImplementabilityProbabilities")
        End If

        'reload suboptions
        Me.NeedsProxyReload(SUBOPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Switching radio buttons raises CheckedChanged on both the one turning off and the one
    ''' turning on. Each only sets the flag, so the second call changes nothing.
    ''' </summary>
    Private Sub rbOpts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbOptUnion.CheckedChanged, rbOptIntersection.CheckedChanged
        Me.NeedsProxyReload(OPTION_TAG) = True
    End Sub

    Private Sub rbSubOpts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles rbSuboptUnion.CheckedChanged, rbSuboptIntersection.CheckedChanged
        Me.NeedsProxyReload(SUBOPTION_TAG) = True
    End Sub

    ''' <summary>
    ''' Each Manage function sets its button and also returns the new state. OnLoad ignores the
    ''' return value.
    ''' </summary>
    Private Function ManageAddOptionsButton() As Boolean
        'we can add options if a model is checked
        Me.btnAddTecOpt.Enabled = Me.GetCheckedModels("Selection").Count > 0

        Return Me.btnAddTecOpt.Enabled
    End Function

    ''' <summary>
    ''' Deleting options depends on selected rows in the option grid.
    ''' </summary>
    Private Function ManageDeleteOptionsButton() As Boolean
        'we can delete options if an option is selected
        Me.btnDelTecOpts.Enabled = SelectedRowCount(Me.gridOptions, False) > 0

        Return Me.btnDelTecOpts.Enabled
    End Function

    ''' <summary>
    ''' Adding suboptions depends on checked option rows, the same set btnAddSubOpt_Click acts on.
    ''' </summary>
    Private Function ManageAddSuboptionsButton() As Boolean
        'we can add suboptions if an option is checked
        Me.btnAddSubOpt.Enabled = Me.GetCheckedOptions().Count > 0

        Return Me.btnAddSubOpt.Enabled
    End Function

    Private Function ManageDeleteSuboptionsButton() As Boolean
        'we can delete suboptions if a suboption is selected
        Me.btnDelSubOpts.Enabled = SelectedRowCount(Me.gridSuboptions, False) > 0

        Return Me.btnDelSubOpts.Enabled
    End Function

    ''' <summary>
    ''' Reads gridSuboptions directly, whatever the sender. A row outside the data clears the marks.
    ''' Otherwise a checked option proxy is marked when any of its entities contains one of the
    ''' hovered proxy's suboptions. If the hovered row's suboptions sit in o1 and o3, and the
    ''' checked proxies are P1 {o1, o2}, P2 {o3} and P3 {o4}, then P1 and P2 get the Contained style
    ''' and P3 gets Normal.
    ''' </summary>
    Protected Sub proxyGrid_MouseMove_SelectOptions(Of EntityT As {Entity, IModelEntity})(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Me.gridSuboptions
        Dim rIndex As Integer = grid.MouseRow
        Dim cIndex As Integer = grid.MouseCol

        'get the entity at the mouse row
        Dim proxy As ModelTechnologySuboptionProxy = GetProxy(grid, rIndex)
        If proxy Is Nothing Then
            'clear selections
            proxyGrid_MouseLeave_DeselectOptions(sender, e)
            Return
        End If

        'indicate which options are selected
        'Create the set of other rows to mark
        Dim otherProxies As New UIDHashSet(Of ModelTechnologyOptionProxy)(Me.gridOptions.Rows.Count)

        'get the checked ones
        Dim ckedOpts As IReadOnlyList(Of ModelTechnologyOptionProxy) = Me.GetCheckedOptions()

        'loop over them and map their entities to those in the proxies
        Dim found As Boolean = False
        For Each subOpt As ModelTechnologySuboption In proxy.Entities
            For Each ctrl As ModelTechnologyOptionProxy In ckedOpts

                'only add ones if not already added
                If Not otherProxies.Contains(ctrl) Then
                    For Each opt As ModelTechnologyOption In ctrl.Entities
                        If opt.Suboptions.Contains(subOpt) Then
                            otherProxies.Add(ctrl)
                            found = True
                            Exit For
                        End If
                    Next

                    ' When a proxy claims this suboption, found is reset and the scan moves on to
                    ' the next suboption entity.
                    If found Then
                        found = False
                        Exit For
                    End If
                End If
            Next
        Next

        'update the display colors
        Dim boolCol As Integer = Me.gridOptions.Cols("StringID").Index
        Dim containedStyle As CellStyle = Me.gridOptions.Styles("Contained")
        Dim normalStyle As CellStyle = Me.gridOptions.Styles("Normal")

        ' Every data row is restyled in the StringID column, so rows marked by an earlier hover go
        ' back to Normal.
        With Me.gridOptions.Rows
            'look through all non-fixed rows
            For i As Integer = .Fixed To .Count - 1
                If otherProxies.Contains(GetBoundRowItem(Of ModelTechnologyOptionProxy)(Me.gridOptions, i)) Then
                    Me.gridOptions.SetCellStyle(i, boolCol, containedStyle)
                Else
                    Me.gridOptions.SetCellStyle(i, boolCol, normalStyle)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the StringID cell of every option data row back to the Normal style.
    ''' </summary>
    Private Sub proxyGrid_MouseLeave_DeselectOptions(ByVal sender As Object, ByVal e As System.EventArgs)
        'clear any selected models
        Dim boolCol As Integer = Me.gridOptions.Cols("StringID").Index
        Dim normalStyle As CellStyle = Me.gridOptions.Styles("Normal")

        With Me.gridOptions.Rows
            'look through all non-fixed rows
            For i As Integer = .Fixed To .Count - 1
                Me.gridOptions.SetCellStyle(i, boolCol, normalStyle)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns Nothing for fixed rows and for indexes outside the grid, such as a MouseRow of -1
    ''' when the pointer is not over a row.
    ''' </summary>
    Private Function GetProxy(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal row As Integer) As ModelTechnologySuboptionProxy
        If row < fromGrid.Rows.Fixed OrElse row >= fromGrid.Rows.Count Then
            'out of range
            Return Nothing
        End If

        Return GetBoundRowItem(Of ModelTechnologySuboptionProxy)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Sorting reorders the rows, so the selection and checks are saved here, and the undo record
    ''' is created with a text naming the column caption and order. AfterSort completes and pushes
    ''' that record. Nothing happens unless the DataSource is an ISortable of option proxies.
    ''' </summary>
    Private Sub gridOptions_BeforeSort(ByVal sender As Object, _
    ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridOptions.BeforeSort
        Dim sortable As ISortable(Of ModelTechnologyOptionProxy) = TryCast(Me.gridOptions.DataSource, ISortable(Of ModelTechnologyOptionProxy))
        If sortable IsNot Nothing Then
            'get row selection before sort
            Me._selOpts = Me.GetSelectedOptions()

            'get row checks before sort
            Me._ckOpts = Me.GetCheckedOptions()

            'get ready to sort
            Me._sortUndoOpt = New UndoableOptionSort(Me, sortable, Me._ckOpts, Me._selOpts, "Sort options list by """ & Me.gridOptions.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridOptions_AfterSort(ByVal sender As Object, _
    ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridOptions.AfterSort
        Dim sortable As ISortable(Of ModelTechnologyOptionProxy) = TryCast(Me.gridOptions.DataSource, ISortable(Of ModelTechnologyOptionProxy))
        If sortable IsNot Nothing Then
            ' The record learns the new comparer only after the sort, then goes on the undo stack.
            Me._sortUndoOpt.NewComparer = sortable.Comparer
            Me.UndoStack.Push(Me._sortUndoOpt)

            'update state
            Me.ApplyOptionChecks(Me._ckOpts)

            'reset state
            Me._ckOpts = Nothing
            Me.ApplyOptionSelection(Me._selOpts)

            'reset state
            Me._selOpts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Suboption sorts save only the selection, since the suboption grid has no checks to restore.
    ''' </summary>
    Private Sub gridSuboptions_BeforeSort(ByVal sender As Object, _
    ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSuboptions.BeforeSort
        Dim sortable As ISortable(Of ModelTechnologySuboptionProxy) = TryCast(Me.gridSuboptions.DataSource, ISortable(Of ModelTechnologySuboptionProxy))
        If sortable IsNot Nothing Then

            'get selection before sort
            Me._selSubOpts = Me.GetSelectedSubopts()

            Me._sortUndoSubopt = New UndoableSuboptionSort(Me, sortable, Me._selSubOpts, "Sort suboptions list by """ & Me.gridSuboptions.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridSuboptions_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSuboptions.AfterSort
        Dim sortable As ISortable(Of ModelTechnologySuboptionProxy) = TryCast(Me.gridSuboptions.DataSource, ISortable(Of ModelTechnologySuboptionProxy))
        If sortable IsNot Nothing Then
            ' Same completion as the option sort: set the comparer, push the record, restore the
            ' selection, clear the saved state.
            Me._sortUndoSubopt.NewComparer = sortable.Comparer
            Me.UndoStack.Push(Me._sortUndoSubopt)

            'reset selection
            Me.ApplySuboptSelection(Me._selSubOpts)

            'reset state
            Me._selSubOpts = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each option data row is checked exactly when its proxy is in ckOpts under
    ''' UniquelyIdentifiedComparer, and every other row is unchecked. Nothing means leave the checks
    ''' as they are.
    ''' </summary>
    Private Sub ApplyOptionChecks(ByVal ckOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy))
        If ckOpts Is Nothing Then
            Return
        End If

        'get the checkcolumn
        Dim checkCol As Integer = Me.gridOptions.Cols("StringID").Index
        Dim comp As UniquelyIdentifiedComparer(Of ModelTechnologyOptionProxy) = UniquelyIdentifiedComparer(Of ModelTechnologyOptionProxy).INSTANCE

        'update check state
        With Me.gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim proxy As ModelTechnologyOptionProxy = GetBoundRowItem(Of ModelTechnologyOptionProxy)(Me.gridOptions, i)
                Me.gridOptions.SetCellCheck(i, checkCol, If(ckOpts.Contains(proxy, comp), CheckEnum.Checked, CheckEnum.Unchecked))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Selects each option data row whose proxy is in the set and deselects every other row.
    ''' Nothing leaves the selection as it is.
    ''' </summary>
    Private Sub ApplyOptionSelection(ByVal selOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy))
        If selOpts Is Nothing Then
            Return
        End If

        'update selection
        Dim comp As UniquelyIdentifiedComparer(Of ModelTechnologyOptionProxy) = UniquelyIdentifiedComparer(Of ModelTechnologyOptionProxy).INSTANCE
        With Me.gridOptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim proxy As ModelTechnologyOptionProxy = GetBoundRowItem(Of ModelTechnologyOptionProxy)(Me.gridOptions, i)
                .Item(i).Selected = selOpts.Contains(proxy, comp)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Same as ApplyOptionSelection, for the suboption grid.
    ''' </summary>
    Private Sub ApplySuboptSelection(ByVal selSubopts As IReadOnlyCollection(Of ModelTechnologySuboptionProxy))
        If selSubopts Is Nothing Then
            Return
        End If

        'update selection
        Dim comp As UniquelyIdentifiedComparer(Of ModelTechnologySuboptionProxy) = UniquelyIdentifiedComparer(Of ModelTechnologySuboptionProxy).INSTANCE
        With Me.gridSuboptions.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim proxy As ModelTechnologySuboptionProxy = GetBoundRowItem(Of ModelTechnologySuboptionProxy)(Me.gridSuboptions, i)
                .Item(i).Selected = selSubopts.Contains(proxy, comp)
            Next
        End With
    End Sub

#Region " Private Classes "

    ''' <summary>
    ''' Compares two values as IReadOnlyDictionary(Of KeyT, ValT) through ItemDictionaryEquality.
    ''' CType throws an InvalidCastException if either value is another type. GetHashCode is the
    ''' object's own hash.
    ''' </summary>
    Private Class DictionaryEqualityComparer(Of KeyT, ValT)
        Implements IEqualityComparer

        Public Function Equals(ByVal x As Object, ByVal y As Object) As Boolean Implements System.Collections.IEqualityComparer.Equals
            Return ItemDictionaryEquality(Of KeyT, ValT, ValT)(CType(x, IReadOnlyDictionary(Of KeyT, ValT)), _
                                                               CType(y, IReadOnlyDictionary(Of KeyT, ValT)), _
                                                               Nothing)
        End Function

        Public Function GetHashCode(ByVal obj As Object) As Integer Implements System.Collections.IEqualityComparer.GetHashCode
            Return obj.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' An undoable sort of the option list. After the base Undo or Redo succeeds, it reapplies the
    ''' checks and selection saved before the sort to its owner form.
    ''' </summary>
    Private Class UndoableOptionSort
        Inherits UndoableSort(Of ModelTechnologyOptionProxy)

        Public Sub New(ByVal owner As frmEditSOSModelTechnologyOptions, _
            ByVal src As ISortable(Of ModelTechnologyOptionProxy), _
            ByVal ckOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy), _
            ByVal selOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy), _
            Optional ByVal desc As String = "")
            MyBase.New(src, desc)
            Me._ckOpts = ckOpts
            Me._selOpts = selOpts
            Me._owner = owner
        End Sub

#Region " State "

        ''' <summary>
        ''' WithEvents lets owner_FormClosed clear the reference. After the form closes, undo and
        ''' redo still re-sort the list but touch no grid.
        ''' </summary>
        Private WithEvents _owner As frmEditSOSModelTechnologyOptions
        Private _ckOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy)
        Private _selOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy)

#End Region

        ''' <summary>
        ''' Checks, then selection, applied only when the base reports success, matching the order
        ''' in gridOptions_AfterSort.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            Dim toRet As Boolean = MyBase.Undo()

            If toRet Then
                'adjust checks too
                Me.ApplyChecks()
            End If

            If toRet Then
                'adjust selection too
                Me.ApplySelection()
            End If

            Return toRet
        End Function

        ''' <summary>
        ''' Redo restores the same saved sets as Undo.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            Dim toRet As Boolean = MyBase.Redo()

            If toRet Then
                'adjust checks too
                Me.ApplyChecks()
            End If

            If toRet Then
                'adjust selection too
                Me.ApplySelection()
            End If

            Return toRet
        End Function

        ''' <summary>
        ''' Both Apply methods do nothing once the owner has been cleared on close.
        ''' </summary>
        Private Sub ApplyChecks()
            If Me._owner Is Nothing Then
                Return
            End If

            'update the checks
            Me._owner.ApplyOptionChecks(Me._ckOpts)
        End Sub

        Private Sub ApplySelection()
            If Me._owner Is Nothing Then
                Return
            End If

            'update the selection
            Me._owner.ApplyOptionSelection(Me._selOpts)
        End Sub

        ''' <summary>
        ''' Clears the owner so later undo steps skip the grid updates.
        ''' </summary>
        Private Sub owner_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _owner.FormClosed
            Me._owner = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' The suboption version of UndoableOptionSort. It carries a selection but no checks.
    ''' </summary>
    Private Class UndoableSuboptionSort
        Inherits UndoableSort(Of ModelTechnologySuboptionProxy)

        Public Sub New(ByVal owner As frmEditSOSModelTechnologyOptions, _
            ByVal src As ISortable(Of ModelTechnologySuboptionProxy), _
            ByVal selOpts As IReadOnlyCollection(Of ModelTechnologySuboptionProxy), _
            Optional ByVal desc As String = "")
            MyBase.New(src, desc)
            Me._selSubopts = selOpts
            Me._owner = owner
        End Sub


#Region " State "

        ''' <summary>
        ''' Cleared on the owner's FormClosed, as in UndoableOptionSort.
        ''' </summary>
        Private WithEvents _owner As frmEditSOSModelTechnologyOptions
        Private _selSubopts As IReadOnlyCollection(Of ModelTechnologySuboptionProxy)

#End Region

        ''' <summary>
        ''' Selection is restored only when the base Undo succeeds.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            Dim toRet As Boolean = MyBase.Undo()

            If toRet Then
                'adjust selection too
                Me.ApplySelection()
            End If

            Return toRet
        End Function

        Public Overrides Function Redo() As Boolean
            Dim toRet As Boolean = MyBase.Redo()

            If toRet Then
                'adjust selection too
                Me.ApplySelection()
            End If

            Return toRet
        End Function

        Private Sub ApplySelection()
            If Me._owner Is Nothing Then
                Return
            End If

            'update the selection
            Me._owner.ApplySuboptSelection(Me._selSubopts)
        End Sub

        ''' <summary>
        ''' Clears the owner so later undo or redo skips ApplySuboptSelection.
        ''' </summary>
        Private Sub owner_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _owner.FormClosed
            Me._owner = Nothing
        End Sub
    End Class

#End Region

#Region " State "

    ''' <summary>
    ''' Shared empty lists, bound while a rebuild runs and left bound when a loader returns early.
    ''' All instances of the form share them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_OPT_PROXY_SRC As New System.ComponentModel.BindingList(Of ModelTechnologyOptionProxy)()
    Private Shared ReadOnly EMPTY_SUBOPT_PROXY_SRC As New System.ComponentModel.BindingList(Of ModelTechnologySuboptionProxy)()
    ''' <summary>
    ''' Per-property comparers keyed by property name, with an initial capacity of 16. The shared
    ''' constructor fills in the two probability dictionaries, the same keys that ckbProbabilities
    ''' toggles.
    ''' </summary>
    Private Shared ReadOnly CUSTOM_SUBOPT_COMPS As New Dictionary(Of String, IEqualityComparer)(16)

    ''' <summary>
    ''' The tags are strings, but ReloadProxies compares them by reference, so callers must pass
    ''' these shared objects.
    ''' </summary>
    Private Shared ReadOnly OPTION_TAG As Object = "Options"
    Private Shared ReadOnly SUBOPTION_TAG As Object = "Suboptions"
    Private Shared ReadOnly TAGS As Object() = New Object() {OPTION_TAG, SUBOPTION_TAG}

    ''' <summary>
    ''' Counts used by the add buttons, always within 1 to 500 once changed through txt_Validating.
    ''' </summary>
    Private _numOpt2Add As Integer = 1
    Private _numSubOpt2Add As Integer = 1

    ''' <summary>
    ''' Sort snapshots. They are set in BeforeSort and set back to Nothing in AfterSort.
    ''' </summary>
    Private _ckOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy) = Nothing
    Private _selOpts As IReadOnlyCollection(Of ModelTechnologyOptionProxy) = Nothing
    Private _selSubOpts As IReadOnlyCollection(Of ModelTechnologySuboptionProxy) = Nothing

    ''' <summary>
    ''' Undo records begun in BeforeSort, completed and pushed in AfterSort.
    ''' </summary>
    Private _sortUndoOpt As UndoableSort(Of ModelTechnologyOptionProxy)
    Private _sortUndoSubopt As UndoableSort(Of ModelTechnologySuboptionProxy)

#End Region

    ''' <summary>
    ''' Registers the two Date-to-Double dictionary comparers before any instance can build
    ''' suboption proxies.
    ''' </summary>
    Shared Sub New()
        'initialize the arrays
        CUSTOM_SUBOPT_COMPS.Add("CustomUsabilityProbabilities", New DictionaryEqualityComparer(Of Date, Double))
        CUSTOM_SUBOPT_COMPS.Add("CustomImplementabilityProbabilities", New DictionaryEqualityComparer(Of Date, Double))
    End Sub

    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes the system of systems, parent and utilities to the base before the controls are
    ''' created.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub
End Class
