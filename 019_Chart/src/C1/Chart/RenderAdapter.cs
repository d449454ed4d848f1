/*
 * Connects the chart renderers to a C1.Util.IRendering surface and picks the renderer of each
 * chart. RenderAdapter forwards each IRenderEngine2 call to the surface. On the way it turns a
 * null clip into a reset, plain text into rotated text with angle 0, and pie or donut segments
 * into polygons. ChartRendering.Render finds the renderer for the chart and hands it the engine
 * and the target rectangle.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using C1.Chart.Standard;

namespace C1.Chart
{
	/// <summary>
	/// Lets the chart renderers draw on an outside drawing surface.
	/// </summary>
	internal class RenderAdapter : IRenderEngine2
	{
		private readonly C1.Util.IRendering _engine;

		public RenderAdapter(C1.Util.IRendering engine)
		{
			_engine = engine;
		}

		public void SetFill(object fill) { _engine.SetFill(fill); }

		public void SetStroke(object stroke) { _engine.SetStroke(stroke); }

		public void SetStrokeThickness(double thickness) { _engine.SetStrokeThickness(thickness); }

		public void SetStrokePattern(object pattern) { _engine.SetStrokePattern(pattern); }

		public void SetFont(object font) { _engine.SetFont(font); }

		public void SetClipRect(_Rect? clipRect)
		{
			if (clipRect.HasValue)
				_engine.SetClipRect(clipRect.Value.Left, clipRect.Value.Top, clipRect.Value.Width, clipRect.Value.Height);
			else
				_engine.ResetClipRect();
		}

		public _Size MeasureString(string s)
		{
			double w, h;
			_engine.MeasureString(s, 0, out w, out h);
			return new _Size(w, h);
		}

		/// <summary>
		/// An infinite max width is passed as 0, the same width the one-argument overload passes;
		/// the max height is not used.
		/// </summary>
		public _Size MeasureString(string s, _Size maxSize)
		{
			double w, h;
			_engine.MeasureString(s, double.IsInfinity(maxSize.Width) ? 0 : maxSize.Width, out w, out h);
			return new _Size(w, h);
		}

		public void DrawLine(double x1, double y1, double x2, double y2) { _engine.DrawLine(x1, y1, x2, y2); }

		public void DrawLines(double[] xs, double[] ys) { _engine.DrawLines(xs, ys); }

		public void DrawRect(double x, double y, double w, double h) { _engine.DrawRect(x, y, w, h); }

		public void DrawEllipse(double cx, double cy, double rx, double ry) { _engine.DrawEllipse(cx, cy, rx, ry); }

		public void DrawPolygon(double[] xs, double[] ys) { _engine.DrawPolygon(xs, ys); }

		/// <summary>
		/// Plain text is drawn as rotated text around its own top left point, with angle 0.
		/// </summary>
		public void DrawString(string s, _Point pt) { _engine.DrawString(s, pt.X, pt.Y, pt.X, pt.Y, 0); }

		public void DrawStringRotated(string s, _Point pt, _Point center, double angle)
		{
			_engine.DrawString(s, pt.X, pt.Y, center.X, center.Y, angle);
		}

		public void DrawImage(object image, double x, double y, double w, double h) { _engine.DrawImage(image, x, y, w, h); }

		/// <summary>
		/// Draws a pie segment as a polygon.
		/// </summary>
		public void DrawPieSegment(double cx, double cy, double radius, double startAngle, double sweepAngle)
		{
			// A pie segment is a donut segment with an inner radius of 0.
			DrawDonutSegment(cx, cy, radius, 0, startAngle, sweepAngle);
		}

		/// <summary>
		/// Draws a ring segment as a polygon.
		/// </summary>
		public void DrawDonutSegment(double cx, double cy, double radius, double innerRadius, double startAngle, double sweepAngle)
		{
			// The arc is cut into pieces about 3 pixels long, at least 2 of them: a quarter circle
			// of radius 100 is 157.1 long, which gives 53 pieces and 54 outer points.
			int n = Math.Max(2, (int)Math.Ceiling(Math.Abs(sweepAngle) * radius / 3));
			var xs = new List<double>();
			var ys = new List<double>();
			for (int i = 0; i <= n; i++)
			{
				double a = startAngle + sweepAngle * i / n;
				xs.Add(cx + radius * Math.Cos(a));
				ys.Add(cy + radius * Math.Sin(a));
			}
			if (innerRadius > 0)
			{
				// The inner arc is walked back from the end angle, so the outline goes out along
				// one arc and returns along the other.
				for (int i = n; i >= 0; i--)
				{
					double a = startAngle + sweepAngle * i / n;
					xs.Add(cx + innerRadius * Math.Cos(a));
					ys.Add(cy + innerRadius * Math.Sin(a));
				}
			}
			else if (Math.Abs(sweepAngle) < 2 * Math.PI)
			{
				// A pie slice of less than a full turn closes through the center; a full circle
				// gets no center point, so no radial edge is drawn.
				xs.Add(cx);
				ys.Add(cy);
			}
			_engine.DrawPolygon(xs.ToArray(), ys.ToArray());
		}
	}
}

namespace C1.Chart.Standard
{
	/// <summary>
	/// Draws the standard charts with the renderer of their kind.
	/// </summary>
	internal static class ChartRendering
	{
		/// <summary>
		/// Renderers are cached per chart, and the table holds its chart weakly, so a cached
		/// renderer lives only as long as its chart.
		/// </summary>
		private static readonly ConditionalWeakTable<FlexChartBase, ChartRendererBase> Renderers =
			new ConditionalWeakTable<FlexChartBase, ChartRendererBase>();

		/// <summary>
		/// Draws the chart into the rectangle.
		/// </summary>
		internal static void Render(this FlexChartBase chart, IRenderEngine engine, double x, double y, double w, double h)
		{
			GetRenderer(chart).RenderChart(chart, engine, x, y, w, h);
		}

		private static ChartRendererBase GetRenderer(FlexChartBase chart)
		{
			// Radar, sunburst and tree map charts bring their own renderer. Any other chart gets
			// one made on first use and cached: a pie renderer, a chart renderer or the base
			// renderer, tested in that order.
			if (chart is FlexRadar)
				return ((FlexRadar)chart).Renderer;
			if (chart is Sunburst)
				return ((Sunburst)chart).Renderer;
			if (chart is TreeMap)
				return ((TreeMap)chart).Renderer;
			return Renderers.GetValue(chart, c =>
			{
				if (c is FlexPie)
					return new PieRenderer((FlexPie)c);
				if (c is FlexChart)
					return new ChartRenderer((FlexChart)c);
				return new ChartRendererBase(c);
			});
		}
	}
}
