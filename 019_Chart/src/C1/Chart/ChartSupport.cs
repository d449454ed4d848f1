using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// One item of a financial series.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class FinItem
	{
		/// <summary>Gets or sets the X value.</summary>
		public double X { get; set; }
		/// <summary>Gets or sets the high value.</summary>
		public double High { get; set; }
		/// <summary>Gets or sets the low value.</summary>
		public double Low { get; set; }
		/// <summary>Gets or sets the open value.</summary>
		public double Open { get; set; }
		/// <summary>Gets or sets the close value.</summary>
		public double Close { get; set; }
	}

	/// <summary>
	/// The width of a column or the height of a row of plot areas: pixels, a star share of the
	/// rest, or automatic.
	/// </summary>
	public struct GridLength
	{
		private readonly double _value;
		private readonly GridUnitType _type;

		/// <summary>
		/// Initializes a length of the given value and unit.
		/// </summary>
		public GridLength(double value, GridUnitType type)
		{
			_value = value;
			_type = type;
		}

		/// <summary>Gets the value.</summary>
		public double Value { get { return _type == GridUnitType.Auto ? 1 : _value; } }
		/// <summary>Gets the unit.</summary>
		public GridUnitType GridUnitType { get { return _type; } }
		/// <summary>Gets whether the length is in pixels.</summary>
		public bool IsAbsolute { get { return _type == GridUnitType.Pixel; } }
		/// <summary>Gets whether the length is automatic.</summary>
		public bool IsAuto { get { return _type == GridUnitType.Auto; } }
		/// <summary>Gets whether the length is a star share.</summary>
		public bool IsStar { get { return _type == GridUnitType.Star; } }
	}

	/// <summary>
	/// Serves the colors of the chart palette as ARGB ints, repeating them as needed.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class PaletteHelper
	{
		private static readonly Dictionary<Palette, uint[]> Palettes = new Dictionary<Palette, uint[]>
		{
			{ Palette.Standard, new uint[] { 0xFF3E7BBA, 0xFFE8872A, 0xFF4BA55A, 0xFFD2453E, 0xFF8E6BB8, 0xFF8B5A4A, 0xFFD979B7, 0xFF7F7F7F, 0xFFB8BB35, 0xFF30B4C6 } },
		};

		private uint[] _colors = Palettes[Palette.Standard];

		/// <summary>
		/// Takes the colors of the palette; unknown palettes use the standard colors.
		/// </summary>
		public void Update(Palette palette)
		{
			uint[] colors;
			_colors = Palettes.TryGetValue(palette, out colors) ? colors : Palettes[Palette.Standard];
		}

		/// <summary>
		/// Gets the color with the index as a boxed ARGB int; the palette repeats.
		/// </summary>
		public object GetColor(int index)
		{
			int n = _colors.Length;
			int i = ((index % n) + n) % n;
			return unchecked((int)_colors[i]);
		}
	}

	/// <summary>
	/// The settings shared by the animation helpers of the charts.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class AnimationHelperBase
	{
		private AnimationOptions _updateOptions = new AnimationOptions();

		/// <summary>
		/// Gets or sets what is animated.
		/// </summary>
		public AnimationSettings Settings { get; set; } = AnimationSettings.Load;

		/// <summary>
		/// Gets or sets the options of the animation when the data are updated.
		/// </summary>
		public AnimationOptions UpdateOptions
		{
			get { return _updateOptions; }
			set { _updateOptions = value ?? new AnimationOptions(); }
		}
	}

	/// <summary>
	/// The names of the styles of chart elements.
	/// </summary>
	internal static class ChartStyle
	{
		/// <summary>
		/// The style of a border.
		/// </summary>
		public const string Border = "Border";
	}

	/// <summary>
	/// The points of a curve.
	/// </summary>
	internal class SplinePoints
	{
		public double[] XPoints { get; set; }

		public double[] YPoints { get; set; }
	}

	/// <summary>
	/// A smooth curve through points (a Catmull-Rom spline in pixel coordinates).
	/// </summary>
	internal class SplineInterpolator
	{
		private readonly double[] _x;
		private readonly double[] _y;

		public SplineInterpolator(double[] x, double[] y)
		{
			_x = x;
			_y = y;
		}

		/// <summary>
		/// Gets points along the curve, about 3 pixels apart; the rectangle bounds the number of
		/// points of a segment.
		/// </summary>
		public SplinePoints InterpolatedPoints(_Rect rect)
		{
			int n = Math.Min(_x.Length, _y.Length);
			var xs = new List<double>();
			var ys = new List<double>();
			if (n < 3)
			{
				for (int i = 0; i < n; i++)
				{
					xs.Add(_x[i]);
					ys.Add(_y[i]);
				}
				return new SplinePoints { XPoints = xs.ToArray(), YPoints = ys.ToArray() };
			}

			double limit = Math.Max(1, rect.Width + rect.Height);
			for (int i = 0; i < n - 1; i++)
			{
				double x0 = _x[Math.Max(0, i - 1)], y0 = _y[Math.Max(0, i - 1)];
				double x1 = _x[i], y1 = _y[i];
				double x2 = _x[i + 1], y2 = _y[i + 1];
				double x3 = _x[Math.Min(n - 1, i + 2)], y3 = _y[Math.Min(n - 1, i + 2)];

				double len = Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1));
				int steps = (int)Math.Max(2, Math.Min(Math.Min(limit, 200), Math.Ceiling(len / 3)));
				for (int k = 0; k < steps; k++)
				{
					double t = (double)k / steps;
					xs.Add(CatmullRom(x0, x1, x2, x3, t));
					ys.Add(CatmullRom(y0, y1, y2, y3, t));
				}
			}
			xs.Add(_x[n - 1]);
			ys.Add(_y[n - 1]);
			return new SplinePoints { XPoints = xs.ToArray(), YPoints = ys.ToArray() };
		}

		private static double CatmullRom(double p0, double p1, double p2, double p3, double t)
		{
			double t2 = t * t, t3 = t2 * t;
			return 0.5 * (2 * p1 + (-p0 + p2) * t + (2 * p0 - 5 * p1 + 4 * p2 - p3) * t2 + (-p0 + 3 * p1 - 3 * p2 + p3) * t3);
		}
	}
}

/// <summary>
/// An item read from a data source, with its position in the source.
/// </summary>
internal class DataItem
{
	public DataItem(object item, int index)
	{
		Item = item;
		Index = index;
	}

	public object Item { get; private set; }

	public int Index { get; private set; }
}
