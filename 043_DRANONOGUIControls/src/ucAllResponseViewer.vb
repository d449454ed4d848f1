' Shows one tab for each selected structure that has responses: the system of systems, selected
' echelons at any depth, and selected models. Each tab holds a response viewer whose plot is raw
' or MOF, following a radio button. A rebuild reuses tabs keyed by structure, collects them into a
' fresh map, and disposes tabs that dropped out, along with emptied secondary dock containers.
' Selecting or clearing a response function in one viewer is mirrored by StringID into every other
' viewer, and the last added function is remembered for viewers that load later. Tabs turn
' OrangeRed when the current solution reports limit violations.
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

Imports DRANONO.GUI.DataGrids

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Entities
Imports Common.Util

Public Class ucAllResponseViewer
    Inherits ucViewManaged

    ''' <summary>
    ''' Walks the structure tree to fill a new map, reusing existing pages where possible, then
    ''' diffs the old map against it to tear down stale pages. The diff must run after every Load
    ''' call, since a page counts as kept only if it landed in newStructMap. With no configuration
    ''' or no current solution, everything is cleared instead.
    ''' </summary>
    Public Sub RebuildDisplays()
        If Not IsConfigured OrElse (myViewMgr.CurrentSolution Is Nothing) Then
            ClearContents()
            Return
        End If

        ' Sized from the old map, since most rebuilds keep roughly the same tabs.
        Dim newStructMap As New UIDDictionary(Of IEntity, C1DockingTabPage)(_structPageMap.Count)
        Dim sos As SystemOfSystems = myViewMgr.SystemOfSystems
        Dim ss As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

        ' The system of systems shares one static extractor, while echelons and models get a new
        ' extractor per call. An extractor is only consumed when a page is newly created; a reused
        ' page keeps the viewer built with its first extractor.
        If myViewMgr.IsSelected(sos) AndAlso sos.HasResponses Then
            LoadResponseChart(sos, SOS_RS_EXTRACT, newStructMap)
        End If

        For Each sec As Echelon In sos.Subechelons
            LoadEchelonCharts(sec, newStructMap)
        Next sec

        For Each msm As Model In sos.SelectedModels
            If myViewMgr.IsSelected(msm) AndAlso msm.HasResponses Then
                LoadResponseChart(msm, New MultiSameModelResponseSetExtractor(msm), newStructMap)
            End If
        Next msm

        ' Any structure absent from the new map lost its selection or its responses, so its page
        ' is detached and disposed.
        For Each kvp As KeyValuePair(Of IEntity, C1DockingTabPage) In _structPageMap
            If Not newStructMap.ContainsKey(kvp.Key) Then
                ' tabPage_Disposed also removes the page when it is disposed below; a second
                ' Remove on the HashSet simply finds nothing.
                _allPages.Remove(kvp.Value)

                Dim parTab As C1DockingTab = TryCast(kvp.Value.Parent, C1DockingTab)
                If parTab IsNot Nothing Then
                    parTab.TabPages.Remove(kvp.Value)
                    ' cdtMain always stays, even when empty, but other docking tabs the page was
                    ' moved into are dropped from their parent once emptied.
                    If parTab IsNot cdtMain Then
                        If parTab.TabPages.Count = 0 AndAlso parTab.Parent IsNot Nothing Then
                            parTab.Parent.Controls.Remove(parTab)
                        End If
                    End If
                End If
                kvp.Value.Dispose()
            End If
        Next

        ' Swapped only after the diff, because the loop above still reads the old map.
        _structPageMap = newStructMap
    End Sub

    ''' <summary>
    ''' Rebuild comes first so that newly created tabs are included in the colouring pass.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        Me.RebuildDisplays()
        Me.ColorTabs()
    End Sub

    ''' <summary>
    ''' Sets the raw default with the handler detached, so loading does not swap plots into viewers.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        RemoveHandler rbRaw.CheckedChanged, AddressOf rbRaw_CheckedChanged
        rbRaw.Checked = True
        AddHandler rbRaw.CheckedChanged, AddressOf rbRaw_CheckedChanged
    End Sub

