' A view-managed control that adds its chart to its controls on load and, when the manager's
' current solution changes, flags a refresh for the next application idle.
Partial Public Class ucWC3DBarChart : Inherits ucViewManaged

    Public Overrides Sub RefreshContents()


    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Controls.Add(chrtWCData)
    End Sub

    Private Sub myViewMgr_ChangedCurrentSolution(sender As Object, _
                                                 args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        MyBase.NeedIdleRefresh = True

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
