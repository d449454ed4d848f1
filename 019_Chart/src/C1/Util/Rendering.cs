namespace C1.Util
{
	/// <summary>
	/// A drawing surface outside the chart library (a printer or an export), with the primitives
	/// the charts need. Colors, fonts and coordinates are as in <see cref="C1.Chart.IRenderEngine"/>.
	/// </summary>
	public interface IRendering
	{
		void SetFill(object fill);

		void SetStroke(object stroke);

		void SetStrokeThickness(double thickness);

		void SetStrokePattern(object pattern);

		void SetFont(object font);

		void SetClipRect(double x, double y, double w, double h);

		void ResetClipRect();

		/// <summary>
		/// Measures a text; a positive maxWidth wraps it at that width.
		/// </summary>
		void MeasureString(string s, double maxWidth, out double width, out double height);

		void DrawLine(double x1, double y1, double x2, double y2);

		void DrawLines(double[] xs, double[] ys);

		void DrawRect(double x, double y, double w, double h);

		void DrawEllipse(double cx, double cy, double rx, double ry);

		void DrawPolygon(double[] xs, double[] ys);

		/// <summary>
		/// Draws a text with its unrotated top left corner at (x, y), turned around (cx, cy) by the
		/// angle in degrees, counterclockwise.
		/// </summary>
		void DrawString(string s, double x, double y, double cx, double cy, double angle);

		void DrawImage(object image, double x, double y, double w, double h);
	}

	/// <summary>
	/// An element that can draw itself on an outside drawing surface.
	/// </summary>
	public interface IRenderingElement
	{
		void Render(IRendering engine, double x, double y, double w, double h);
	}
}
