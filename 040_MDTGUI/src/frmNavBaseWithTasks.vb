' Adds a "Tasks" panel and log-grid context menus to a navigation form. Tasks are gathered by
' running each wizard-grid entry's task tester into one shared log that the task grid displays.
' The log is rebuilt on the next application idle whenever NeedsTaskCheck is set, for example
' after undo-stack changes or task removal. The error-log menu is rebuilt on every opening from
' the selected entries, and its items add hide rules to the static Driver.LogEntryRegistry.
' Registry and My.Settings handlers are attached in OnLoad and detached in OnFormClosed.
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls

Public Class frmNavBaseWithTasks
    Inherits Common.Application.GUI.frmNavSubforms

    ''' <summary>
    ''' Dirty flag read and cleared by OnApplicationIdle; while True, the next idle pass rebuilds
    ''' the task log.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property NeedsTaskCheck As Boolean

    ''' <summary>
    ''' Single log instance bound to legTasks in OnLoad; ManageTaskLog clears and refills it in
    ''' place, so the grid stays bound to the same object.
    ''' </summary>
    Private WithEvents myTaskLog As New Common.Logging.Log

    ''' <summary>
    ''' Reads and writes the dock's AutoHiding state, not its Visible property.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property BottomDockVisible As Boolean
        Get
            Return cdtBottom.AutoHiding
        End Get
        Set(ByVal value As Boolean)
            cdtBottom.AutoHiding = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            ' Set here so the first idle pass after loading builds the task list.
            NeedsTaskCheck = True

            Dim Lblsize As New SizeF
            ' Measures one space in the tasks label font, in pixels, to size the icon and the text
            ' padding.
            Using gfx As Graphics = Graphics.FromHwnd(Handle)
                gfx.PageUnit = GraphicsUnit.Pixel
                Lblsize = gfx.MeasureString(" ", labTasks.Font)
            End Using

            With labTasks
                Dim imgHeight As Integer = CInt(Lblsize.Height)
                Dim imgWidth As Integer = CInt(Lblsize.Width)

                Dim targetDimension As Integer = imgHeight + 2
                ' Number of leading spaces that push the caption past the image. Example: a space
                ' measuring 5 wide and 15 high gives targetDimension 17, and 17/5 = 3.4 rounds to
                ' 3, plus 3 gives 6 spaces.
                Dim scaleFactor As Integer = CInt(targetDimension / imgWidth) + 3

                .Image = UtilFuncs.ResizeImage(My.Resources.TaskHS, targetDimension, targetDimension)
                .Text = .Text.Insert(0, New String(" "c, scaleFactor))
            End With

            ' Typing the column as Bitmap lets the grid draw the stored icons as images.
            legTasks.Cols("IconImage").DataType = GetType(Bitmap)
            legTasks.Cols("Category").Visible = False
            legTasks.Log = myTaskLog

            'Add a reference to form's static Registry
            AddHandler Driver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
            AddHandler Driver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged

            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(legTasks, True, True)

            itemViewErrors.CheckOnClick = True
            itemViewErrors.Checked = True
            ' The two View items are inserted at fixed positions 3 and 4, so the tasks item lands
            ' directly after the errors item.
            tsMenuView.DropDownItems.Insert(3, itemViewErrors)

            itemViewTasks.CheckOnClick = True
            itemViewTasks.Checked = True
            tsMenuView.DropDownItems.Insert(4, itemViewTasks)

            cdtpTasks.Image = Common.Logging.LogEntry.IconImage(Common.Logging.LogCategories.Information, 16, 16)

            tsbEditCopy.Visible = False
            tsbEditCut.Visible = False
            tsbEditPaste.Visible = False
            tssEditItems.Visible = False

            tsbHelp.Enabled = False

            ' Each setting is applied once here and then kept in sync through
            ' settings_PropertyChanged, attached below.
            RealTimeErrorCheck = My.Settings.RealTimeErrorCheck

            AddHandler msMain.ItemAdded, AddressOf msMain_ItemAdded

            legMain.ShowTagColumn = My.Settings.ShowErrorTags

            legMain.AutoSizeColumns = False

            CloseFormsOnChange = My.Settings.CloseForms

            AddHandler My.Settings.PropertyChanged, AddressOf settings_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Both event sources are static, so they would keep a reference to this closed form and keep
    ''' calling it if the handlers stayed attached.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        RemoveHandler Driver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        RemoveHandler Driver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged

        RemoveHandler My.Settings.PropertyChanged, AddressOf settings_PropertyChanged
    End Sub

    Protected Overrides Sub OnUndoStackChanged(ByVal e As EventArgs)
        MyBase.OnUndoStackChanged(e)

        ' Uses the default NeedsChecks property below with tasks = True, so an undo-stack change
        ' also schedules a task rebuild.
        Me(True, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Hides the base indexer to add a tasks flag. Because tasks defaults to False, callers that
    ''' omit it leave NeedsTaskCheck unchanged.
    ''' </summary>
    Default Protected Shadows WriteOnly Property NeedsChecks(ByVal undo As Boolean, Optional ByVal [error] As Boolean = True, Optional ByVal save As Boolean = True, Optional ByVal tasks As Boolean = False) As Boolean
        Set(value As Boolean)
            MyBase.NeedsChecks(undo, [error], save) = value
            If tasks Then
                NeedsTaskCheck = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Running the rebuild here, rather than on every change, lets many flag sets between idle
    ''' passes cost only one rebuild.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        If NeedsTaskCheck Then
            ManageTaskLog()
            NeedsTaskCheck = False
        End If
    End Sub

    ''' <summary>
    ''' BeginUpdate with EndUpdate in Finally keeps the grid from redrawing during the
    ''' clear-and-refill, and still resumes drawing if a tester throws.
    ''' </summary>
    Protected Overridable Sub ManageTaskLog()
        legTasks.BeginUpdate()
        Try
            myTaskLog.Clear()
            TaskTestAll(myTaskLog)
            Dim myTitle As String = "Tasks (" & myTaskLog.Count & ")"
            ' The caption is assigned only when the count changed, which avoids needless repaints
            ' on each idle rebuild.
            If myTitle <> cdtpTasks.Text Then cdtpTasks.Text = myTitle
        Finally
            legTasks.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Visits every entry of every wizard grid, skipping Nothing entries. Only entries whose tester
    ''' implements IEntryTaskTester contribute, and their results are merged into taskLog, which is
    ''' also returned.
    ''' </summary>
    Protected Overridable Function TaskTestAll(
                      Optional ByVal taskLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        Common.Logging.UtilFuncs.ValidateLog(taskLog)

        For Each grid As Common.Wizard.GUI.WizardGrid In WizardGrids
            For Each ent As Common.Wizard.GUI.WizardTreeEntry In grid.Entries
                If ent Is Nothing Then Continue For
                Dim tester As IEntryTaskTester = TryCast(grid.Tester(ent), IEntryTaskTester)
                If tester IsNot Nothing Then
                    taskLog.Merge(tester.TestEntry(ent))
                End If
            Next
        Next

        Return taskLog
    End Function

#Region " Task Log "

    ''' <summary>
    ''' Follows a chain: the entry's user-data tag, then its NavFormPathData, then its wizard entry,
    ''' then the grid holding that entry. A Nothing at any step yields no grid, and the method exits
    ''' without navigating.
    ''' </summary>
    Protected Overridable Sub OnTaskEntryDoubleClicked(ByVal entry As Common.Logging.LogEntry)
        'Find associated form
        Dim pathDat As Common.Application.GUI.NavFormPathData = FindNavigationPathData(entry)
        Dim wizEnt As Common.Wizard.GUI.WizardTreeEntry = FindWizardGridEntry(pathDat)
        Dim wizGrid As Common.Wizard.GUI.WizardGrid = FindWizardGrid(wizEnt)
        If wizGrid Is Nothing Then Exit Sub

        'Select result entry
        wizGrid.CurrentEntry = wizEnt
        ' Navigation happens only when the open form for the selected entry is an frmSubForm;
        ' otherwise the selection change is the only effect.
        Dim subForm As Common.Application.GUI.frmSubForm = TryCast(GetOpenFormOf(wizGrid, wizEnt), Common.Application.GUI.frmSubForm)
        If subForm Is Nothing Then Exit Sub
        subForm.NavigateTo(pathDat.PathData)
        ' After navigating, switches the navigation bar to the input page when
        ' ShowInputOnUserNavigate is set.
        If ShowInputOnUserNavigate Then nbMain.SelectedButton = nbpInput.Button
    End Sub

#End Region

    Protected Overridable Sub OnShowTagsChanged()
        Me.legMain.ShowTagColumn = My.Settings.ShowErrorTags
    End Sub

    ''' <summary>
    ''' Names not listed here are ignored.
    ''' </summary>
    Protected Overridable Sub OnSettingsChanged(propName As String)
        Select Case propName
            Case "RealTimeErrorCheck" : RealTimeErrorCheck = My.Settings.RealTimeErrorCheck
            Case "ShowErrorTags" : OnShowTagsChanged()
            Case "CloseForms" : CloseFormsOnChange = My.Settings.CloseForms
        End Select
    End Sub

    Protected Function FindNavigationPathData(ByVal entry As Common.Logging.LogEntry) As Common.Application.GUI.NavFormPathData
        ' Yields Nothing when UserData or its Tag is not of the expected type, so callers must
        ' handle Nothing.
        Dim userData As Common.Logging.LogEntryUserData = TryCast(entry.UserData, Common.Logging.LogEntryUserData)
        Return TryCast(userData?.Tag, Common.Application.GUI.NavFormPathData)
    End Function

    ''' <summary> Given a path data, finds the (located) associated node data.  </summary>
    ''' <remarks> May return NULL.  </remarks>
    Protected Function FindWizardGridEntry(ByVal pathDat As Common.Application.GUI.NavFormPathData) As Common.Wizard.GUI.WizardTreeEntry
        Return pathDat?.WizardEntry
    End Function

    ''' <summary> Given an result entry, finds it's associated  node data.  </summary>
    ''' <remarks> May return NULL.  </remarks>
    Protected Function FindWizardGridEntry(ByVal entry As Common.Logging.LogEntry) As Common.Wizard.GUI.WizardTreeEntry
        Return FindWizardGridEntry(FindNavigationPathData(entry))
    End Function

    Protected Function FindWizardGrid(ByVal entry As Common.Logging.LogEntry) As Common.Wizard.GUI.WizardGrid
        Return FindWizardGrid(FindWizardGridEntry(entry))
    End Function

    ''' <summary>
    ''' Linear search over WizardGrids; the first grid whose Entries contains the entry is returned.
    ''' </summary>
    Protected Function FindWizardGrid(ByVal wizEnt As Common.Wizard.GUI.WizardTreeEntry) As Common.Wizard.GUI.WizardGrid
        If wizEnt Is Nothing Then Return Nothing

        For Each grid As Common.Wizard.GUI.WizardGrid In WizardGrids
            If grid.Entries.Contains(wizEnt) Then Return grid
        Next

        Return Nothing
    End Function

#Region " Toolstrip "

    Private Sub msMain_ItemAdded(
                    ByVal sender As Object,
                    ByVal e As System.Windows.Forms.ToolStripItemEventArgs)

        ' Items with empty text added to the main menu are hidden.
        If e.Item.Text = String.Empty Then
            e.Item.Visible = False
        End If
    End Sub

    Protected Friend WithEvents itemViewErrors As New ToolStripMenuItem("Errors, Warnings, && Messages")
    Protected Friend WithEvents itemViewTasks As New ToolStripMenuItem("Tasks")

    Private Sub itemViewErrors_CheckStateChanged(sender As Object, e As EventArgs) Handles itemViewErrors.CheckStateChanged
        If itemViewErrors.Checked Then
            ' The errors tab is inserted at index 0 so it stays ahead of the tasks tab, which is
            ' appended at the end. The dock is hidden once neither tab remains.
            If Not cdtBottom.TabPages.Contains(cdtpErrors) Then
                cdtBottom.TabPages.Insert(0, cdtpErrors)
            End If
        Else
            cdtBottom.TabPages.Remove(cdtpErrors)
        End If

        cdtBottom.Visible = cdtBottom.TabPages.Count > 0
    End Sub

    Private Sub itemViewTasks_CheckStateChanged(sender As Object, e As EventArgs) Handles itemViewTasks.CheckStateChanged
        If itemViewTasks.Checked Then
            If Not cdtBottom.TabPages.Contains(cdtpTasks) Then
                cdtBottom.TabPages.Add(cdtpTasks)
            End If
        Else
            cdtBottom.TabPages.Remove(cdtpTasks)
        End If

        cdtBottom.Visible = cdtBottom.TabPages.Count > 0
    End Sub

#End Region

#Region " Results "

    Private Sub cmsLogGrid_Opening(
                    ByVal sender As Object,
                    ByVal args As System.ComponentModel.CancelEventArgs) Handles cmsLogGrid.Opening

        ' The menu is rebuilt on every opening. Click handlers on the previous dynamic type items
        ' are detached first, so cleared items do not stay subscribed.
        For Each item As ToolStripItem In cmsLogGrid.Items
            RemoveHandler item.Click, AddressOf typeItem_Click
        Next

        cmsLogGrid.Items.Clear()

        cmsItemShowTags.Text = Common.Util.UtilFuncs.IIf(Of String)(legMain.ShowTagColumn, "Hide Tags", "Show Tags")

        Dim ents As Common.Collections.IReadOnlyCollection(Of Common.Logging.LogEntry) =
            legMain.GetSelectedEntries()

        ' Only selected entries that the registry reports as ignorable at Warning level feed the
        ' hide options below.
        Dim ignorable As Common.Collections.IReadOnlyList(Of Common.Logging.LogEntry) =
            Driver.LogEntryRegistry.GetIgnorableEntries(ents, Common.Logging.LogCategories.Warning)

        ' Pluralization follows the number of selected entries, not the number of ignorable ones.
        Dim myHideMessagesText As String = Common.Util.UtilFuncs.PluralizeIf("Hide Message", ents.Count, False, True)
        cmsItemHideMsg.Text = myHideMessagesText & " For All"
        cmsItemHideMsg.Enabled = ignorable.Count > 0
        cmsLogGrid.Items.Add(cmsItemHideMsg)

        cmsItemHideMsgEntity.Enabled = True
        cmsItemHideMsgEntity.Visible = True
        cmsItemHideMsgEntity.Tag = Nothing
        ' The per-entity option appears only when the registry finds one entity shared by the
        ' ignorable entries. Its Tag carries that entity to the click handler.
        Dim commonEnt As Object = Driver.LogEntryRegistry.GetCommonEntity(ignorable)

        If commonEnt IsNot Nothing Then
            Dim entTxt As String = commonEnt.ToString()
            Dim asEnt As Common.Entities.Entity = TryCast(commonEnt, Common.Entities.Entity)
            If asEnt IsNot Nothing Then
                ' Entities are labelled with their full owner chain; other objects use ToString.
                entTxt = GetOwnerQualifiedName(asEnt)
            End If

            cmsItemHideMsgEntity.Text = myHideMessagesText & " For " & entTxt & " Only"

            cmsItemHideMsgEntity.Tag = commonEnt
            cmsLogGrid.Items.Add(cmsItemHideMsgEntity)
        Else
            cmsItemHideMsgEntity.Enabled = False
            cmsItemHideMsgEntity.Visible = False
        End If

        Dim types As Common.Collections.IReadOnlyList(Of Type) = Driver.LogEntryRegistry.GetCommonTypes(ignorable)
        ' One menu item per common type, with the Type stored in Tag and read back by
        ' typeItem_Click.
        For Each typ As Type In types
            Dim typeItem As New ToolStripMenuItem(myHideMessagesText & " For All " &
                                Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.Pluralize(Common.Util.UtilFuncs.GetTypeName(typ, "Name"), False, True))) With {.Tag = typ}
            AddHandler typeItem.Click, AddressOf typeItem_Click
            cmsLogGrid.Items.Add(typeItem)
        Next

        cmsLogGrid.Items.Add(tssMsgTags)
        cmsLogGrid.Items.Add(cmsItemShowTags)

        cmsLogGrid.Items.Add("-")

        cmsLogGrid.Items.Add(cmsItemShowEntryDetails)
        ' Details can be shown only for exactly one selected entry that has a tag, because the tag
        ' is the prototype key.
        cmsItemShowEntryDetails.Enabled =
                    ents.Count = 1 AndAlso ents.FirstOrDefault?.Tag IsNot Nothing

    End Sub

    Private Sub cmsItemShowTags_Click(
                    ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemShowTags.Click
        legMain.ShowTagColumn = Not legMain.ShowTagColumn
    End Sub

    Private Sub cmsItemHideMsg_Click(
                    ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemHideMsg.Click

        Dim ents As Common.Collections.IReadOnlyCollection(Of Common.Logging.LogEntry) =
            legMain.GetSelectedEntries()

        ' Adds a hide rule by tag for each selected entry whose category lies between 0 and
        ' Warning inclusive; entries with no tag or a higher category are skipped.
        For Each ent As Common.Logging.LogEntry In ents
            If ent.Tag IsNot Nothing Then
                If ent.Category < 0 OrElse ent.Category > Common.Logging.LogCategories.Warning Then Continue For
                Driver.LogEntryRegistry.AddTabooTag(ent.Tag.ToString)
            End If
        Next
    End Sub

    Private Sub cmsItemHideMsgEntity_Click(
                    ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemHideMsgEntity.Click

        Dim tsi As ToolStripItem = TryCast(sender, ToolStripItem)
        If tsi Is Nothing Then Exit Sub

        Dim ent As Object = tsi.Tag
        If ent Is Nothing Then Exit Sub

        ' Ignorable entries are taken from the current selection at click time; the entity comes
        ' from the Tag set when the menu opened.
        Dim ignorable As Common.Collections.IReadOnlyList(Of Common.Logging.LogEntry) = GetIgnorableEntries()
        For Each tmp As Common.Logging.LogEntry In ignorable
            Dim msg As Object = tmp.Tag
            If msg Is Nothing Then Continue For
            Driver.LogEntryRegistry.AddTabooReference(ent, msg.ToString)
        Next
    End Sub

    Private Sub cmsItemShowEntryDetails_Click(
                    ByVal sender As Object,
                    ByVal e As EventArgs) Handles cmsItemShowEntryDetails.Click

        With Driver.LogEntryRegistry
            Dim ent As Common.Logging.LogEntry = legMain.GetSelectedEntries.FirstOrDefault
            If ent Is Nothing Then Exit Sub

            Dim entTag As Object = ent.Tag
            If entTag Is Nothing Then Exit Sub

            ' The tag's string form is the lookup key for both the prototype and its issuer type.
            Dim key As String = entTag.ToString
            Dim proto As Common.Logging.LogEntryPrototype = .Prototype(key)
            Dim viewer As New Common.Logging.GUI.ucLogEntryPrototypeViewer(proto, .FindIssuerType(key), True)

            ' The Using block disposes the dialog after it closes.
            Using dlg As New Common.GUI.Util.BasicDialog(Of Common.Logging.GUI.ucLogEntryPrototypeViewer)("Log Entry Prototype", viewer, True, True)
                dlg.ShowDialog()
            End Using
        End With
    End Sub

    Private Sub registry_TabooChanged(
                    ByVal who As Common.Logging.LogEntryRegistry(Of Integer, String),
                    ByVal args As Common.Logging.TabooEventArgs(Of String)
                )

        ' Only the error list is marked for a recheck; the task log is not flagged here.
        Me.NeedsErrorCheck = True
    End Sub

    Private Function GetIgnorableEntries() As Common.Collections.IReadOnlyList(Of Common.Logging.LogEntry)

        Dim ents As Common.Collections.IReadOnlyCollection(Of Common.Logging.LogEntry) =
            legMain.GetSelectedEntries

        Return Driver.LogEntryRegistry.GetIgnorableEntries(ents, Common.Logging.LogCategories.Warning)
    End Function

    ''' <summary>
    ''' Adds a hide rule for the menu's Type with each ignorable selected entry that has a tag.
    ''' </summary>
    Private Sub typeItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim tsi As ToolStripItem = TryCast(sender, ToolStripItem)
        If tsi Is Nothing Then Exit Sub

        Dim typ As Type = TryCast(tsi.Tag, Type)
        If typ Is Nothing Then Exit Sub

        Dim ignorable As Common.Collections.IReadOnlyList(Of Common.Logging.LogEntry) = GetIgnorableEntries()
        For Each tmp As Common.Logging.LogEntry In ignorable
            Dim msg As Object = tmp.Tag
            If msg Is Nothing Then Continue For
            Driver.LogEntryRegistry.AddTabooType(typ, msg.ToString)
        Next
    End Sub

#End Region

#Region " Tasks "

    Private Sub legTasks_MouseDoubleClick(
                    ByVal sender As Object,
                    ByVal e As System.Windows.Forms.MouseEventArgs) Handles legTasks.MouseDoubleClick

        ' Double-clicking empty grid space, where EntryAt yields Nothing, does nothing.
        Dim ent As Common.Logging.LogEntry = legTasks.EntryAt(e.Location)
        If ent IsNot Nothing Then
            OnTaskEntryDoubleClicked(ent)
        End If
    End Sub

    Private Sub legTasks_KeyUp(
                    ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles legTasks.KeyUp
        If e.KeyCode = Keys.Delete Then
            RemoveSelectedTasks()
        End If
    End Sub

    Private Sub legTasks_MouseMove(
                    ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles legTasks.MouseMove
        Dim ent As Common.Logging.LogEntry = legTasks.EntryAt(e.Location)
        Dim toolStr As String = Nothing
        If ent IsNot Nothing Then
            ' The tooltip names the owning entity by type and ID, and is cleared when the row's
            ' tag is not an entity.
            Dim owner As Common.Entities.Entity = TryCast(ent.Tag, Common.Entities.Entity)
            If owner IsNot Nothing Then
                toolStr = Common.Util.UtilFuncs.EachWordUpper(owner.TypeName) & " """ & owner.StringID & """"
            End If
        End If
        ' The tooltip is set only when its text changes, so moving within one row does not reset
        ' it on every mouse move.
        If toolTip.GetToolTip(legTasks) <> toolStr Then toolTip.SetToolTip(legTasks, toolStr)
    End Sub

    Private Sub RemoveSelectedTasks()
        Dim ents As Common.Collections.IReadOnlyCollection(Of Common.Logging.LogEntry) =
            C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of Common.Logging.LogEntry)(legTasks, False)
        If ents.Count = 0 Then Exit Sub

        Dim up As Common.Undoing.UndoPack = Nothing
        ' Several removals are grouped into one sequential undo pack named after the count. A
        ' single removal gets a name with the task message and, when known, its owner.
        If ents.Count > 1 Then
            up = New Common.Undoing.UndoPack(
                "Remove " & Common.Util.UtilFuncs.MakePluralPhrase("selected task", ents.Count, False, True),
                Common.Undoing.ICompoundUndoable.BehaviorType.Sequential
            )
        Else
            Dim ent As Common.Logging.LogEntry = ents.First
            Dim owner As Common.Entities.Entity = TryCast(ent.Tag, Common.Entities.Entity)
            Dim fromStr As String = If(owner Is Nothing, "",
                        " from " & owner.GetTypeAndIDString)
            up = New Common.Undoing.UndoPack(
                "Remove task """ & ent.Message & """" & fromStr
            )
        End If

        ' Removal goes through each owning entity, recorded into the undo pack. An entry leaves
        ' the shown log only when its owner reports it removed; tasks with no entity tag are left
        ' in place.
        For Each ent As Common.Logging.LogEntry In ents
            Dim owner As Common.Entities.Entity = TryCast(ent.Tag, Common.Entities.Entity)
            Dim removed As Boolean = False
            If owner IsNot Nothing Then
                removed = owner.RemoveToDo(ent, up, True)
            End If
            If removed Then
                myTaskLog.RemoveEntry(ent)
            End If
        Next
        ' A full rebuild on the next idle brings the log back in line with the owners' remaining
        ' tasks.
        NeedsTaskCheck = ents.Count > 0
    End Sub

    Private Sub cmsItemRemoveTask_Click(ByVal sender As Object, ByVal args As EventArgs) Handles cmsItemRemoveTask.Click
        RemoveSelectedTasks()
    End Sub

    Private Sub cmsTasks_Opening(
                    ByVal sender As Object,
                    ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsTasks.Opening

        Dim rowCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(legTasks, False)
        cmsItemRemoveTask.Text = Common.Util.UtilFuncs.PluralizeIf("Remove Task", rowCount, False, True)
        ' The menu does not open when no task rows are selected.
        e.Cancel = rowCount = 0
    End Sub

#End Region

    ''' <summary>
    ''' Builds "Type "ID"" text and follows a parameterless Owner property through reflection,
    ''' recursing while the value is an Entity. For an entity whose owner has no Owner, the result
    ''' is the entity's text, then " of ", then the owner's text.
    ''' </summary>
    Private Function GetOwnerQualifiedName(ByVal ent As Common.Entities.Entity) As String
        If ent Is Nothing Then Return String.Empty

        Dim thisString As String = Common.Entities.UtilFuncs.TypeNameUpper(ent, "{0} ""{1}""")

        Dim ownProp As System.Reflection.PropertyInfo =
                    ent.GetType.GetProperty("Owner", Type.EmptyTypes)

        If ownProp Is Nothing Then Return thisString

        Dim ownVal As Object = ownProp.GetValue(ent)
        If ownVal Is Nothing Then Return thisString

        Dim ownEnt As Common.Entities.Entity = TryCast(ownVal, Common.Entities.Entity)
        If ownEnt Is Nothing Then Return thisString

        Return thisString & " of " & GetOwnerQualifiedName(ownEnt)
    End Function

    ''' <summary>
    ''' Forwards each My.Settings change to OnSettingsChanged by property name.
    ''' </summary>
    Private Sub settings_PropertyChanged(
                    ByVal who As Object,
                    ByVal args As System.ComponentModel.PropertyChangedEventArgs)

        OnSettingsChanged(args.PropertyName)
    End Sub

    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base form is given the undo stack from the supplied utilities.
    ''' </summary>
    Public Sub New(ByVal utils As SubformUtilities)
        MyBase.New(utils.UndoStack)
        InitializeComponent()
    End Sub
End Class
