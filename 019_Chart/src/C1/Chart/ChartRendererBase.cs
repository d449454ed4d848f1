using System;
using System.Linq;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Contains methods shared by chart renderers.
	/// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ChartRendererBase
    {
		IChartBase _chartBase;
		_Rect _legendRect;
		_Rect _headerRect;
		_Rect _footerRect;
		Position _legendPosition;
		/// <summary>
		/// The legend may take at most two thirds of the width or height, so the plot area keeps at
		/// least one third.
		/// </summary>
		const double MaxPortion = 0.67;

		/// <summary>
        /// Initializes a new instance of the ChartRendererBase class.
		/// </summary>
        public ChartRendererBase(IChartBase chartBase)
		{
			_chartBase = chartBase;			
		}

		/// <summary>
		/// Gets the bounding rectangle of legend.
		/// </summary>
		public _Rect LegendRect
		{
			get { return _legendRect; }
			protected set { _legendRect = value; }
		}

		/// <summary>
		/// Gets the bounding rectangle of header.
		/// </summary>
		public _Rect HeaderRect
		{
			get { return _headerRect; }
			protected set { _headerRect = value; }
		}

		/// <summary>
		/// Gets the bounding rectangle of footer.
		/// </summary>
		public _Rect FooterRect
		{
			get { return _footerRect; }
			protected set { _footerRect = value; }
		}

		/// <summary>
		/// Gets the legend position.
		/// </summary>
		public Position LegendPosition
		{
			get { return _legendPosition; }
			protected set { _legendPosition = value; }
		}

		/// <summary>
		/// Gets the reference to the IChartBase object.
		/// </summary>
		protected IChartBase ChartBase
		{
			get { return _chartBase; }
			set { _chartBase = value; }
		}

		/// <summary>
		/// Measures the legend in the given rectangle.
		/// </summary>
		/// <param name="rect">The bounding rectangle to render.</param>
		protected _Rect MeasureLegend(IRenderEngine engine, ILegend legend, _Rect rect)
		{
			double maxWidth = rect.Width;
			double maxHeight = rect.Height;
			// Position is resolved from the full rectangle before the legend size is clamped.
			LegendPosition = legend.GetPosition(maxWidth, maxHeight);
			var sz = legend.GetDesiredSize(engine, maxWidth, maxHeight);
			var pos = new _Point();
			
			switch (_legendPosition)
			{
				case Position.Right:
					sz.Width = Math.Min(sz.Width, MaxPortion * maxWidth);
					maxWidth -= sz.Width;
					sz.Height = Math.Min(sz.Height, rect.Height);
					// Right and Left center the legend vertically; Top and Bottom center it
					// horizontally.
					pos = new _Point(rect.Left + maxWidth, rect.Top + 0.5 * (maxHeight - sz.Height));
					break;
				case Position.Left:
					sz.Width = Math.Min(sz.Width, MaxPortion * maxWidth);
					maxWidth -= sz.Width;
					sz.Height = Math.Min(sz.Height, rect.Height);
					pos = new _Point(rect.Left, rect.Top + 0.5 * (maxHeight - sz.Height));
					// Only Left and Top move the origin; Right and Bottom shrink the size alone,
					// since the legend sits after the plot.
					rect.Left += sz.Width;
					break;
				case Position.Top:
					sz.Height = Math.Min(sz.Height, MaxPortion * maxHeight);
					maxHeight -= sz.Height;
					pos = new _Point(rect.Left + 0.5 * (maxWidth - sz.Width), rect.Top);
					rect.Top += sz.Height;
					break;
				case Position.Bottom:
					sz.Height = Math.Min(sz.Height, MaxPortion * maxHeight);
					maxHeight -= sz.Height;
					pos = new _Point(rect.Left + 0.5 * (maxWidth - sz.Width), rect.Top + maxHeight);
					break;
			}

			_legendRect = new _Rect(pos.X, pos.Y, sz.Width, sz.Height);
			// The returned rectangle is what remains for the plot; the legend bounds are kept in
			// LegendRect.
			rect.Width = maxWidth;
			rect.Height = maxHeight;
			return rect;
		}
		/// <summary>
		/// Draws title in the given rectangle and reduces the given rectangle accordingly.
		/// </summary>
		/// <param name="rect">The bounding rectangle to render.</param>
		protected _Rect DrawTitle(IRenderEngine engine, _Rect rect, string title, bool isFooter)
		{
			var sz = new _Size();

			// Resets the stored title bounds so an empty title leaves an empty rectangle and the
			// input rectangle unchanged.
			if (isFooter)
				_footerRect = _Rect.Empty;
			else
				_headerRect = _Rect.Empty;

			if (!string.IsNullOrEmpty(title))
			{
				_Style style = ((IStyleProvider)_chartBase).GetStyle(null);
				_Style titleStyle = ((IStyleProvider)_chartBase).GetStyle(isFooter ? "Footer" : "Header");
				if (titleStyle == null)
					titleStyle = style;
				else
				{
					// With no stroke set, the title text falls back to the fill color, because the
					// text is drawn with the stroke as its fill.
					if (titleStyle.Stroke == null)
						titleStyle.Stroke = titleStyle.Fill;
					// Combined with the chart's default style, presumably to supply whatever the
					// title style leaves unset.
					titleStyle = titleStyle.Combine(style);
				}
				_Style titleBorderStyle = ((IStyleProvider)_chartBase).GetStyle(isFooter ? "FooterBorder" : "HeaderBorder");

				engine.SetFont(titleStyle.Font);
				sz = engine.MeasureString(title);

				int titleAlign = titleStyle.HAlign;
				double thickness = 0;
				double padding = 2;
				if (titleBorderStyle != null)
					thickness = titleBorderStyle.StrokeThickness;
				// Box size adds border thickness and 2 units of padding on each side; text 50 by
				// 12 with a 1-wide border gives 56 by 18.
				var h = sz.Height + 2 * thickness + 2 * padding;
				var w = sz.Width + 2 * thickness + 2 * padding;

				// The title height is taken off the rectangle in both cases; only the header also
				// moves the top down.
				rect.Height -= h;

				if (isFooter)
				{
					if (titleAlign == ContentAlignment.Near)
						_footerRect = new _Rect(rect.Left, rect.Bottom, w, h);
					else if (titleAlign == ContentAlignment.Far)
						_footerRect = new _Rect(rect.Left + rect.Width - w, rect.Bottom, w, h);
					else
						_footerRect = new _Rect(rect.Left + 0.5 * (rect.Width - w), rect.Bottom, w, h);
					
					if (titleBorderStyle != null)
					{
						engine.SetFill(titleBorderStyle.Fill);
						engine.SetStroke(titleBorderStyle.Stroke);
						engine.SetStrokePattern(titleBorderStyle.StrokePattern);
						engine.SetStrokeThickness(titleBorderStyle.StrokeThickness);
						// The border is inset by half its thickness so the stroke stays inside the
						// title box.
						engine.DrawRect(_footerRect.Left + 0.5 * thickness, _footerRect.Top + 0.5 * thickness, _footerRect.Width - thickness, _footerRect.Height - thickness);
					}

					// Text color comes from the title stroke, not its fill.
					engine.SetFill(titleStyle.Stroke);
					var tr = new _Rect(_footerRect.Left + thickness + padding, _footerRect.Top + thickness + padding, sz.Width, sz.Height);
					if (titleAlign == ContentAlignment.Near)
						RenderUtils.RenderText(engine, title, new _Point(tr.Left, tr.Top), ContentAlignment.Near, 0, null, null, null, false);
					else if (titleAlign == ContentAlignment.Far)
						RenderUtils.RenderText(engine, title, new _Point(tr.Right, tr.Top), ContentAlignment.Far, 0, null, null, null, false);
					else
						RenderUtils.RenderText(engine, title, new _Point(tr.Left + 0.5 * tr.Width, tr.Top), ContentAlignment.Center, 0, null, null, null, false);
				}
				else
				{
					if (titleAlign == ContentAlignment.Near)
						_headerRect = new _Rect(rect.Left, rect.Top, w, h);
					else if (titleAlign == ContentAlignment.Far)
						_headerRect = new _Rect(rect.Left + rect.Width - w, rect.Top, w, h);
					else
						_headerRect = new _Rect(rect.Left + 0.5 * (rect.Width - w), rect.Top, w, h);

					if (titleBorderStyle != null)
					{
						engine.SetFill(titleBorderStyle.Fill);
						engine.SetStroke(titleBorderStyle.Stroke);
						engine.SetStrokePattern(titleBorderStyle.StrokePattern);
						engine.SetStrokeThickness(titleBorderStyle.StrokeThickness);
						engine.DrawRect(_headerRect.Left + 0.5 * thickness, _headerRect.Top + 0.5 * thickness, _headerRect.Width - thickness, _headerRect.Height - thickness);
					}

					engine.SetFill(titleStyle.Stroke);
					var tr = new _Rect(_headerRect.Left + thickness + padding, _headerRect.Top + thickness + padding, sz.Width, sz.Height);
					if (titleAlign == ContentAlignment.Near)
						RenderUtils.RenderText(engine, title, new _Point(tr.Left, tr.Top), ContentAlignment.Near, 0, null, null, null, false);
					else if (titleAlign == ContentAlignment.Far)
						RenderUtils.RenderText(engine, title, new _Point(tr.Right, tr.Top), ContentAlignment.Far, 0, null, null, null, false);
					else
						RenderUtils.RenderText(engine, title, new _Point(tr.Left + 0.5 * tr.Width, tr.Top), ContentAlignment.Center, 0, null, null, null, false);
					rect.Top += h;
				}
			}

			return rect;
		}


		/// <summary>
		/// Renders the content of a chart control.
		/// </summary>
		/// <param name="chart">The chart control the content of which is to be rendered.</param>
		/// <param name="engine">The rendering engine.</param>
		/// <param name="x">The initial X-coordinate of the bounding rectangle used for rendering.</param>
		/// <param name="y">The initial Y-coordinate of the bounding rectangle used for rendering.</param>
		/// <param name="w">The width of the bounding rectangle used for rendering.</param>
		/// <param name="h">The height of the bounding rectangle used for rendering.</param>
		public virtual void RenderChart(IChartBase chart, IRenderEngine engine, double x, double y, double w, double h)
		{
		}
    }

	/// <summary>
	/// Represents the axis label.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
    public class AxisLabel
    {    	
		/// <summary>
		/// The real axis value.
		/// </summary>
    	public double Value
    	{
    		get;
    		set;
    	}

		/// <summary>
		/// The axis label including prefix and suffix.
		/// </summary>
		public string Label
		{
			get;
			set;
		}

		/// <summary>
		/// The _Rect that covers the axis label.
		/// </summary>
    	public _Rect Rect
    	{
    		get;
    		set;
    	}
    }
}
