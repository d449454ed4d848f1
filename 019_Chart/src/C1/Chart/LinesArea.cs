using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Represents a wall hit area for line-based charts.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class LinesArea : IHitArea
	{
		private List<double> _x;
		private List<double> _y;

		/// <summary>
		/// Creates a new instance of the <see cref="LinesArea"/> class.
		/// </summary>
		/// <param name="x">The x array.</param>
		/// <param name="y">The y array.</param>
		public LinesArea(List<double> x, List<double> y)
		{
			_x = x;
			_y = y;
		}

		/// <summary>
		/// A user-defined Object that contains information about the list of points combined into the lines by the series
		/// </summary>
		public object Tag { get; set; }

		/// <summary>
		/// Check if the point is inside the area.
		/// </summary>
		/// <param name="pt">the point in chart coordinates.</param>
		public bool Contains(_Point pt)
		{
			// A line path never contains a point; hits come only from Distance, which for a point
			// on a segment is 0.
			return false;
		}

		/// <summary>
		/// Returns the distance form the given point to the area.
		/// </summary>
		/// <param name="pt">the point in chart coordinates.</param>
		public double Distance(_Point pt)
		{
			var dist = double.NaN;
			// Consecutive points form segments, so with fewer than two points the loop does not
			// run and the result is NaN, which never compares below the best distance.
			for (int i = _x.Count - 1, j = 0; j < i; j++)
			{
				var d = MathUtils.DistanceToSegement(pt.X, pt.Y, _x[j], _y[j], _x[j + 1], _y[j + 1]);
				if (double.IsNaN(dist) || d < dist)
				{
					dist = d;
				}
			}
			return dist;
		}
	}
}
