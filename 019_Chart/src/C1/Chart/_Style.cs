namespace C1.Chart
{
	/// <summary>
	/// The internal representation of the appearance of a chart element. Colors are boxed ARGB
	/// ints (or whatever the rendering engine takes), and any member left null is unset.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class _Style
	{
		/// <summary>
		/// Gets or sets the fill color.
		/// </summary>
		public object Fill { get; set; }

		/// <summary>
		/// Gets or sets the stroke color.
		/// </summary>
		public object Stroke { get; set; }

		/// <summary>
		/// Gets or sets the stroke thickness.
		/// </summary>
		public double StrokeThickness { get; set; } = 1;

		/// <summary>
		/// Gets or sets the stroke pattern (dash lengths), or null for a solid line.
		/// </summary>
		public object StrokePattern { get; set; }

		/// <summary>
		/// Gets or sets the font.
		/// </summary>
		public object Font { get; set; }

		/// <summary>
		/// Gets or sets the horizontal alignment: 0 near, 1 center, 2 far.
		/// </summary>
		public int HAlign { get; set; } = 1;

		/// <summary>
		/// Gets or sets whether text is drawn vertically, one character under the other.
		/// </summary>
		public bool VerticalText { get; set; }

		/// <summary>
		/// Returns a copy of this style in which every unset member is taken from the given style.
		/// </summary>
		public _Style Combine(_Style style)
		{
			var res = Clone();
			if (style != null)
			{
				if (res.Fill == null)
					res.Fill = style.Fill;
				if (res.Stroke == null)
					res.Stroke = style.Stroke;
				if (res.StrokePattern == null)
					res.StrokePattern = style.StrokePattern;
				if (res.Font == null)
					res.Font = style.Font;
			}
			return res;
		}

		/// <summary>
		/// Returns a copy of this style.
		/// </summary>
		public _Style Clone()
		{
			return (_Style)MemberwiseClone();
		}

		/// <summary>
		/// Sets the stroke color, thickness and pattern of the engine from this style.
		/// </summary>
		public void SetStroke(IRenderEngine engine)
		{
			engine.SetStroke(Stroke);
			engine.SetStrokeThickness(StrokeThickness);
			engine.SetStrokePattern(StrokePattern);
		}
	}
}
