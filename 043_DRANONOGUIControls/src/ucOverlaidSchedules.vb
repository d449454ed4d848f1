' Shows one Gantt schedule tab per selected system of systems or model, plus an "Enterprise View"
' tab that is kept first, inside the docking tab cdtMain. RebuildDisplays reuses or creates
' schedule pages through LoadSchedule and disposes pages whose structure is no longer shown. It
' then rebuilds the enterprise page and picks the tab to select. _structPageMap, _allPages and
' _entSchedPage are shared state, and the view-manager event handlers keep them in step. Those
' handlers either flag an idle refresh or remove a single page at once.
Imports DRANONO
Imports DRANONO.GUI
Imports TMO.UI

Imports System.Windows.Forms
Imports C1.Win.C1Command

Imports Common.Entities
Imports Common.Entities.Sets
Imports Common.Identified

Imports Common.Util


Partial Public Class ucOverlaidSchedules
  Inherits ucViewManaged

#Region "Page Initialization"

  Public Sub New()
    InitializeComponent()
  End Sub

  Public Sub New(ByVal viewMgr As ResultViewManager)
     MyBase.New(viewMgr)
    'This call is required by the Windows Form Designer.
    InitializeComponent()
    'Add any initialization after the InitializeComponent() call.
  End Sub

#End Region

#Region "Rebuild Display"

  ''' <summary>
  ''' Builds a fresh map each pass and swaps it in only after stale pages are torn down, so the loop
  ''' below can still read the previous map.
  ''' </summary>
  Public Sub RebuildDisplays()
    If Not IsConfigured OrElse (myViewMgr.CurrentSolution Is Nothing) Then
      ClearContents()
      Exit Sub
    End If

    Dim newStructMap As New Common.Databinding.UIDDictionary(Of IEntity, C1DockingTabPage)(Me._structPageMap.Count)
    Dim sysOfSystems As SystemOfSystems = myViewMgr.SystemOfSystems
    Dim solution As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

    'first, display the SoS schedule, if appropriate
    Dim ctTotalsSos As Integer = 0
    ' The system of systems gets a tab only when it is selected and has at least one selected
    ' technology option.
    If myViewMgr.IsSelected(sysOfSystems) AndAlso _
       ((sysOfSystems.SelectedTechnologyOptions.Count > 0) OrElse _
        (ctTotalsSos > 0)) Then

      LoadSchedule(sysOfSystems, ucOverlaidSchedules.SOS_RS_EXTRACT, ucOverlaidSchedules.SOS_UM_EXTRACT, newStructMap)
    End If
    For Each mdl As Model In sysOfSystems.SelectedModels
      Dim ctTotalsMod As Integer = 0
      If myViewMgr.IsSelected(mdl) AndAlso _
         ((mdl.SelectedLocalTechnologyOptions.Count > 0) OrElse _
            (ctTotalsMod > 0)) Then
        LoadSchedule(mdl, New MultiSameModelResponseSetExtractor(mdl), New MultiSameModelUpgradeMapProviderExtractor(mdl), newStructMap)
      End If
    Next
    ' Any old entry not carried into the new map belongs to a structure that is no longer shown,
    ' so its page is detached and disposed.
    For Each kvpExistingEntry As KeyValuePair(Of IEntity, C1DockingTabPage) In Me._structPageMap
      If newStructMap.ContainsKey(kvpExistingEntry.Key) Then Continue For
      Me._allPages.Remove(kvpExistingEntry.Value)
      Dim parentDT As C1DockingTab = TryCast(kvpExistingEntry.Value.Parent, C1DockingTab)
      If parentDT IsNot Nothing Then
        parentDT.TabPages.Remove(kvpExistingEntry.Value)
        ' A floating or split docking tab left empty is removed from its container, but the main
        ' docking tab is always kept.
        If parentDT IsNot Me.cdtMain Then
          If (parentDT.TabPages.Count = 0) AndAlso (parentDT.Parent IsNot Nothing) Then
            parentDT.Parent.Controls.Remove(parentDT)
          End If
        End If
      End If
      ' Disposing raises tabPage_Disposed, which also removes the page from _allPages.
      kvpExistingEntry.Value.Dispose()
    Next
    Me.ManageEnterpriseView()
    Me._structPageMap = newStructMap
    Me.ManageInitialTabSelection()
  End Sub

  Public Overrides Sub RefreshContents()
    Me.RebuildDisplays()
  End Sub

#End Region

