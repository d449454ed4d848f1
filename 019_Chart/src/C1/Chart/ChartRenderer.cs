/*
 * Renders a chart in one pass and answers hit tests against the last render. RenderChart turns the
 * X items into indices or labels, lets the shared DataInfo analyse the series, widens the data
 * limits through the plotter chosen for the whole chart, and sets the axis limits. It then draws
 * header and footer, lays out legend, axes and plot area, and draws axes, series, data labels and
 * legend in that order. Plotters are created lazily and all share the chart and the one DataInfo,
 * and LinePlotter, AreaPlotter and FinancialPlotter get their Flags rewritten by each GetPlotter
 * call. The plot rectangle, the hit tester and the largest symbol size are kept from the last
 * render and read by HitTest, so hit tests find data only after RenderChart has run.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace C1.Chart
{
    /// <summary>
    /// This class is responsible for rendering FlexChart.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class ChartRenderer : ChartRendererBase
    {
        /// <summary>
        /// The chart being rendered, typed as IChart. It stays null until RenderChart assigns it,
        /// which is why HitTest returns null before the first render.
        /// </summary>
        private IChart _chart;
        /// <summary>
        /// Plot area in pixels. RenderChart first sets it to the padded bounds, then LayoutClassic
        /// or LayoutAdvanced replace it with the final rectangle, which HitTest reads later.
        /// </summary>
        private _Rect _plotRect;
        /// <summary>
        /// Plotters are created on first use by the matching property and reused on later renders,
        /// and ClearPlotters empties the ones that exist. Each is built with the chart and the
        /// shared DataInfo in _di.
        /// </summary>
        private Plotters.LinePlotter _linePlotter;
        private Plotters.AreaPlotter _areaPlotter;
        private Plotters.ColumnPlotter _columnPlotter;
        private Plotters.BubblePlotter _bublePlotter;
        private Plotters.FinancialPlotter _financialPlotter;
        private Plotters.WaterfallPlotter _waterfallPlotter;
        private Plotters.FunnelPlotter _funnelPlotter;
        private Plotters.BoxWhiskerPlotter _boxWhiskerPlotter;
        /// <summary>
        /// Created on first access to HitTester. RenderSeries clears it and hands it to each
        /// plotter, so it holds the hit areas of the last render only.
        /// </summary>
        private HitTester _hitTester;
        /// <summary>
        /// One DataInfo shared by every plotter made here. Analyse refills it on each RenderChart
        /// before any limits are read from it.
        /// </summary>
        private DataInfo _di = new DataInfo();
        /// <summary>
        /// Numeric X positions built from the chart's X items when every item is a number or a
        /// date; _labels holds the item texts instead when any item is not. After
        /// SetUpIndicesLabelsForXValues at most one of the two lists is non-empty.
        /// </summary>
        private System.Collections.Generic.List<double> _indices = new System.Collections.Generic.List<double>();
        private System.Collections.Generic.List<string> _labels = new System.Collections.Generic.List<string>();
        /// <summary>
        /// Data type seen among the X items, used as a fallback when DataInfo reports no X data
        /// type.
        /// </summary>
        private DataType? _dataType;
        /// <summary>
        /// Draws the data labels after the series are plotted.
        /// </summary>
        private LabelLayout _labelLayout;
        /// <summary>
        /// Largest SymbolSize over all series of the last render, hidden ones included. HitTest
        /// widens the plot rectangle by it so symbols on the edge can still be hit.
        /// </summary>
        private int _symbolSizeMax;
        private Plotters.HistogramPlotter _histogramPlotter;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="ChartRenderer"/> class for the specified <see cref="IChart"/> object.
        /// </summary>
        public ChartRenderer(IChart chart) : base(chart)
        {
            // LabelLayout receives the chart passed in here, while _chart itself is assigned only
            // later by RenderChart.
            _labelLayout = new LabelLayout(chart, this);
        }

        #region public
        /// <summary>
        /// Gets the plot area rectangle.
        /// </summary>
        public _Rect PlotRect
        {
            // Holds the padded bounds until layout runs, then the final plot rectangle of the last
            // render.
            get { return _plotRect; }
        }

        /// <summary>
        /// Gets the <see cref="DataInfo"/> object that preserves defaults Min/Max values in Plot coordinate,
        /// default Unit in X and Y axes values for hit-test
        /// </summary>
        public DataInfo DataInfo
        {
            // The same instance every plotter uses; its contents are recomputed on each render.
            get { return _di; }
        }

        /// <summary>
        /// Gets the <see cref="IChart"/> this renderer belongs to.
        /// </summary>
        public IChart Chart
        {
            get
            {
                // Returns null until RenderChart has run at least once.
                return _chart;
            }
        }

        /// <summary>
        /// Gets the plotter for lines.
        /// </summary>
        protected Plotters.LinePlotter LinePlotter
        {
            get
            {
                if (_linePlotter == null)
                {
                    // Lazy creation, repeated by each plotter property below: the plotter is built
                    // once with the _chart value current at that time and the shared DataInfo, and
                    // then reused.
                    _linePlotter = new Plotters.LinePlotter(_chart, _di);
                }
                return _linePlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for areas.
        /// </summary>
        protected Plotters.AreaPlotter AreaPlotter
        {
            get
            {
                if (_areaPlotter == null)
                {
                    _areaPlotter = new Plotters.AreaPlotter(_chart, _di);
                }
                return _areaPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for columns.
        /// </summary>
        protected Plotters.ColumnPlotter ColumnPlotter
        {
            get
            {
                if (_columnPlotter == null)
                {
                    _columnPlotter = new Plotters.ColumnPlotter(_chart, _di);
                }
                return _columnPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for Histogram/RangedHistogram
        /// </summary>
        protected Plotters.HistogramPlotter HistogramPlotter
        {
            get
            {
                if (_histogramPlotter == null)
                    _histogramPlotter = new Plotters.HistogramPlotter(_chart, _di);
                return _histogramPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for bubble.
        /// </summary>
        protected Plotters.BubblePlotter BubblePlotter
        {
            get
            {
                if (_bublePlotter == null)
                {
                    _bublePlotter = new Plotters.BubblePlotter(_chart, _di);
                }
                return _bublePlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for financial charts.
        /// </summary>
        protected Plotters.FinancialPlotter FinancialPlotter
        {
            get
            {
                if (_financialPlotter == null)
                {
                    _financialPlotter = new Plotters.FinancialPlotter(_chart, _di);
                }
                return _financialPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for Waterfall.
        /// </summary>
        protected Plotters.WaterfallPlotter WaterfallPlotter
        {
            get
            {
                if (_waterfallPlotter == null)
                    _waterfallPlotter = new Plotters.WaterfallPlotter(_chart, _di);
                return _waterfallPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for Funnel.
        /// </summary>
        protected Plotters.FunnelPlotter FunnelPlotter
        {
            get
            {
                if (_funnelPlotter == null)
                    _funnelPlotter = new Plotters.FunnelPlotter(_chart, _di);
                return _funnelPlotter;
            }
        }

        /// <summary>
        /// Gets the plotter for BoxWhisker.
        /// </summary>
        protected Plotters.BoxWhiskerPlotter BoxWhiskerPlotter
        {
            get
            {
                if (_boxWhiskerPlotter == null)
                    _boxWhiskerPlotter = new Plotters.BoxWhiskerPlotter(_chart, _di);
                return _boxWhiskerPlotter;
            }
        }

        /// <summary>
        /// Gets the <see cref="HitTester"/> object, which is used to deternime which tested item is hit at specified location
        /// </summary>
        public HitTester HitTester
        {
            get
            {
                if (_hitTester == null)
                {
                    // Built on first access and reused; RenderSeries clears it at the start of
                    // each render.
                    _hitTester = new HitTester(_chart);
                }
                return _hitTester;
            }
        }

        /// <summary>
        /// Render the chart
        /// </summary>
        /// <param name="chart">The chart</param>
        /// <param name="engine">The rendering engine</param>
        /// <param name="w">Rendered width</param>
        /// <param name="h">Rendered height</param>
        public void RenderChart(IChart chart, IRenderEngine engine, double w, double h)
        {
            // Renders at the origin, with no offset added to the padded bounds.
            RenderChart(chart, engine, 0.0, 0.0, w, h);
        }

        /// <inheritdoc/>
        public override void RenderChart(IChartBase chart, IRenderEngine engine, double x, double y, double w, double h)
        {
            // Both the base class and this renderer keep the chart; the IChart cast lets the rest
            // of the method reach series, axes and legend.
            ChartBase = _chart = chart as IChart;

            _Size size = new _Size(w, h);

            _Margin padding = chart.GetMargin();
            // Bounds are the chart size minus its margins. Example: w 800, h 600 with margins of
            // 10 on every side give a rectangle at (10,10) of 780 by 580, which the next lines
            // shift by x and y.
            _Rect bounds = new _Rect(padding.Left, padding.Top, w - padding.Left - padding.Right, h - padding.Top - padding.Bottom);

            bounds.Left += x;
            bounds.Top += y;

            // Provisional plot rectangle; Layout replaces it once header, footer, legend and axes
            // have been measured.
            _plotRect = bounds;

            bool rotated = _chart.IsRotated();
            Stacking stacking = _chart.Stacking;
            IAxis axisX = _chart.AxisX;
            IAxis axisY = _chart.AxisY;

            // check if we have series with special chart type that is rendered with x=index
            var series = _chart.Series;
            // A histogram or ranged histogram anywhere in the series clears X indices and labels,
            // so DataInfo analyses the series without category indices.
            if (!series.Any(s => RenderUtils.IsHistogram(s.ChartType) || RenderUtils.IsRangedHistogram(s.ChartType)))
                SetUpIndicesLabelsForXValues(false);
            else
                SetUpIndicesLabelsForXValues(true);

            // Stacking groups are set first so Analyse runs with them in place.
            _di.SetStackingGroups(series);
            // Analyse computes the data limits from the series; indices are passed only when the
            // list is non-empty, and each log flag comes from a positive LogBase. The group-name
            // check that follows clears indices and labels after this call, so it changes only
            // what UpdateActualLimits receives further down.
            _di.Analyse(
                series, rotated, stacking, _indices != null && _indices.Count > 0 ? _indices : null,
                axisX.LogBase > 0, axisY.LogBase > 0);

            // disable indices if there are grouped axes
            if (!string.IsNullOrEmpty(_chart.AxisX.GroupNames) || !string.IsNullOrEmpty(_chart.AxisY.GroupNames))
                SetUpIndicesLabelsForXValues(true);

            // Data limits as a rectangle: Left and Width span X, Top and Height span Y. Example: X
            // 0..10 and Y -5..20 give (0, -5, 10, 25).
            _Rect frect = new _Rect(_di.getMinX(), _di.getMinY(), _di.getMaxX() - _di.getMinX(), _di.getMaxY() - _di.getMinY());
            if (rotated)
            {
                // Rotated charts swap the two ranges, so Left/Right now hold the Y data range
                // shown by the horizontal axis and Top/Bottom the X range.
                frect = new _Rect(frect.Top, frect.Left, frect.Height, frect.Width);
            }

            // The plotter for the whole chart; it pads the limits here and gets AdjustLayout after
            // Layout, while each series is later drawn by its own plotter.
            Plotters.IPlotter allPlotter = GetPlotter();

            // Drops the data items left by the previous render from every plotter already created.
            ClearPlotters();

            // The whole-chart plotter pads the limits for its chart type, using the data types
            // DataInfo detected.
            frect = allPlotter.AdjustLimits(frect, _di.GetDataTypeX(), _di.GetDataTypeY());

            // Scan for financial series, whose elements are brought into the limits below, and for
            // spline series, which get their own limit adjustment.
            bool hasFinancial = false;
            bool doSplines = false;
            foreach (var serie in series)
            {
                var chartType = serie.ChartType;
                if (chartType == ChartType.Candlestick || chartType == ChartType.HighLowOpenClose)
                {
                    hasFinancial = true;
                    continue;
                }
                if (chartType == ChartType.Spline || chartType == ChartType.SplineSymbols || chartType == ChartType.SplineArea)
                {
                    doSplines = true;
                }
            }
            // Runs when some series is financial; when the chart-level plotter already is the
            // financial one, this second adjustment is skipped.
            if (hasFinancial && allPlotter != this.FinancialPlotter)
            {
                frect = FinancialPlotter.AdjustLimits(frect); // to involve financial elements into limits
            }
            if (doSplines)
            {
                // The chart type name decides: for Spline, SplineSymbols or SplineArea charts the
                // spline adjustment is skipped here; for any other chart type LinePlotter widens
                // the limits because at least one series is a spline.
                if (!(_chart.ChartType.ToString()).StartsWith("Spline"))
                {
                    // spline is applied on one of plotter series - other series need to adjust, too
                    frect = LinePlotter.AdjustSplineLimits(frect);
                }
            }
            
            // The DataInfo X type falls back to the type found in the X items. In a rotated chart
            // AxisX takes the Y type with the Y range, and AxisY takes the X type together with
            // the labels and indices.
            if (rotated)
            {
                DataType? xType = _di.GetDataTypeX();
                // swap X and Y for rotated charts
                if (xType == null)
                    xType = _dataType;
                axisX.UpdateActualLimits(_di.GetDataTypeY(), frect.Left, frect.Right, null, null);
                axisY.UpdateActualLimits(xType, frect.Top, frect.Bottom, _labels, _indices);
            }
            else
            {
                // Unrotated: AxisX gets the X type, range, labels and indices, and AxisY the Y
                // type and range without labels.
                DataType? xType = _di.GetDataTypeX();
                if (xType == null)
                    xType = _dataType;
                axisX.UpdateActualLimits(xType, frect.Left, frect.Right, _labels, _indices);
                axisY.UpdateActualLimits(_di.GetDataTypeY(), frect.Top, frect.Bottom, null, null);
            }

            // The chart's default font is set before the titles, so header and footer are measured
            // and drawn with it.
            var style = ((IStyleProvider)chart).GetStyle(null);
            if (style != null && style.Font != null)
                engine.SetFont(style.Font);
            // Each DrawTitle call returns the rectangle handed to the next step; the header is
            // placed with false and the footer with true, and what remains goes to Layout.
            bounds = DrawTitle(engine, bounds, _chart.Header, false);
            bounds = DrawTitle(engine, bounds, _chart.Footer, true);

            var axes = _chart.GetAxes();
            // Axes beyond the first two get their limits here, before Layout measures every axis.
            AdjustMinumMaximumOfAxes(axes, rotated); // axes/pane have now min/max.

            // Layout measures legend and axes, fixes _plotRect and draws the plot background, so
            // the background lies under everything drawn afterwards.
            Layout(engine, bounds, size); // layout axes
            // Runs after layout, once the final plot rectangle is known.
            allPlotter.AdjustLayout();
            _chart.OnRendering(engine, w, h);

            var isSeriesShape = IsSeries();


            // Histogram charts force axes on top; otherwise the AxesOnTop option decides, counting
            // as false when it is missing or not a bool.
            var hasHistogram = RenderUtils.IsHistogram(_chart.ChartType) || RenderUtils.IsRangedHistogram(_chart.ChartType);
            // if histogram chart, show axis on top of the rendered chart
            var axisOnTop = ((_chart.GetOption("AxesOnTop") as bool?) ?? false) || hasHistogram;

            // Funnel charts draw no axes; other charts draw them here, under the series, unless
            // axes go on top.
            if (isSeriesShape && !axisOnTop)
                RenderAxes(engine, axes); // render axes


            _chart.OnRenderingData(engine);
            // OnRenderingData fires just before the series are plotted.
            this.RenderSeries(_chart, engine, allPlotter); // render series first so they are under the axes

            // Axes drawn at this point cover the series.
            if (isSeriesShape && axisOnTop)
            {
                RenderAxes(engine, axes); // render axes
            }

            // Data labels go over series and axes; _hitTester is set by now because RenderSeries
            // accessed HitTester.
            _labelLayout.Render(engine, _hitTester);

            var legend = _chart.Legend;
            // The legend is rendered in both branches; with Position.None it gets that position
            // along with whatever LegendRect holds.
            if (legend.Position != Position.None)
            {
                legend.Render(engine, LegendPosition, LegendRect);
            }
            else
            {
                legend.Render(engine, Position.None, LegendRect);
            }
            // OnRendered is raised on the passed chart once everything is drawn.
            chart.OnRendered(engine, w, h);
        }

        /// <summary>
        /// True unless the chart counts as a funnel. The first series' own chart type decides when
        /// it has one, otherwise the chart's type; for example a Funnel chart whose first series is
        /// Line still counts as a series chart.
        /// </summary>
        private bool IsSeries()
        {
            var series = _chart.Series;
            if (series.Count > 0 && series[0].ChartType.HasValue)
            {
                return series[0].ChartType != ChartType.Funnel;
            }
            return _chart.ChartType != ChartType.Funnel;
        }


        
        /// <summary>
        /// Layout elements of the chart.
        /// </summary>
        /// <param name="engine">The rendering engine.</param>
        /// <param name="rect">The available rectangle.</param>
        /// <param name="size">The size of the chart.</param>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public virtual void Layout(IRenderEngine engine, _Rect rect, _Size size)
        {
            // The legend is measured first so axes and plot area are fitted into what it leaves.
            var legend = _chart.Legend;
            if (legend.Position != Position.None)
            {
                // update plot rectangle with legend measurements
                rect = MeasureLegend(engine, legend, rect);
            }

            // measure axes
            if (_chart.GetPlotAreas().Count > 0)
            {
                // Charts with plot areas use the grid layout; charts without any use the
                // single-plot layout.
                LayoutAdvanced(engine, rect, size);
            }
            else
            {
                LayoutClassic(engine, rect, size);
            }

        }
        #endregion

        #region private
        internal virtual void RenderAxes(IRenderEngine _engine, System.Collections.Generic.IList<IAxis> list)
        {
            // Axes are drawn in list order, so a later axis covers an earlier one where they
            // overlap.
            for (int i = 0; i < list.Count; i++)
            {
                list[i].Render(_engine);
            }
        }

        /// <summary>
        /// Removes all data items from all plotters.
        /// </summary>
        protected virtual void ClearPlotters()
        {
            // Only plotters already created are cleared; the lazy getters are not called here, so
            // nothing is created as a side effect.
            if (_linePlotter != null)
                _linePlotter.Clear();
            if (_areaPlotter != null)
                _areaPlotter.Clear();
            if (_columnPlotter != null)
                _columnPlotter.Clear();
            if (_bublePlotter != null)
                _bublePlotter.Clear();
            if (_financialPlotter != null)
                _financialPlotter.Clear();
            if (_waterfallPlotter != null)
                _waterfallPlotter.Clear();
            if (_funnelPlotter != null)
                _funnelPlotter.Clear();
            if (_boxWhiskerPlotter != null)
                _boxWhiskerPlotter.Clear();
            if (_histogramPlotter != null)
                _histogramPlotter.Clear();
        }

        /// <summary>
        /// Draws series.
        /// </summary>
        /// <param name="chartModel">The chart.</param>
        /// <param name="engine">The rendering engine.</param>
        /// <param name="allPlotter">The plotter for the whole chart.</param>
        private void RenderSeries(IChart chartModel, IRenderEngine engine, Plotters.IPlotter allPlotter)
        {
            // Hit areas from the previous render are dropped before any series adds new ones.
            HitTester.Clear();
            IAnimatedChart animatedModel = chartModel as IAnimatedChart;
            // An animated chart supplies the series list through GetSeries; other charts use
            // Series.
            var series = animatedModel == null ? chartModel.Series : animatedModel.GetSeries();
            _symbolSizeMax = 0;
            for (int i = 0; i < series.Count; i++)
            {
                var serie = series[i];
                // Taken before the visibility check, so hidden series also count toward the
                // hit-test margin.
                _symbolSizeMax = System.Math.Max(_symbolSizeMax, serie.SymbolSize);

                var plotter = allPlotter;
                // Each series picks its plotter by its own type, falling back to the chart type.
                // The shared Line, Area and Financial plotters get their Flags set by this call,
                // so plotting has to follow before another GetPlotter call changes them.
                plotter = GetPlotter(serie);
                if (IsSeriesVisible(animatedModel, serie))
                {
                    // A series can skip its own drawing by returning false from OnRendering;
                    // OnRendered is still raised for it.
                    if (serie.OnRendering(engine))
                    {
                        plotter.HitTester = HitTester;
                        plotter.PlotSeries(engine, serie);
                    }
                    serie.OnRendered(engine);
                }
            }
        }

        private bool IsSeriesVisible(IAnimatedChart animatedModel, ISeries serie)
        {
            // While animating, a series that the animated model reports visible is drawn whatever
            // its Visibility says.
            if (animatedModel != null && animatedModel.IsAnimating && animatedModel.IsVisible(serie))
            {
                return true;
            }
            // Otherwise Visible and Plot series are drawn and any other Visibility value is not.
            return serie.Visibility == SeriesVisibility.Visible || serie.Visibility == SeriesVisibility.Plot;
        }
        #endregion

        #region hittest
        /// <summary>
        /// Determines which (if any) hittestable chart element is hit at the specified location.
        /// </summary>
        /// <param name="pt">Point to test.</param>
        /// <returns>An instance of the <see cref="HitTestInfo"/> class with information about
        /// the tested element.</returns>
        public virtual HitTestInfo HitTest(_Point pt, bool testLines = false)
        {
            // Nothing has been rendered yet, so there is nothing to test.
            if (_chart == null)
                return null;

            HitTestInfo hti = new HitTestInfo(_chart, pt, ChartElement.None);

            // Regions are tested in order: header, footer, legend, then everything else; a point
            // inside two of them takes the first.
            if (HeaderRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Header;
            }
            else if (FooterRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Footer;
            }
            else if (LegendRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Legend;
                // The legend's item index is taken as a series index. An index outside the series
                // list leaves just the Legend element, while a valid one records the series with
                // point index -1.
                int index = _chart.Legend.HitTest(pt.X, pt.Y);
                if (index >= 0 && index < _chart.Series.Count)
                {
                    hti.SetSeriesPoint(_chart.Series[index], -1);
                }
            }
            else
            {
                // The plot rectangle is widened by the largest symbol size on each side. Example:
                // plot left 50, right 450 and _symbolSizeMax 10 accept X from 40 to 460. A NaN
                // coordinate passes its test, so a point with NaN X is checked by Y alone.
                bool inX = double.IsNaN(pt.X) || (pt.X >= _plotRect.Left - _symbolSizeMax && pt.X <= _plotRect.Right + _symbolSizeMax);
                bool inY = double.IsNaN(pt.Y) || (pt.Y >= _plotRect.Top - _symbolSizeMax && pt.Y <= _plotRect.Bottom + _symbolSizeMax);
                if (_hitTester != null && inX && inY)
                {
                    // The data point is recorded before the element is classified, so a result can
                    // carry a data point while ChartElement ends up as an axis or the chart area.
                    var hit = _hitTester.HitTest(pt, testLines);
                    if (hit != null && hit.Area != null)
                    {
                        hti.SetDataPoint(hit.Area.Tag as DataPoint);
                        hti.Distance = hit.Distance;
                    }
                }

                // The main X axis is checked before the main Y axis, and both before the plot
                // area.
                if (_chart.AxisX.Rect.Contains(pt.X, pt.Y))
                {
                    hti.ChartElement = ChartElement.AxisX;
                    hti.Axis = _chart.AxisX;
                }
                else if (_chart.AxisY.Rect.Contains(pt.X, pt.Y))
                {
                    hti.ChartElement = ChartElement.AxisY;
                    hti.Axis = _chart.AxisY;
                }
                else if (_plotRect.Contains(pt.X, pt.Y))
                {
                    hti.ChartElement = ChartElement.PlotArea;
                }
                else
                {
                    // Outside the main axes and the plot, the point belongs to the chart area
                    // unless another axis contains it.
                    hti.ChartElement = ChartElement.ChartArea;
                    var axes = _chart.GetAxes();
                    // Starts at index 2, leaving out the first two entries of GetAxes as
                    // AdjustMinumMaximumOfAxes also does; the first axis containing the point
                    // wins.
                    for (var i = 2; i < axes.Count; i++)
                    {
                        if (axes[i].Rect.Contains(pt.X, pt.Y))
                        {
                            hti.Axis = axes[i];
                            hti.ChartElement = (hti.Axis.AxisType == AxisType.X ? ChartElement.AxisX : ChartElement.AxisY);
                            break;
                        }
                    }
                }
            }

            return hti;
        }

        /// <summary>
        /// Determines which (if any) hittestable chart element in specified series is hit at the specified location.
        /// </summary>
        /// <param name="pt">Point to test.</param>
        /// <returns>An instance of the <see cref="HitTestInfo"/> class with information about
        /// the tested element.</returns>
        public HitTestInfo HitTest(_Point pt, int seriesIndex)
        {
            // Tests one series and returns null when nothing is hit or nothing has been rendered;
            // header, legend and axes are not checked.
            if (_chart != null && _hitTester != null)
            {
                var hit = _hitTester.HitTestSeries(pt, seriesIndex, false);
                if (hit != null && hit.Area != null)
                {
                    HitTestInfo hti = new HitTestInfo(_chart, pt, ChartElement.None);
                    hti.SetDataPoint(hit.Area.Tag as DataPoint);
                    hti.Distance = hit.Distance;
                    return hti;
                }
            }

            return null;
        }

        #endregion

        #region helper

        /// <summary>
        /// Gets plotter for given series.
        /// </summary>
        /// <param name="series">The series, or null for the whole chart.</param>
        /// <returns>The plotter that draws the series.</returns>
        protected virtual Plotters.IPlotter GetPlotter(ISeries series = null)
        {
            // Waterfall comes first: for a given series when it is a waterfall, and for the whole
            // chart (null) when any series is one; box-whisker follows the same rule next.
            if (series is IWaterfall || series == null && _chart.Series.Any(s => s is IWaterfall))
            {
                return WaterfallPlotter;
            }
            if (series is IBoxWhisker || series == null && _chart.Series.Any(s => s is IBoxWhisker))
            {
                return BoxWhiskerPlotter;
            }
            // Histogram series are matched by interface for a single series only; for the whole
            // chart a histogram is reached through the chart type below.
            if (series is IHistogramSeries)
            {
                return HistogramPlotter;
            }
            // A series without its own chart type uses the chart's type.
            ChartType chartType = series != null && series.ChartType.HasValue ? series.ChartType.Value : _chart.ChartType;
            return GetPlotter(chartType);
        }
        
        /// <summary>
        /// Gets the plotter for specified chart type.
        /// </summary>
        /// <param name="chartType">The chat type to get plotter for.</param>
        /// <returns>An instance of the <see cref="Plotters.IPlotter"/> class to plot specified chart type.</returns>
        protected Plotters.IPlotter GetPlotter(ChartType chartType)
        {
            // Stays null for any chart type not listed below, and that null is returned.
            Plotters.IPlotter plotter = null;

            switch (chartType)
            {
                // Several chart types share one plotter instance, and each case sets Flags to
                // choose the drawing mode, overwriting what the previous call set. Example: Spline
                // gives LinePlotter Lines|Splines, and a later Scatter call turns the same
                // instance into Symbols only.
                case ChartType.Line:
                    var linePlotter = LinePlotter;
                    linePlotter.Flags = Plotters.PlotterFlags.Lines;
                    plotter = linePlotter;
                    break;
                case ChartType.Scatter:
                    var scatterPlotter = LinePlotter;
                    scatterPlotter.Flags = Plotters.PlotterFlags.Symbols;
                    plotter = scatterPlotter;
                    break;
                case ChartType.LineSymbols:
                    var lineSymbolsPlotter = LinePlotter;
                    lineSymbolsPlotter.Flags = Plotters.PlotterFlags.Symbols | Plotters.PlotterFlags.Lines;
                    plotter = lineSymbolsPlotter;
                    break;
                case ChartType.Area:
                    var areaPlotter = AreaPlotter;
                    areaPlotter.Flags = Plotters.PlotterFlags.None;
                    plotter = areaPlotter;
                    break;
                case ChartType.Spline:
                    var splinePlotter = LinePlotter;
                    splinePlotter.Flags = Plotters.PlotterFlags.Lines | Plotters.PlotterFlags.Splines;
                    plotter = splinePlotter;
                    break;
                case ChartType.SplineSymbols:
                    var splineSymbolsPlotter = LinePlotter;
                    splineSymbolsPlotter.Flags = Plotters.PlotterFlags.Symbols | Plotters.PlotterFlags.Lines
                        | Plotters.PlotterFlags.Splines;
                    plotter = splineSymbolsPlotter;
                    break;
                case ChartType.SplineArea:
                    var splineAreaPlotter = AreaPlotter;
                    splineAreaPlotter.Flags = Plotters.PlotterFlags.Lines | Plotters.PlotterFlags.Splines;
                    plotter = splineAreaPlotter;
                    break;
                case ChartType.Step:
                    var stepPlotter = LinePlotter;
                    stepPlotter.Flags = Plotters.PlotterFlags.Lines | Plotters.PlotterFlags.Step;
                    plotter = stepPlotter;
                    break;
                case ChartType.StepSymbols:
                    var stepSymbolsPlotter = LinePlotter;
                    stepSymbolsPlotter.Flags = Plotters.PlotterFlags.Symbols | Plotters.PlotterFlags.Lines
                        | Plotters.PlotterFlags.Step;
                    plotter = stepSymbolsPlotter;
                    break;
                case ChartType.StepArea:
                    var stepAreaPlotter = AreaPlotter;
                    stepAreaPlotter.Flags = Plotters.PlotterFlags.Lines
                        | Plotters.PlotterFlags.Step;
                    plotter = stepAreaPlotter;
                    break;
                // Column and Bar both map to ColumnPlotter, whose Flags are not touched here.
                case ChartType.Column:
                    plotter = ColumnPlotter;
                    break;
                case ChartType.Bar:
                    plotter = ColumnPlotter;
                    break;
                case ChartType.Histogram:
                case ChartType.RangedHistogram:
                    plotter = HistogramPlotter;
                    break;
                case ChartType.Bubble:
                    plotter = BubblePlotter;
                    break;
                case ChartType.Candlestick:
                    // Candlestick and HighLowOpenClose share FinancialPlotter and differ only by
                    // the Candle flag.
                    var csPlotter = FinancialPlotter;
                    csPlotter.Flags = Plotters.PlotterFlags.Candle;
                    plotter = csPlotter;
                    break;
                case ChartType.HighLowOpenClose:
                    var hlocPlotter = FinancialPlotter;
                    hlocPlotter.Flags = Plotters.PlotterFlags.None;
                    plotter = hlocPlotter;
                    break;
                case ChartType.Funnel:
                    plotter = FunnelPlotter;
                    break;
            }

            return plotter;
        }

        #endregion

        #region policy

        /// <summary>
        /// Lays out a single plot with axes at its edges. The first pass measures each axis and
        /// shrinks two sets of edges, the plot rectangle is then taken from both, and a second pass
        /// places each axis rectangle next to the plot, stacking axes outward.
        /// </summary>
        private void LayoutClassic(IRenderEngine engine, _Rect rect, _Size size)
        {
            double width = rect.Width;
            double height = rect.Height;

            // Axis thickness is capped at 75% of the other dimension. Example: height 400 caps an
            // X axis at 300 pixels. Y axis sizes are stored rotated: the first component is the
            // axis length (the height), the second its thickness.
            _Size defHSize = new _Size(width, 0.75 * height);
            _Size defVSize = new _Size(height, 0.75 * width);

            // The normal edges shrink for annotation overhang along an axis: left and right for X
            // axes, top and bottom for Y axes.
            double normalLeft = 0;
            double normalTop = 0;
            double normalRight = width;
            double normalBottom = height;

            // The double edges shrink for the thickness each axis takes across its length. Both
            // sets stay relative to rect until they are combined below.
            double doubleLeft = 0;
            double doubleTop = 0;
            double doubleRight = width;
            double doubleBottom = height;

            var axes = _chart.GetAxes();
            for (int i = 0; i < axes.Count; i++)
            {
                IAxis axis = axes[i];

                // measure axes so we know the layout
                double o = axis.Origin;
                if (axis.AxisType == AxisType.X)
                {
                    var hSize = axis.GetHeight(engine, width);
                    if (hSize > defHSize.Height)
                        hSize = defHSize.Height;
                    axis.DesiredSize = new _Size(defHSize.Width, hSize);
                    // An origin counts only when it is a number strictly inside the Y axis limits;
                    // HasOrigin is stored on the axis and read again by the second pass.
                    var hasOrigin = axis.HasOrigin = !double.IsNaN(o) && o > _chart.AxisY.GetMin() && o < _chart.AxisY.GetMax();
                    var pos = axis.Position;
                    // Auto places an X axis at the bottom; further down a Y axis defaults to the
                    // left.
                    if (pos == Position.Auto)
                        pos = Position.Bottom;
                    if (pos == Position.Bottom)
                    {
                        normalLeft = System.Math.Max(normalLeft, ChartOptionReader.LeftOverhang(axis));
                        normalRight = System.Math.Min(normalRight, width - ChartOptionReader.RightOverhang(axis));
                        if (hasOrigin)
                        {
                            // An axis at its origin sits inside the plot, so only the part hanging
                            // past the bottom edge is reserved. Example: doubleBottom 400, origin
                            // at y 390 and thickness 30 reserve 20.
                            var top = GetYForValue(o, doubleTop, doubleBottom);
                            doubleBottom -= System.Math.Max(0, top + hSize - doubleBottom);
                        }
                        else
                        {
                            // Without an origin the full thickness is taken from the bottom.
                            doubleBottom -= hSize;
                        }
                    }
                    else if (pos == Position.Top)
                    {
                        normalLeft = System.Math.Max(normalLeft, ChartOptionReader.LeftOverhang(axis));
                        normalRight = System.Math.Min(normalRight, width - ChartOptionReader.RightOverhang(axis));
                        if (hasOrigin)
                        {
                            var top = GetYForValue(o, doubleTop, doubleBottom);
                            // Mirror of the bottom case: only what rises above the top is
                            // reserved. Example: doubleTop 0, origin at y 10 and thickness 30 give
                            // 0 - (10 - 30) = 20.
                            doubleTop += System.Math.Max(0, doubleTop - (top - hSize));
                        }
                        else
                        {
                            doubleTop += hSize;
                        }
                    }
                }
                else if (axis.AxisType == AxisType.Y)
                {
                    // Y axes follow the same rules, measured against the height and capped at 75%
                    // of the width.
                    var hSize = axis.GetHeight(engine, height);
                    if (hSize > defVSize.Height)
                        hSize = defVSize.Height;
                    axis.DesiredSize = new _Size(defVSize.Width, hSize);
                    var hasOrigin = axis.HasOrigin = !double.IsNaN(o) && o > _chart.AxisX.GetMin() && o < _chart.AxisX.GetMax();
                    var pos = axis.Position;
                    if (pos == Position.Auto)
                        pos = Position.Left;
                    if (pos == Position.Left)
                    {
                        normalTop = System.Math.Max(normalTop, ChartOptionReader.TopOverhang(axis));
                        normalBottom = System.Math.Min(normalBottom, height - ChartOptionReader.BottomOverhang(axis));
                        if (hasOrigin)
                        {
                            // The axis is drawn to the left of its origin's pixel, so only its
                            // overflow past the left edge is reserved.
                            var left = GetXForValue(o, doubleLeft, doubleRight);
                            doubleLeft += System.Math.Max(0, doubleLeft - (left - hSize));
                        }
                        else
                        {
                            doubleLeft += hSize;
                        }
                    }
                    else if (pos == Position.Right)
                    {
                        normalTop = System.Math.Max(normalTop, ChartOptionReader.TopOverhang(axis));
                        normalBottom = System.Math.Min(normalBottom, height - ChartOptionReader.BottomOverhang(axis));
                        if (hasOrigin)
                        {
                            var left = GetXForValue(o, doubleLeft, doubleRight);
                            doubleRight -= System.Math.Max(0, left + hSize - doubleRight);
                        }
                        else
                        {
                            doubleRight -= hSize;
                        }
                    }
                }
            }

            _Margin plotMargin = _chart.GetPlotMargin();

            // A plot margin that is set overrides the computed edge and is used as given. A NaN
            // margin keeps the tighter of the two computed edges, shifted from rect-relative to
            // chart coordinates. Example: normalLeft 10, doubleLeft 50 and rect.Left 20 give 70.
            if (!double.IsNaN(plotMargin.Left))
                normalLeft = doubleLeft = plotMargin.Left;
            else
                normalLeft = doubleLeft = System.Math.Max(normalLeft, doubleLeft) + rect.Left;
            // A fixed right margin is measured from the full chart width in size, not from rect.
            if (!double.IsNaN(plotMargin.Right))
                normalRight = doubleRight = size.Width - plotMargin.Right;
            else
                doubleRight = normalRight = System.Math.Min(normalRight, doubleRight) + rect.Left;

            if (!double.IsNaN(plotMargin.Top))
                normalTop = doubleTop = plotMargin.Top;
            else
            {
                doubleTop = normalTop = System.Math.Max(normalTop, doubleTop) + rect.Top;

                // When the top edge is computed, data labels sit at Top and the X axis is not at
                // the top, room for one line of label text plus 8 pixels is kept at the top of the
                // chart.
                var dl = _chart.DataLabel;
                // show dataLabel(position = "top") at the bottom of title if it is out of plot area
                if (dl != null && dl.Position == LabelPosition.Top && _chart.AxisX.Position != Position.Top)
                {
                    var style = ((IStyleProvider)_chart.DataLabel).GetStyle(null);
                    engine.SetFont(style.Font);
                    var textSize = engine.MeasureString("0");
                    // Example: a label font that measures "0" as 14 high gives a top of at least
                    // 22 pixels; the Max keeps a larger computed top.
                    normalTop = doubleTop = System.Math.Max(normalTop, textSize.Height + 2 * 4); // 2*kLabelDistance = 8
                }
            }

            if (!double.IsNaN(plotMargin.Bottom))
                normalBottom = doubleBottom = (size.Height - plotMargin.Bottom);
            else
                doubleBottom = normalBottom = System.Math.Min(normalBottom, doubleBottom) + rect.Top;

            // Width and height are at least 1, so a crowded chart still gets a non-empty plot
            // rectangle.
            width = System.Math.Max(1, normalRight - normalLeft);
            height = System.Math.Max(1, normalBottom - normalTop);
            _plotRect = new _Rect(normalLeft, normalTop, width, height);
            // The plot rectangle is published to the chart before the axes are placed.
            SetPlotRect();

            var stylePlot = ((IStyleProvider)_chart).GetStyle("Plot");

            // Background and border are drawn only when the Plot style has a fill or a stroke.
            if (stylePlot != null)
            {
                if (stylePlot.Fill != null || stylePlot.Stroke != null)
                {
                    engine.SetStroke(stylePlot.Stroke);
                    engine.SetStrokeThickness(stylePlot.StrokeThickness);
                    engine.SetStrokePattern(stylePlot.StrokePattern);
                    engine.SetFill(stylePlot.Fill);
                    engine.DrawRect(normalLeft, normalTop, width, height);
                }
            }

            for (int i = 0; i < axes.Count; i++)
            {
                IAxis axis = axes[i];
                // resize axes
                var o = axis.Origin;

                // Second pass: the double edges now equal the plot edges, so an X axis without
                // origin (or with Position.None) is placed at an edge, each bottom axis just below
                // the previous one and each top axis just above.
                if (axis.AxisType == AxisType.X)
                {
                    _Rect r = default(_Rect);
                    var pos = axis.Position;
                    if (pos == Position.Auto)
                        pos = Position.Bottom;
                    if (!axis.HasOrigin || pos == Position.None)
                    {
                        if (pos == Position.Bottom)
                        {
                            r = new _Rect(normalLeft, doubleBottom, width, axis.DesiredSize.Height);
                            doubleBottom = doubleBottom + axis.DesiredSize.Height;
                        }
                        else if (pos == Position.Top)
                        {
                            r = new _Rect(normalLeft, doubleTop - axis.DesiredSize.Height, width, axis.DesiredSize.Height);
                            doubleTop = doubleTop - axis.DesiredSize.Height;
                        }
                        else
                        {
                            // Position.None gives an X axis a 1-pixel-high rectangle at the plot
                            // top; a Y axis gets the same at the plot left.
                            r = new _Rect(normalLeft, doubleTop, width, 1.0);
                        }
                    }
                    else
                    {
                        // An axis at its origin is placed at the origin's pixel inside the final
                        // plot rectangle instead of at an edge.
                        double top = GetYForValue(o, _plotRect.Top, _plotRect.Bottom);
                        if (pos == Position.Bottom)
                        {
                            r = new _Rect(normalLeft, top, width, axis.DesiredSize.Height);
                            doubleBottom += System.Math.Max(0, r.Bottom - _plotRect.Bottom);
                        }
                        else if (pos == Position.Top)
                        {
                            r = new _Rect(normalLeft, top - axis.DesiredSize.Height, width, axis.DesiredSize.Height);
                            doubleTop -= System.Math.Max(0, _plotRect.Top - r.Top);
                        }
                    }
                    axis.Layout(r, _plotRect);
                }
                else if (axis.AxisType == AxisType.Y)
                {
                    _Rect r = default(_Rect);
                    Position pos = axis.Position;
                    if (pos == Position.Auto)
                        pos = Position.Left;
                    if (!axis.HasOrigin || pos == Position.None)
                    {
                        if (pos == Position.Left)
                        {
                            // Y axis rectangles use the rotated convention: the corner, then the
                            // length (plot height) as width and the thickness as height; left axes
                            // stack leftward and right axes rightward.
                            r = new _Rect(doubleLeft - axis.DesiredSize.Height, normalTop, height, axis.DesiredSize.Height);
                            doubleLeft -= axis.DesiredSize.Height;
                        }
                        else if (pos == Position.Right)
                        {
                            r = new _Rect(doubleRight, normalTop, height, axis.DesiredSize.Height);
                            doubleRight += axis.DesiredSize.Height;
                        }
                        else
                        {
                            r = new _Rect(doubleLeft, normalTop, height, 1.0);
                        }
                    }
                    else
                    {
                        // As for X axes, an axis at its origin is placed at the origin's pixel
                        // inside the final plot.
                        double left = GetXForValue(o, _plotRect.Left, _plotRect.Right);
                        if (pos == Position.Left)
                        {
                            r = new _Rect(left - axis.DesiredSize.Height, normalTop, height, axis.DesiredSize.Height);
                            doubleLeft -= axis.DesiredSize.Height;
                        }
                        else if (pos == Position.Right)
                        {
                            r = new _Rect(left, normalTop, height, axis.DesiredSize.Height);
                            doubleRight += axis.DesiredSize.Height;
                        }
                    }
                    axis.Layout(r, _plotRect);
                }
            }
        }
        /// <summary>
        /// An axis has data when both limits are numbers; a NaN in either makes the difference NaN.
        /// </summary>
        private bool AxisHasData(IAxis a)
        {
            var min = a.GetMin();
            return !double.IsNaN(a.GetMax() - min);
        }

        /// <summary>
        /// Space reserved by one grid column (its X axes) or one grid row (its Y axes). In both
        /// uses the four fields stand for the left, top, right and bottom edges: leadingSize is a
        /// left inset, leadingOffset a top inset, trailingLimit a right edge and trailingOffset a
        /// bottom edge.
        /// </summary>
        private class AxisBand
        {
            public double leadingSize;
            public double trailingLimit;
            public double leadingOffset;
            public double trailingOffset;
            private List<IAxis> _axes;
            public List<IAxis> Axes
            {
                get { return _axes; }
            }

            public AxisBand()
            {
                _axes = new List<IAxis>();
            }
        }
        /// <summary>
        /// Lays out a grid of plot areas. X axes are grouped by the column of their plot area and Y
        /// axes by its row, the bands reserve edge space, GridSizing splits the plot into columns
        /// and rows, and each axis and plot area gets the slice of its column or row.
        /// </summary>
        private void LayoutAdvanced(IRenderEngine engine, _Rect rect, _Size size)
        {
            double width = rect.Width;
            double height = rect.Height;

            var columns = new List<AxisBand>();
            var rows = new List<AxisBand>();
            var axes = _chart.GetAxes();
            int axesCount = axes.Count;
            IList<IPlotArea> areas = _chart.GetPlotAreas();

            // Records the full slice each axis is laid out against.
            Dictionary<IAxis, _Rect> positions = new Dictionary<IAxis, _Rect>();
            // group axes by plot areas
            for (int axisIndex = 0; axisIndex < axesCount; axisIndex++)
            {
                IAxis axis = axes[axisIndex];
                IPlotArea plotArea = GetPlotArea(areas, axis.PlotAreaName);
                if (axis.AxisType == AxisType.X)
                {
                    // An axis whose PlotAreaName matches no area goes into column or row 0; the
                    // list grows to reach the index, so skipped indices leave bands without axes.
                    var plotColumn = plotArea != null ? plotArea.Column : 0;
                    while (columns.Count <= plotColumn)
                    {
                        columns.Add(new AxisBand());
                    }
                    columns[plotColumn].Axes.Add(axis);
                }
                else if (axis.AxisType == AxisType.Y)
                {
                    var plotRow = plotArea != null ? plotArea.Row : 0;
                    while (rows.Count <= plotRow)
                    {
                        rows.Add(new AxisBand());
                    }
                    rows[plotRow].Axes.Add(axis);
                }
            }
            int columnsCount = columns.Count;
            int rowsCount = rows.Count;
            // Caps here are 30% of the other dimension. Example: height 500 caps an X axis at 150.
            // The rotated convention of the classic layout holds for Y axes.
            _Size defHSize = new _Size(width, 0.3 * height);
            _Size defVSize = new _Size(height, 0.3 * width);
            for (int plotColumnIndex = 0; plotColumnIndex < columnsCount; plotColumnIndex++)
            {
                AxisBand plotColumn = columns[plotColumnIndex];
                // A band starts with full-size trailing edges and zero insets; an axis without
                // data reserves nothing.
                plotColumn.trailingLimit = width;
                plotColumn.trailingOffset = height;
                for (int axisIndex = 0; axisIndex < plotColumn.Axes.Count; axisIndex++)
                {
                    IAxis axis = plotColumn.Axes[axisIndex];
                    if (AxisHasData(axis))
                    {
                        var hSize = axis.GetHeight(engine, axis.AxisType == AxisType.X ? width : height);
                        if (hSize > defHSize.Height)
                            hSize = defHSize.Height;
                        _Size ds = new _Size(defHSize.Width, hSize);
                        axis.DesiredSize = ds;
                        // Only the first column reserves half the annotation width on the left and
                        // only the last column on the right. Example: an AnnoSize width of 40
                        // gives a 20-pixel inset.
                        if (plotColumnIndex == 0)
                        {
                            plotColumn.leadingSize = System.Math.Max(plotColumn.leadingSize, axis.AnnoSize.Width * 0.5);
                        }
                        if (plotColumnIndex == columnsCount - 1)
                        {
                            plotColumn.trailingLimit = System.Math.Min(plotColumn.trailingLimit, width - axis.AnnoSize.Width * 0.5);
                        }
                        // Only an explicit Bottom or Top reserves thickness in this pass; an Auto
                        // axis reserves none here but is placed like Bottom further down.
                        if (axis.Position == Position.Bottom)
                        {
                            plotColumn.trailingOffset -= ds.Height;
                        }
                        else if (axis.Position == Position.Top)
                        {
                            plotColumn.leadingOffset += ds.Height;
                        }
                    }
                }
            }
            for (int plotRowIndex = 0; plotRowIndex < rowsCount; plotRowIndex++)
            {
                AxisBand plotRow = rows[plotRowIndex];
                plotRow.trailingLimit = width;
                plotRow.trailingOffset = height;
                for (int axisIndex = 0; axisIndex < plotRow.Axes.Count; axisIndex++)
                {
                    IAxis axis = plotRow.Axes[axisIndex];
                    if (AxisHasData(axis))
                    {
                        var axisSize = new _Size(defVSize.Width, axis.GetHeight(engine, axis.AxisType == AxisType.X ? width : height));
                        if (axisSize.Height > defVSize.Height)
                            axisSize.Height = defVSize.Height;
                        axis.DesiredSize = axisSize;
                        if (plotRowIndex == 0)
                        {
                            // Rows mirror columns: the first row reserves half the annotation
                            // width at the top, the last at the bottom, and Left or Right axes add
                            // their thickness to the sides.
                            plotRow.leadingOffset = System.Math.Max(plotRow.leadingOffset, axis.AnnoSize.Width * 0.5);
                        }
                        if (plotRowIndex == rowsCount - 1)
                        {
                            plotRow.trailingOffset = System.Math.Min(plotRow.trailingOffset, height - axis.AnnoSize.Width * 0.5);
                        }
                        if (axis.Position == Position.Left)
                        {
                            plotRow.leadingSize += axisSize.Height;
                        }
                        else if (axis.Position == Position.Right)
                        {
                            plotRow.trailingLimit -= axisSize.Height;
                        }
                    }
                }
            }
            // The plot edges are the tightest over all bands: the largest left and top insets and
            // the smallest right and bottom edges.
            double normalLeft = 0;
            double normalTop = 0;
            double normalRight = width;
            double normalBottom = height;
            for (int plotColumnIndex = 0; plotColumnIndex < columnsCount; plotColumnIndex++)
            {
                AxisBand plotColumn = columns[plotColumnIndex];
                normalLeft = System.Math.Max(normalLeft, plotColumn.leadingSize);
                normalTop = System.Math.Max(normalTop, plotColumn.leadingOffset);
                normalRight = System.Math.Min(normalRight, plotColumn.trailingLimit);
                normalBottom = System.Math.Min(normalBottom, plotColumn.trailingOffset);
            }
            for (int plotRowIndex = 0; plotRowIndex < rowsCount; plotRowIndex++)
            {
                AxisBand plotRow = rows[plotRowIndex];
                normalLeft = System.Math.Max(normalLeft, plotRow.leadingSize);
                normalTop = System.Math.Max(normalTop, plotRow.leadingOffset);
                normalRight = System.Math.Min(normalRight, plotRow.trailingLimit);
                normalBottom = System.Math.Min(normalBottom, plotRow.trailingOffset);
            }
            _Margin plotMargin = _chart.GetPlotMargin();

            // Margins work as in LayoutClassic: a set value is used as given, with right and
            // bottom counted from size, and a NaN keeps the computed edge shifted by rect.
            if (!double.IsNaN(plotMargin.Left))
                normalLeft = plotMargin.Left;
            else
                normalLeft = System.Math.Max(normalLeft, normalLeft) + rect.Left;
            if (!double.IsNaN(plotMargin.Right))
                normalRight = size.Width - plotMargin.Right;
            else
                normalRight = System.Math.Min(normalRight, normalRight) + rect.Left;

            if (!double.IsNaN(plotMargin.Top))
                normalTop = plotMargin.Top;
            else
                normalTop = System.Math.Max(normalTop, normalTop) + rect.Top;
            if (!double.IsNaN(plotMargin.Bottom))
                normalBottom = size.Height - plotMargin.Bottom;
            else
                normalBottom = System.Math.Min(normalBottom, normalBottom) + rect.Top;

            // At least 1 pixel each way.
            width = System.Math.Max(1, normalRight - normalLeft);
            height = System.Math.Max(1, normalBottom - normalTop);
            _plotRect = new _Rect(normalLeft, normalTop, width, height);
            SetPlotRect();

            _Rect chartRect = _plotRect;
            var stylePlot = ((IStyleProvider)_chart).GetStyle("Plot");
            if (stylePlot != null)
            {
                if (stylePlot.Fill != null || stylePlot.Stroke != null)
                {
                    engine.SetStroke(stylePlot.Stroke);
                    engine.SetStrokeThickness(stylePlot.StrokeThickness);
                    engine.SetStrokePattern(stylePlot.StrokePattern);
                    engine.SetFill(stylePlot.Fill);
                    engine.DrawRect(normalLeft, normalTop, chartRect.Width, chartRect.Height);
                }
            }
            // Columns are filled from the left plot edge; resizeLeft moves right by each column's
            // width.
            double resizeLeft = normalLeft;
            // resize axes
            var columnWidths = GridSizing.ComputeColumnSizes(_plotRect.Width, columnsCount, areas);
            // GridSizing has split the plot width into one width per column, indexed like columns.
            for (int plotColumnIndex = 0; plotColumnIndex < columnsCount; plotColumnIndex++)
            {
                double axisBottom = normalBottom;
                double resizeTop = normalTop;
                AxisBand plotColumn = columns[plotColumnIndex];
                double columnWidth = columnWidths[plotColumnIndex];

                for (int axisIndex = 0; axisIndex < plotColumn.Axes.Count; axisIndex++)
                {
                    IAxis axis = plotColumn.Axes[axisIndex];
                    if (AxisHasData(axis))
                    {
                        // The axis is laid out against its column's full-height slice of the plot.
                        _Rect rFull = new _Rect(resizeLeft, chartRect.Top, columnWidth, chartRect.Height);
                        _Rect r = default(_Rect);
                        // Auto and Bottom axes stack downward from the plot bottom; Top axes stack
                        // upward from the plot top.
                        if (axis.Position == Position.Bottom || axis.Position == Position.Auto)
                        {
                            r = new _Rect(resizeLeft, axisBottom, columnWidth, axis.DesiredSize.Height);
                            axisBottom = axisBottom + axis.DesiredSize.Height;
                        }
                        else if (axis.Position == Position.Top)
                        {
                            r = new _Rect(resizeLeft, resizeTop - axis.DesiredSize.Height, columnWidth, axis.DesiredSize.Height);
                            resizeTop = resizeTop - axis.DesiredSize.Height;
                        }
                        // Remembered so a later lookup can reuse the horizontal extent.
                        positions[axis] = rFull;
                        axis.Layout(r, rFull);
                    }
                }
                // Areas in this column get its left and width; areas whose Column lies beyond the
                // bands take the rectangle of the first area in column 0, and this happens while
                // column 0 is processed.
                IPlotArea firstPlot = areas.FirstOrDefault(ploting => ploting.Column == 0);
                for (int plotAreasIndex = 0; plotAreasIndex < areas.Count; plotAreasIndex++)
                {
                    var plot = areas[plotAreasIndex];
                    if (plot.Column == plotColumnIndex)
                    {
                        plot.Rect = new _Rect(resizeLeft, plot.Rect.Top, columnWidth, plot.Rect.Height);
                    }
                    else if (plot.Column >= columnsCount && plotColumnIndex == 0 && firstPlot != null)
                    {
                        plot.Rect = firstPlot.Rect;
                    }
                }
                resizeLeft += columnWidth;
            }
            // Rows are filled downward from the plot top.
            double resizeBottom = normalTop;
            double[] rowHeights = GridSizing.ComputeRowSizes(_plotRect.Height, rowsCount, areas);
            for (int plotRowIndex = 0; plotRowIndex < rowsCount; plotRowIndex++)
            {
                double axisLeft = normalLeft;
                double resizeRight = normalRight;
                AxisBand plotRow = rows[plotRowIndex];
                double rowHeight = rowHeights[plotRowIndex];
                // A row reaching more than one pixel past the plot bottom is skipped: its axes get
                // empty rectangles and no plot area moves. Example: plot bottom 400, row top 300
                // and height 120 give 419 > 400.
                if (resizeBottom + rowHeight - 1 > _plotRect.Bottom)
                {
                    foreach (var axis in plotRow.Axes)
                    {
                        axis.Layout(_Rect.Empty, _Rect.Empty);
                    }
                    resizeBottom += rowHeight;
                    continue;
                }
                for (int axisIndex = 0; axisIndex < plotRow.Axes.Count; axisIndex++)
                {
                    IAxis axis = plotRow.Axes[axisIndex];
                    if (AxisHasData(axis))
                    {
                        // The slice spans the whole plot width unless a recorded position or the
                        // first column's width narrows it.
                        _Rect rFull = new _Rect(chartRect.Left, resizeBottom, chartRect.Width, rowHeight);
                        if (positions.ContainsKey(axis))
                        {
                            rFull.Left = positions[axis].Left;
                            rFull.Width = positions[axis].Width;
                        }
                        else if (columnWidths != null && columnWidths.Length > 0)
                        {
                            rFull.Width = columnWidths[0];
                        }
                        _Rect r = default(_Rect);
                        // Auto and Left axes stack leftward from the plot's left edge, Right axes
                        // rightward from its right edge.
                        if (axis.Position == Position.Left || axis.Position == Position.Auto)
                        {
                            r = new _Rect(axisLeft - axis.DesiredSize.Height, resizeBottom, rowHeight, axis.DesiredSize.Height);
                            axisLeft -= axis.DesiredSize.Height;
                        }
                        else if (axis.Position == Position.Right)
                        {
                            r = new _Rect(resizeRight, resizeBottom, rowHeight, axis.DesiredSize.Height);
                            resizeRight += axis.DesiredSize.Height;
                        }
                        positions[axis] = rFull;
                        axis.Layout(r, rFull);
                    }
                }
                // Areas in this row get its top and height; areas whose Row lies beyond the bands
                // take the rectangle of the first area in row 0.
                IPlotArea firstPlot = areas.FirstOrDefault(ploting => ploting.Row == 0);
                for (int plotAreasIndex = 0; plotAreasIndex < areas.Count; plotAreasIndex++)
                {
                    var plot = areas[plotAreasIndex];
                    if (plot.Row == plotRowIndex)
                    {
                        plot.Rect = new _Rect(plot.Rect.Left, resizeBottom, plot.Rect.Width, rowHeight);
                    }
                    else if (plot.Row >= rowsCount && plotRowIndex == 0 && firstPlot != null)
                    {
                        plot.Rect = firstPlot.Rect;
                    }
                }
                resizeBottom += rowHeight;
            }
        }
        /// <summary>
        /// Returns the first area with that name, or null; a null name matches an area whose Name
        /// is null.
        /// </summary>
        private IPlotArea GetPlotArea(IList<IPlotArea> areas, string name)
        {
            IPlotArea plotArea =
                areas.FirstOrDefault(
                    ar => ar.Name == name);
            return plotArea;
        }

        #endregion
        
        #region axes min/max

        /// <summary>
        /// Passes the plot rectangle to the chart's writable PlotRect property, if any.
        /// </summary>
        protected void SetPlotRect()
        {
            // Looked up by name on the chart's runtime type through reflection, so a chart without
            // a writable public PlotRect is left alone. The property has to accept a _Rect value.
            var pi = _chart.GetType().GetProperty("PlotRect");
            if (pi != null && pi.CanWrite)
            {
                pi.SetValue(_chart, _plotRect);
            }
        }

        /// <summary>
        /// Fills _indices or _labels from the chart's X items. Example: 1.0, 2.0, 3.0 give indices
        /// 1, 2, 3, no labels and type Number; "a", "b" give labels only. One non-numeric item,
        /// null included, drops all indices and keeps every item's text.
        /// </summary>
        private void SetUpIndicesLabelsForXValues(bool noDataTypeYet = false)
        {
            _dataType = null;
            _labels.Clear();
            _indices.Clear();
            // With noDataTypeYet everything stays empty, so the axes get neither labels nor
            // indices.
            if (noDataTypeYet)
                return;
            var xValues = _chart.GetXItems();
            if (xValues != null)
            {
                var len = xValues.Count;
                for (int i = 0; i < len; i++)
                {
                    object item = xValues[i];
                    if (item is double)
                    {
                        _indices.Add((double)item);
                        _dataType = DataType.Number;
                    }
                    else if (item is DateTime)
                    {
                        // Dates are converted with DataUtils.ToOADate so they sit in the same list
                        // as numbers.
                        _indices.Add(DataUtils.ToOADate((DateTime)item));
                        _dataType = DataType.Date;
                    }
                    else if (item is DateTime?)
                    {
                        DateTime? d = (DateTime?)item;
                        double val = d.HasValue ? DataUtils.ToOADate(d.Value) : double.NaN;
                        _indices.Add(val);
                        _dataType = DataType.Date;
                    }
                    else if (item is long || item is int || item is short || item is decimal || item is byte)
                    {
                        // Other integral types and decimal are widened to double; float and any
                        // other type match no branch and so end up as labels.
                        _indices.Add(System.Convert.ToDouble(item));
                        _dataType = DataType.Number;
                    }
                    // A label is added for every item, so its count can be compared with the
                    // number of indices.
                    _labels.Add(item != null ? item.ToString() : null);
                }
                // All items numeric or date: indices stay and labels go. Otherwise indices go,
                // while _dataType keeps the type of the last numeric or date item seen.
                if (_indices.Count == len)
                {
                    _labels.Clear();
                }
                else
                {
                    _indices.Clear();
                }
            }
        }

        /// <summary>
        /// Sets limits for the axes past the first two in GetAxes from the series bound to them.
        /// Example: two visible series on one X axis with data from 0 to 10 and from 5 to 20 give
        /// limits 0 to 20.
        /// </summary>
        private void AdjustMinumMaximumOfAxes(List<IAxis> axes, bool rotated)
        {
            for (int i = 2; i < axes.Count; i++)
            {
                IAxis axis = axes[i];
                var all = new List<ISeries>();
                foreach (var serie in _chart.Series)
                {
                    // A series belongs to the axis when either of its axis references is that
                    // object.
                    if (serie.AxisX == axis || serie.AxisY == axis)
                    {
                        all.Add(serie);
                    }
                }
                double min = double.NaN;
                double max = double.NaN;
                for (int j = 0; j < all.Count; j++)
                {
                    var serie = all[j];
                    // Hidden and Legend series do not widen the limits.
                    if (serie.Visibility != SeriesVisibility.Hidden && serie.Visibility != SeriesVisibility.Legend)
                    {
                        var plotter = GetPlotter(serie);
                        _Rect rect;
                        // Column and line plotters pad the series rectangle as they do for the
                        // whole chart; other plotters use the raw data rectangle.
                        if (plotter is Plotters.ColumnPlotter || plotter is Plotters.LinePlotter)
                            rect = plotter.AdjustLimits(DataUtils.GetDataRect(serie), _di.GetDataTypeX(), _di.GetDataTypeY());
                        else
                            rect = DataUtils.GetDataRect(serie);
                        if (rect != _Rect.Empty)
                        {
                            // The horizontal range is used for an X axis in an unrotated chart or
                            // a Y axis in a rotated one, the vertical range otherwise.
                            if (axis.AxisType == AxisType.X && !rotated || (axis.AxisType == AxisType.Y && rotated))
                            {
                                if (double.IsNaN(min) || rect.Left < min)
                                    min = rect.Left;
                                if (double.IsNaN(max) || rect.Right > max)
                                    max = rect.Right;
                            }
                            else
                            {
                                if (double.IsNaN(min) || rect.Top < min)
                                    min = rect.Top;
                                if (double.IsNaN(max) || rect.Bottom > max)
                                    max = rect.Bottom;
                            }
                        }
                    }
                }
                // Limits are set whenever a series refers to the axis, even when all were skipped
                // and min and max are still NaN. The data type comes from the first bound series,
                // index 1 for an X axis and 0 otherwise.
                if (all.Count > 0)
                {
                    int idx = axis.AxisType == AxisType.X ? 1 : 0;
                    DataType type = all[0].GetDataType(idx);
                    axes[i].UpdateActualLimits(type, min, max, null, null);
                }
            }
        }

        /// <summary>
        /// Converts a point in data values to a point in axis coordinates.
        /// </summary>
        /// <param name="pt">The point to convert.</param>
        /// <param name="ax">The X axis.</param>
        /// <param name="ay">The Y axis.</param>
        /// <returns>An instance of the <see cref="_Point"/> structure with the converted coordinates of <paramref name="pt"/>.</returns>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public virtual _Point Convert(_Point pt, IAxis ax, IAxis ay)
        {
            // Each coordinate is converted by its own axis.
            return new _Point(ax.Convert(pt.X), ay.Convert(pt.Y));
        }

        /// <summary>
        /// Linear mapping of an AxisX value onto minPos..maxPos. Example: limits 0..10, positions
        /// 100..300 and value 2 give 140, or 260 when the axis is reversed.
        /// </summary>
        private double GetXForValue(double val, double minPos, double maxPos)
        {
            var axisX = _chart.AxisX;
            if (axisX.Reversed)
                return maxPos - (maxPos - minPos) * (val - axisX.GetMin()) / (axisX.GetMax() - axisX.GetMin());
            return minPos + (maxPos - minPos) * (val - axisX.GetMin()) / (axisX.GetMax() - axisX.GetMin());
        }
        /// <summary>
        /// Same mapping for AxisY, but unreversed values grow upward and so start from maxPos.
        /// Example: limits 0..10, positions 100..300 and value 2 give 260, or 140 reversed.
        /// </summary>
        private double GetYForValue(double val, double minPos, double maxPos)
        {
            var axisY = _chart.AxisY;
            if (axisY.Reversed)
                return minPos + (maxPos - minPos) * (val - axisY.GetMin()) / (axisY.GetMax() - axisY.GetMin());
            return maxPos - (maxPos - minPos) * (val - axisY.GetMin()) / (axisY.GetMax() - axisY.GetMin());
        }

        /// <summary>
        /// Builds the content text for a hit. With no template, one is built from the series: its
        /// name on the first line, then placeholders chosen by chart type; Keywords then fills the
        /// placeholders from the hit.
        /// </summary>
        public virtual string GetContent(HitTestInfo hti, string binding, string template, ChartType chartType)
        {
            var series = hti.Series;
            if (series != null)
            {
                if (string.IsNullOrEmpty(template))
                {
                    // The series' own binding overrides the binding passed in.
                    binding = string.IsNullOrEmpty(series.Binding) ? binding : series.Binding;
                    var bindings = DataUtils.SplitBindings(binding);
                    var len = (bindings == null ? 0 : bindings.Length);
                    template = string.IsNullOrEmpty(series.Name) ? "" : series.Name + "\n";
                    // Example: series Sales in a bubble chart with bindings X and Size give Sales,
                    // a line break, then {X} ({Size}). Fewer bindings than a type needs fall
                    // through to {y}.
                    if (len >= 2 && chartType == ChartType.Bubble)
                    {
                        template += "{" + bindings[0] + "} ({" +
                                    bindings[1] + "})";
                    }
                    else if (len >= 4 &&
                             (chartType == ChartType.Candlestick || chartType == ChartType.HighLowOpenClose))
                    {
                        // With four bindings the lines read H, L, O and C in binding order.
                        template += "H: {" + bindings[0] + "}\n" +
                                    "L: {" + bindings[1] + "}\n" +
                                    "O: {" + bindings[2] + "}\n" +
                                    "C: {" + bindings[3] + "}";
                    }
                    else
                    {
                        template += "{y}";
                    }
                }
            }
            else if (string.IsNullOrEmpty(template))
            {
                // Without a series, {y} is the fallback; a template that is given is used
                // unchanged in every case.
                template = "{y}";
            }
            Keywords kw = new Keywords(hti);
            return kw.Replace(template);
        }
        #endregion
    }
}
