' Defines the concrete chart proxies that open result views for a ResultViewManager, one class per
' kind of form. Each ShowChart override builds a new form from the parent form and the inherited
' ViewManager. It may also pass state the proxy captured at construction: a response function, a
' response tag, the inherited DataExtractor or a manual-editing proxy. It then registers the form
' through SetChartForm, shows it modelessly and returns it. Constructors forward title, view
' manager, extractor and initial visibility to the base class, and several of them pass Nothing
' for the extractor. ManualEditingPlotProxy differs in taking its inputs from settable properties,
' and ViewManagerPlotProxy hands a ManualEditingPlotProxy on to its form.
Imports Common.Identified

Public Class ManualEditingPlotProxy
    Inherits BasicProgressChartProxyImpl

    ''' <summary>
    ''' The constructor does not set this; the caller assigns it before ShowChart, which passes it
    ''' unchanged to whichever editing form it builds.
    ''' </summary>
    Public Property DesignSpace As DesignSpace

    ''' <summary>
    ''' Must be assigned before ShowChart, which reads InitialConfiguration.RunInfo.Solver with no
    ''' null check; left as Nothing, ShowChart throws a NullReferenceException.
    ''' </summary>
    Public Property InitialConfiguration As ResultViewManager.SolutionInfo

    ''' <summary>
    ''' Every call builds a new form, and no earlier form is reused. The form is registered with the
    ''' proxy before it is shown, as in every proxy here. A model solver's solution holds only its
    ''' model, so it is edited in the model's own editor.
    ''' </summary>
    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As Windows.Forms.Form
        ' TryCast yields Nothing when the solver is not an IModelSolver, and also when no solver
        ' is set, and either case selects the schedule editor below.
        Dim modSolvr As IModelSolver = TryCast(InitialConfiguration.RunInfo.Solver, IModelSolver)
        ' The CType gives both branches of If the common type Form, so two unrelated editor
        ' classes can share one variable; only the model branch also passes the solver's Model.
        Dim chartForm As Windows.Forms.Form = If(modSolvr Is Nothing, New frmEditSchedules(mdiParent, ViewManager, Me.DesignSpace, InitialConfiguration),
                                                 CType(New frmEditModelSchedule(mdiParent, ViewManager, modSolvr.Model, Me.DesignSpace, InitialConfiguration), Windows.Forms.Form))
        SetChartForm(chartForm)
        ' Show is modeless, so ShowChart returns at once while the form stays open, and the caller
        ' gets the same form that was registered.
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String,
                   ByVal vs As ResultViewManager,
                   Optional ByVal initVisible As Boolean = False)
        ' No extractor goes to the base; both editors are built from DesignSpace and
        ' InitialConfiguration instead.
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

Public Class ParetoPlotProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form
        ' The form is built from the parent and the view manager only.
        Dim chartForm As New frmParetoPlot(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   ByVal de As IResponseSetExtractor, Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, de, initVisible)
    End Sub
End Class

Public Class RespFuncGroupPCCPlotProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form
        Dim chartForm As New frmRespFuncGroupPCC(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    'pcc display does not use DataExtractor, DataExtractor Type can be "Nothing"
    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

Public Class RespFuncPCCPlotProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Unlike the group PCC form, this form also receives the inherited DataExtractor alongside
        ' the view manager.
        Dim chartForm As New frmRespFuncPCC(mdiParent, ViewManager, DataExtractor)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
    ByVal vs As ResultViewManager, _
    ByVal de As IResponseSetExtractor, Optional ByVal initVisible As Boolean = False)
        ' The extractor handed to the base here is the one the chart form reads back through
        ' DataExtractor in ShowChart.
        MyBase.New(title, vs, de, initVisible)
    End Sub
End Class

''' <summary>
'''    ResponsePlotProxy displays response function selected from ResponseFunctionView
''' </summary>
''' <remarks></remarks>
Public Class ResponseProgressChartProxy
    Inherits BasicProgressChartProxyImpl

    ''' <summary>
    ''' ReadOnly and set once in the constructor, so every form this proxy opens shows the same
    ''' response function.
    ''' </summary>
    Private ReadOnly _respFunc As ResponseFunction

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Both the captured response function and the inherited DataExtractor reach the form, so a
        ' proxy is bound to one function for its whole life.
        Dim chartForm As New frmResponseFuncProgressPlot(mdiParent, ViewManager, _respFunc, DataExtractor)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   ByVal respFunc As ResponseFunction, _
                   ByVal de As IResponseSetExtractor, Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, de, initVisible)
        _respFunc = respFunc
    End Sub

End Class

Public Class ResponseViewerPlotProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' The viewer form takes only the parent and the view manager; no extractor or selection is
        ' passed.
        Dim chartForm As New frmResponseViewer(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub

End Class

Public Class ScheduleChartProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Builds the plain roadmap form; ScheduleWithOverlayChartProxy follows the same steps with
        ' the overlay variant.
        Dim chartForm As New frmRoadmap(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

Public Class ScheduleWithOverlayChartProxy

    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Same steps as ScheduleChartProxy, differing only in the form class created.
        Dim chartForm As New frmRoadmapWithOverlay(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

''' <summary>
''' Class defining how a the solution text form is created. 
''' This class is instantiated directly instead of being inherited from. Changes to the 
''' specialization of the schedule chart form will impact the specialization of the form, not
''' this proxy class
''' </summary>
''' <remarks></remarks>
Public Class SolutionTextProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' The text form is built from the view manager alone, matching the Nothing extractor in
        ' the constructor.
        Dim chartForm As New frmSolutionText(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

Public Class SuboptionFilterChecksPlotProxy
    Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' The filter-checks form takes only the parent and the view manager.
        Dim chartForm As New frmSuboptFilterChecks(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub
End Class

''' <summary>
'''    TransformedResponsePlotProxy displays transformed response function, there are four transformed responses:
''' Rate of change of response function (specified by tag)
''' Cumulative sum of the response function (specified by tag)
''' Differenced of the response function (specified by tag)
''' Rescaled Differenced and Cumulative Sum of the response function (Specified by tag)
''' </summary>
''' <remarks></remarks>
Public Class TransformedResponseProgressChartProxy
    Inherits BasicProgressChartProxyImpl

    ''' <summary>
    ''' ReadOnly and fixed at construction; the tag is handed to the form without any check here, so
    ''' the form alone decides which transformed response it plots.
    ''' </summary>
    Private ReadOnly _respTag As String

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' The tag and the inherited DataExtractor both go to the form, so one proxy always plots
        ' the same transformed response.
        Dim chartForm As New frmTransformedResponseProgressPlot(mdiParent, ViewManager, _respTag, DataExtractor)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   ByVal respTag As String, _
                   ByVal de As IResponseSetExtractor, Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, de, initVisible)
        _respTag = respTag
    End Sub

End Class

Public Class UsageHistogramPlotProxy : Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Builds the usage frequency form from the parent and the view manager only.
        Dim chartForm As New frmSuboptFreqPlot(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub

End Class

Public Class UsageTimingPlotProxy : Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' Builds the usage timing form from the parent and the view manager only.
        Dim chartForm As New frmSuboptTiming(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, Nothing, initVisible)
    End Sub

End Class

Public Class ViewManagerPlotProxy : Inherits BasicProgressChartProxyImpl

    ''' <summary>
    ''' Being ReadOnly, the same ManualEditingPlotProxy instance is passed to every view manager
    ''' form this proxy opens, so they all share one manual-editing proxy and its DesignSpace and
    ''' InitialConfiguration.
    ''' </summary>
    Private ReadOnly _manualProxy As ManualEditingPlotProxy
    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        Dim chartForm As New frmViewManager(mdiParent, ViewManager, _manualProxy)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, _
                   ByVal manualProxy As ManualEditingPlotProxy, _
                   ByVal de As IResponseSetExtractor, Optional ByVal initVisible As Boolean = False)

        MyBase.New(title, vs, de, initVisible)
        _manualProxy = manualProxy
    End Sub

End Class

Public Class WC3DChartProxy : Inherits BasicProgressChartProxyImpl

    Public Overrides Function ShowChart(ByVal mdiParent As System.Windows.Forms.Form) As System.Windows.Forms.Form

        ' The weakest-condition form is built from the view manager alone; it connects that
        ' manager to its chart control when it loads.
        Dim chartForm As New frmWeakestCondition(mdiParent, ViewManager)
        SetChartForm(chartForm)
        chartForm.Show()
        Return chartForm
    End Function

    Public Sub New(ByVal title As String, _
                   ByVal vs As ResultViewManager, ByVal de As IResponseSetExtractor, _
                   Optional ByVal initVisible As Boolean = False)
        MyBase.New(title, vs, de, initVisible)
    End Sub
End Class