#Region "Display Creation"

  ''' <summary>
  ''' A known structure keeps its existing page and Gantt control, so only its caption and Tag are
  ''' refreshed. An unknown one gets a new page in cdtMain holding a Gantt control built from the
  ''' given extractors.
  ''' </summary>
  Private Sub LoadSchedule(ByVal forStruct As IEntity, ByVal rsExtract As IResponseSetExtractor, ByVal umExtract As IUpgradeMapProviderExtractor, ByVal newStructMap As Common.Collections.Dictionary(Of IEntity, C1DockingTabPage))
    Dim tp As C1DockingTabPage = Nothing
    Dim uc As ucScheduleGanttWithConstraintOverlay = Nothing
    If Not Me._structPageMap.TryGetValue(forStruct, tp) Then
      tp = New C1DockingTabPage
      Me._allPages.Add(tp)
      AddHandler tp.Disposed, AddressOf tabPage_Disposed
      Me.cdtMain.TabPages.Add(tp)
      Me.cdtMain.Visible = True
      uc = New ucScheduleGanttWithConstraintOverlay(Me.myViewMgr, rsExtract, umExtract)
      uc.Dock = DockStyle.Fill
      tp.Controls.Add(uc)
    Else
      ' Reused pages are expected to hold the Gantt control as their first child.
      uc = TryCast(tp.Controls(0), ucScheduleGanttWithConstraintOverlay)
      Debug.Assert(uc IsNot Nothing)
    End If

    tp.Text = forStruct.GetTypeAndIDString.FirstCharUpper
    tp.Tag = forStruct
    newStructMap(forStruct) = tp
  End Sub

  ''' <summary>
  ''' The page object is created once, but its content is replaced on every call. Old controls are
  ''' copied out, cleared and then disposed, and a new ucEnterpriseSchedule is added.
  ''' </summary>
  Private Sub ManageEnterpriseView()
    If Me._entSchedPage Is Nothing Then
      Me._entSchedPage = New C1DockingTabPage
      AddHandler Me._entSchedPage.Disposed, AddressOf tabPage_Disposed
    Else
      Dim oldCtrls(Me._entSchedPage.Controls.Count - 1) As Control
      Me._entSchedPage.Controls.CopyTo(oldCtrls, 0)
      Me._entSchedPage.Controls.Clear()
      For Each oldCtrl As Control In oldCtrls
        oldCtrl.Dispose()
      Next
    End If
    Dim uc As New ucEnterpriseSchedule(Me.myViewMgr)
    If Not Me._allPages.Contains(Me._entSchedPage) Then Me._allPages.Add(Me._entSchedPage)
    ' Removing and reinserting at index 0 keeps the enterprise page first, even if it was moved or
    ' was never in cdtMain.
    With Me.cdtMain.TabPages
      Dim ixExisting As Integer = .IndexOf(Me._entSchedPage)
      If ixExisting >= 0 Then .RemoveAt(ixExisting)
      .Insert(0, Me._entSchedPage)
    End With
    Me.cdtMain.Visible = True
    uc.Dock = DockStyle.Fill
    Me._entSchedPage.Controls.Add(uc)
    Me._entSchedPage.Text = "Enterprise View"
  End Sub

  ''' <summary>
  ''' With more than two pages the enterprise page is selected. With exactly two, the other page is
  ''' selected: ixEnt 0 Xor 1 gives 1, the lone structure schedule.
  ''' </summary>
  Private Sub ManageInitialTabSelection()
    With Me.cdtMain.TabPages
      If .Count > 2 Then
        Dim ixEnt As Integer = .IndexOf(Me._entSchedPage)
        If ixEnt >= 0 Then Me.cdtMain.SelectedIndex = ixEnt
      ElseIf .Count = 2 Then
        Dim ixEnt As Integer = .IndexOf(Me._entSchedPage)
        If ixEnt >= 0 Then Me.cdtMain.SelectedIndex = ixEnt Xor &H1
      End If
    End With
  End Sub

  Private Sub ClearContents()
    Me.cdtMain.TabPages.Clear()
    ' Iterates over a copy because each Dispose removes the page from _allPages through
    ' tabPage_Disposed.
    For Each tp As C1DockingTabPage In Me._allPages.ToArray()
      tp.Dispose()
    Next
    Me._allPages.Clear()
    Me._structPageMap.Clear()
    Me._entSchedPage = Nothing
  End Sub

#End Region

#Region "User Event Handlers"

  ''' <summary>
  ''' Keeps ccdMain filling its parent. The handler is detached while Dock is set so that the change
  ''' does not re-enter this method.
  ''' </summary>
  Private Sub ccdMain_DockChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ccdMain.DockChanged
    RemoveHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
    Me.ccdMain.Dock = DockStyle.Fill
    AddHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
  End Sub

  Private Sub tabPage_Disposed(ByVal sender As Object, ByVal args As EventArgs)
    Me._allPages.Remove(DirectCast(sender, C1DockingTabPage))
  End Sub

#End Region

#Region "ResultViewManager Events"

  ''' <summary>
  ''' Only a change to or from having no solution triggers a rebuild. Switching between two
  ''' solutions leaves the tabs as they are.
  ''' </summary>
  Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
    If (args.OldValue Is Nothing) OrElse (args.NewValue Is Nothing) Then
      Me.NeedIdleRefresh = True
    End If
  End Sub

  Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure
    Me.NeedIdleRefresh = True
  End Sub

  ''' <summary>
  ''' Removes just the affected page instead of rebuilding everything. It records the hosting form
  ''' and whether the page was floating before the page is detached.
  ''' </summary>
  Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.RemovedSelectedStructure
    Dim tpForStruct As C1DockingTabPage = Me.FindTab(args.Item)
    If tpForStruct Is Nothing Then Exit Sub
    Dim frmCtrler As Form = TryCast(tpForStruct.TopLevelControl, Form)
    Dim dtParent As C1DockingTab = TryCast(tpForStruct.Parent, C1DockingTab)
    Dim dtparentFloating As Boolean = False
    If dtParent IsNot Nothing Then
      dtparentFloating = dtParent.Floating
      dtParent.TabPages.Remove(tpForStruct)
      If (dtParent.TabPages.Count = 0) AndAlso _
         (dtParent.Parent IsNot Nothing) AndAlso _
         (dtParent IsNot Me.cdtMain) Then dtParent.Parent.Controls.Remove(dtParent)
    End If
    Me._structPageMap.Remove(args.Item)
    Me._allPages.Remove(tpForStruct)
    tpForStruct.Dispose()

    Me.ManageEnterpriseView()
    ' For a page that was floating, the floating form is emptied when cdtMain is its only child:
    ' cdtMain is moved back into ccdMain. A form left with no controls is then closed.
    If (frmCtrler Is Nothing) OrElse (Not dtparentFloating) Then Exit Sub
    If (frmCtrler.Controls.Count = 1) AndAlso (frmCtrler.Controls(0) Is Me.cdtMain) Then Me.ccdMain.Controls.Add(Me.cdtMain)
    If (frmCtrler IsNot Nothing) AndAlso (frmCtrler.Controls.Count = 0) Then frmCtrler.Close()
  End Sub

#End Region

#Region "Member Variables"

  ''' <summary>
  ''' Linear search over every owned page by Tag, compared with NonGUIDEquals. The enterprise page
  ''' has no Tag and is skipped.
  ''' </summary>
  Private Function FindTab(ByVal ofStruct As IEntity) As C1.Win.C1Command.C1DockingTabPage
    For Each tp As C1DockingTabPage In Me._allPages
      If tp.Tag Is Nothing Then Continue For
      Dim tpStruct As IEntity = TryCast(tp.Tag, IEntity)
      If tpStruct Is Nothing Then Return Nothing
      If ofStruct.NonGUIDEquals(tpStruct) Then Return tp
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Every page this control created, used for disposal in ClearContents and for lookup in FindTab.
  ''' </summary>
  Private ReadOnly _allPages As New Common.Collections.HashSet(Of C1DockingTabPage)(20)
  ''' <summary>
  ''' Maps each displayed structure to its schedule page. It is replaced wholesale by
  ''' RebuildDisplays.
  ''' </summary>
  Private _structPageMap As New Common.Databinding.UIDDictionary(Of IEntity, C1DockingTabPage)(20)
  Private _entSchedPage As C1DockingTabPage = Nothing

#End Region

#Region "Shared variables"
  ''' <summary>
  ''' Stateless extractors shared by all instances for the system of systems schedule. Models get
  ''' their own extractor instances per load.
  ''' </summary>
  Private Shared ReadOnly SOS_UM_EXTRACT As New SOSUpgradeMapProviderExtractor
  Private Shared ReadOnly SOS_RS_EXTRACT As New SOSResponseSetExtractor
#End Region

End Class
