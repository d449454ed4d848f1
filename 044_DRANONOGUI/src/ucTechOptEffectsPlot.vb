Imports System.Reflection
Imports C1.Win.C1Chart

Namespace Controls

    ''' <summary>
    ''' A chart of the multiplier that one technology suboption applies to one value of a model
    ''' entity (a component's downtime or failure rate, a function's MOP) over the suboption's
    ''' timeframe. <see cref="frmVisModelTechOptEffects"/> hosts one per suboption and scrolls their
    ''' time axes together.
    ''' </summary>
    ''' <remarks>
    ''' The multiplier is read through the suboption's indexed properties that the derived plot
    ''' names, the same ones the suboption editor reads: a flag that tells whether the suboption
    ''' affects the entity and the multiplier itself. A suboption that has neither leaves the value
    ''' unchanged (multiplier 1).
    ''' </remarks>
    Public Class ucTechOptEffectsPlot
        Inherits UserControl

        Private ReadOnly _chart As New C1Chart()
        Private ReadOnly _subOpt As TechnologySuboption
        Private _showsEffects As Boolean

        ''' <summary>The chart that draws the effects.</summary>
        Public ReadOnly Property Chart As C1Chart
            Get
                Return _chart
            End Get
        End Property

        ''' <summary>The suboption whose effects are drawn.</summary>
        Public ReadOnly Property Suboption As TechnologySuboption
            Get
                Return _subOpt
            End Get
        End Property

        ''' <summary>Whether the suboption changes the value at any time of its timeframe.</summary>
        Public ReadOnly Property ShowsEffects As Boolean
            Get
                Return _showsEffects
            End Get
        End Property

        Protected Sub New()
            _chart.Dock = DockStyle.Fill
            Controls.Add(_chart)
        End Sub

        ''' <param name="entity">The entity whose value the suboption multiplies.</param>
        ''' <param name="subOpt">The suboption.</param>
        ''' <param name="entityType">The index type of the suboption's effect properties.</param>
        ''' <param name="effectsPropName">The suboption's indexed Boolean property telling whether it affects the entity.</param>
        ''' <param name="multPropName">The suboption's indexed Double property holding the multiplier.</param>
        ''' <param name="valueName">The name of the multiplied value, for the axis title.</param>
        Protected Sub New(entity As Object, subOpt As TechnologySuboption, entityType As Type,
                          effectsPropName As String, multPropName As String, valueName As String)
            Me.New()
            _subOpt = subOpt
            Dim mult As Double = 1.0
            If entity IsNot Nothing AndAlso subOpt IsNot Nothing Then
                Dim effProp As PropertyInfo = subOpt.GetType().GetProperty(effectsPropName, New Type() {entityType})
                Dim multProp As PropertyInfo = subOpt.GetType().GetProperty(multPropName, New Type() {entityType})
                If effProp IsNot Nothing AndAlso multProp IsNot Nothing AndAlso
                   CBool(effProp.GetValue(subOpt, New Object() {entity})) Then
                    mult = CDbl(multProp.GetValue(subOpt, New Object() {entity}))
                End If
            End If
            _showsEffects = (mult <> 1.0)

            ' One point per period of the suboption's timeframe.
            Dim dates As New List(Of Date)
            If subOpt IsNot Nothing AndAlso subOpt.InnerTimeProvider IsNot Nothing Then
                dates.AddRange(subOpt.InnerTimeProvider.EnumerateTimeframe())
            End If
            Dim xs As Date() = dates.ToArray()
            Dim ys As Double() = Enumerable.Repeat(mult, xs.Length).ToArray()

            With _chart
                .Header.Text = If(subOpt Is Nothing, String.Empty, subOpt.StringID)
                .ChartGroups.Group0.ChartType = Chart2DTypeEnum.Step
                Dim series As ChartDataSeries = .ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
                series.Label = valueName & " multiplier"
                series.X.CopyDataIn(xs)
                series.Y.CopyDataIn(ys)
                .ChartArea.AxisX.AnnoFormat = FormatEnum.DateShort
                .ChartArea.AxisX.ScrollBar.Visible = True
                .ChartArea.AxisY.Text = valueName & " multiplier"
            End With
        End Sub

    End Class

    ''' <summary>The effects of a suboption on a component's downtime.</summary>
    Public Class ucTechOptCompDTEffectsPlot
        Inherits ucTechOptEffectsPlot

        Public Sub New(comp As Component, subOpt As TechnologySuboption)
            MyBase.New(comp, subOpt, GetType(ModelComponent), "EffectsComponentDowntime", "StaticComponentDowntimeMultiplier", "Downtime")
        End Sub
    End Class

    ''' <summary>The effects of a suboption on a component's failure rate.</summary>
    Public Class ucTechOptCompFREffectsPlot
        Inherits ucTechOptEffectsPlot

        Public Sub New(comp As Component, subOpt As TechnologySuboption)
            MyBase.New(comp, subOpt, GetType(ModelComponent), "EffectsComponentFailureRate", "StaticComponentFailureRateMultiplier", "Failure Rate")
        End Sub
    End Class

    ''' <summary>The effects of a suboption on a function's MOP.</summary>
    Public Class ucTechOptFunctionMOPEffectsPlot
        Inherits ucTechOptEffectsPlot

        Public Sub New(func As [Function], subOpt As TechnologySuboption)
            MyBase.New(func, subOpt, GetType([Function]), "EffectsFunctionMOP", "StaticFunctionMOPMultiplier", "MOP")
        End Sub
    End Class

End Namespace
