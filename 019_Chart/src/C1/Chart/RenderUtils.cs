using System;
using System.Collections.Generic;
using System.Text;

namespace C1.Chart
{
	/// <summary>
	/// The text alignments used by the renderers: near (left or top), center, far (right or
	/// bottom).
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public static class ContentAlignment
	{
		/// <summary>Left or top.</summary>
		public const int Near = 0;
		/// <summary>Center.</summary>
		public const int Center = 1;
		/// <summary>Right or bottom.</summary>
		public const int Far = 2;
	}

	/// <summary>
	/// Drawing helpers shared by the renderers: aligned, rotated and vertical text, trimming and
	/// wrapping, symbols and colors.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public static class RenderUtils
	{
		private const string Ellipsis = "...";
		private const double BorderMargin = 2;

		/// <summary>
		/// Gets the chart as a multi-pie chart, or null.
		/// </summary>
		public static IMultiPieChart AsMultiPie(IChartBase chart)
		{
			return chart as IMultiPieChart;
		}

		/// <summary>
		/// Gets whether the chart type is Histogram.
		/// </summary>
		public static bool IsHistogram(ChartType? chartType)
		{
			return chartType == ChartType.Histogram;
		}

		/// <summary>
		/// Gets whether the chart type is RangedHistogram.
		/// </summary>
		public static bool IsRangedHistogram(ChartType? chartType)
		{
			return chartType == ChartType.RangedHistogram;
		}

		/// <summary>
		/// Multiplies the alpha of an ARGB int color by the opacity; other colors are returned
		/// unchanged.
		/// </summary>
		public static object SetOpacity(object color, double opacity)
		{
			if (color is int)
			{
				int argb = (int)color;
				int alpha = (argb >> 24) & 0xFF;
				alpha = (int)Math.Round(alpha * Math.Max(0, Math.Min(1, opacity)));
				return (alpha << 24) | (argb & 0xFFFFFF);
			}
			return color;
		}

		/// <summary>
		/// Measures a text, stacked one character a line when vertical.
		/// </summary>
		public static _Size MeasureString(IRenderEngine engine, string text, bool vertical)
		{
			if (string.IsNullOrEmpty(text))
				return new _Size();
			if (!vertical)
				return engine.MeasureString(text);

			var res = new _Size();
			foreach (var c in text)
			{
				if (c == '\n' || c == '\r')
					continue;
				var sz = engine.MeasureString(c.ToString());
				res.Width = Math.Max(res.Width, sz.Width);
				res.Height += sz.Height;
			}
			return res;
		}

		/// <summary>
		/// Draws a text aligned to a point (0 near, 1 center, 2 far) and returns its bounds.
		/// </summary>
		public static _Rect RenderText(IRenderEngine engine, string text, _Point pos, int halign, int valign, bool vertical)
		{
			return RenderText(engine, text, pos, halign, valign, null, null, null, vertical);
		}

		/// <summary>
		/// Draws a text aligned to a point (0 near, 1 center, 2 far), with an optional style and
		/// border, and returns its bounds. When canRender rejects the bounds nothing is drawn and
		/// an empty rectangle is returned.
		/// </summary>
		public static _Rect RenderText(IRenderEngine engine, string text, _Point pos, int halign, int valign,
			_Style style = null, _Style borderStyle = null, Func<_Rect, bool> canRender = null, bool vertical = false)
		{
			if (string.IsNullOrEmpty(text))
				return new _Rect();
			if (style != null && style.Font != null)
				engine.SetFont(style.Font);

			var sz = MeasureString(engine, text, vertical);
			var rect = new _Rect(Align(pos.X, sz.Width, halign), Align(pos.Y, sz.Height, valign), sz.Width, sz.Height);
			if (canRender != null && !canRender(rect))
				return new _Rect();

			if (borderStyle != null)
			{
				engine.SetFill(borderStyle.Fill);
				borderStyle.SetStroke(engine);
				engine.DrawRect(rect.Left - BorderMargin, rect.Top - BorderMargin, rect.Width + 2 * BorderMargin, rect.Height + 2 * BorderMargin);
			}
			if (style != null)
				engine.SetFill(style.Stroke);

			if (vertical)
			{
				double y = rect.Top;
				foreach (var c in text)
				{
					if (c == '\n' || c == '\r')
						continue;
					var s = c.ToString();
					var csz = engine.MeasureString(s);
					engine.DrawString(s, new _Point(rect.Left + 0.5 * (rect.Width - csz.Width), y));
					y += csz.Height;
				}
			}
			else
			{
				DrawLines(engine, text, rect, halign);
			}
			return rect;
		}

		/// <summary>
		/// Draws a text in a layout rectangle, wrapped to its width unless the wrapping says
		/// otherwise, and returns its bounds.
		/// </summary>
		public static _Rect RenderText(IRenderEngine engine, string text, _Rect layout, int halign, int valign,
			_Style style, _Style borderStyle, Func<_Rect, bool> canRender, TextWrapping wrapping)
		{
			if (string.IsNullOrEmpty(text))
				return new _Rect();
			if (style != null && style.Font != null)
				engine.SetFont(style.Font);

			if (wrapping == TextWrapping.Truncate)
				text = Compact(engine, text, layout.Width, EllipsisFormat.End);
			else if (wrapping == TextWrapping.Wrap)
				text = Wrap(engine, text, layout.Width, 0);

			var sz = engine.MeasureString(text);
			if (wrapping == TextWrapping.Truncate && sz.Height > layout.Height && layout.Height > 0)
				sz.Height = layout.Height;
			var pos = new _Point(layout.Left + AlignOffset(layout.Width, halign), layout.Top + AlignOffset(layout.Height, valign));
			var rect = new _Rect(Align(pos.X, sz.Width, halign), Align(pos.Y, sz.Height, valign), sz.Width, sz.Height);
			if (canRender != null && !canRender(rect))
				return new _Rect();

			if (borderStyle != null)
			{
				engine.SetFill(borderStyle.Fill);
				borderStyle.SetStroke(engine);
				engine.DrawRect(rect.Left - BorderMargin, rect.Top - BorderMargin, rect.Width + 2 * BorderMargin, rect.Height + 2 * BorderMargin);
			}
			if (style != null)
				engine.SetFill(style.Stroke);

			engine.SetClipRect(layout);
			DrawLines(engine, text, rect, halign);
			engine.SetClipRect(null);
			return rect;
		}

		/// <summary>
		/// Draws a text aligned to a point (0 near, 1 center, 2 far) and turned by the angle in
		/// degrees (counterclockwise) around the center.
		/// </summary>
		public static void RenderRotatedText(IRenderEngine engine, string text, _Point pos, int halign, int valign,
			_Point center, double angle, _Style style = null, _Style borderStyle = null)
		{
			if (string.IsNullOrEmpty(text))
				return;
			if (style != null && style.Font != null)
				engine.SetFont(style.Font);

			var sz = engine.MeasureString(text);
			var tl = new _Point(Align(pos.X, sz.Width, halign), Align(pos.Y, sz.Height, valign));

			if (borderStyle != null)
			{
				var pts = new _Point[]
				{
					new _Point(tl.X - BorderMargin, tl.Y - BorderMargin),
					new _Point(tl.X + sz.Width + BorderMargin, tl.Y - BorderMargin),
					new _Point(tl.X + sz.Width + BorderMargin, tl.Y + sz.Height + BorderMargin),
					new _Point(tl.X - BorderMargin, tl.Y + sz.Height + BorderMargin)
				};
				Rotate(pts, center, -angle * Math.PI / 180);
				var xs = new double[4];
				var ys = new double[4];
				for (int i = 0; i < 4; i++)
				{
					xs[i] = pts[i].X;
					ys[i] = pts[i].Y;
				}
				engine.SetFill(borderStyle.Fill);
				borderStyle.SetStroke(engine);
				engine.DrawPolygon(xs, ys);
			}
			if (style != null)
				engine.SetFill(style.Stroke);

			if (angle == 0)
				engine.DrawString(text, tl);
			else
				engine.DrawStringRotated(text, tl, center, angle);
		}

		/// <summary>
		/// Turns the points around the center by the angle in radians (clockwise on the screen).
		/// </summary>
		public static void Rotate(_Point[] points, _Point center, double angle)
		{
			double cos = Math.Cos(angle), sin = Math.Sin(angle);
			for (int i = 0; i < points.Length; i++)
			{
				double dx = points[i].X - center.X;
				double dy = points[i].Y - center.Y;
				points[i] = new _Point(center.X + dx * cos - dy * sin, center.Y + dx * sin + dy * cos);
			}
		}

		/// <summary>
		/// Shortens a text with an ellipsis so that it fits the width.
		/// </summary>
		public static string Compact(IRenderEngine engine, string text, double width, EllipsisFormat format)
		{
			if (string.IsNullOrEmpty(text) || engine.MeasureString(text).Width <= width)
				return text;
			if (width <= 0 || engine.MeasureString(Ellipsis).Width > width)
				return string.Empty;

			bool start = (format & EllipsisFormat.Start) != 0;
			bool end = (format & EllipsisFormat.End) != 0 || format == EllipsisFormat.None || !start;
			// The longest kept length that fits is searched by bisection.
			int lo = 0, hi = text.Length;
			string best = Ellipsis;
			while (lo <= hi)
			{
				int keep = (lo + hi) / 2;
				string s = Shorten(text, keep, start, end);
				if (engine.MeasureString(s).Width <= width)
				{
					best = s;
					lo = keep + 1;
				}
				else
				{
					hi = keep - 1;
				}
			}
			return best;
		}

		private static string Shorten(string text, int keep, bool start, bool end)
		{
			if (start && end)
			{
				int head = (keep + 1) / 2;
				int tail = keep - head;
				return text.Substring(0, head) + Ellipsis + text.Substring(text.Length - tail);
			}
			if (start)
				return Ellipsis + text.Substring(text.Length - keep);
			return text.Substring(0, keep) + Ellipsis;
		}

		/// <summary>
		/// Breaks a text into lines that fit the width; maxLines above 0 limits the number of
		/// lines, the last one then ending with an ellipsis.
		/// </summary>
		public static string Wrap(IRenderEngine engine, string text, double width, int maxLines)
		{
			if (string.IsNullOrEmpty(text) || width <= 0)
				return text;

			var lines = new List<string>();
			foreach (var para in text.Replace("\r\n", "\n").Split('\n'))
			{
				var words = para.Split(' ');
				var line = new StringBuilder();
				foreach (var word in words)
				{
					string candidate = line.Length == 0 ? word : line + " " + word;
					if (line.Length > 0 && engine.MeasureString(candidate).Width > width)
					{
						lines.Add(line.ToString());
						line.Clear();
						line.Append(word);
					}
					else
					{
						line.Clear();
						line.Append(candidate);
					}
				}
				lines.Add(line.ToString());
			}

			if (maxLines > 0 && lines.Count > maxLines)
			{
				var rest = string.Join(" ", lines.GetRange(maxLines - 1, lines.Count - maxLines + 1));
				lines.RemoveRange(maxLines - 1, lines.Count - maxLines + 1);
				string last = rest + Ellipsis;
				if (engine.MeasureString(last).Width > width)
					last = Compact(engine, last, width, EllipsisFormat.End);
				lines.Add(last);
			}
			return string.Join("\n", lines);
		}

		/// <summary>
		/// Draws a symbol of the given size centered at (x, y) with the current fill and stroke.
		/// </summary>
		public static void DrawSymbol(IRenderEngine engine, double x, double y, double size, SymbolMarker marker)
		{
			double h = 0.5 * size;
			switch (marker)
			{
				case SymbolMarker.Box:
				case SymbolMarker.Square:
					engine.DrawRect(x - h, y - h, size, size);
					break;
				case SymbolMarker.Diamond:
				case SymbolMarker.OpenDiamond:
					engine.DrawPolygon(new[] { x, x + h, x, x - h }, new[] { y - h, y, y + h, y });
					break;
				case SymbolMarker.Tri:
				case SymbolMarker.OpenTri:
					engine.DrawPolygon(new[] { x, x + h, x - h }, new[] { y - h, y + h, y + h });
					break;
				case SymbolMarker.InvertedTri:
				case SymbolMarker.OpenInvertedTri:
					engine.DrawPolygon(new[] { x - h, x + h, x }, new[] { y - h, y - h, y + h });
					break;
				default:
					engine.DrawEllipse(x, y, h, h);
					break;
			}
		}

		private static double Align(double pos, double size, int align)
		{
			return align == 1 ? pos - 0.5 * size : align == 2 ? pos - size : pos;
		}

		private static double AlignOffset(double size, int align)
		{
			return align == 1 ? 0.5 * size : align == 2 ? size : 0;
		}

		/// <summary>
		/// Draws a text of one or more lines in its bounds, each line aligned on its own.
		/// </summary>
		private static void DrawLines(IRenderEngine engine, string text, _Rect rect, int halign)
		{
			if (text.IndexOf('\n') < 0)
			{
				engine.DrawString(text, new _Point(rect.Left, rect.Top));
				return;
			}
			double y = rect.Top;
			foreach (var line in text.Replace("\r\n", "\n").Split('\n'))
			{
				var sz = engine.MeasureString(line.Length == 0 ? " " : line);
				double x = rect.Left + AlignOffset(rect.Width - sz.Width, halign);
				if (line.Length > 0)
					engine.DrawString(line, new _Point(x, y));
				y += sz.Height;
			}
		}
	}
}
