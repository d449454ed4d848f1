/*
 * Lays out and draws column and bar charts: side-by-side columns, rotated bars, stacked and 100
 * percent stacked columns, and floating columns that start at a second value array. Radar charts
 * use the same code and draw pie or donut segments instead of rectangles. AdjustLimits pads the
 * data bounds by half a category step on each side and records the stacking origin, which
 * PlotSeries later uses as the baseline. PlotSeries runs once per series. Each call takes the next
 * slot in the category cluster for its axis from serCount and advances that counter when done, and
 * stacked values are added to running totals keyed by category. Clear resets the counters and the
 * grouped totals, and each bar, wedge or ring drawn is added to HitTester with its series index,
 * point index and values.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;

namespace C1.Chart.Plotters
{
    /// <summary>
    /// Column, bar and Column/Bar plotter
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ColumnPlotter : BasePlotter, IPlotter
    {
        /// <summary>
        /// Cluster width used when no "ClusterSize" option is set: 70 percent of a category step.
        /// The remaining 30 percent is left as the gap between neighboring clusters.
        /// </summary>
        private static ElementSize DefaultClusterSize = new ElementSize { SizeType = ElementSizeType.Percentage, Value = 70 };

        /// <summary>
        /// Baseline value the bars grow from. It is only set in AdjustLimits, from the axis Origin
        /// (0 when NaN), so until that runs PlotSeries uses 0. PlotSeries clamps it into the
        /// visible axis range before converting it to pixels.
        /// </summary>
        private double origStackingOrigin;
        /// <summary>
        /// Filled lazily by SeriesPerAxisCalc and set back to null by Clear. PlotSeries reads row 0
        /// at an axis index as the number of slots in a cluster, and row 1 as the slot the next
        /// series takes. It increments row 1 after each series, so without Clear a later pass would
        /// keep counting upward.
        /// </summary>
        private int[,] serCount;

		/// <summary>
		/// Gets or sets a value indicating whether the bars are displayed relative.
		/// </summary>
		public bool IsRelative { get; set; }


        /// <summary>
        /// Running positive totals used when there are several stacking groups. The outer key is
        /// the category position, the inner key is the group id from DataInfo.StackingGroups, and
        /// the value is the top reached so far. Only GetStackedColsClusters writes to it.
        /// </summary>
        protected Dictionary<double, Dictionary<int,double>> stackGroupPos = new Dictionary<double, Dictionary<int,double>>();
        /// <summary>
        /// Counterpart of stackGroupPos for zero and negative values. Negative parts stack downward
        /// from 0, separately from the positive parts at the same category.
        /// </summary>
        protected Dictionary<double, Dictionary<int,double>> stackGroupNeg = new Dictionary<double, Dictionary<int,double>>();

		public ColumnPlotter(IChart chart, DataInfo info) : base(chart, info) { }

        /// <summary>
        /// Null when the chart is not a radar chart. DrawSeriesPieSegment and
        /// DrawSeriesDonutSegment dereference it, so they are only reached when PlotSeries has seen
        /// an IRadarChart.
        /// </summary>
        private IRadarChart RadarChart
        {
            get { return Chart as IRadarChart; }
        }

        /// <summary>
        /// Forces the slot counters to be recomputed on next use and empties the grouped stack
        /// totals. Otherwise a new pass would put series in later slots and stack on top of the
        /// previous pass's totals.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            serCount = null;
            stackGroupPos.Clear();
            stackGroupNeg.Clear();
        }

		/// <summary>
		/// Updates the plotter's padding information.
		/// </summary>
		_Rect IPlotter.AdjustLimits(_Rect a, DataType? dt_x, DataType? dt_y)
		{
			// Widens bounds a so columns at the first and last category are not cut in half. It
			// also extends the value range to cover second values and the stacking origin.
			// Example: categories 1 to 5 with a step of 1 give a category range of 0.5 to 5.5.
			IChart ch = Chart;
			
			// Computed on first use. The early return below hands back a unchanged when the count
			// read for this orientation is zero.
			if (serCount == null) serCount = SeriesPerAxisCalc(ChartType.Column, ChartType.Bar);

			// don't adjust if there are no columns
			if ((ch.IsRotated() ? serCount[0, 1] : serCount[0, 0]) == 0)
				return a;

			// Here x and y mean category and value direction. On a rotated chart the category
			// range is the rectangle's vertical extent and the value range its horizontal one, so
			// the fields are swapped on the way in and swapped back in the returned rectangle.
			double xmin, xmax, ymin, ymax;
			if (ch.IsRotated())
			{
				xmin = a.Top; ymin = a.Left; xmax = a.Bottom; ymax = a.Right;
			}
			else
			{
				xmin = a.Left; ymin = a.Top; xmax = a.Right; ymax = a.Bottom;
			}
			// Category step used for padding. A non-positive step falls back to 1, and radar
			// charts get no padding at all.
			double dx = DataInfo.getDeltaX();
			if (dx <= 0) dx = 1;
			if (RadarChart != null) dx = 0;
			
			for (int i = 0; i < ch.Series.Count; i++)
			{
				// A series' own ChartType overrides the chart's. Only column or bar series whose
				// second values pass canApplySeriesStacking can widen the value range.
				ISeries ser = ch.Series[i];
				if ((ser.ChartType ?? ch.ChartType) == ChartType.Column 
					|| (ser.ChartType ?? ch.ChartType) == ChartType.Bar)
				{
					if (canApplySeriesStacking(ser))
					{
						// include invalid ranges to col/col stack high low 
						ser.GetValues(2).ToList().ForEach(v =>
						{
							if (v < ymin) ymin = v;
							else if (v > ymax) ymax = v;
						});
					}
				}
	        }

            // On linear, non-date axes the stacking origin is pulled into the value range so bars
            // drawn from it stay visible. A log axis (LogBase not NaN) or a date axis leaves the
            // range as it is. Example: data 5..20 with origin 0 becomes 0..20.
            bool isDate;
			if (ch.IsRotated())
			{
                isDate = dt_y.HasValue && dt_y.Value == DataType.Date;
                origStackingOrigin = double.IsNaN(ch.AxisY.Origin) ? 0 : ch.AxisY.Origin;
                if (double.IsNaN(ch.AxisY.LogBase) && !isDate)
                {
                    if (origStackingOrigin > ymax)
                        ymax = origStackingOrigin;
                    else if (origStackingOrigin < ymin)
                        ymin = origStackingOrigin;
                }				
				// Rebuilt in rotated order: the value range goes horizontally, and the category
				// range grows by half a step above and below.
				return new _Rect(ymin, xmin - 0.5 * dx, ymax - ymin, xmax - xmin + dx);
			}
			else
			{
                isDate = dt_x.HasValue && dt_x.Value == DataType.Date;
                origStackingOrigin = double.IsNaN(ch.AxisX.Origin) ? 0 : ch.AxisX.Origin;
                if (double.IsNaN(Chart.AxisY.LogBase) && !isDate)
                {
                    if (origStackingOrigin > ymax)
                        ymax = origStackingOrigin;
                    else if (origStackingOrigin < ymin)
                        ymin = origStackingOrigin;
                }
				// Unrotated result: the category range starts half a step left of xmin and grows
				// by a full step; the value range spans ymin..ymax.
				return new _Rect(xmin - 0.5 * dx, ymin, xmax - xmin + dx, ymax - ymin);
			}
        }

        /// <summary>
        /// Hook for derived plotters that returns the baseline value for point i of len points.
        /// This version keeps the common stacking origin. PlotSeries calls it for each point, and a
        /// valid second value still replaces the result.
        /// </summary>
        public virtual double GetSymbolOrigin(ISeries ser, double origin, int i, int len)
        {
            return origin;
        }

        /// <summary>
        /// Hook for per-point colors. A non-null result replaces the fill and stroke from point i
        /// onward. This version returns null, so series colors apply.
        /// </summary>
        public virtual _Style GetSymbolStyle(ISeries ser, int i, int len)
        {
            return null;
        }

        /// <summary>
        /// True only when IsRelative is off and the series has a non-empty value array at index 2.
        /// Both PlotSeries and AdjustLimits treat those values as per-point baselines.
        /// </summary>
        private bool canApplySeriesStacking(ISeries ser)
        {
            if (IsRelative) return false;

            double[] series_y2 = ser.GetValues(2);
            return series_y2 != null && series_y2.Length > 0;
        }        

		/// <summary>
		/// Renders a series using the specified <see cref="IRenderEngine">IRenderEngine</see>.
		/// </summary>
		/// <param name="engine">The rendering engine</param>
		/// <param name="series">The series to render</param>
		public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            // r is this series' slot within the cluster and serC the number of slots. skipSerCount
            // marks mixed-type charts, where each series takes the whole cluster and the counters
            // are left alone.
            int r = 0;
            int serC = 0;
            bool skipSerCount = false;

            // sidx is the position in GetSeries(). It is used to look up the stacking group and
            // for hit-test registration and DataPoint tags.
            var slist = GetSeries();
            int sidx = slist.IndexOf(series);
        
            // A percentage sets the cluster's fraction of a category step. A pixel size keeps the
            // fraction at 1, and each rectangle is narrowed to that many pixels further down.
            // IsRelative forces a full-width cluster with no pixel limit.
            ElementSize clusterSize = GetOption("ClusterSize", DefaultClusterSize);
            double clusterSizePc = 0.7;
            double clusterSizePx = 0;

            if (clusterSize.SizeType == ElementSizeType.Percentage)
            {
                clusterSizePx = 0;
                clusterSizePc = clusterSize.Value / 100.0;
            }
            else
            {
                clusterSizePx = clusterSize.Value;
                clusterSizePc = 1;
            }

			if (IsRelative) { clusterSizePx = 0;clusterSizePc = 1; }

			double sliceSize;
            
            IAxis xscale = GetAxisX(series);
            IAxis yscale = GetAxisY(series);

            // Column of serCount to use: the position of the series' own axis in Chart.GetAxes(),
            // or 0 (rotated) and 1 (unrotated) for the default axis. A result of -1 skips reading
            // the counters and advancing them at the end.
            int axesPid;
			if (Chart.ChartType == ChartType.Column || Chart.ChartType == ChartType.Bar)
			{
                if (serCount == null) serCount = SeriesPerAxisCalc(ChartType.Column, ChartType.Bar);

                if (Chart.IsRotated())
                    axesPid = series.AxisX == null ? 0 : Chart.GetAxes().IndexOf(series.AxisX);
                else
                    axesPid = series.AxisY == null ? 1 : Chart.GetAxes().IndexOf(series.AxisY);

                if (axesPid >= 0)
                {
                    serC = serCount[0, axesPid];
                    r = serCount[1, axesPid];
                }
			}
			else
			{
				(r, serC) = (0, 1);
				// Mixed-type chart: one slot per cluster, and stacking is switched off further
				// down.
				skipSerCount = true;
                axesPid = -1;
            }

			// Number of stacking groups placed side by side. With several groups, only groups made
			// entirely of plain column series count, or every group on a bar chart. At least one
			// cluster is kept.
			int clusterLen = DataInfo.GroupCount;

			if (clusterLen > 1)
			{
				List<int> clustersCount = DataInfo.StackingGroups.Select(p => p.Value).Distinct().ToList();
				int total = 0;

				clustersCount.ForEach(i =>
				{
					if (DataInfo.StackingGroups.Where(p => p.Value == i).Select(p => p.Key).All(p => (slist[p].ChartType == null && Chart.ChartType == ChartType.Column) || Chart.ChartType == ChartType.Bar))
						total++;
				});

				clusterLen = total > 0 ? total : 1;
			}

            // Each slot gets an equal share of the cluster. Example: 70 percent with 2 series
            // gives 0.35 step per slot, so series 0 spans xV-0.35..xV and series 1 spans
            // xV..xV+0.35.
            sliceSize = clusterSizePc / serC;

			// Index 0 holds the values and index 1 the category positions. That is why x is
			// transformed on the Y axis and y on the X axis. When there are no positions, each
			// point sits at its array index.
			double[] x = series.GetValues(0);
			double[] y = series.GetValues(1);
			var hasY2 = canApplySeriesStacking(series);
			double[] y2 = null;
			if (hasY2)
				y2 = series.GetValues(2);
			if (x == null) return;

			x = TransformValues(x, AxisType.Y, series);
			y = TransformValues(y, AxisType.X, series);

			if (y != null)
			{
				// Cluster and slot sizes are in category steps, so they are scaled into data units
				// by the step. When DataInfo gives no step, the gap between the first two
				// positions is used. Example: positions 0, 2, 4 at 70 percent give a cluster 1.4
				// units wide.
				var n = DataInfo.getDeltaX();
				if (n <= 0) { if (y.Length > 1) n = Math.Abs(y[1] - y[0]); }
				if (n > 0)
				{
					clusterSizePc *= n;
					sliceSize *= n;
				}
			}

			int serIndex = slist.IndexOf(series);

            // A selection style without a fill gets this series' palette color. altStyle is
            // applied below to negative values of points that are not selected.
            _Style style = GetStyle(series);
            _Style selStyle = GetSelectedSymStyle(series);
            if (selStyle != null && selStyle.Fill == null)
                selStyle.Fill = Chart.GetColor(serIndex);

            // Get alt style
            _Style altStyle = ((IStyleProvider)series).GetStyle("AltStyle");

            // Only the chart's selected point, and only in the selected series, uses selStyle;
            // every other series gets -1.
            int selIdx = Chart.SelectedSeries == series ? Chart.SelectedIndex : -1;

			// Missing colors come from the palette for this series index, with transparency added
			// to the fill. An explicit stroke is kept when only the fill is missing.
			object stroke = style.Stroke;
			object fill = style.Fill;
            if (stroke == null && fill == null)
            {
				stroke = fill = Chart.GetColor(serIndex);
                fill = AddTransparency(fill);
            }
            else if (fill == null)
            {
                fill = Chart.GetColor(serIndex);
                fill = AddTransparency(fill);
            }

			// Points beyond the shorter of the value and position arrays are ignored.
			int limit = x.Length;
			if (y != null) limit = Math.Min(limit, y.Length);
			double stackingOrigin = origStackingOrigin;
			Stacking _stacking = Chart.Stacking;
			bool doStacking = _stacking != Stacking.None;
			bool doStacked100 = _stacking == Stacking.Stacked100pc;
            // Custom chart types and mixed-type charts are drawn side by side even when the chart
            // asks for stacking.
            if (IsCustomChartType(series) || skipSerCount)
            {
                doStacking = doStacked100 = false;
            }
            bool _hasCustomSymbol = series.HasCustomSymbol;
            bool isRotated = Chart.IsRotated();
            bool isRadar = Chart is IRadarChart;
            // All drawing is clipped to the area of this series' axes, and the clip is reset once
            // both loops are done.
            _Rect clipRect = GetClipRect(xscale, yscale);
            engine.SetClipRect(clipRect);
            // Column layout: categories run along xscale and values along yscale. Example of the
            // clamp: origin 0 on an axis of 10..50 draws bars up from 10.
            if (!isRotated)
            {
                if (stackingOrigin < yscale.GetMin())
                    stackingOrigin = yscale.GetMin();
                else if (stackingOrigin > yscale.GetMax())
                    stackingOrigin = yscale.GetMax();
                double p0Y = yscale.Convert(stackingOrigin);
                double xAxisMin = xscale.GetMin();
                double xAxisMax = xscale.GetMax();
                double yAxisMin = yscale.GetMin();

                for (int i = 0; i < limit; i++)
                {
                    double xV = y != null ? y[i] : i;
                    double yV = x[i];

                    // The override is written into the shared fill and stroke, so later points
                    // whose hook returns null keep those colors.
                    _Style symStyle = GetSymbolStyle(series, i, limit);
                    if (symStyle != null)
                    {
                        fill = symStyle.Fill;
                        stroke = symStyle.Stroke;
                    }

                    // Baseline for this point. A valid second value replaces it, so the column
                    // floats between y2 and the value.
                    p0Y = yscale.Convert(GetSymbolOrigin(series, stackingOrigin, i, limit));

                    if (y2 != null)
                    {
                        // preferentially use y2 values where it present
                        double v2 = y2[i];
                        if (DataUtils.IsValid(v2))
                            p0Y = yscale.Convert(v2);
                    }

                    // The brush is reset for each point because DrawRect and DrawSymbol only
                    // change it when a selection or alt style applies.
                    engine.SetFill(fill);
                    engine.SetStroke(stroke);
                    engine.SetStrokeThickness(style.StrokeThickness);
                    engine.SetStrokePattern(style.StrokePattern);

                    // Points failing DataUtils.IsValid are skipped, but their index i still counts
                    // for selection and tags.
                    if (DataUtils.IsValid(xV, yV))
                    {
                        if (doStacking)
                        {
                            //
                            // xV represents grouping
                            //
                            double rStart = xV - 0.5 * clusterSizePc;
                            double rEnd = xV + 0.5 * clusterSizePc;

                            if ((rStart >= xAxisMin || rEnd >= xAxisMin)
                                && (rStart <= xAxisMax || rEnd <= xAxisMax))
                            {
                                rStart = xscale.Convert(rStart);
                                rEnd = xscale.Convert(rEnd);

                                if (DataUtils.IsValid(rStart, rEnd))
                                {
                                    double p0 = 0;
                                    double pY = 0;

                                    // 100 percent stacking divides by the absolute sum at this
                                    // category, per group when there are several groups. A zero or
                                    // NaN sum gives a height of 0. Example: values 30 and -70
                                    // become 0.3 and -0.7.
                                    if (doStacked100)
                                    {
                                        if (clusterLen > 1)
                                        {
                                            int pidx = -1;
                                            DataInfo.StackingGroups.TryGetValue(sidx, out pidx);
                                            double stk = DataInfo.getStackedAbsSum(pidx, xV);
                                            yV = (double.IsNaN(stk) || stk == 0) ? 0 : yV / stk;
                                        }
                                        else
                                        {
                                            double stk = DataInfo.getStackedAbsSum(xV);
                                            yV = (double.IsNaN(stk) || stk == 0) ? 0 : yV / stk;
                                        }
                                    }

                                    double yStackOrigin = 0;

                                    _Rect vr = _Rect.Empty;
                                    
                                    //
                                    // if more than 1 stacking group, then having clustered stacking for columns and
                                    // stacked stacking for  all else
                                    if (clusterLen > 1)
                                    {
                                        // The group's current total is read here only for the tag
                                        // and the donut value. GetStackedColsClusters reads it
                                        // again and stores the new total, so yStackOrigin + yV is
                                        // the top of this segment.
                                        Dictionary<int, double> series_stackG = null;
                                        int group = 0;
                                        Dictionary<int, int> pidx = DataInfo.StackingGroups;
                                        if (pidx != null)
                                        {
                                            pidx.TryGetValue(sidx, out group);
                                        }

                                        if (yV > 0)
                                        {
                                            stackGroupPos.TryGetValue(xV, out series_stackG);

                                            if (series_stackG != null)
                                            {
                                                series_stackG.TryGetValue(group, out yStackOrigin);
                                            }
                                        }
                                        else
                                        {
                                            stackGroupNeg.TryGetValue(xV, out series_stackG);
                                            if (series_stackG != null)                                          
                                            {
                                                series_stackG.TryGetValue(group, out yStackOrigin);
                                            }
                                        }

                                        vr = GetStackedColsClusters(yscale, xV,
                                            yV, rStart, rEnd, sidx, clusterLen);
                                    }
                                    else
                                    {
                                        // stacked columns, accumulated from y=0
                                        if (yV > 0)
                                        {
                                            // Example: values 10 then 5 at one category span 0..10
                                            // and 10..15. A following -4 goes to the negative
                                            // stack and spans 0..-4, and zero values also go to
                                            // the negative side.
                                            stackPos.TryGetValue(xV, out yStackOrigin);
                                            p0 = yscale.Convert(yStackOrigin);
                                            pY = yscale.Convert(yStackOrigin + yV);
                                            stackPos[xV] = yStackOrigin + yV;
                                        }
                                        else
                                        {
                                            stackNeg.TryGetValue(xV, out yStackOrigin);
                                            p0 = yscale.Convert(yStackOrigin);
                                            pY = yscale.Convert(yStackOrigin + yV);
                                            stackNeg[xV] = yStackOrigin + yV;
                                        }

                                        vr = new _Rect(Math.Min(rStart, rEnd), Math.Min(p0, pY),
                                        Math.Abs(rEnd - rStart), Math.Abs(pY - p0));
                                    }

                                    // Narrows the rectangle to clusterSizePx around its center.
                                    // Example: width 100 and 40 pixels move the left edge right by
                                    // 30 and set the width to 40. A rectangle narrower than the
                                    // limit keeps its size, since r_Pc is clamped to 0.
                                    if (clusterSizePx > 0)
                                    {
                                        double r_Pc = 1 - clusterSizePx / (vr.Width);
                                        if (r_Pc < 0) r_Pc = 0;

                                        double center = vr.Left + 0.5 * vr.Width;

                                        vr.Left += (center - vr.Left) * r_Pc;
                                        vr.Width = Math.Min(clusterSizePx, vr.Width);
                                    }

                                    // Selection wins over the alt style, and altStyle only applies
                                    // to negative values.
                                    _Style s2 = selStyle != null && i == selIdx ? selStyle : null;
                                    if (altStyle != null && s2 == null)
                                    {
                                        if (yV < 0) s2 = altStyle;
                                    }

                                    if (isRadar)
                                    {
                                        // On radar charts the stacked segments become donut
                                        // segments centered on the category angle.
                                        DrawSeriesDonutSegment(engine, vr, s2, xV, clusterSizePc, new DataPoint(sidx, i, xV, yStackOrigin + yV));
                                    }
                                    else
                                    {
                                        RectArea area = new RectArea(vr);

                                        if (_hasCustomSymbol)
                                            DrawSymbol(engine, series, i, 0.5 * (rStart + rEnd), pY, vr, s2);
                                        else
                                            DrawRect(engine, vr, s2);

                                        // The tag carries the stacked top rather than the raw
                                        // value, so hit results match the drawn segment.
                                        area.Tag = new DataPoint(sidx, i, xV, yStackOrigin + yV);
                                        HitTester.Add(area, sidx);
                                    }
                                }
                            }
                        }
                        else
                        {
                            //
                            // xV represents grouping
                            //
                            double rStart = xV - 0.5 * clusterSizePc + r * sliceSize;
                            // Slot r of serC inside the cluster. The two tests below skip it only
                            // when both ends lie below the minimum or both lie above the maximum.
                            double rEnd = xV - 0.5 * clusterSizePc + (r + 1) * sliceSize;

                            if (!(rStart < xAxisMin) || !(rEnd < xAxisMin))
                            {
                                if (!(rStart > xAxisMax) || !(rEnd > xAxisMax))
                                {
                                    rStart = xscale.Convert(rStart);
                                    rEnd = xscale.Convert(rEnd);

                                    if (DataUtils.IsValid(rStart) && DataUtils.IsValid(rEnd))
                                    {
                                        // Values below the axis minimum are not drawn.
                                        if (!(yV < yAxisMin))
                                        {
                                            double pY = yscale.Convert(yV);
                                            _Rect vr = new _Rect(Math.Min(rStart, rEnd), Math.Min(pY, p0Y),
                                                Math.Abs(rEnd - rStart), Math.Abs(p0Y - pY));

                                            // Each slot is cut to clusterSizePx / serC pixels and
                                            // pulled toward the category center, so the bars of a
                                            // cluster touch. Example: 2 series with 50 px slots
                                            // around center 500 and 40 px give r_Pc 20. Series 0
                                            // spans 480..500 and series 1 spans 500..520.
                                            if (clusterSizePx > 0)
                                            {
                                                double r_Pc = clusterSizePx / serC;
                                                double r_Pc2 = 1 - r_Pc / vr.Width;

                                                if (r_Pc2 < 0) r_Pc2 = 0;

                                                double center = xscale.Convert(xV);

                                                vr.Left += (center - vr.Left) * r_Pc2;
                                                vr.Width = Math.Min(r_Pc, vr.Width);
                                            }

                                            _Style s2 = selStyle != null && i == selIdx ? selStyle : null;
                                            if (altStyle != null && s2 == null)
                                            {
                                                if (yV < 0) s2 = altStyle;
                                            }
                                            if (isRadar)
                                            {
                                                // For radar charts the slot index r sets the wedge's
                                                // angular width in DrawSeriesPieSegment.
                                                DrawSeriesPieSegment(engine, vr, s2, xV, clusterSizePc, r, new DataPoint(sidx, i, xV, yV));
                                            }
                                            else
                                            {
                                                RectArea area = new RectArea(vr);

                                                if (_hasCustomSymbol)
                                                    DrawSymbol(engine, series, i, 0.5 * (rStart + rEnd), pY, vr, s2);
                                                else
                                                    DrawRect(engine, vr, s2);
                                                // With second values, the tag reports the value at
                                                // the rectangle's top edge instead of yV.
                                                if (hasY2)
                                                {
                                                    area.Tag = new DataPoint(sidx, i, xV, yscale.ConvertBack(vr.Top));
                                                }
                                                else
                                                {
                                                    area.Tag = new DataPoint(sidx, i, xV, yV);
                                                }
                                                HitTester.Add(area, sidx);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Bar layout mirrors the column branch. Categories run along yscale and values
                // along xscale, the origin is clamped to the x axis range, and radar drawing is
                // not handled here.
                if (stackingOrigin < xscale.GetMin())
                    stackingOrigin = xscale.GetMin();
                else if (stackingOrigin > xscale.GetMax())
                    stackingOrigin = xscale.GetMax();
                double p0X = xscale.Convert(stackingOrigin);
                double xAxisMin = xscale.GetMin();
                double yAxisMin = yscale.GetMin();
                double yAxisMax = yscale.GetMax();

                for (int i = 0; i < limit; i++)
                {
                    double xV = y != null ? y[i] : i;
                    double yV = x[i];

                    p0X = xscale.Convert(GetSymbolOrigin(series, stackingOrigin, i, limit));
                    if (y2 != null)
                    {
                        double v2 = y2[i];
                        if (DataUtils.IsValid(v2))
                            p0X = xscale.Convert(v2);
                    }

                    _Style symStyle = GetSymbolStyle(series, i, limit);
                    if (symStyle != null)
                    {
                        fill = symStyle.Fill;
                        stroke = symStyle.Stroke;
                    }

                    engine.SetFill(fill);
                    engine.SetStroke(stroke);
                    engine.SetStrokeThickness(style.StrokeThickness);
                    engine.SetStrokePattern(style.StrokePattern);

                    if (DataUtils.IsValid(xV) && DataUtils.IsValid(yV))
                    {
                        if (doStacking)
                        {
                            //
                            // xV represents grouping
                            //
                            double rStart = xV - 0.5 * clusterSizePc;
                            double rEnd = xV + 0.5 * clusterSizePc;

                            // Same overlap test as for columns, against the y axis range that
                            // holds the categories.
                            if ((rStart >= yAxisMin || rEnd >= yAxisMin)
                                && (rStart <= yAxisMax || rEnd <= yAxisMax))
                            {
                                rStart = yscale.Convert(rStart);
                                rEnd = yscale.Convert(rEnd);

                                double p0 = 0;
                                double pX = 0;

                                if (doStacked100)
                                {
                                    if (clusterLen > 1)
                                    {
                                        int pidx = -1;
                                        DataInfo.StackingGroups.TryGetValue(sidx, out pidx);
                                        double stk = DataInfo.getStackedAbsSum(pidx, xV);
                                        yV = (double.IsNaN(stk) || stk == 0) ? 0 : yV / stk;
                                    }
                                    else
                                    {
                                        double stk = DataInfo.getStackedAbsSum(xV);
                                        yV = (double.IsNaN(stk) || stk == 0) ? 0 : yV / stk;
                                    }
                                }

                                double xStackOrigin = 0;

                                _Rect vr = _Rect.Empty;

                                if (clusterLen > 1)
                                {
                                    Dictionary<int, double> series_stackG = null;
                                    int group = 0;
                                    Dictionary<int, int> pidx = DataInfo.StackingGroups;
                                    if (pidx != null)
                                    {
                                        pidx.TryGetValue(sidx, out group);
                                    }

                                    if (yV > 0)
                                    {
                                        stackGroupPos.TryGetValue(xV, out series_stackG);

                                        if (series_stackG != null)
                                        {
                                            series_stackG.TryGetValue(group, out xStackOrigin);
                                        }
                                    }
                                    else
                                    {
                                        stackGroupNeg.TryGetValue(xV, out series_stackG);
                                        if (series_stackG != null)                                          
                                        {
                                            series_stackG.TryGetValue(group, out xStackOrigin);
                                        }
                                    }

                                    // Passing true lays the group slots along the vertical,
                                    // counted back from the larger pixel end.
                                    vr = GetStackedColsClusters(xscale, xV,
                                        yV, rStart, rEnd, sidx, clusterLen, true);
                                }
                                else
                                {
                                    if (yV > 0)
                                    {
                                        stackPos.TryGetValue(xV, out xStackOrigin);
                                        p0 = xscale.Convert(xStackOrigin);
                                        pX = xscale.Convert(xStackOrigin + yV);
                                        stackPos[xV] = xStackOrigin + yV;
                                    }
                                    else
                                    {
                                        stackNeg.TryGetValue(xV, out xStackOrigin);
                                        p0 = xscale.Convert(xStackOrigin);
                                        pX = xscale.Convert(xStackOrigin + yV);
                                        stackNeg[xV] = xStackOrigin + yV;
                                    }

                                    // The horizontal extent runs from the old stack total to the
                                    // new one, and the vertical extent is the full cluster.
                                    vr = new _Rect(Math.Min(p0, pX), Math.Min(rStart, rEnd),
                                    Math.Abs(pX - p0), Math.Abs(rEnd - rStart));
                                }

                                // Same pixel narrowing as the column branch, applied to height
                                // around the vertical center.
                                if (clusterSizePx > 0)
                                {
                                    double r_Pc = 1 - clusterSizePx / (vr.Height);
                                    if (r_Pc < 0) r_Pc = 0;

                                    double center = vr.Top + 0.5 * vr.Height;

                                    vr.Top += (center - vr.Top) * r_Pc;
                                    vr.Height = Math.Min(clusterSizePx, vr.Height);
                                }

                                RectArea area = new RectArea(vr);

                                _Style s2 = selStyle != null && i == selIdx ? selStyle : null;
                                if (altStyle != null && s2 == null)
                                {
                                    if (yV < 0) s2 = altStyle;
                                }
                                if (_hasCustomSymbol)
                                    DrawSymbol(engine, series, i, pX, 0.5 * (rStart + rEnd), vr, s2);
                                else
                                    DrawRect(engine, vr, s2);
                                // Rotated tags put the value first and the category second.
                                area.Tag = new DataPoint(sidx, i, xStackOrigin + yV, xV);
                                HitTester.Add(area, sidx);
                            }
                        }
                        else
                        {
                            //
                            // xV represents grouping
                            //
                            double rStart = xV - 0.5 * clusterSizePc + r * sliceSize;
                            double rEnd = xV - 0.5 * clusterSizePc + (r + 1) * sliceSize;

                            if (!(rStart < yAxisMin) || !(rEnd < yAxisMin))
                            {
                                if (!(rStart > yAxisMax) || !(rEnd > yAxisMax))
                                {
                                    rStart = yscale.Convert(rStart);
                                    rEnd = yscale.Convert(rEnd);

                                    // Values left of the x axis minimum are skipped.
                                    if (!(yV < xAxisMin))
                                    {
                                        double pX = xscale.Convert(yV);
                                        _Rect vr = new _Rect(Math.Min(pX, p0X), Math.Min(rStart, rEnd),
                                            Math.Abs(p0X - pX), Math.Abs(rEnd - rStart));

                                        if (clusterSizePx > 0)
                                        {
                                            // Same per-slot narrowing as the column branch, pulled
                                            // toward the category center on yscale.
                                            double r_Pc = clusterSizePx / serC;
                                            double r_Pc2 = 1 - r_Pc / vr.Height;

                                            if (r_Pc2 < 0) r_Pc2 = 0;

                                            double center = yscale.Convert(xV);

                                            vr.Top += (center - vr.Top) * r_Pc2;
                                            vr.Height = Math.Min(r_Pc, vr.Height);
                                        }

                                        RectArea area = new RectArea(vr);

                                        _Style s2 = selStyle != null && i == selIdx ? selStyle : null;
                                        if (altStyle != null && s2 == null)
                                        {
                                            if (yV < 0) s2 = altStyle;
                                        }
                                        if (_hasCustomSymbol)
                                            DrawSymbol(engine, series, i, pX, 0.5 * (rStart + rEnd), vr, s2);
                                        else
                                            DrawRect(engine, vr, s2);

                                        if (hasY2)
                                        {
                                            // With second values, the tag reports the value at the
                                            // rectangle's right edge.
                                            area.Tag = new DataPoint(sidx, i, xscale.ConvertBack(vr.Right), xV);
                                        }
                                        else
                                        {
                                            area.Tag = new DataPoint(sidx, i, yV, xV);
                                        }
                                        HitTester.Add(area, sidx);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            engine.SetClipRect(null);

			// Moves the next series on this axis into the following slot. Mixed-type charts and
			// axes not found leave the counters alone.
			if (!skipSerCount && axesPid >= 0) serCount[1, axesPid]++;
			
		}

        /// <summary>
        /// Places one segment for stacking with several groups and updates that group's running
        /// total. It reads the total at pos for the series' group from the positive or non-positive
        /// table (0 if absent), converts the old and new totals to pixels, and stores the new
        /// total. It then splits the cluster into seriesLength equal slots and picks the slot by
        /// the group's position among the distinct group ids.
        /// </summary>
        private _Rect GetStackedColsClusters(IAxis axis, double pos, double v, double rStart, double rEnd,
        int sidx, int seriesLength, bool isRelative = false)
        {
            _Rect ret = _Rect.Empty;

            double p0 = 0;
            double yStackOrigin = 0;
            double pY = 0;
            Dictionary<int, int> pidx = DataInfo.StackingGroups;
            int groupIdx = 0;
            // A series missing from StackingGroups falls into group 0.
            pidx.TryGetValue(sidx, out groupIdx);

            // Slot number: the group id's position among the distinct ids, in the order the
            // dictionary yields its values.
            int clusterCount = pidx.Values.Distinct().ToList().IndexOf(groupIdx);

            Dictionary<int, double> series_stackG = null;
            
            if (v > 0)
            {
                stackGroupPos.TryGetValue(pos, out series_stackG);
                if (series_stackG != null)                
                {
                    series_stackG.TryGetValue(groupIdx, out yStackOrigin);
                }

                p0 = axis.Convert(yStackOrigin);
                pY = axis.Convert(yStackOrigin + v);

                // The inner table for a position is created the first time a value is stacked
                // there.
                if (!stackGroupPos.Keys.Contains(pos))
                    stackGroupPos.Add(pos, new Dictionary<int, double>());

                stackGroupPos[pos][groupIdx] = yStackOrigin + v;

            }
            else
            {
                stackGroupNeg.TryGetValue(pos, out series_stackG);
                if (series_stackG != null)
                {
                    series_stackG.TryGetValue(groupIdx, out yStackOrigin);
                }

                p0 = axis.Convert(yStackOrigin);
                pY = axis.Convert(yStackOrigin + v);

                if (!stackGroupNeg.Keys.Contains(pos))
                    stackGroupNeg.Add(pos, new Dictionary<int, double>());

                stackGroupNeg[pos][groupIdx] = yStackOrigin + v;
            }

            if (isRelative)
            {

                // Rotated slots are counted back from the larger end. Example: 100..160 with 3
                // groups and slot 1 gives a top of 160 - 20*2 = 120 and a height of 20.
                ret = new _Rect(Math.Min(p0, pY), Math.Max(rStart, rEnd)
                - Math.Abs(rEnd - rStart) / seriesLength * (clusterCount + 1),
                Math.Abs(pY - p0), Math.Abs(rEnd - rStart) / seriesLength);
            }
            else
            {
                // Unrotated slots are counted from the smaller end. Example: 100..160 with 3
                // groups and slot 1 gives 120..140.
                ret = new _Rect(Math.Min(rStart, rEnd) +
				Math.Abs(rEnd - rStart) / seriesLength * (clusterCount), Math.Min(p0, pY),
				Math.Abs(rEnd - rStart) / seriesLength, Math.Abs(pY - p0));
            }

            return ret;
        }

        private void DrawRect(IRenderEngine engine, _Rect rect, _Style style)
        {
            // A non-null style replaces the brush; otherwise the fill and stroke set by PlotSeries
            // for this point are used.
            if (style != null)
            {
                engine.SetFill(style.Fill);
                style.SetStroke(engine);
            }
            engine.DrawRect(rect.Left, rect.Top, rect.Width, rect.Height);
        }

        private void DrawSymbol(IRenderEngine engine, ISeries series, int index, double x, double y, _Rect rect, _Style style)
        {
            if (style != null)
            {
                engine.SetFill(style.Fill);
                style.SetStroke(engine);
            }
            // The series' rendering handler decides whether the default rectangle is drawn.
            // OnSymbolRendered is called afterwards either way, with the bar's center and value
            // end.
            if (series.OnSymbolRendering(engine, index, x, y))
            {
                engine.DrawRect(rect.Left, rect.Top, rect.Width, rect.Height);
            }
            series.OnSymbolRendered(engine, index, x, y);
        }

        private void DrawSeriesPieSegment(IRenderEngine engine, _Rect rect, _Style style, double x, double size, int index, DataPoint dataPoint)
        {
            if (style != null)
            {
                engine.SetFill(style.Fill);
                style.SetStroke(engine);
            }

            IRadarChart radar = RadarChart;
            // The wedge width shrinks with each slot. Example: size 0.7 gives 0.7 for slot 0 and
            // 0.49 for slot 1, each centered on category x. The radius is the rectangle's height
            // in pixels.
            double sweep = Math.Pow(size, index + 1);
            double startAngle = radar.ConvertAngle(x - 0.5 * sweep);
            double sweepAngle = radar.ConvertAngle(x + 0.5 * sweep) - startAngle;

            ((IRenderEngine2)engine).DrawPieSegment(radar.Center.X, radar.Center.Y, rect.Height, startAngle, sweepAngle);

            SectorArea area = new SectorArea(radar.Center, rect.Height, startAngle, sweepAngle);
            area.Tag = dataPoint;
            HitTester.Add(area, dataPoint.SeriesIndex);
        }

        private void DrawSeriesDonutSegment(IRenderEngine engine, _Rect rect, _Style style, double x, double size, DataPoint dataPoint)
        {
            if (style != null)
            {
                engine.SetFill(style.Fill);
                style.SetStroke(engine);
            }

            IRadarChart radar = RadarChart;
            double startAngle = radar.ConvertAngle(x - 0.5 * size);
            double sweepAngle = radar.ConvertAngle(x + 0.5 * size) - startAngle;
            double cx = radar.Center.X;
            double cy = radar.Center.Y;
            // Radii are the rectangle's top and bottom measured up from the center's y, so stacked
            // segments become adjacent rings; 0.1 is added to the inner radius.
            double outerRadius = cy - rect.Top;
            double innerRadius = cy - rect.Bottom + 0.1;

            ((IRenderEngine2)engine).DrawDonutSegment(cx, cy, outerRadius, innerRadius, startAngle, sweepAngle);

            // The hit area uses the same center, radii and angles as the drawn ring.
            AnnularSectorArea area = new AnnularSectorArea(radar.Center, outerRadius, innerRadius, startAngle, sweepAngle);
            area.Tag = dataPoint;
            HitTester.Add(area, dataPoint.SeriesIndex);
        }
    }
}
