' Shows a mission diagram for the view manager's current solution. Loading and solution changes
' request an idle refresh, while resizing requests an immediate one. RefreshContents hands the
' solution's realized site to the mission diagram control.
Imports Common.Events
Imports DRANONO.GUI.Controls
Imports DRANONO

Public Class ucSolutionMissionDiagram
    Inherits ucViewManaged

    Public Overrides Sub RefreshContents()
        Me.ReloadDiagram()
    End Sub

    ''' <summary>
    ''' Ignored while the mission diagram control does not exist.
    ''' </summary>
    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        If Me.ucMissDiagram IsNot Nothing Then
            Me.ucMissDiagram.ResetToolTip(newTip)
        End If
    End Sub
    ''' <summary>
    ''' The resize handler is attached only at run time, never in the designer.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)
        If Not Me.DesignMode Then 'MDI adds a resize event when a form is displayed
            Me.NeedIdleRefresh = True
            AddHandler Me.Resize, AddressOf Me.me_Resize
        End If

    End Sub

    Protected Sub ReloadDiagram()

        If Me.myViewMgr IsNot Nothing Then
            Dim solutionConfig As SiteUpgradeConfiguration = TryCast(Me.myViewMgr.CurrentSolution, SiteUpgradeConfiguration)
            Dim realizedSite As SiteRealization = solutionConfig?.RealizedSite

            ' Assigned even when the site is Nothing, because the solution is not a
            ' SiteUpgradeConfiguration or has no realized site, so the mission diagram is cleared
            ' instead of keeping the previous site.
            Me.ucMissDiagram.SiteRealization = realizedSite
        End If

    End Sub

    ''' <summary>
    ''' Marks an idle refresh rather than reloading within the event.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged

        Me.NeedIdleRefresh = True

    End Sub

    Private Sub me_Resize(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.NeedImmediateRefresh = True

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
