using System;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Represents a circle hit area.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class CircleArea : IHitArea
	{
		float _x, _y;
		float _r;

		/// <summary>
		/// Creates a new instance of the <see cref="CircleArea"/> class.
		/// </summary>
		/// <param name="center">The center of the circle</param>
		/// <param name="radius">The radius of the circle</param>
		public CircleArea(_Point center, double radius)
		{
			// The geometry is stored as float, so hit precision is limited to single precision.
			_x = (float)center.X;
			_y = (float)center.Y;
			_r = (float)radius;
		}

		_Point _center
		{
			get { return new _Point(_x, _y); }
		}

		/// <summary>
		/// A user-defined Object that contains information about the circle
		/// </summary>
		public object Tag { get; set; }

		/// <summary>
		/// Check if the point is inside the area.
		/// </summary>
		/// <param name="pt">the point in chart coordinates.</param>
		public bool Contains(_Point pt)
		{
			var dx = _x - pt.X;
			var dy = _y - pt.Y;
			var dist = dx * dx + dy * dy;
			return dist <= _r * _r;
		}

		/// <summary>
		/// Returns the distance form the given point to the area.
		/// </summary>
		/// <param name="pt">the point in chart coordinates.</param>
		public double Distance(_Point pt)
		{
			// A NaN coordinate contributes 0 on that axis, so only the other axis is measured.
			var dx = !double.IsNaN(pt.X) ? _x - pt.X : 0;
			var dy = !double.IsNaN(pt.Y) ? _y - pt.Y : 0;
			var dist = dx * dx + dy * dy;
			if (dist <= _r * _r)
			{
				return 0;
			}
			// Distance to the edge of the circle, not to the centre: 0 inside, and radius less
			// than centre distance outside.
			return Math.Sqrt(dist) - _r;
		}
	}
}
