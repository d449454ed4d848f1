' A Windows form for editing a site's missions: it points its mission editor control at the form's
' site and keeps value-change handlers attached to each mission of that site. Handlers are
' attached to each existing mission on load and detached on close. In between, the site's added
' and removed mission events attach or detach them one mission at a time. A nested tester checks
' each mission and mission function of a site and tags each resulting log with a grid name and
' index so a wizard entry can lead back to that row.
Option Strict On
Option Explicit On
Imports Common.Entities
Imports Common.Logging
Imports Common.Util
Imports DRANONO
Imports Common.Wizard.GUI
Imports MDT.GUI.UtilFuncs
#Disable Warning BC42326 ' Indirect reference to assembly 'MDT-PRM, Version=0.22.0.0, Culture=neutral, PublicKeyToken=null' found
Public Class frmMissions
#Enable Warning BC42326 ' Indirect reference to assembly 'MDT-PRM, Version=0.22.0.0, Culture=neutral, PublicKeyToken=null' found

    ''' <summary>
    ''' Holds the site given to its constructor. The overload of TestEntry that takes a manager runs
    ''' usability checks, and the overload without one looks for to-dos in notes.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester
        Private ReadOnly _site As Site
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function
        ''' <summary>
        ''' Missions are checked first, then mission functions. Each log is tagged with the grid it
        ''' belongs to and the item's index before it is merged. For example, the third mission
        ''' function is tagged with "gridMissionFuncs" and index 2.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
            Dim res As New Log
            For i As Integer = 0 To s.Missions.Count - 1
                Dim l As Log = Test(s.Missions(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(l, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridMissions", nav))
                res.Merge(l)
            Next
            For i As Integer = 0 To s.MissionFunctions.Count - 1
                Dim l As Log = Test(s.MissionFunctions(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(l, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridMissionFuncs", nav))
                res.Merge(l)
            Next
            Return res
        End Function
        ''' <summary>
        ''' The two Test overloads let the loops above share one shape for both item types.
        ''' </summary>
        Public Shared Function Test(m As Mission) As Log
            Return m.VerifyUsability(Nothing)
        End Function
        Public Shared Function Test(mf As MissionFunction) As Log
            Return mf.VerifyUsability(Nothing)
        End Function
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function
        ''' <summary>
        ''' Walks the same two lists with the same tagging as ErrorTest, but collects what
        ''' CheckNotesForToDos reports instead of usability results.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, s As Site) As Log
            Dim res As New Log
            For i As Integer = 0 To s.Missions.Count - 1
                Dim l As Log = TaskTest(s.Missions(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(l, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridMissions", nav))
                res.Merge(l)
            Next
            For i As Integer = 0 To s.MissionFunctions.Count - 1
                Dim l As Log = TaskTest(s.MissionFunctions(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(l, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridMissionFuncs", nav))
                res.Merge(l)
            Next
            Return res
        End Function
        Public Shared Function TaskTest(m As Mission) As Log
            ' Starts as Nothing and is passed in; only the returned Log is used.
            Dim log As Log = Nothing
            Return m.CheckNotesForToDos(log, True)
        End Function
        Public Shared Function TaskTest(mf As MissionFunction) As Log
            Dim log As Log = Nothing
            Return mf.CheckNotesForToDos(log, True)
        End Function
        Public Sub New(s As Site)
            MyBase.New
            _site = s
        End Sub
    End Class

    ''' <summary>
    ''' Gives callers the private tester through the interface, bound to the given site.
    ''' </summary>
    Public Shared Function CreateDataTester(s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function
    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)

        ' Runs after the base load, so the editor gets whatever site the base constructor stored.
        ucMissionEdit.Site = Me.mySite

        Me.ucMissionEdit.ResetToolTip(Me.toolTip)

        ' Handlers for missions already in the site are attached here; later additions come
        ' through mySite_AddedMission.
        Me.AddAllSiteHandlers()

    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        ' Detaches the handlers attached in OnLoad before the base close logic runs.
        Me.RemoveAllSiteHandlers()
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overridable Sub AddAllSiteHandlers()
        ' mySite can be Nothing when a constructor without a site was used; then no handlers are
        ' attached.
        If Not Me.mySite Is Nothing Then
            Me.AddAllMissionHandlers()
        End If
    End Sub

    Protected Overridable Sub RemoveAllSiteHandlers()
        If Not Me.mySite Is Nothing Then
            Me.RemoveAllMissionHandlers()
        End If
    End Sub

    Protected Overridable Sub AddAllMissionHandlers()
        For Each ms As Mission In Me.mySite.Missions
            Me.AddMissionHandlers(ms)
        Next
    End Sub

    Protected Overridable Sub RemoveAllMissionHandlers()
        For Each ms As Mission In Me.mySite.Missions
            Me.RemoveMissionHandlers(ms)
        Next
    End Sub

    Protected Overridable Sub AddMissionHandlers(m As Mission)
        ' Takes the same "Priority" argument as RemoveMissionHandlers, so the add and remove calls
        ' stay paired.
        UtilFuncs.AddAllValueChangeEvents(Of frmMissions, Mission)(m, Me, "Priority")
    End Sub

    Protected Overridable Sub RemoveMissionHandlers(m As Mission)
        UtilFuncs.RemoveAllValueChangeEvents(Of frmMissions, Mission)(m, Me, "Priority")
    End Sub

    ''' <summary>
    ''' Keeps the attached handlers in step with missions added or removed after load.
    ''' </summary>
    Private Sub mySite_AddedMission(ByVal sender As Site, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Mission)) Handles mySite.AddedMission
        Me.AddMissionHandlers(args.Item)
    End Sub
    Private Sub mySite_RemovedMission(ByVal sender As Site, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Mission)) Handles mySite.RemovedMission
        Me.RemoveMissionHandlers(args.Item)
    End Sub


    ''' <summary>
    ''' Each constructor passes its arguments to the matching base constructor and then builds the
    ''' designer controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site)
        MyBase.New(s)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form)
        MyBase.New(parent)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As System.Windows.Forms.Form)
        MyBase.New(s, parent)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)
        Me.InitializeComponent()
    End Sub
End Class
