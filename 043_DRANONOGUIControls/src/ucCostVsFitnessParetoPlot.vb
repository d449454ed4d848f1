Imports Common.ChartFX
Imports Town.Beret.General.TMO.Util
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments

Imports System.Windows.Forms

Imports Common.Events
Imports Common.Collections
Imports Common.Databinding
''' <summary>
''' The ucCostVsFitnessParetoPlot is a control used to display a plot of optimized solutions as overall cost vs.
''' overall fitness. This provides a perspective of the best solutions from different angles and allows for better 
''' decision making. The pareto plot can be connected to an IterationDataSet inside the 
''' TMO.GUI.Controls.SchedulingOptimizationForm. When the user clicks a point in the pareto plot the form updates the
''' variable objects stored in the OCL and cap specs. The user can also select a point in the grid view showing the
''' optimized solutions in the form and the corresponding point in the pareto chart will be highlighted. 
''' 
''' The highlighted points are exposed with a collection that can be accessed
''' and used to highlight points from a parent form when the selected solution is changed in the grid view.
''' </summary>
Partial Class ucCostVsFitnessParetoPlot : Inherits UserControl
    ''' <summary>
    ''' Color used to denote infeasible solutions.
    ''' </summary>
    Private Shared ReadOnly INFEAS_COLOR As Color = Color.Red

    ''' <summary>
    ''' Color used to denote feasible solutions.
    ''' </summary>
    Private Shared ReadOnly FEAS_COLOR As Color = Color.Green

    ''' <summary>
    ''' Color used for the max fitness UC
    ''' </summary>
    Private Shared ReadOnly OPTIMAL_COLOR As Color = Color.DodgerBlue

    ''' <summary>
    ''' Event Handler that notifies parent form that user has selected a point on the 
    ''' plot. The form should update variable state objects based on the selected solution,
    ''' if applicable.
    ''' </summary>
    Public Event PointSelected As Common.Events.UtilFuncs.EventHandler(Of Object, SingleValueEventArgs(Of SOSUpgradeConfiguration))

    ''' <summary>
    ''' Collection of all solutions to be plotted.
    ''' </summary>
    Private ReadOnly _allSols As New UIDDictionary(Of SOSUpgradeConfiguration, Integer)(100)

    ''' <summary>
    ''' Collection of all solutions to be plotted.
    ''' </summary>
    Private ReadOnly _allIndices As New Dictionary(Of Integer, SOSUpgradeConfiguration)(100)

    ''' <summary>
    ''' Collection of all visible solutions to be plotted.
    ''' </summary>
    Private ReadOnly _visSols As New List(Of SOSUpgradeConfiguration)(0)
    ''' <summary>
    ''' Flag that indicates whether or not to display feasible and infeasible
    ''' solutions.
    ''' </summary>
    Private _showAll As Boolean = True

    ''' <summary>
    ''' Stores the FitnessSol with the maximum overall fitness value. We highlight this point on the pareto chart.
    ''' </summary>
    Private _maxOverallUC As SOSUpgradeConfiguration

    ''' <summary>
    ''' Indices of the currently highlighted points.
    ''' </summary>
    Private _hilitedPoints As HighlightedPointsCollection

    ''' <summary>
    ''' Gets/sets the response set extractor to use to extract result values.
    ''' </summary>
    ''' <remarks>The extractor can be changed/updated at any time.  The UC has no problem
    ''' with its internal data becoming inconsistent due to changes to the ResponseSetExtractor.</remarks>
    Public Property ResponseSetExtractor() As IResponseSetExtractor

    ''' <summary>
    ''' Indicates whether only feasible points should be shown or not.
    ''' </summary>
    Public Property ShowOnlyFeasible As Boolean
        Get
            Return Not _showAll
        End Get
        Set(value As Boolean)
            ' Redraws only on an actual change. ResetRadios then makes the buttons match when
            ' the property is set from code.
            If _showAll <> (Not value) Then
                _showAll = (Not value)
                RedrawChart()
                ResetRadios()
            End If
        End Set
    End Property

    Public ReadOnly Property HighlightedPoints As Common.Collections.ICollection(Of Integer)
        Get
            ' The host reads and edits highlights through this collection, and each change
            ' redraws the highlights immediately.
            Return Me._hilitedPoints
        End Get
    End Property

