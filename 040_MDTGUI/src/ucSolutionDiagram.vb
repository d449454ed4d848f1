' Hosts a diagram control that shows the view manager's current solution. Loading, a change of
' current solution and resizing only set the base class refresh flags. RefreshContents then
' rebuilds the diagram from the solution's realized site. The diagram control is given the view
' manager after each initialization.
Imports Common.Events
Imports DRANONO.GUI.Controls
Imports DRANONO
Imports DRANONO.Common

Public Class ucSolutionDiagram
    Inherits DRANONO.GUI.Controls.ucViewManaged

    Public Property SolConfigToolStripItems() As SolConfigToolStripItems

    Public Overrides Sub RefreshContents()
        Me.ReloadDiagram()
    End Sub

    ''' <summary>
    ''' Passes the new tooltip on to the diagram, and does nothing if no diagram exists yet.
    ''' </summary>
    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        If Me.currentDiagram IsNot Nothing Then
            Me.currentDiagram.ResetToolTip(newTip)
        End If
    End Sub


    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not Me.DesignMode Then 'MDI adds a resize event when a form is displayed
            Me.NeedIdleRefresh = True
            AddHandler Me.Resize, AddressOf Me.me_Resize
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless the current solution is a SiteUpgradeConfiguration with a realized site,
    ''' so the previous diagram stays on screen otherwise.
    ''' </summary>
    Protected Sub ReloadDiagram()
        If Me.myViewMgr IsNot Nothing Then
            Dim solutionConfig As SiteUpgradeConfiguration = TryCast(Me.myViewMgr.CurrentSolution, SiteUpgradeConfiguration)
            Dim realizedSite As SiteRealization = solutionConfig?.RealizedSite

            If realizedSite IsNot Nothing Then
                ' Only the first microgrid realization of the site is drawn; any further
                ' microgrids are ignored by this control.
                Me.currentDiagram.Initialize(solutionConfig, realizedSite.MicrogridRealizations(0).Microgrid)
                Me.currentDiagram.CurrentViewManager = Me.myViewMgr
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only marks an idle refresh instead of reloading at once.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub me_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Me.NeedImmediateRefresh = True
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
