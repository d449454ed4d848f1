using System;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Represents a rectangle hit area.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class RectArea : IHitArea
	{
		private _Rect _rect;

		/// <summary>
		/// Creates a new instance of the <see cref="RectArea"/> class.
		/// </summary>
		/// <param name="rect">The rectangle region.</param>
		public RectArea(_Rect rect)
		{
			_rect = rect;
		}

		/// <summary>
		/// The rectangle.
		/// </summary>
		public _Rect Rect
		{
			get { return _rect; }
		}

		/// <summary>
		/// A user-defined Object that contains information about the rectangle
		/// </summary>
		public object Tag { get; set; }

		/// <summary>
		/// Check if the point is inside the area.
		/// </summary>
		/// <param name="pt">The point in chart coordinates.</param>
		/// <returns>True if the point is inside the area; otherwise, false.</returns>
		public bool Contains(_Point pt)
		{
			var r = _rect;
			return pt.X >= r.Left && pt.X <= r.Right && pt.Y >= r.Top && pt.Y <= r.Bottom;
		}

		/// <summary>
		/// Returns the distance between the points, or a single-axis distance when the option limits
		/// it.
		/// </summary>
		private double PointDistance(_Point p1, _Point p2, MeasureOption option)
		{
			var dx = p2.X - p1.X;
			var dy = p2.Y - p1.Y;

			if (option == MeasureOption.X)
			{
				return Math.Abs(dx);
			}
			if (option == MeasureOption.Y)
			{
				return Math.Abs(dy);
			}
			return Math.Sqrt(dx * dx + dy * dy);
		}

		/// <summary>
		/// Returns the distance form the given point to the area.
		/// </summary>
		/// <param name="pt">The point in chart coordinates.</param>
		/// <returns>The distance, or 0 if the point is inside the area.</returns>
		public double Distance(_Point pt)
		{
			var measureOption = MeasureOption.XY;
			// A NaN coordinate means that axis is ignored, so only X, or only Y, distance counts,
			// as for a crosshair-style test.
			if (double.IsNaN(pt.X))
			{
				measureOption = MeasureOption.Y;
			}
			else if(double.IsNaN(pt.Y))
			{
				measureOption = MeasureOption.X;
			}

			var r = _rect;
			if (pt.X < r.Left)
			{
				if (pt.Y < r.Top)
				{
					return PointDistance(pt, new _Point(r.Left, r.Top), measureOption);
				}
				if (pt.Y > r.Bottom)
				{
					return PointDistance(pt, new _Point(r.Left, r.Bottom), measureOption);
				}
				// Measuring Y only, a point within the vertical band counts as a hit even if it
				// lies to the side.
				if(measureOption == MeasureOption.Y)
					return 0;
				return r.Left - pt.X;
			}

			if (pt.X > r.Right)
			{
				if (pt.Y < r.Top)
				{
					return PointDistance(pt, new _Point(r.Right, r.Top), measureOption);
				}
				if (pt.Y > r.Bottom)
				{
					return PointDistance(pt, new _Point(r.Right, r.Bottom), measureOption);
				}
				if (measureOption == MeasureOption.Y)
					return 0;
				return pt.X - r.Right;
			}

			if(measureOption == MeasureOption.X)
				return 0;

			if (pt.Y < r.Top)
			{
				return r.Top - pt.Y;
			}

			if (pt.Y > r.Bottom)
			{
				return pt.Y - r.Bottom;
			}

			return 0;
		}
	}
}
