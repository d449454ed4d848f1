using System;

namespace C1.Chart
{
	/// <summary>
	/// The drawing surface the chart renderers draw on. Colors, fonts and stroke patterns are
	/// passed as the engine takes them (the standard charts use boxed ARGB ints for colors and
	/// <see cref="IFont"/> for fonts); null clears the fill or stroke. Coordinates are pixels with
	/// Y growing downward.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IRenderEngine
	{
		/// <summary>
		/// Sets the fill of shapes and the color of text.
		/// </summary>
		void SetFill(object fill);

		/// <summary>
		/// Sets the color of lines and outlines.
		/// </summary>
		void SetStroke(object stroke);

		/// <summary>
		/// Sets the width of lines and outlines.
		/// </summary>
		void SetStrokeThickness(double thickness);

		/// <summary>
		/// Sets the dash pattern of lines, or null for solid lines.
		/// </summary>
		void SetStrokePattern(object pattern);

		/// <summary>
		/// Sets the font of text; null keeps the default font.
		/// </summary>
		void SetFont(object font);

		/// <summary>
		/// Sets the clipping rectangle, or removes it for null.
		/// </summary>
		void SetClipRect(_Rect? clipRect);

		/// <summary>
		/// Measures a text in the current font.
		/// </summary>
		_Size MeasureString(string s);

		/// <summary>
		/// Measures a text in the current font, wrapped at the width of the given size.
		/// </summary>
		_Size MeasureString(string s, _Size maxSize);

		/// <summary>
		/// Draws a line.
		/// </summary>
		void DrawLine(double x1, double y1, double x2, double y2);

		/// <summary>
		/// Draws a polyline through the given points.
		/// </summary>
		void DrawLines(double[] xs, double[] ys);

		/// <summary>
		/// Draws a filled and outlined rectangle.
		/// </summary>
		void DrawRect(double x, double y, double w, double h);

		/// <summary>
		/// Draws a filled and outlined ellipse given by its center and radii.
		/// </summary>
		void DrawEllipse(double cx, double cy, double rx, double ry);

		/// <summary>
		/// Draws a filled and outlined polygon.
		/// </summary>
		void DrawPolygon(double[] xs, double[] ys);

		/// <summary>
		/// Draws a text with its top left corner at the given point, in the fill color.
		/// </summary>
		void DrawString(string s, _Point pt);

		/// <summary>
		/// Draws a text with its unrotated top left corner at pt, turned around center by the
		/// angle in degrees (counterclockwise on the screen).
		/// </summary>
		void DrawStringRotated(string s, _Point pt, _Point center, double angle);

		/// <summary>
		/// Draws an image into the given rectangle.
		/// </summary>
		void DrawImage(object image, double x, double y, double w, double h);
	}

	/// <summary>
	/// A drawing surface that can also draw pie and donut segments. Angles are in radians,
	/// clockwise on the screen from the positive X direction.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IRenderEngine2 : IRenderEngine
	{
		/// <summary>
		/// Draws a filled and outlined pie segment.
		/// </summary>
		void DrawPieSegment(double cx, double cy, double radius, double startAngle, double sweepAngle);

		/// <summary>
		/// Draws a filled and outlined segment of a ring.
		/// </summary>
		void DrawDonutSegment(double cx, double cy, double radius, double innerRadius, double startAngle, double sweepAngle);
	}

	/// <summary>
	/// Text helpers available on every drawing surface.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public static class RenderEngineExtensions
	{
		/// <summary>
		/// Shortens a text with an ellipsis so that it fits the width.
		/// </summary>
		public static string Compact(this IRenderEngine engine, string text, double width, EllipsisFormat format)
		{
			return RenderUtils.Compact(engine, text, width, format);
		}

		/// <summary>
		/// Multiplies the alpha of an ARGB color by the opacity.
		/// </summary>
		public static object SetOpacity(this IRenderEngine engine, object color, double opacity)
		{
			return RenderUtils.SetOpacity(color, opacity);
		}

		/// <summary>
		/// Draws a text aligned to a point and turned around a center.
		/// </summary>
		public static void RenderRotatedText(this IRenderEngine engine, string text, _Point pos, int halign, int valign, _Point center, double angle, _Style style, _Style borderStyle)
		{
			RenderUtils.RenderRotatedText(engine, text, pos, halign, valign, center, angle, style, borderStyle);
		}

		/// <summary>
		/// Draws a text along an arc around origin with radius r, centered at the angle theta
		/// (degrees, clockwise on the screen).
		/// </summary>
		public static void RenderCircularText(this IRenderEngine engine, string text, _Point pos, _Point origin, double theta, double r, _Style style, _Style borderStyle)
		{
			if (string.IsNullOrEmpty(text))
				return;
			if (r <= 0)
			{
				RenderUtils.RenderRotatedText(engine, text, pos, ContentAlignment.Center, ContentAlignment.Center, pos, 0, style, borderStyle);
				return;
			}
			if (style != null)
			{
				if (style.Font != null)
					engine.SetFont(style.Font);
			}

			var total = engine.MeasureString(text);
			double t0 = theta * Math.PI / 180;
			// On the lower half the text runs the other way round, so it is not upside down.
			bool lower = Math.Sin(t0) > 0;
			double dir = lower ? -1 : 1;
			double a = t0 - dir * 0.5 * total.Width / r;

			if (borderStyle != null)
			{
				double half = 0.5 * total.Width / r;
				int n = Math.Max(2, (int)Math.Ceiling(total.Width / 4));
				var xs = new double[2 * (n + 1)];
				var ys = new double[2 * (n + 1)];
				double ro = r + 0.5 * total.Height + 2, ri = Math.Max(0, r - 0.5 * total.Height - 2);
				for (int i = 0; i <= n; i++)
				{
					double ang = t0 - half + 2 * half * i / n;
					xs[i] = origin.X + ro * Math.Cos(ang);
					ys[i] = origin.Y + ro * Math.Sin(ang);
					xs[2 * n + 1 - i] = origin.X + ri * Math.Cos(ang);
					ys[2 * n + 1 - i] = origin.Y + ri * Math.Sin(ang);
				}
				engine.SetFill(borderStyle.Fill);
				borderStyle.SetStroke(engine);
				engine.DrawPolygon(xs, ys);
			}
			if (style != null)
				engine.SetFill(style.Stroke);

			foreach (char c in text)
			{
				var s = c.ToString();
				var sz = engine.MeasureString(s);
				double mid = a + dir * 0.5 * sz.Width / r;
				var p = new _Point(origin.X + r * Math.Cos(mid), origin.Y + r * Math.Sin(mid));
				double deg = mid * 180 / Math.PI + (lower ? -90 : 90);
				var tl = new _Point(p.X - 0.5 * sz.Width, p.Y - 0.5 * sz.Height);
				engine.DrawStringRotated(s, tl, p, -deg);
				a += dir * sz.Width / r;
			}
		}
	}
}