#Region " Drawing "
    Private Sub LoadEchelonCharts(ByVal ech As Echelon, ByVal newStructMap As Dictionary(Of IEntity, C1DockingTabPage))
        If myViewMgr.IsSelected(ech) AndAlso ech.HasResponses Then
            LoadResponseChart(ech, New MultiSameEchelonResponseSetExtractor(ech), newStructMap)
        End If

        For Each chEch As Echelon In ech.Subechelons
            LoadEchelonCharts(chEch, newStructMap)
        Next chEch
    End Sub

    ''' <summary>
    ''' For a new structure, creates a page in cdtMain with a viewer filling it, using a raw or MOF
    ''' plot per the current radio state. An existing page is reused as is. Either way, the page is
    ''' recorded in newStructMap so the diff in RebuildDisplays keeps it.
    ''' </summary>
    Private Sub LoadResponseChart(ByVal forStruct As IEntity, ByVal rsExtract As IResponseSetExtractor, ByVal newStructMap As Dictionary(Of IEntity, C1DockingTabPage))
        Dim rngTab As C1DockingTabPage = Nothing
        Dim respView As ucResponseViewer = Nothing

        If Not _structPageMap.TryGetValue(forStruct, rngTab) Then
            rngTab = New C1DockingTabPage()
            _allPages.Add(rngTab)
            ' Hooked so that _allPages drops this page however it ends up disposed.
            AddHandler rngTab.Disposed, AddressOf tabPage_Disposed
            cdtMain.TabPages.Add(rngTab)
            cdtMain.Visible = True
            Dim rngPlot As ucResponseViewPlot = Nothing
            If rbRaw.Checked Then
                rngPlot = New ucResponseRawPlot()
            Else
                rngPlot = New ucResponseMOFPlot()
            End If

            respView = New ucResponseViewer(myViewMgr, rsExtract, rngPlot)
            ' The viewer's response-function events are only hooked once it loads, in
            ' ucResponseView_Load.
            AddHandler respView.Load, AddressOf ucResponseView_Load
            respView.Dock = DockStyle.Fill
            rngTab.Controls.Add(respView)
        Else
            respView = TryCast(rngTab.Controls(0), ucResponseViewer)
        End If

        ' Text and Tag are refreshed on every rebuild; Tag is what FindTab and ColorTabs read to
        ' identify the structure.
        rngTab.Text = FirstCharUpper(forStruct.GetTypeAndIDString())
        rngTab.Tag = forStruct

        newStructMap(forStruct) = rngTab
    End Sub

    ''' <summary>
    ''' Pages that were moved into other docking tabs are taken out first, and those containers are
    ''' dropped once empty. Then cdtMain and both bookkeeping collections are emptied.
    ''' </summary>
    Private Sub ClearContents()
        For Each page As C1DockingTabPage In _allPages
            Dim parTab As C1DockingTab = TryCast(page.Parent, C1DockingTab)
            If parTab IsNot Nothing AndAlso parTab IsNot cdtMain Then
                parTab.TabPages.Remove(page)
                If parTab.TabPages.Count = 0 AndAlso parTab.Parent IsNot Nothing Then
                    parTab.Parent.Controls.Remove(parTab)
                End If
            End If
        Next
        cdtMain.TabPages.Clear()
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    ''' <summary>
    ''' Forces ccdMain back to Fill. The handler is detached while setting Dock so the assignment
    ''' does not re-enter this method.
    ''' </summary>
    Private Sub ccdMain_DockChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ccdMain.DockChanged
        RemoveHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
        ccdMain.Dock = DockStyle.Fill
        ccdMain.BringToFront()
        AddHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
    End Sub

    ''' <summary>
    ''' Runs for every disposal path, including rebuild, deselection and form teardown, so _allPages
    ''' and the viewer's event hooks stay in step.
    ''' </summary>
    Private Sub tabPage_Disposed(ByVal sender As Object, ByVal args As EventArgs)
        Dim tab As C1DockingTabPage = CType(sender, C1DockingTabPage)
        Dim ucView As ucResponseViewer = FindResponseViewer(tab)

        ' A page is disposed after its children, so its viewer is already gone when the form closes.
        If ucView IsNot Nothing Then
            RemoveHandler ucView.SelectedResponseFunctionAdded, AddressOf ucResponseViewer_SelectedResponseFunctionAdded
            RemoveHandler ucView.SelectedResponseFunctionRemoved, AddressOf ucResponseViewer_SelectedResponseFunctionRemoved
            RemoveHandler ucView.Load, AddressOf ucResponseView_Load
        End If
        _allPages.Remove(tab)
    End Sub
#End Region

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, args As Events.ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
        ' Only flags the view for refresh; no rebuild happens here.
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Events.ModifiedListWithUndoEventArgs(Of Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure
        Me.NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' A deselected structure's page is removed right away rather than at the next rebuild. If the
    ''' page sat in a floating window, cdtMain may be moved back home and the emptied window closed.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Events.ModifiedListWithUndoEventArgs(Of Entities.IEntity)) Handles myViewMgr.RemovedSelectedStructure
        Dim respTab As C1DockingTabPage = Me.FindTab(args.Item)
        Dim parTabForm As Form = Nothing
        Dim tabFloating As Boolean = False

        If respTab Is Nothing Then
            Return
        End If

        ' Captured before the page is detached, since after removal it no longer reaches the
        ' floating form.
        parTabForm = TryCast(respTab.TopLevelControl, Form)
        Dim tab As C1DockingTab = TryCast(respTab.Parent, C1DockingTab)

        '' Remove the tab from its parent collection
        If tab IsNot Nothing Then
            ' Read before removal, while the container still holds the page.
            tabFloating = tab.Floating
            tab.TabPages.Remove(respTab)
            If tab.TabPages.Count = 0 AndAlso tab.Parent IsNot Nothing AndAlso Not (tab Is cdtMain) Then
                tab.Parent.Controls.Remove(tab)
            End If
        End If

        '' Remove from the struct page map
        _structPageMap.Remove(args.Item)

        '' Remove from the total page set
        _allPages.Remove(respTab)
        respTab.Dispose()

        '' Redock floating windows if necessary
        If parTabForm Is Nothing OrElse Not tabFloating Then
            Return
        End If
        ' The floating form holds only cdtMain, so it is re-parented into ccdMain.
        If parTabForm.Controls.Count = 1 AndAlso parTabForm.Controls(0) Is Me.cdtMain Then
            Me.ccdMain.Controls.Add(Me.cdtMain)
        End If
        ' Nothing is left in the floating form, so it is closed.
        If parTabForm IsNot Nothing AndAlso parTabForm.Controls.Count = 0 Then
            parTabForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Matches by NonGUIDEquals rather than by reference or map key. Pages with no Tag are skipped,
    ''' while a Tag that is not an IEntity ends the search with Nothing.
    ''' </summary>
    Private Function FindTab(ByVal ofStruct As IEntity) As C1DockingTabPage
        For Each curTab As C1DockingTabPage In _allPages
            If curTab.Tag Is Nothing Then
                Continue For
            End If
            Dim curStruct As IEntity = TryCast(curTab.Tag, IEntity)
            If curStruct Is Nothing Then
                Return Nothing
            End If
            If ofStruct.NonGUIDEquals(curStruct) Then
                Return curTab
            End If
        Next
        Return Nothing
    End Function

    '' -- Raw/DOF checked changed function --
    Private Sub rbRaw_CheckedChanged(sender As Object, e As EventArgs) Handles rbRaw.CheckedChanged
        ' Gives every existing viewer a fresh plot of the chosen kind. Pages without a viewer as
        ' their first control are skipped.
        Dim raw As Boolean = rbRaw.Checked
        For Each respTab As C1DockingTabPage In _allPages
            If respTab.Controls.Count = 0 Then
                Continue For
            End If
            Dim resp As ucResponseViewer = TryCast(respTab.Controls(0), ucResponseViewer)
            If resp Is Nothing Then
                Continue For
            End If
            If raw Then
                resp.ViewerPlot = New ucResponseRawPlot()
            Else
                resp.ViewerPlot = New ucResponseMOFPlot()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each tab is first reset to its page BackColor, so a tab whose violations are gone loses its
    ''' orange. The system of systems checks the whole solution, a model checks its upgrade
    ''' configuration, and an echelon checks its response set. A missing configuration leaves the
    ''' reset colour.
    ''' </summary>
    Private Sub ColorTabs()
        Dim ss As SOSUpgradeConfiguration = MyViewMgr.CurrentSolution
        For Each respTab As C1DockingTabPage In _allPages
            respTab.TabBackColor = respTab.BackColor
            respTab.TabBackColorSelected = respTab.TabBackColor

            ' Tags that are not a concrete Entity cannot be typed below, so they keep the reset
            ' colour.
            If ss Is Nothing OrElse
               respTab.Tag Is Nothing OrElse
               Not (TypeOf respTab.Tag Is Entity) Then
                Continue For
            End If

            Dim rngStruct As Entity = TryCast(respTab.Tag, Entity)
            If TypeOf rngStruct Is SystemOfSystems Then
                respTab.TabBackColor = If(ss.HasAnyLimitViolations(), Color.OrangeRed, respTab.BackColor)
                respTab.TabBackColorSelected = respTab.TabBackColor
            ElseIf TypeOf rngStruct Is Model Then
                Dim structRF As ModelUpgradeConfiguration
                structRF = ss.ModelUpgradeConfig(TryCast(rngStruct, Model))
                If structRF Is Nothing Then
                    Continue For
                End If
                respTab.TabBackColor = If(structRF.HasAnyLimitViolations(), Color.OrangeRed, respTab.BackColor)
                respTab.TabBackColorSelected = respTab.TabBackColor
            ElseIf TypeOf rngStruct Is Echelon Then
                Dim ech As Echelon = TryCast(rngStruct, Echelon)
                Dim echRF As EchelonResponseSet = ss.EchelonResponse(ech)
                If echRF Is Nothing Then
                    Continue For
                End If
                respTab.TabBackColor = If(echRF.HasAnyLimitViolations(), Color.OrangeRed, respTab.BackColor)
                respTab.TabBackColorSelected = respTab.TabBackColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hooks the viewer's selection events once it has loaded, then applies the remembered response
    ''' function to it.
    ''' </summary>
    Private Sub ucResponseView_Load(sender As Object, arg As EventArgs)
        Dim ucResp As ucResponseViewer = CType(sender, ucResponseViewer)
        AddHandler ucResp.SelectedResponseFunctionAdded, AddressOf ucResponseViewer_SelectedResponseFunctionAdded
        AddHandler ucResp.SelectedResponseFunctionRemoved, AddressOf ucResponseViewer_SelectedResponseFunctionRemoved

        Dim ss As SOSUpgradeConfiguration = MyViewMgr.CurrentSolution
        ' A tab that loads later picks up the most recently added response function, unless it
        ' has since been removed. The match is by StringID, so each tab selects its own function
        ' with the same name.
        If _lastSetRF Is Nothing Then
            Return
        End If
        Me.TryAddRF(ucResp, _lastSetRF.StringID)
    End Sub

