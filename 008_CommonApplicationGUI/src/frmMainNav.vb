' Adds navigation-bar, wizard-grid and error-panel behaviour on top of the inherited main form.
' Wizard grids are kept in a dictionary; the primary input grid is added on load or on first use
' of its double-click property, and others join through RegisterWizardGrid. Validation runs the
' base check, then every registered grid, and the merged log drives the error panel's label and
' tab icon. Grid and log-grid events pass through private handlers to overridable On... methods,
' and the listening properties add or remove those handlers at run time.
Imports System.ComponentModel
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Common.Events

Public Class frmMainNav
    Inherits frmMain

#Region "Shared"

    ''' <summary>
    ''' Large check image at the navigation bar's image scaling size, built in OnLoad only outside
    ''' design mode; it may be the resource bitmap itself when the sizes already match.
    ''' </summary>
    Private _lgCheckImg As Bitmap
    ''' <summary>
    ''' Small check image at 16x16, built with the large one in OnLoad at run time.
    ''' </summary>
    Private _smCheckImg As Bitmap

#End Region

#Region "Shared Fields"

    ''' <summary>
    ''' One message manager for every instance of this form; OnDoubleClickedInputWizardErrorIcon
    ''' sets its header text just before each Show, so the header always belongs to the latest call.
    ''' </summary>
    Protected Shared ReadOnly MMWizLogMsg As New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(600, 400), _
                                                Nothing, "", "", -1, True, False, "Errors, Warnings, and Messages")

#End Region

#Region "Input Checking"

    ''' <summary>
    ''' Runs the base form's checks first, then appends every registered wizard grid's results to
    ''' the same log, so the error panel shows both sets together.
    ''' </summary>
    Public Overrides Function CheckAllInput(Optional ByVal errLog As Log = Nothing) As Log

        ' Perform the specified checking.
        errLog = MyBase.CheckAllInput(errLog)
        TestAllWizardGridEntries(errLog)

        ' Send the errors to the view.
        Me.ManageErrorPanel(errLog:=errLog)

        ' Done.
        Return errLog
    End Function

    ''' <summary>
    ''' Each grid's test log is merged into errLog in turn, so the returned log holds every grid's
    ''' messages together with whatever errLog held on entry.
    ''' </summary>
    Public Overridable Function TestAllWizardGridEntries(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Test everything in the wizard grids.
        For Each wizGrid As WizardGrid In _wizGrids.Keys
            ' Get the error log.
            ' Note: Either the current log is returned or a new log is constructed, merged into errLog, and then newly returned.
            errLog.Merge(New Log() {Me.TestWizardGridEntries(wizGrid)})
        Next wizGrid

        ' Done.
        Return errLog
    End Function

    ''' <summary>
    ''' Overridable hook for how one grid is tested; the default returns the grid's own
    ''' TestAllEntries result unchanged.
    ''' </summary>
    Public Overridable Function TestWizardGridEntries(ByVal wizGrid As WizardGrid) As Log
        Return wizGrid.TestAllEntries
    End Function

#End Region

#Region "Public Properties"

    <Bindable(True), CategoryAttribute("Behavior")> _
    Public Property ListensForLogEntryDoubleClick() As Boolean
        Get
            ' Bit 0 of the form's flag array; it starts True to match the Handles clause already
            ' wired to legMain.
            Return _bools(Bools.ListensForLogEntryDoubleClick)
        End Get
        Set(ByVal value As Boolean)
            ' Skipping an unchanged value keeps handlers balanced: a second AddHandler would make
            ' the handler run twice per double-click.
            If value = Me.ListensForLogEntryDoubleClick Then Return
            _bools(Bools.ListensForLogEntryDoubleClick) = value
            ' Without the log grid only the flag is stored, and no handler is added or removed.
            If legMain Is Nothing Then Return
            If value Then
                AddHandler legMain.MouseDoubleClick, AddressOf legMain_MouseDoubleClick
            Else
                RemoveHandler legMain.MouseDoubleClick, AddressOf legMain_MouseDoubleClick
            End If
        End Set
    End Property

    <Bindable(True), CategoryAttribute("Behavior")> _
    Public Property ListensForLogEntrySelectionChanges() As Boolean
        Get
            ' Bit 1 of the form's flag array; it starts True to match the Handles clause on
            ' legMain.SelChange.
            Return _bools(Bools.ListensForLogEntrySelectionChange)
        End Get
        Set(ByVal value As Boolean)
            ' Same guard as the double-click property, so SelChange is never subscribed twice.
            If value = Me.ListensForLogEntrySelectionChanges Then Return
            _bools(Bools.ListensForLogEntrySelectionChange) = value
            If legMain Is Nothing Then Return
            If value Then
                AddHandler legMain.SelChange, AddressOf legMain_SelChange
            Else
                RemoveHandler legMain.SelChange, AddressOf legMain_SelChange
            End If
        End Set
    End Property

    <Bindable(True), CategoryAttribute("Behavior")> _
    Public Property ListensForInputEntryDoubleClick() As Boolean
        Get
            ' Shortcut for the primary input grid, passed to the indexed property below.
            Return Me.ListensForInputEntryDoubleClick(Me.wgInput)
        End Get
        Set(ByVal value As Boolean)
            Me.ListensForInputEntryDoubleClick(Me.wgInput) = value
        End Set
    End Property

    <Bindable(False)> Public Property ListensForInputEntryDoubleClick(ByVal ofGrid As WizardGrid) As Boolean
        Get
            ' The primary grid gets a record on demand, so this property can be read before OnLoad
            ' adds it; any other grid must be registered first or an error is raised.
            Dim gridInfo As WizGridInfo = Nothing
            If Not _wizGrids.TryGetValue(ofGrid, gridInfo) Then
                If ofGrid Is Me.wgInput Then
                    gridInfo = New WizGridInfo()
                    _wizGrids.Add(ofGrid, gridInfo)
                Else
                    Throw New Exceptions.ApplicationError("Attempt to change properties of unregistered wizard grid """ & ofGrid.Name & """.")
                End If
            End If
            ' A new record starts True, which for wgInput matches the handlers its Handles clauses
            ' already attach.
            Return gridInfo.ListensForInputEntryDoubleClick
        End Get
        Set(ByVal value As Boolean)
            ' The getter call also ensures a record exists for wgInput, so the dictionary lookup
            ' on the next line finds it.
            If value = Me.ListensForInputEntryDoubleClick(ofGrid) Then Return
            _wizGrids(ofGrid).ListensForInputEntryDoubleClick = value
            If ofGrid Is Nothing Then Return
            If value Then
                ' Both the entry and the error-icon double-click events follow this one flag; they
                ' are added and removed together.
                AddHandler ofGrid.EntryDoubleClicked, AddressOf Me.wizGrid_EntryDoubleClicked
                AddHandler ofGrid.ErrorIconDoubleClicked, AddressOf Me.wizGrid_ErrorIconDoubleClicked
            Else
                RemoveHandler ofGrid.EntryDoubleClicked, AddressOf Me.wizGrid_EntryDoubleClicked
                RemoveHandler ofGrid.ErrorIconDoubleClicked, AddressOf Me.wizGrid_ErrorIconDoubleClicked
            End If
        End Set
    End Property

    <Bindable(True), CategoryAttribute("Behavior")> _
    Public Property MaxEntriesShown() As Integer
        Get
            ' Passes straight through to the log grid, which holds the actual limit.
            Return Me.legMain.MaxEntries
        End Get
        Set(ByVal value As Integer)
            If value = Me.MaxEntriesShown Then Return
            legMain.MaxEntries = value
        End Set
    End Property

#End Region

#Region "Public and Protected Methods"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        ' Add the wizard grid to the list of operational grids if it isn't there already.
        ' Note: This means that the MainNav form automatically registers the primary wizard grid.
        MyBase.OnLoad(e)
        ' The primary grid is added only if the double-click property has not already added it.
        If Not _wizGrids.ContainsKey(Me.wgInput) Then _wizGrids.Add(Me.wgInput, New WizGridInfo())
        ' Moves the navigation bar to the front of its parent's z-order, which also decides its
        ' place when the parent lays out docked controls.
        Me.nbMain.Parent.Controls.SetChildIndex(Me.nbMain, 0)

        ' Do run-time-only items.
        If Not Me.DesignMode Then
            ' Construct and resize all of the needed images.
            Dim sze As Size = Me.nbMain.ImageScalingSize

            ' Construct the check images.
            Me._lgCheckImg = ResizeImage(My.Resources.OK, sze)
            ' 16x16 is used for every small image here, while large images follow the navigation
            ' bar's ImageScalingSize.
            Me._smCheckImg = ResizeImage(My.Resources.OK, 16, 16)

            ' Set up the items in the view menu.
            Me.itemViewNavBar.CheckOnClick = True
            ' The menu item starts checked because the navigation bar starts visible;
            ' nbMain_VisibleChanged keeps the two matched afterwards.
            Me.itemViewNavBar.Checked = True
            ' The item is added at run time, so the designer never shows it in the View menu.
            Me.tsMenuView.DropDownItems.Add(Me.itemViewNavBar)

            ' Set images for the NavBar buttons.
            With Me.nbpInput.Button
                ' Each navigation button gets a large image at the bar's scaling size and a 16x16
                ' small image, both drawn from the same resource.
                .Image = ResizeImage(My.Resources.EditInformationHS, sze)
                .SmallImage = ResizeImage(My.Resources.EditInformationHS, 16, 16)
            End With
            With Me.nbpProgMon.Button
                ' This resource is an icon, so it is turned into a bitmap before resizing.
                .Image = ResizeImage(My.Resources.servicerunning.ToBitmap, sze)
                .SmallImage = ResizeImage(My.Resources.servicerunning.ToBitmap, 16, 16)
            End With
            With Me.nbpResults.Button
                ' Results button, sized the same way as the other two.
                .Image = ResizeImage(My.Resources.performance, sze)
                .SmallImage = ResizeImage(My.Resources.performance, 16, 16)
            End With

            ' Set the tooltips accordingly.
            Me.toolTip.SetToolTip(Me.tsbPrevInput, "Move to Previous Entry")
            ' These tooltips are set only at run time, together with the images above.
            Me.toolTip.SetToolTip(Me.tsbNextInput, "Move to Next Entry")
            Me.toolTip.SetToolTip(Me.tsbExpandInput, "Expand all Tree Nodes")
            Me.toolTip.SetToolTip(Me.tsbCollapseInput, "Collapse all Tree Nodes")

            ' Manage the next and previous button status.
            Me.ManageNextAndPreviousButtons()
        End If

        ' Change the row styles.
        Dim cstl As CellStyle = wgInput.GetRowStyle(0)
        ' Row style 0 gets a 10-point bold font in the active-caption colour, and row style 1 a
        ' 10-point regular font; the font family is kept in both.
        cstl.ForeColor = System.Drawing.SystemColors.ActiveCaption
        cstl.Font = New System.Drawing.Font(cstl.Font.FontFamily, 10, System.Drawing.FontStyle.Bold)
        cstl = wgInput.GetRowStyle(1)
        cstl.Font = New System.Drawing.Font(cstl.Font.FontFamily, 10, System.Drawing.FontStyle.Regular)

        ' Set the view.
        Me.nbMain_SelectedPanelChanged(Me.nbMain, EventArgs.Empty)
    End Sub

    Protected ReadOnly Property WizardGrids() As Collections.IReadOnlyCollection(Of WizardGrid)
        Get
            ' Only a read-only view of the keys is exposed, so derived forms can enumerate grids
            ' but must use Register/Unregister to change the set.
            Return _wizGrids.ReadOnlyKeys
        End Get
    End Property

    Protected Overridable Sub RegisterWizardGrid(ByVal wizGrid As WizardGrid)
        ' A grid may be registered only once; registering twice raises an error instead of
        ' attaching its handlers a second time.
        If _wizGrids.ContainsKey(wizGrid) Then Throw New Exceptions.ApplicationError("Attempt to re-register existing wizard input grid """ & wizGrid.Name & """.")

        ' Add it to the list.
        _wizGrids.Add(wizGrid, New WizGridInfo())
        ' No handlers are wired to this grid yet, so its stored state starts off.
        _wizGrids(wizGrid).ListensForInputEntryDoubleClick = False

        ' Set to listen for double-clicks by default.
        Me.ListensForInputEntryDoubleClick(wizGrid) = True

        ' Add event handlers for all things that might affect the next and previous buttons.
        AddHandler wizGrid.AddedEntry, AddressOf Me.wizGrid_ChangedEntries
        ' Adds and removals both go to the same handler, which only refreshes the navigation
        ' buttons.
        AddHandler wizGrid.RemovedEntry, AddressOf Me.wizGrid_ChangedEntries
        AddHandler wizGrid.ChangedEntry, AddressOf Me.wizGrid_ChangedEntry
        AddHandler wizGrid.MouseEnterErrorIcon, AddressOf Me.wizGrid_MouseEnterErrorIcon
        AddHandler wizGrid.MouseLeaveErrorIcon, AddressOf Me.wizGrid_MouseLeaveErrorIcon

    End Sub

    ''' <summary>
    ''' Turns off double-click listening before removing the record, because the property setter
    ''' reads the grid's record from the dictionary.
    ''' </summary>
    Protected Overridable Sub UnregisterWizardGrid(ByVal wizGrid As WizardGrid)
        If Not _wizGrids.ContainsKey(wizGrid) Then Throw New Exceptions.ApplicationError("Attempt to un-register unknown wizard input grid """ & wizGrid.Name & """.")

        ' Turn off listening for a double-click.
        Me.ListensForInputEntryDoubleClick(wizGrid) = False

        ' Remove the changed event handler.
        RemoveHandler wizGrid.AddedEntry, AddressOf Me.wizGrid_ChangedEntries
        RemoveHandler wizGrid.RemovedEntry, AddressOf Me.wizGrid_ChangedEntries
        RemoveHandler wizGrid.ChangedEntry, AddressOf Me.wizGrid_ChangedEntry
        RemoveHandler wizGrid.MouseEnterErrorIcon, AddressOf Me.wizGrid_MouseEnterErrorIcon
        RemoveHandler wizGrid.MouseLeaveErrorIcon, AddressOf Me.wizGrid_MouseLeaveErrorIcon

        ' Remove it from the list.
        _wizGrids.Remove(wizGrid)
    End Sub

    Protected Overrides Sub OnRealTimeErrorCheckChanged()

        ' Set all of the wizard grids accordingly.
        MyBase.OnRealTimeErrorCheckChanged()
        ' Every registered grid, the primary one included, follows the form's real-time checking
        ' switch.
        For Each wizGrid As WizardGrid In _wizGrids.Keys
            ' Grid testing is on exactly when real-time error checking is on.
            wizGrid.EnableTesting = Me.RealTimeErrorCheck
        Next wizGrid
    End Sub

    Protected Overrides Sub ClearErrorIndicators()

        ' Empty the error log.
        MyBase.ClearErrorIndicators()
        ' An explicit empty log is passed so ManageErrorPanel does not fall back to LastErrorLog
        ' and show the old errors again.
        Me.ManageErrorPanel(New Log())

        ' Clear out any error indicators.
        For Each wizGrid As WizardGrid In _wizGrids.Keys
            ' Each grid clears its own marks after the panel is reset.
            wizGrid.ClearErrorIndicators()
        Next wizGrid
    End Sub

    Protected Overridable Sub OnViewNavigationBar(ByVal e As EventArgs)
        ' The dock container follows the menu check, so clicking the item shows or hides the
        ' navigation panel.
        Me.ccdMain.Visible = Me.itemViewNavBar.Checked
    End Sub

    Protected Overridable Sub OnChangedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As ModifiedValueEventArgs(Of WizardTreeEntry))
        ' Default reaction to an edited entry is only to refresh the previous/next buttons;
        ' overrides should call this to keep that.
        Me.ManageNextAndPreviousButtons()
    End Sub

    ''' <summary>
    ''' Empty hook for derived forms; it runs only while the grid's double-click listening is on.
    ''' </summary>
    Protected Overridable Sub OnDoubleClickedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As SingleValueEventArgs(Of WizardTreeEntry))
    End Sub

    Protected Overridable Sub OnDoubleClickedInputWizardErrorIcon(ByVal wizGrid As WizardGrid, ByVal e As SingleValueEventArgs(Of WizardTreeEntry))
        ' Nothing is prepared when the message manager reports it will not show.
        If Not MMWizLogMsg.WillShow Then Return

        ' Find the associated log.
        Dim wEntry As WizardTreeEntry = e.Value
        Dim assocLog As Log = wizGrid.LastTestLog(wEntry)
        ' No dialog opens for an entry that has no test log or whose log is empty.
        If assocLog Is Nothing OrElse assocLog.IsEmpty Then Return
        MMWizLogMsg.HeaderText = "All messages associated with """ & wizGrid.GetFullPath(wEntry) & """"

        ' Display the message.
        MMWizLogMsg.Show(assocLog)
    End Sub

    ''' <summary>
    ''' The tooltip is attached to the whole grid, so it is replaced on each enter and cleared on
    ''' leave.
    ''' </summary>
    Protected Overridable Sub OnMouseEnterInputWizardErrorIcon(ByVal wizGrid As WizardGrid, ByVal e As SingleValueEventArgs(Of WizardTreeEntry))

        ' Set the toolTip.
        ' Note: HTML Tags are not supported until .Net 2.0.
        Dim assocLog As Log = wizGrid.LastTestLog(e.Value)
        If assocLog Is Nothing Then
            ' With no test log for the entry, the grid's tooltip is cleared so no earlier entry's
            ' messages stay shown.
            toolTip.SetToolTip(wizGrid, Nothing)
        Else
            toolTip.SetToolTip(wizGrid, Common.Logging.UtilFuncs.HTMLTabularLogData(assocLog, Me.ShowLogEntryTags, True, 12))
        End If
    End Sub

    Protected Overridable Sub OnMouseLeaveInputWizardErrorIcon(ByVal wizGrid As WizardGrid, ByVal e As SingleValueEventArgs(Of WizardTreeEntry))

        ' Clear any tool tips.
        ' Note: HTML Tags are not supported until .Net 2.0.
        toolTip.SetToolTip(wizGrid, Nothing)
    End Sub

    ''' <summary>
    ''' Empty hook; it runs only for a double-click that lands on an actual log entry while
    ''' ListensForLogEntryDoubleClick is on.
    ''' </summary>
    Protected Overridable Sub OnLogEntryDoubleClicked(ByVal entry As LogEntry)

    End Sub

    ''' <summary>
    ''' Empty hook; it receives only rows that have a bound log entry.
    ''' </summary>
    Protected Overridable Sub OnLogEntrySelectionChanged(ByVal selectedEntries As Collections.IReadOnlyList(Of LogEntry))

    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Previous needs a current entry that has an entry before it; next is enabled whenever
    ''' PeekAhead returns an entry from the current one.
    ''' </summary>
    Protected Overridable Sub ManageNextAndPreviousButtons()

        ' Determine the first and last to show.
        If Me.wgInput.Entries.Count = 0 Then
            Me.tsbPrevInput.Enabled = False
            Me.tsbNextInput.Enabled = False
        End If

        ' Determine whether or not to have them enabled.
        Dim wEntry As WizardTreeEntry = Me.wgInput.CurrentEntry
        ' The null test comes first, so PeekBack is never given a missing current entry.
        Me.tsbPrevInput.Enabled = (wEntry IsNot Nothing AndAlso (wgInput.PeekBack(wEntry) IsNot Nothing))
        Me.tsbNextInput.Enabled = (wgInput.PeekAhead(wEntry) IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Log choice: the given log, else LastErrorLog, else a new empty log, so the rest of the
    ''' method never sees Nothing.
    ''' </summary>
    Protected Overridable Sub ManageErrorPanel(Optional ByVal errLog As Log = Nothing)

        ' Default the log.
        If errLog Is Nothing Then errLog = Me.LastErrorLog
        If errLog Is Nothing Then errLog = New Log()

        ' Create the message.
        Me.legMain.Log = errLog
        ' Critical and Error entries count together as errors, and "Other" is everything that is neither.
        ' Example: 2 critical, 1 error, 3 warnings out of 10 gives "3 Errors, 3 Warnings, 4 Others".
        ' Only a count of exactly 1 drops the "s", so 0 is plural.
        Dim errCount As Integer = errLog.Count(LogCategories.Critical) + errLog.Count(LogCategories.Error)
        Dim warnCount As Integer = errLog.Count(LogCategories.Warning)
        Dim totCount As Integer = errLog.Count
        Dim othCount As Integer = totCount - errCount - warnCount
        Dim text As String = errCount & " Error" & If(errCount = 1, "", "s") & ", " & warnCount & " Warning" & If(warnCount = 1, "", "s") & ", " & othCount & " Other" & If(othCount = 1, "", "s")

        ' Get text.
        Dim nvm As New SizeF
        ' A single space is measured in the label's font, and its size sets the icon size and the
        ' padding in front of the text.
        Using gfx As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(Me.Handle)
            gfx.PageUnit = GraphicsUnit.Pixel
            nvm = gfx.MeasureString(" ", Me.labErrRep.Font)
        End Using
        Dim hght As Integer = nvm.Height
        Dim wdth As Integer = nvm.Width
        Dim imgHght As Integer = hght + 2
        ' Number of leading spaces needed to clear the icon, plus 3. Example: a space 4 px wide
        ' and 13 px high gives imgHght 15 and 15 / 4 = 3.75, which rounds to 4, so 7 spaces.
        Dim frstI As Integer = Math.Round(imgHght / wdth) + 3

        ' Set up the label.
        With Me.labErrRep
            If totCount > 0 Then
                ' A non-empty log shows its own icon; an empty one shows the OK image at the same
                ' square size.
                .Image = errLog.IconImage(imgHght, imgHght)
            Else
                .Image = ResizeImage(My.Resources.OK, imgHght, imgHght)
            End If
            .Text = New String(" "c, frstI) & text
        End With

        ' Set the error image.
        ' Note: This adjustment is needed to properly and consistently center the icon on the tabs in the View Bar on MDI forms.
        Dim img As Bitmap = If(errLog.IsEmpty, Nothing, errLog.IconImage(Me.nbMain.ImageScalingSize.Width, Me.nbMain.ImageScalingSize.Height))
        ' Assignment is skipped only when the same instance is already on the tab, or both are
        ' Nothing.
        If img IsNot Me.cdtpErrors.Image Then Me.cdtpErrors.Image = img
    End Sub

#End Region

#Region "Private Events"

    Private Sub cdt_AutoHidingChanged(ByVal sender As Object, ByVal args As EventArgs) Handles cdtMain.AutoHidingChanged, cdtBottom.AutoHidingChanged
        ' A change in auto-hiding on either dock tab leads to the same CycleMainImage call.
        CycleMainImage()
    End Sub

    Private Sub itemViewNavBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemViewNavBar.Click
        OnViewNavigationBar(e)
    End Sub

    ''' <summary>
    ''' Returns the same bitmap instance when the size already matches; for example, a 16x16 image
    ''' asked for at 16,16 comes back unchanged. Otherwise the whole image is drawn stretched onto a
    ''' new bitmap.
    ''' </summary>
    Private Shared Function ResizeImage(ByVal img As Bitmap, ByVal wdth As Integer, ByVal hght As Integer) As Bitmap

        ' Return the original image, if possible.
        Dim ans As Bitmap
        If img.Width = wdth AndAlso img.Height = hght Then
            ans = img
        Else
            ans = New Bitmap(wdth, hght)
            Using rscImg As Graphics = Graphics.FromImage(ans)
                rscImg.DrawImage(img, 0, 0, wdth, hght)
            End Using
        End If

        ' Done.
        Return ans
    End Function

    ''' <summary>
    ''' Size overload that splits the size into width and height.
    ''' </summary>
    Private Shared Function ResizeImage(ByVal img As Bitmap, ByVal sze As Size) As Bitmap
        Return ResizeImage(img, sze.Width, sze.Height)
    End Function

    ''' <summary>
    ''' For wgInput this runs through the Handles clause; other grids reach it through
    ''' RegisterWizardGrid.
    ''' </summary>
    Private Sub wizGrid_ChangedEntries(ByVal sender As WizardGrid, ByVal args As ModifiedListEventArgs(Of WizardTreeEntry)) Handles wgInput.AddedEntry, wgInput.RemovedEntry
        Me.ManageNextAndPreviousButtons()
    End Sub

    Private Sub wizGrid_ChangedEntry(ByVal sender As WizardGrid, ByVal args As ModifiedValueEventArgs(Of WizardTreeEntry)) Handles wgInput.ChangedEntry
        ' Sends edits through the overridable hook, whose default refreshes the navigation
        ' buttons.
        Me.OnChangedInputWizardEntry(sender, args)
    End Sub

    Private Sub wizGrid_EntryDoubleClicked(ByVal sender As WizardGrid, ByVal args As SingleValueEventArgs(Of WizardTreeEntry)) Handles wgInput.EntryDoubleClicked
        Me.OnDoubleClickedInputWizardEntry(sender, args)
    End Sub

    Private Sub wizGrid_ErrorIconDoubleClicked(ByVal sender As WizardGrid, ByVal args As SingleValueEventArgs(Of WizardTreeEntry)) Handles wgInput.ErrorIconDoubleClicked
        Me.OnDoubleClickedInputWizardErrorIcon(sender, args)
    End Sub

    Private Sub wizGrid_MouseEnterErrorIcon(ByVal sender As WizardGrid, ByVal args As SingleValueEventArgs(Of WizardTreeEntry)) Handles wgInput.MouseEnterErrorIcon
        Me.OnMouseEnterInputWizardErrorIcon(sender, args)
    End Sub

    Private Sub wizGrid_MouseLeaveErrorIcon(ByVal sender As WizardGrid, ByVal args As SingleValueEventArgs(Of WizardTreeEntry)) Handles wgInput.MouseLeaveErrorIcon
        Me.OnMouseLeaveInputWizardErrorIcon(sender, args)
    End Sub

    Private Sub legMain_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles legMain.MouseDoubleClick
        ' Only a double-click on an actual entry reaches the hook; clicks on empty space give no
        ' entry and are ignored.
        Dim entry As LogEntry = Me.legMain.EntryAt(e.Location)
        If entry IsNot Nothing Then Me.OnLogEntryDoubleClicked(entry)
    End Sub

    Private Sub legMain_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles legMain.SelChange
        ' Each selected row is turned into its bound log entry; rows with no bound entry are
        ' skipped, so the list can be shorter than the selection.
        Dim selRows As Collections.IReadOnlyCollection(Of Row) = C1Common.FlexGrid.UtilFuncs.SelectedRows(legMain, True)
        Dim selLogEntries As New Collections.List(Of LogEntry)(selRows.Count)
        For Each selRow As Row In selRows
            Dim le As LogEntry = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LogEntry)(selRow)
            If le IsNot Nothing Then selLogEntries.Add(le)
        Next
        Me.OnLogEntrySelectionChanged(selLogEntries)
    End Sub

    Private Sub tsbCollapseInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCollapseInput.Click
        ' Collapse and expand act only on the primary input grid, not on other registered grids.
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(Me.wgInput, True)
    End Sub

    Private Sub tsbExpandInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExpandInput.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(Me.wgInput, True)
    End Sub

    Private Sub tsbPrevInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevInput.Click
        ' Moves only within the primary input grid; the buttons themselves are refreshed by the
        ' entry-change handlers.
        wgInput.MoveToPreviousWizardEntry()
    End Sub

    Private Sub tsbNextInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNextInput.Click
        wgInput.MoveToNextWizardEntry()
    End Sub

    Private Sub nbMain_SelectedPanelChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nbMain.SelectedPanelChanged
        ' The panel caption copies the selected button's text, or is blank when nothing is
        ' selected.
        Dim btn As C1NavBarButton = Me.nbMain.SelectedButton
        Me.cdtpMain.Text = If(btn Is Nothing, String.Empty, btn.Text)
        ' Both the panel and its container are refreshed so the new caption is painted at once.
        Me.cdtpMain.Refresh()
        Me.ccdMain.Refresh()
    End Sub

    Private Sub nbMain_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nbMain.VisibleChanged
        ' Keeps the menu check matched to the bar's real visibility when something other than the
        ' menu changes it.
        Me.itemViewNavBar.Checked = Me.nbMain.Visible
    End Sub

#End Region

#Region "Class Creation"

    Public Sub New()
        ' The parameterless form gets its own new undo stack.
        Me.New(New Undoing.UndoStack)
    End Sub

    Public Sub New(ByVal uStack As Undoing.UndoStack)
        ' The base form receives the undo stack before the designer builds the controls.
        MyBase.New(uStack)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Created here rather than by the designer, and added to the View menu in OnLoad at run time.
    ''' </summary>
    Protected Friend WithEvents itemViewNavBar As New System.Windows.Forms.ToolStripMenuItem("Navigation Panel")
    ''' <summary>
    ''' Two flags indexed by Bools, both starting True to match the Handles clauses on legMain.
    ''' </summary>
    Private ReadOnly _bools As New System.Collections.BitArray(2, True)
    ''' <summary>
    ''' Per-grid state keyed by grid; the keys also define which grids are tested, cleared and
    ''' switched for real-time checking.
    ''' </summary>
    Private ReadOnly _wizGrids As New Collections.Dictionary(Of WizardGrid, WizGridInfo)(5)

    Private Enum Bools As Byte
        ListensForLogEntryDoubleClick = 0
        ListensForLogEntrySelectionChange = 1
    End Enum

    ''' <summary>
    ''' Holds per-grid listening state in a three-bit array that starts all True; only bit 2 is read
    ''' or written.
    ''' </summary>
    Private Class WizGridInfo
        Public Sub New()
            _bools = New System.Collections.BitArray(3, True)
        End Sub

        Public Property ListensForInputEntryDoubleClick() As Boolean
            Get
                Return _bools(Bools.ListensForInputEntryDoubleClick)
            End Get
            Set(ByVal value As Boolean)
                If value = Me.ListensForInputEntryDoubleClick Then Return
                _bools(Bools.ListensForInputEntryDoubleClick) = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the same bit as the parameterless property; the ofGrid argument is not
        ''' used.
        ''' </summary>
        Public Property ListensForInputEntryDoubleClick(ByVal ofGrid As WizardGrid) As Boolean
            Get
                Return _bools(Bools.ListensForInputEntryDoubleClick)
            End Get
            Set(ByVal value As Boolean)
                If value = Me.ListensForInputEntryDoubleClick Then Return
                _bools(Bools.ListensForInputEntryDoubleClick) = value
            End Set
        End Property

        Private ReadOnly _bools As System.Collections.BitArray

        Private Enum Bools As Byte
            ''' <summary>
            ''' Index 2 of the three-bit array.
            ''' </summary>
            ListensForInputEntryDoubleClick = 2
        End Enum
    End Class

#End Region

End Class
