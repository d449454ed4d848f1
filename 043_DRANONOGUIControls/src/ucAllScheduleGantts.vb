' Keeps one docking tab page per qualifying structure, each hosting a ucUpgradeSchedule gantt
' control: the system of systems and every model that the view manager has selected and that has
' selected technology options. RebuildSchedules, reached through RefreshContents, builds a fresh
' structure-to-page map by calling LoadSchedule for each qualifying structure. It then detaches
' and disposes pages whose structure dropped out. _allPages tracks every live page wherever the
' user has docked it, so cleanup can find pages outside cdtSchedules. Adding a selection only
' flags an idle refresh, while removing one tears its page down at once.
Imports Common.Util
Imports Common.Events
Imports Common.Enums
Imports Common.Exceptions.Asserts
Imports Common.Entities
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified


Public Class ucAllScheduleGantts
    Inherits ucViewManaged

    ''' <summary>
    ''' Every page LoadSchedule has created; entries leave on removal, on disposal through
    ''' tabPage_Disposed, or in ClearContents.
    ''' </summary>
    Private ReadOnly _allPages As New Common.Collections.HashSet(Of C1.Win.C1Command.C1DockingTabPage)(20)
    ''' <summary>
    ''' Structure shown to its page; replaced wholesale at the end of each rebuild.
    ''' </summary>
    Private _structPageMap As New UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage)(20)

    Public Sub RebuildSchedules()

        ' When the view is not configured, all pages are discarded instead of rebuilt.
        If Not IsConfigured Then
            ClearContents()
        Else
            ' LoadSchedule adds each structure that keeps a tab to newMap; anything left only in
            ' the old map is removed below.
            Dim newMap As New UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage)(_structPageMap.Count)
            Dim sos As SystemOfSystems = myViewMgr.SystemOfSystems

            Dim count = 0

            ' The system of systems gets a tab only when it is selected and has at least one
            ' selected technology option.
            If myViewMgr.IsSelected(sos) AndAlso
               (sos.SelectedTechnologyOptions.Count > 0 OrElse count > 0) Then
                Dim extract = SOS_UM_EXTRACT
                Dim rsExtract As New SOSResponseSetExtractor
                LoadSchedule(sos, extract, rsExtract, newMap)
            End If

            ' A model qualifies when it is selected and has any local or shared selected
            ' technology option; it gets model-specific extractors.
            For Each mdl In sos.SelectedModels
                Dim includeTech As Boolean = False
                If myViewMgr.IsSelected(mdl) AndAlso
                        (mdl.SelectedLocalTechnologyOptions.Count > 0 OrElse
                         mdl.SelectedSharedTechnologyOptions.Count > 0 OrElse
                         includeTech) Then
                    Dim extract = New ModelUpgradeMapProviderExtractor(mdl)
                    Dim rsExtract As New ModelResponseSetExtractor(mdl)
                    LoadSchedule(mdl, extract, rsExtract, newMap)
                End If
            Next

            ' Each stale page is detached from whichever tab group holds it; a group other than
            ' cdtSchedules that is left empty is removed from its parent too, while cdtSchedules
            ' itself stays.
            For Each kvp In _structPageMap
                If Not newMap.ContainsKey(kvp.Key) Then
                    _allPages.Remove(kvp.Value)

                    Dim tabGrp As C1.Win.C1Command.C1DockingTab =
                        TryCast(kvp.Value.Parent, C1.Win.C1Command.C1DockingTab)
                    If tabGrp IsNot Nothing Then
                        tabGrp.TabPages.Remove(kvp.Value)
                        If tabGrp IsNot cdtSchedules Then
                            If tabGrp.TabPages.Count = 0 AndAlso
                                tabGrp.Parent IsNot Nothing Then
                                tabGrp.Parent.Controls.Remove(tabGrp)
                            End If
                        End If
                    End If
                    ' Disposing raises Disposed, so tabPage_Disposed also runs for this page.
                    kvp.Value.Dispose()
                End If
            Next

            ' The map is swapped only after the loop, so the old map is not changed while it is
            ' being iterated.
            _structPageMap = newMap
        End If

    End Sub

    Public Overrides Sub RefreshContents()
        RebuildSchedules()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Asks the base view for an immediate refresh once loaded, so tabs appear without waiting
        ' for a selection change.
        NeedImmediateRefresh = True
    End Sub

    Private Shared ReadOnly SOS_UM_EXTRACT As New SOSUpgradeMapProviderExtractor
    Private Shared ReadOnly SOS_RS_EXTRACT As New SOSResponseSetExtractor
    ''' <summary>
    ''' Reuses the page already mapped to the structure, or creates one in cdtSchedules with a new
    ''' gantt control built from the given extractors; extractors are unused when a page is reused.
    ''' Title and Tag are reset on every call, and FindTab matches on the Tag.
    ''' </summary>
    Private Sub LoadSchedule(forStruct As Common.Entities.IEntity,
                             umExtract As IUpgradeMapProviderExtractor,
                             rsExtract As IResponseSetExtractor,
                             newStructMap As Common.Collections.Dictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage))
        Dim tabPage As C1.Win.C1Command.C1DockingTabPage = Nothing
        Dim ganttCont As ucUpgradeSchedule = Nothing

        If Not _structPageMap.TryGetValue(forStruct, tabPage) Then
            tabPage = New C1.Win.C1Command.C1DockingTabPage
            _allPages.Add(tabPage)
            AddHandler tabPage.Disposed, AddressOf tabPage_Disposed
            cdtSchedules.TabPages.Add(tabPage)
            cdtSchedules.Visible = True
            ganttCont = New ucUpgradeSchedule(myViewMgr, rsExtract, umExtract)
            ganttCont.Dock = DockStyle.Fill
            tabPage.Controls.Add(ganttCont)
        Else
            ' The gantt control is the only control added to a page when it is created.
            ganttCont = TryCast(tabPage.Controls(0), ucUpgradeSchedule)
        End If

        tabPage.Text = forStruct.GetTypeAndIDString.FirstCharUpper
        tabPage.Tag = forStruct
        newStructMap(forStruct) = tabPage

    End Sub

    Private Sub ClearContents()
        ' Clearing cdtSchedules drops pages docked there; the loop then detaches pages moved to
        ' other tab groups, removing groups left empty.
        cdtSchedules.TabPages.Clear()
        For Each page As C1.Win.C1Command.C1DockingTabPage In _allPages
            Dim tabGrp As C1.Win.C1Command.C1DockingTab =
                TryCast(page.Parent, C1.Win.C1Command.C1DockingTab)
            If tabGrp IsNot Nothing AndAlso tabGrp IsNot cdtSchedules Then
                tabGrp.TabPages.Remove(page)
                If tabGrp.TabPages.Count = 0 AndAlso
                    tabGrp.Parent IsNot Nothing Then
                    tabGrp.Parent.Controls.Remove(tabGrp)
                End If
            End If
        Next
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    ''' <summary>
    ''' Forces the container back to Fill after any dock change; the handler is detached while Dock
    ''' is set so the assignment cannot re-enter it.
    ''' </summary>
    Private Sub ccdSchedules_DockChanged(sender As System.Object, e As System.EventArgs) Handles ccdSchedules.DockChanged
        RemoveHandler ccdSchedules.DockChanged, AddressOf ccdSchedules_DockChanged
        ccdSchedules.Dock = DockStyle.Fill
        AddHandler ccdSchedules.DockChanged, AddressOf ccdSchedules_DockChanged
    End Sub

    Private Sub tabPage_Disposed(sender As Object,
                                 args As EventArgs)
        ' Keeps _allPages from holding pages that were disposed elsewhere.
        _allPages.Remove(DirectCast(sender, C1.Win.C1Command.C1DockingTabPage))
    End Sub

