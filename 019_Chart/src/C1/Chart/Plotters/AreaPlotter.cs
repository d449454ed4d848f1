/*
 * Draws area, spline area and step area series. AdjustLimits widens the data range so that it
 * takes in the value axis origin, which the areas are filled from. PlotSeries splits the points
 * into runs of valid values and stacks them through the stackPos and stackNeg sums it shares with
 * BasePlotter. It then converts each run to pixels, shapes its top and bottom edges with Shape,
 * fills the closed polygon and strokes only the top edge. Stacked sums build up over the
 * PlotSeries calls, so series stack in the order they are plotted until Clear empties the sums.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart.Plotters
{
	/// <summary>
	/// Draws area, spline area and step area series: the area between the line of the series
	/// and the axis origin (or, when stacked, the series below), filled and outlined.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class AreaPlotter : BasePlotter
	{
		/// <summary>
		/// Initializes a new area plotter.
		/// </summary>
		public AreaPlotter(IChart chart, DataInfo info) : base(chart, info)
		{
		}

		/// <summary>
		/// Widens the limits for spline overshoot and takes in the origin the areas start from.
		/// </summary>
		public override _Rect AdjustLimits(_Rect plotRect)
		{
			var ch = Chart;
			if ((Flags & PlotterFlags.Splines) != 0)
			{
				var line = new LinePlotter(ch, DataInfo);
				plotRect = line.AdjustSplineLimits(plotRect);
			}
			bool rotated = ch.IsRotated();
			var valueAxis = rotated ? ch.AxisX : ch.AxisY;
			// On a log axis the origin is not taken in; otherwise a NaN origin counts as 0, so
			// values from 10 to 50 get the range 0 to 50.
			if (!(valueAxis.LogBase > 0))
			{
				double origin = double.IsNaN(valueAxis.Origin) ? 0 : valueAxis.Origin;
				if (rotated)
				{
					// On a rotated chart the value range is horizontal, so Left and Right are
					// widened; with a NaN Left the rect is left unchanged.
					double min = Math.Min(plotRect.Left, origin), max = Math.Max(plotRect.Right, origin);
					if (!double.IsNaN(plotRect.Left))
						plotRect = new _Rect(min, plotRect.Top, max - min, plotRect.Height);
				}
				else
				{
					double min = Math.Min(plotRect.Top, origin), max = Math.Max(plotRect.Bottom, origin);
					if (!double.IsNaN(plotRect.Top))
						plotRect = new _Rect(plotRect.Left, min, plotRect.Width, max - min);
				}
			}
			return plotRect;
		}

		/// <summary>
		/// Draws the area of a series.
		/// </summary>
		public override void PlotSeries(IRenderEngine engine, ISeries series)
		{
			IAxis axisX = GetAxisX(series);
			IAxis axisY = GetAxisY(series);
			var convX = GetConvertFuncX(axisX, axisY);
			var convY = GetConvertFuncY(axisX, axisY);
			// The position of the series in the chart's list picks its palette color and goes into
			// every hit area and DataPoint.
			int index = GetSeries().IndexOf(series);
			_Rect clip = GetClipRect(axisX, axisY);

			// Values 0 are the y values and values 1 the x values; without x values the point
			// index serves as x, and the count is the shorter of the two arrays.
			double[] yvals = series.GetValues(0);
			double[] xvals = series.GetValues(1);
			if (yvals == null)
				return;
			yvals = TransformValues(yvals, AxisType.Y, series);
			xvals = TransformValues(xvals, AxisType.X, series);

			int count = yvals.Length;
			if (xvals != null)
				count = Math.Min(count, xvals.Length);
			if (count == 0)
				return;

			_Style style = GetStyle(series);
			object stroke = style.Stroke;
			object fill = style.Fill;
			// With no stroke and no fill, the palette color becomes the outline and a translucent
			// copy of it the fill; with only a stroke set, the fill still comes from the palette.
			if (stroke == null && fill == null)
			{
				stroke = Chart.GetColor(index);
				fill = AddTransparency(stroke);
			}
			else if (fill == null)
			{
				fill = AddTransparency(Chart.GetColor(index));
			}

			bool rotated = Chart.IsRotated();
			bool isRadar = Chart is IRadarChart;
			var stacking = Chart.Stacking;
			bool stacked = stacking != Stacking.None && !IsCustomChartType(series);
			bool fraction = stacked && stacking == Stacking.Stacked100pc;
			bool interpolate = GetOption<bool>("InterpolateNulls", false);

			var valueAxis = rotated ? axisX : axisY;
			double origin = double.IsNaN(valueAxis.Origin) ? 0 : valueAxis.Origin;
			// The origin is clamped into the axis range, and a log axis always fills from its
			// minimum: with origin 0 on an axis from 5 to 20, the area is filled down to 5.
			if (valueAxis.LogBase > 0 || origin < valueAxis.GetMin())
				origin = valueAxis.GetMin();
			else if (origin > valueAxis.GetMax())
				origin = valueAxis.GetMax();

			// Runs of valid points; each run is drawn as one area.
			var runs = new List<List<double[]>>();
			var run = new List<double[]>();
			// Each point is kept as {x, value, bottom, index}. An invalid point ends the current
			// run unless InterpolateNulls is on; then it is only skipped and the area joins its
			// neighbours.
			for (int i = 0; i < count; i++)
			{
				double x = xvals != null ? xvals[i] : i;
				double y = yvals[i];
				if (!DataUtils.IsValid(x, y))
				{
					if (!interpolate && run.Count > 0)
					{
						runs.Add(run);
						run = new List<double[]>();
					}
					continue;
				}
				double bottom = origin;
				// A stacked point starts from the running sum for its x instead of the origin,
				// positive values on stackPos and negative ones on stackNeg: values 3 and then 2
				// at x = 1 give bands from 0 to 3 and from 3 to 5. For 100% stacking each value is
				// first divided by the sum DataInfo gives for x, or set to 0 when that sum is 0.
				if (stacked)
				{
					if (fraction)
					{
						double sum = DataInfo.getStackedAbsSum(x);
						y = sum != 0 ? y / sum : 0;
					}
					var stack = y >= 0 ? stackPos : stackNeg;
					double prev;
					stack.TryGetValue(x, out prev);
					bottom = prev;
					y = stack[x] = prev + y;
				}
				run.Add(new[] { x, y, bottom, i });
			}
			if (run.Count > 0)
				runs.Add(run);

			// The clip is one pixel larger on each side than the extent of the axes.
			engine.SetClipRect(new _Rect(clip.Left - 1, clip.Top - 1, clip.Width + 2, clip.Height + 2));
			foreach (var r in runs)
			{
				var topX = new List<double>();
				var topY = new List<double>();
				var botX = new List<double>();
				var botY = new List<double>();
				foreach (var p in r)
				{
					double px, py, bx, by;
					// On a rotated chart the value goes first to the convert functions, and the
					// bottom is converted at the same category as the top.
					if (rotated)
					{
						px = convX(p[1], p[0]);
						py = convY(p[1], p[0]);
						bx = convX(p[2], p[0]);
						by = convY(p[2], p[0]);
					}
					else
					{
						px = convX(p[0], p[1]);
						py = convY(p[0], p[1]);
						bx = convX(p[0], p[2]);
						by = convY(p[0], p[2]);
					}
					topX.Add(px);
					topY.Add(py);
					botX.Add(bx);
					botY.Add(by);

					// Each point gets a round hit area whose radius is half the symbol size,
					// tagged with the series index, the point index and its horizontal and
					// vertical data values.
					var area = new CircleArea(new _Point(px, py), 0.5 * series.SymbolSize);
					area.Tag = rotated ? new DataPoint(index, (int)p[3], p[1], p[0]) : new DataPoint(index, (int)p[3], p[0], p[1]);
					HitTester.Add(area, index);
				}

				// A radar series with a single run of at least three points is filled as the
				// polygon of its own points, with no bottom edge.
				if (isRadar && runs.Count == 1 && topX.Count > 2)
				{
					// A radar area is the polygon of its points.
					engine.SetFill(fill);
					engine.SetStroke(stroke);
					engine.SetStrokeThickness(style.StrokeThickness);
					engine.SetStrokePattern(style.StrokePattern);
					engine.DrawPolygon(topX.ToArray(), topY.ToArray());
					HitTester.Add(new LinesArea(topX, topY), index);
					continue;
				}

				Shape(topX, topY, rotated);
				Shape(botX, botY, rotated);

				// The polygon runs along the top edge and then back along the bottom edge in
				// reverse, so that it closes without crossing itself.
				var xs = new List<double>(topX);
				var ys = new List<double>(topY);
				for (int k = botX.Count - 1; k >= 0; k--)
				{
					xs.Add(botX[k]);
					ys.Add(botY[k]);
				}

				// The fill is drawn with no stroke, and only the top edge is outlined afterwards,
				// so the sides and the baseline get no outline.
				engine.SetFill(fill);
				engine.SetStroke(null);
				engine.DrawPolygon(xs.ToArray(), ys.ToArray());

				engine.SetStroke(stroke);
				engine.SetStrokeThickness(style.StrokeThickness);
				engine.SetStrokePattern(style.StrokePattern);
				if (topX.Count > 1)
					engine.DrawLines(topX.ToArray(), topY.ToArray());
				HitTester.Add(new LinesArea(topX, topY), index);
			}
			// Clip and dash pattern are reset so that later drawing on the engine is not affected
			// by them.
			engine.SetClipRect(null);
			engine.SetStrokePattern(null);
		}

		/// <summary>
		/// Turns the points of an edge into a spline or a staircase as the flags ask.
		/// </summary>
		private void Shape(List<double> xs, List<double> ys, bool rotated)
		{
			if (xs.Count < 2)
				return;
			// Splines replace the points with those the interpolator gives within the plot rect.
			if ((Flags & PlotterFlags.Splines) != 0)
			{
				var points = new SplineInterpolator(xs.ToArray(), ys.ToArray()).InterpolatedPoints(Chart.GetPlotRect());
				xs.Clear();
				ys.Clear();
				xs.AddRange(points.XPoints);
				ys.AddRange(points.YPoints);
			}
			else if ((Flags & PlotterFlags.Step) != 0)
			{
				// Steps add a corner between each pair of points: unrotated, (0, 10) and (5, 20)
				// become (0, 10), (5, 10), (5, 20), horizontal first and then vertical; rotated,
				// the corner is (0, 20) instead.
				var px = new List<double>();
				var py = new List<double>();
				for (int i = 0; i < xs.Count; i++)
				{
					px.Add(xs[i]);
					py.Add(ys[i]);
					if (i < xs.Count - 1)
					{
						if (rotated)
						{
							px.Add(xs[i]);
							py.Add(ys[i + 1]);
						}
						else
						{
							px.Add(xs[i + 1]);
							py.Add(ys[i]);
						}
					}
				}
				xs.Clear();
				ys.Clear();
				xs.AddRange(px);
				ys.AddRange(py);
			}
		}
	}
}