#Region "  Set Response Function  "
    ''' <summary>
    ''' Set on every add, even to Nothing; cleared when a function with the same StringID is
    ''' removed.
    ''' </summary>
    Private _lastSetRF As ResponseFunction = Nothing

    ''' <summary>
    ''' Records the function, then selects the same-named function in every other viewer. The sender
    ''' is skipped because it already holds the function.
    ''' </summary>
    Private Sub ucResponseViewer_SelectedResponseFunctionAdded(ByVal sender As ucResponseViewer, ByVal respFunc As ResponseFunction)
        _lastSetRF = respFunc
        If respFunc Is Nothing Then
            Return
        End If

        Dim respName As String = respFunc.StringID

        For Each respTab As C1DockingTabPage In _allPages
            Dim tabResp As ucResponseViewer = Me.FindResponseViewer(respTab)
            If tabResp Is Nothing OrElse tabResp Is sender Then
                Continue For
            End If

            Me.TryAddRF(tabResp, respName)
        Next
    End Sub

    Private Sub ucResponseViewer_SelectedResponseFunctionRemoved(ByVal sender As ucResponseViewer, ByVal respFunc As ResponseFunction)
        If respFunc Is Nothing Then
            Return
        End If
        ' Compared by StringID because each viewer holds its own function objects.
        If _lastSetRF IsNot Nothing AndAlso _lastSetRF.StringID = respFunc.StringID Then
            _lastSetRF = Nothing
        End If

        Dim respName As String = respFunc.StringID

        For Each respTab As C1DockingTabPage In _allPages
            Dim tabResp As ucResponseViewer = Me.FindResponseViewer(respTab)
            If tabResp Is Nothing OrElse tabResp Is sender Then
                Continue For
            End If

            Me.TryRemoveRF(tabResp, respName)
        Next
    End Sub

    ''' <summary>
    ''' Scans the grid rows and stops at the first match. For example, with rows 0 to 3 and a match
    ''' at row 2, row 2's function is added, True is returned, and row 3 is never checked.
    ''' </summary>
    Private Function TryAddRF(ByVal respView As ucResponseViewer, ByVal rfName As String) As Boolean
        For r As Integer = 0 To respView.RFGrid.Rows.Count - 1
            If Me.TryAddRF(respView, r, rfName) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same scan as TryAddRF, removing the first function whose StringID matches.
    ''' </summary>
    Private Function TryRemoveRF(ByVal respView As ucResponseViewer, ByVal rfName As String) As Boolean
        For r As Integer = 0 To respView.RFGrid.Rows.Count - 1
            If Me.TryRemoveRF(respView, r, rfName) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function TryAddRF(ByVal respView As ucResponseViewer, ByVal r As Integer, ByVal rfName As String) As Boolean
        Dim rf As ResponseFunction
        ' Rows with no function behind them return Nothing here and are skipped.
        rf = respView(r)
        If rf Is Nothing Then
            Return False
        End If

        '' If the particular response function name matches the selected response function 
        If rf.StringID = rfName Then
            ' Detached so that, if Add raises SelectedResponseFunctionAdded, it does not broadcast
            ' back through this class.
            RemoveHandler respView.SelectedResponseFunctionAdded, AddressOf ucResponseViewer_SelectedResponseFunctionAdded
            respView.ResponseFunctions.Add(rf)
            AddHandler respView.SelectedResponseFunctionAdded, AddressOf ucResponseViewer_SelectedResponseFunctionAdded
            Return True
        End If
        Return False
    End Function

    Private Function TryRemoveRF(ByVal respView As ucResponseViewer, ByVal r As Integer, ByVal rfName As String) As Boolean
        Dim rf As ResponseFunction
        rf = respView(r)
        If rf Is Nothing Then
            Return False
        End If

        '' If the particular response function name matches the selected response function 
        If rf.StringID = rfName Then
            ' Detached for the same reason as in the add path, so the removal is not echoed to
            ' other viewers.
            RemoveHandler respView.SelectedResponseFunctionRemoved, AddressOf ucResponseViewer_SelectedResponseFunctionRemoved
            respView.ResponseFunctions.Remove(rf)
            AddHandler respView.SelectedResponseFunctionRemoved, AddressOf ucResponseViewer_SelectedResponseFunctionRemoved
            Return True
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Returns the first viewer among the page's children, or Nothing once the viewer has been
    ''' disposed or never existed.
    ''' </summary>
    Private Function FindResponseViewer(ByVal tab As C1DockingTabPage) As ucResponseViewer
        For Each chObj As Object In tab.Controls
            Dim ucResp As ucResponseViewer = TryCast(chObj, ucResponseViewer)
            If ucResp IsNot Nothing Then
                Return ucResp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Every page ever created and not yet disposed, including pages moved out of cdtMain.
    ''' </summary>
    Private ReadOnly _allPages As New HashSet(Of C1DockingTabPage)(20)
    ''' <summary>
    ''' Structure-to-page map, replaced wholesale on each rebuild.
    ''' </summary>
    Private _structPageMap As New UIDDictionary(Of IEntity, C1DockingTabPage)(20)
    ''' <summary>
    ''' Shared by all instances, because the system of systems extractor is stateless at
    ''' construction.
    ''' </summary>
    Private Shared ReadOnly SOS_RS_EXTRACT As New SOSResponseSetExtractor()

    ''' <summary>
    ''' Parameterless constructor used when no view manager is supplied.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Passes the view manager to the base class before the designer controls are built.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