#Region " Nested Class HighlightedPointsCollection "
    ''' <summary>
    ''' Class used to track and update our HilitedPoints collection whenever changes are made
    ''' to it.
    ''' </summary>
    ''' <remarks>This class allows a pareto plot to pass the TMO.SimulationConfiguration 
    ''' indices of currently highlighted points back to the parent form.  It also allows the parent
    ''' form to add new points to be highlighted or remove and existing highlights from updates
    ''' in the selected result.</remarks>
    Private Class HighlightedPointsCollection : Implements Common.Collections.ICollection(Of Integer)
        ''' <summary>
        ''' Collection used to store highlighted points.
        ''' </summary>
        Private ReadOnly _guts As New HashSet(Of Integer)(10)

        ''' <summary>
        ''' The pareto plot we use to respond to changes.
        ''' </summary>
        Private ReadOnly _plot As ucCostVsFitnessParetoPlot

        Public Function Contains(item As Integer) As Boolean Implements Common.Collections.ICollection(Of Integer).Contains, System.Collections.Generic.ICollection(Of Integer).Contains, Common.Collections.IReadOnlyCollection(Of Integer).Contains
            Return Me._guts.Contains(item)
        End Function

        Public Function Contains(item As Integer, comparer As IEqualityComparer(Of Integer)) As Boolean Implements Common.Collections.IReadOnlyCollection(Of Integer).Contains
            Return Me._guts.Contains(item)
        End Function

        Public ReadOnly Property Count As Integer Implements Common.Collections.ICollection(Of Integer).Count, System.Collections.Generic.ICollection(Of Integer).Count, System.Collections.Generic.IReadOnlyCollection(Of Integer).Count
            Get
                Return Me._guts.Count
            End Get
        End Property

        Public Sub CopyTo(array() As Integer, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Integer).CopyTo, Common.Collections.IReadOnlyCollection(Of Integer).CopyTo
            Me._guts.CopyTo(array, arrayIndex)
        End Sub

        Public Sub Add(item As Integer) Implements Common.Collections.ICollection(Of Integer).Add
            ' Duplicates are ignored, and the plot is refreshed only when the set actually
            ' changes.
            If Not Me._guts.Contains(item) Then
                Me._guts.Add(item)
                Me._plot.RefreshHighlights()
            End If
        End Sub

        Public Sub Clear() Implements Common.Collections.ICollection(Of Integer).Clear
            ' Clear always refreshes, even when the set was already empty.
            Me._guts.Clear()
            Me._plot.RefreshHighlights()
        End Sub

        Private ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of Integer).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function Remove(item As Integer) As Boolean Implements Common.Collections.ICollection(Of Integer).Remove
            Dim result As Boolean = Me._guts.Remove(item)
            ' Refreshes only when the item was present.
            If result Then
                Me._plot.RefreshHighlights()
            End If
            Return result
        End Function

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Integer) Implements Common.Collections.ICollection(Of Integer).GetEnumerator
            Return Me._guts.GetEnumerator()
        End Function

        Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me._guts.GetEnumerator()
        End Function

        ''' <summary>
        ''' Constructs a new collection.
        ''' </summary>
        ''' <param name="forPlot">The plot to which this belongs.</param>
        Public Sub New(forPlot As ucCostVsFitnessParetoPlot)
            Me._plot = forPlot
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Connect the chart to the data.
    ''' </summary>
    Public Sub SetSolutions(allData As IterationDataSet, iteration As Integer)
        ' Ensure the dataset is locked for reading
        allData.LockForReading(-1)

        ' The Finally block releases the reading lock even if reading the iteration's data
        ' throws.
        Try
            ' Set the solutions with the dataset
            Solutions = allData.DataItems(iteration)
            ' Release the lock
        Finally
            allData.ReleaseReadingLock()
        End Try
    End Sub

    Public Sub SetSolutions(allSols As IReadOnlyCollection(Of SOSUpgradeConfiguration))
        Me._allSols.Clear()
        Me._allIndices.Clear()

        Dim i As Integer = 0
        ' A strict greater-than keeps the first solution on ties. If no solution has "Overall
        ' Fitness", _maxOverallUC stays Nothing and no point is drawn in the optimal color.
        Dim maxFitness As Double = Double.MinValue : Me._maxOverallUC = Nothing
        For Each uc As SOSUpgradeConfiguration In allSols
            Me._allSols.Add(uc, i)
            Me._allIndices.Add(i, uc)

            Dim fitness As Double = 0
            If uc.TransformedResponses.TryGetValue("Overall Fitness", fitness) Then
                If fitness > maxFitness Then
                    maxFitness = fitness
                    Me._maxOverallUC = uc
                End If
            End If
            i += 1
        Next
        RedrawChart()
    End Sub

    ''' <summary> Solutions returned from optimization run </summary>
    Public WriteOnly Property Solutions As IReadOnlyList(Of IterationData)
        Set(value As IReadOnlyList(Of IterationData))
            Me._allSols.Clear()
            Me._allIndices.Clear()

            If value IsNot Nothing Then
                Dim totalSols As Integer = 0
                For Each iter As IterationData In value
                    totalSols += iter.Configurations.Count
                Next

                Dim maxFitness As Double = Double.MinValue : Me._maxOverallUC = Nothing
                Dim i As Integer = 0
                ' Indices run continuously across all iterations. For example, iterations
                ' holding 3 and 2 configurations give indices 0 to 4, labelled 1 to 5 on the
                ' chart.
                For Each iter As IterationData In value
                    For Each sol As SOSUpgradeConfiguration In iter.Configurations
                        Me._allSols.Add(sol, i)
                        Me._allIndices.Add(i, sol)

                        Dim fitness As Double = 0
                        If sol.TransformedResponses.TryGetValue("Overall Fitness", fitness) Then
                            If fitness > maxFitness Then
                                maxFitness = fitness
                                Me._maxOverallUC = sol
                            End If
                        End If
                        i += 1
                    Next
                Next
            End If
            RedrawChart()
        End Set
    End Property

    ''' <summary>
    ''' Redraws the chart after updating any settings.
    ''' </summary>
    ''' <remarks>Should be called whenever Solutions or ChartResponse is changed.</remarks>
    Public Sub RedrawChart()
        ' Clearing to one series with no points means an empty solution set leaves an empty
        ' chart.
        Me.chrtPareto.Data.Series = 1
        Me.chrtPareto.Data.Points = 0
        Me._visSols.Clear()

        If Me._allSols IsNot Nothing AndAlso Me._allSols.Count Then