#Region " ViewMgr Changes "

    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure
        ' Only flags an idle refresh; the next rebuild creates the tab.
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.RemovedSelectedStructure
        ' Nothing to tear down when the structure has no tab.
        Dim page As C1.Win.C1Command.C1DockingTabPage = FindTab(args.Item)
        If page Is Nothing Then
            Return
        End If

        ' The form is captured before the page is detached, because afterwards the page no longer
        ' leads to it.
        Dim parent As Form = TryCast(page.TopLevelControl, Form)

        Dim tabGrp As C1.Win.C1Command.C1DockingTab =
            TryCast(page.Parent, C1.Win.C1Command.C1DockingTab)
        Dim wasFloating As Boolean = False
        If tabGrp IsNot Nothing Then

            ' Floating is read before the group may be removed from its parent.
            wasFloating = tabGrp.Floating

            tabGrp.TabPages.Remove(page)
            If tabGrp.TabPages.Count = 0 AndAlso
                tabGrp.Parent IsNot Nothing AndAlso
                tabGrp IsNot cdtSchedules Then
                tabGrp.Parent.Controls.Remove(tabGrp)
            End If
        End If

        _structPageMap.Remove(args.Item)
        _allPages.Remove(page)
        page.Dispose()

        ' Only the host form of a floating group needs tidying.
        If parent Is Nothing OrElse Not wasFloating Then
            Return
        End If

        ' A form left holding only cdtSchedules hands it back to ccdSchedules; a form with no
        ' controls left is closed.
        If parent.Controls.Count = 1 AndAlso
            parent.Controls(0) Is cdtSchedules Then
            ccdSchedules.Controls.Add(cdtSchedules)
        End If
        If parent IsNot Nothing AndAlso parent.Controls.Count = 0 Then
            parent.Close()
        End If

    End Sub

    ''' <summary>
    ''' Scans _allPages comparing each Tag with NonGUIDEquals; untagged pages are skipped, and a Tag
    ''' that is not an IEntity ends the search with Nothing.
    ''' </summary>
    Private Function FindTab(ofStruct As Common.Entities.IEntity) As C1.Win.C1Command.C1DockingTabPage
        For Each page As C1.Win.C1Command.C1DockingTabPage In _allPages
            If page.Tag Is Nothing Then
                Continue For
            End If
            Dim struct As Common.Entities.IEntity =
                TryCast(page.Tag, Common.Entities.IEntity)
            If struct Is Nothing Then
                Return Nothing
            ElseIf ofStruct.NonGUIDEquals(struct) Then
                Return page
            End If
        Next
        Return Nothing
    End Function

#End Region

    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        InitializeComponent()
    End Sub

End Class
