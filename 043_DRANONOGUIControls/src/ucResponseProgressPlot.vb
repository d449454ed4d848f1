' A progress chart that counts as configured only once a response-set extractor is set. It
' requests an immediate redraw whenever that extractor is replaced or the view manager reports a
' new main solver run.
Imports System.ComponentModel
Imports Common
Imports Common.Events
Imports DRANONO.Eventing

Public Class ucResponseProgressPlot
    Inherits ucProgressChart

    Private _respSetExtract As IResponseSetExtractor

    <Browsable(False)>
    Public Property ResponseSetExtractor() As IResponseSetExtractor
        Get
            Return _respSetExtract
        End Get
        Set(ByVal value As IResponseSetExtractor)
            ' Assigning the same extractor again returns early, so no redundant refresh is
            ' requested.
            If value Is _respSetExtract Then Return
            _respSetExtract = value
            NeedImmediateRefresh = True
        End Set
    End Property


    Protected Overrides ReadOnly Property IsConfigured() As Boolean
        Get
            ' With no extractor set, the chart reports itself unconfigured even when the base
            ' settings are complete.
            Return MyBase.IsConfigured AndAlso Not _respSetExtract Is Nothing
        End Get
    End Property



    Private Sub myViewMgr_MainSolverRunInfoChanged _
            (ByVal sender As ResultViewManager, _
             ByVal args As ModifiedValueEventArgs(Of SolverRunInfo)) _
            Handles myViewMgr.MainSolverRunInfoChanged
        'The main solver info has changed -- set a flag 
        'indicating we ought to update the display now
        NeedImmediateRefresh = True
    End Sub

End Class