#Region "Figure out bounds for Chart and loop through our SimulationConfigurations and assign to points on the chart"
            Dim maxOverallCost As Double = Double.MinValue
            Dim minOverallCost As Double = Double.MaxValue
            Dim maxPerformanceFitness As Double = Double.MinValue
            Dim minPerformanceFitness As Double = Double.MaxValue

            Dim i As Integer = 0
            Dim xArr As IDataArray = Me.chrtPareto.Data.X
            Dim yArr As IDataArray = Me.chrtPareto.Data.Y
            ' Only solutions with both "Performance Fitness" and "Cost Fitness" get a point.
            ' Because i only advances when a point is written, chart point i always matches
            ' _visSols(i). Tooltips, labels, clicks and highlights all rely on this mapping.
            For Each uc As SOSUpgradeConfiguration In Me._allSols.Keys
                ' ResponseSetExtractor must be set before any redraw. The parameterless
                ' constructor leaves it Nothing.
                Dim respSet As ResponseSet = Me.ResponseSetExtractor.ResponseSet(uc, Nothing)
                Dim infeasibleSol As Boolean = respSet.HasAnyLimitViolations(False, True)

                If Me._showAll OrElse Not infeasibleSol Then
                    Dim ovFitnessValue As Double = 0
                    Dim ovCostValue As Double = 0

                    If respSet.TransformedResponses.TryGetValue("Performance Fitness", ovFitnessValue) _
                       AndAlso respSet.TransformedResponses.TryGetValue("Cost Fitness", ovCostValue) Then

                        maxOverallCost = Math.Max(maxOverallCost, ovCostValue)
                        minOverallCost = Math.Min(minOverallCost, ovCostValue)
                        maxPerformanceFitness = Math.Max(maxPerformanceFitness, ovFitnessValue)
                        minPerformanceFitness = Math.Min(minPerformanceFitness, ovFitnessValue)

                        xArr(0, i) = ovFitnessValue
                        yArr(0, i) = ovCostValue

                        Dim attributes As PointAttributes = Me.chrtPareto.Points(0, i)
                        ' Infeasible takes precedence, so the best-fitness solution is drawn
                        ' red rather than blue if it violates a limit.
                        If infeasibleSol Then
                            attributes.Color = INFEAS_COLOR
                        ElseIf (uc Is Me._maxOverallUC) Then
                            attributes.Color = OPTIMAL_COLOR
                        Else
                            attributes.Color = FEAS_COLOR
                        End If

                        Me._visSols.Add(uc)
                        i += 1
                    End If
                End If
            Next
            ' Points was reset to 0 above and the values were written by index. Setting the
            ' count last trims the series to exactly the visible solutions.
            Me.chrtPareto.Data.Points = Me._visSols.Count

            ' The bounds start at the extreme Double values and only move when a point is
            ' added. Zooming is therefore skipped when nothing is visible, so those starting
            ' values never reach the axes.
            If Me._visSols.Count > 0 Then
                Common.ChartFX.UtilFuncs.AutoZoom(minOverallCost, maxOverallCost, Me.chrtPareto.AxisY, True, 0, True, 1000.0#)
                Common.ChartFX.UtilFuncs.AutoZoom(minPerformanceFitness, maxPerformanceFitness, Me.chrtPareto.AxisX, True, 0, True, 1000.0#)
            End If
#End Region
        End If
    End Sub

    ''' <summary>
    ''' Exports the current chart to the clipboard.
    ''' </summary>
    Public Sub CopyChartToClipboard()
        Me.chrtPareto.Export(FileFormat.Metafile)
    End Sub

    ''' <summary>
    ''' Everyone wants a pretty background.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The pane background is set before MyBase.OnLoad so that it is in place when the base
        ' load runs.
        Dim mainPane As Pane = Me.chrtPareto.Panes(0)
        If Not Me.DesignMode Then
            Dim gradientBackground As New ChartFX.WinForms.Adornments.GradientBackground( _
                                ChartFX.WinForms.Adornments.GradientType.VerticalCenter)
            ' An alpha of 128 makes these gradient stops half transparent.
            gradientBackground.Colors(0) = Color.FromArgb(CType(128, Byte), CType(0, Byte), CType(64, Byte), CType(64, Byte))
            gradientBackground.Colors(1) = Color.FromArgb(CType(128, Byte), CType(64, Byte), CType(128, Byte), CType(128, Byte))
            gradientBackground.Colors(2) = Color.FromArgb(CType(128, Byte), CType(200, Byte), CType(230, Byte), CType(230, Byte))
            gradientBackground.Colors(3) = Color.White
            gradientBackground.Angle = 315

            mainPane.Background = gradientBackground
        End If
        MyBase.OnLoad(e)

        If Not Me.DesignMode Then
            ' Parenting the radio buttons to the chart lets their transparent backgrounds show
            ' the chart behind them. BringToFront keeps them above the plot area.
            Me.rbShowAll.Parent = Me.chrtPareto
            Me.rbShowFeas.Parent = Me.chrtPareto

            Me.rbShowAll.BringToFront()
            Me.rbShowFeas.BringToFront()
        End If

        Me.ResetRadios()

        ' Applies any highlights the host added before the control was loaded.
        Me.RefreshHighlights()

        Me.chrtPareto.AxisY.Notify = True
        Me.chrtPareto.Series(0).PointLabels.Visible = True
        Me.chrtPareto.LegendBox.Visible = False
        Me.chrtPareto.Data.Points = Me._visSols.Count
    End Sub

    ''' <summary>
    ''' Basically re-set's the highlight points.
    ''' </summary>
    Protected Sub RefreshHighlights()
        ' Clearing first and turning dimming off means that only the current contents of
        ' HighlightedPoints are shown, and the other points keep full color.
        Me.chrtPareto.Highlight.ClearHighlight(Nothing)
        Me.chrtPareto.Highlight.Dimmed = False
        If Me._hilitedPoints.Count Then
            Dim highlight As HighlightAttributes = Me.chrtPareto.Highlight

            For Each hilitedIdx As Integer In Me._hilitedPoints
                Dim uc As SOSUpgradeConfiguration = Nothing
                ' Highlight entries are 1-based configuration numbers, the same numbers shown
                ' in the point labels, so one is subtracted before looking up the 0-based
                ' index. For example, highlight 5 finds the solution at index 4.
                If Me._allIndices.TryGetValue(hilitedIdx - 1, uc) Then
                    ' Highlighted solutions that are hidden by the feasible-only filter, or
                    ' skipped for lack of fitness values, have no chart point and are ignored.
                    Dim visIndex As Integer = Me._visSols.IndexOf(uc, Nothing)
                    If visIndex <> -1 Then highlight.HighlightItem(Me.chrtPareto.Points(0, visIndex))
                End If
            Next
        End If
    End Sub

    Private Sub chrtPareto_GetPointLabel(sender As Object, e As ChartFX.WinForms.PointLabelEventArgs) Handles chrtPareto.GetPointLabel
        Dim ptIndex As Integer = e.Point
        ' The chart can ask for labels beyond the visible points, so those get no text.
        If ptIndex < Me._visSols.Count Then
            Dim uc As SOSUpgradeConfiguration = Me._visSols.Item(ptIndex)
            Dim idx As Integer = Me._allSols.Item(uc)

            ' Labels are 1-based, and a trailing "*" marks a point whose number is in
            ' HighlightedPoints.
            e.Text = (idx + 1).ToString()

            If Me._hilitedPoints.Contains(idx + 1) Then
                e.Text &= "*"
            End If
        End If

    End Sub

    Private Sub chrtPareto_GetTip(sender As Object, e As ChartFX.WinForms.GetTipEventArgs) Handles chrtPareto.GetTip
        If e.HitType = HitType.Point Then
            Dim pointIdx As Integer = e.Point

            If pointIdx < Me._visSols.Count Then
                Dim uc As SOSUpgradeConfiguration = Me._visSols.Item(pointIdx)
                Dim idx As Integer = Me._allSols.Item(uc)
                Dim respSet As ResponseSet = Me.ResponseSetExtractor.ResponseSet(uc, Nothing)
                Dim transformedResponses As IReadOnlyDictionary(Of String, Double) = respSet.TransformedResponses

                ' Every plotted solution carries cost and performance fitness. Overall fitness
                ' is added to the tooltip only when present.
                e.Text = "Configuration " & CStr(idx + 1) & ":" + vbCrLf + _
                            "  Cost Fitness: " & transformedResponses.Item("Cost Fitness") & vbCrLf + _
                            "  Performance Fitness: " & transformedResponses.Item("Performance Fitness")
                Dim overallFitness As Double = 0
                If transformedResponses.TryGetValue("Overall Fitness", overallFitness) Then
                    e.Text &= vbCrLf & "  Overall Fitness: " & overallFitness
                End If

                Dim costConstraint As Constraint = Nothing
                ' Only the first constraint with StringID "Cost" is used. The cost line is
                ' added only when that constraint has a single-valued response.
                For Each cst As Constraint In respSet.Constraints
                    If cst.StringID = "Cost" Then
                        costConstraint = cst
                        Exit For
                    End If
                Next

                If costConstraint IsNot Nothing Then
                    Dim costResponse As Response = respSet.Response(costConstraint)
                    If costResponse IsNot Nothing AndAlso costResponse.HasSingleValue Then
                        e.Text &= vbCrLf & "  Overall Cost: " & respSet.Response(costConstraint).SingularValue.ToString("N") & " " & costConstraint.Units
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub chrtPareto_MouseClick(sender As Object, e As ChartFX.WinForms.HitTestEventArgs) Handles chrtPareto.MouseClick
        ' A click that hits no point gives a negative index and raises nothing. The event
        ' carries the visible solution under the cursor.
        Dim idx As Integer = e.Point
        'Don't allow conversion from y-axis to SimulationConfiguration for pareto plot
        If idx >= 0 AndAlso idx < Me._visSols.Count Then RaiseEvent PointSelected(Me, New SingleValueEventArgs(Of SOSUpgradeConfiguration)(Me._visSols(idx)))
    End Sub

    Private Sub ResetRadios()
        ' The handlers are detached while Checked is set from code so that the change does not
        ' re-enter ShowOnlyFeasible. They are attached again afterwards, leaving one
        ' subscription each.
        RemoveHandler rbShowFeas.CheckedChanged, AddressOf rbShowFeas_CheckedChanged
        RemoveHandler rbShowAll.CheckedChanged, AddressOf rbShowAll_CheckedChanged
        Me.rbShowFeas.Checked = Me.ShowOnlyFeasible
        Me.rbShowAll.Checked = Not Me.ShowOnlyFeasible
        AddHandler rbShowFeas.CheckedChanged, AddressOf rbShowFeas_CheckedChanged
        AddHandler rbShowAll.CheckedChanged, AddressOf rbShowAll_CheckedChanged
    End Sub

    Private Sub rbShowFeas_CheckedChanged(sender As Object, e As EventArgs) Handles rbShowFeas.CheckedChanged
        If Me.rbShowFeas.Checked Then
            Me.ShowOnlyFeasible = True
        End If
    End Sub

    Private Sub rbShowAll_CheckedChanged(sender As Object, e As EventArgs) Handles rbShowAll.CheckedChanged
        If Me.rbShowAll.Checked Then
            Me.ShowOnlyFeasible = False
        End If
    End Sub

    ''' <summary>
    ''' Creates a new ucCostVsFitnessParetoPlot
    ''' </summary>
    ''' <remarks>This will need to be set.</remarks>
    Public Sub New()
        Me.InitializeComponent()
        ' The collection must exist before OnLoad or RefreshHighlights, because both read it
        ' without a null check.
        Me._hilitedPoints = New HighlightedPointsCollection(Me)
    End Sub


    ''' <summary>
    ''' Creates a new ucCostVsFitnessParetoPlot
    ''' </summary>
    ''' <param name="respSetExtractor">Response set extractor object</param>
    Public Sub New(respSetExtractor As IResponseSetExtractor)
        Me.New()
        Me.ResponseSetExtractor = respSetExtractor
        Me._hilitedPoints = New HighlightedPointsCollection(Me)
    End Sub
End Class
