''' <summary>
''' The dependency analyses of a view manager's current configuration: hosts a
''' <see cref="ucDependencyGantt"/> whose extractors follow the main system of systems of the
''' view manager.
''' </summary>
Public Class ucDependencyAnalyses
    Inherits ucViewManaged

    Private ReadOnly _gantt As ucDependencyGantt
    Private _sos As SystemOfSystems

    ''' <summary>
    ''' Passes the manager on to the hosted Gantt view and rebuilds its extractors.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        Dim sos As SystemOfSystems = If(myViewMgr Is Nothing, Nothing, myViewMgr.MainSystemOfSystems)
        If sos IsNot _sos Then
            _sos = sos
            _gantt.ResponseSetExtractor = If(sos Is Nothing, Nothing, New MultiSameSOSResponseSetExtractor(sos))
            _gantt.UpgradeMapProviderExtractor = If(sos Is Nothing, Nothing, New MultiSameSOSUpgradeMapProviderExtractor(sos))
        End If
        _gantt.ViewManager = myViewMgr
    End Sub

    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        MyBase.OnViewManagerChanged(prevMgr)
        RefreshContents()
    End Sub

    Public Sub New()
        MyBase.New()
        _gantt = New ucDependencyGantt()
        _gantt.Name = "ucDepGantt"
        _gantt.Dock = DockStyle.Fill
        Me.Controls.Add(_gantt)
        Me.Name = "ucDependencyAnalyses"
    End Sub
End Class
