using System;
using System.Linq;
using C1.Chart;

/// <summary>
/// Represents a rectangular hit area.
/// </summary>
internal class BarArea : IHitArea
{
	private _Point _position;
	private double _width;
	private double _height;
	private double _colHeight;
	private double _colWidth;
	private double _yInnerPointRatio;
	private double _innerRectHeight;
	private _Point _topPoint;
	private bool _reversed;

	/// <summary>
	/// Construct a rectangular hit area from position, width, and height.
	/// </summary>
	/// <param name="p">The hit area position(left-bottom).</param>
	/// <param name="width">The width of the hit area.</param>
	/// <param name="height">The height of the hit area.</param>
	/// <param name="colHeight">The actual column height of the hit area.</param>
	/// <param name="colWidth">The actual column width of the hit area</param>
	/// <param name="reversed">Test if the hit area type is reversed.</param>
	public BarArea(_Point p, double width, double height, double colHeight, double colWidth, bool reversed = false)
	{
		_position = p;
		_width = width;
		_height = height;
		_colHeight = colHeight;
		_colWidth = colWidth;

		// The centre of the whole box, half the width and height from the corner at the position.
		_topPoint = new _Point(_position.X + width / 2, _position.Y + height / 2);
		// The horizontal inset on each side between the full width and the column width; the
		// tapered sides lie in this inset.
		_yInnerPointRatio = (width - colWidth) / 2;
		// The vertical extent of the tapered part, the full height less the column height.
		_innerRectHeight = height - colHeight;
		_reversed = reversed;
	}

	/// <summary>
	/// A user-defined Object that contains information about the rectangular area.
	/// </summary>
	public object Tag { get; set; }

	/// <summary>
	/// Test whether the given point is inside the rectangular area.
	/// </summary>
	/// <param name="pt">The point to be tested.</param>
	public bool Contains(_Point pt)
	{
		_Point p = _position;
		double width = _yInnerPointRatio;
		double height = _innerRectHeight;

		if (pt.X >= p.X && pt.X <= p.X + _width && pt.Y >= p.Y && pt.Y <= p.Y + _height)
		{
			// Anything in the central column strip is always a hit.
			if (pt.X >= p.X + width && pt.X <= p.X + _width - width)
				return true;

			if (pt.Y > p.Y + height)
				return false;

			if (pt.X < _topPoint.X)
			{
				double distanceY = pt.Y - p.Y;
				// In a side inset the point must lie under the diagonal from the corner to the
				// inset edge; reversed flips the slope vertically.
				return _reversed ? (-distanceY + height) / (pt.X - p.X) < height / width
								 : distanceY / (pt.X - p.X) < height / width;
			}
			else if (pt.X > _topPoint.X)
			{
				double distanceY = pt.Y - p.Y;
				return _reversed ? (-distanceY + height) / (p.X + _width - pt.X) < height / width
								 : distanceY / (p.X + _width - pt.X) < height / width;
			}
		}

		return false;
	}

	/// <summary>
	/// Estimate the closest distance between the given point and the range of the 
	/// rectangular hit area.
	/// </summary>
	/// <param name="pt">The given point.</param>
	public double Distance(_Point pt)
	{
		if (Contains(pt))
			return 0;

		_Point position = _position;
		double width = _width;
		double height = _height;
		double innerWidth = _yInnerPointRatio;
		double innerHeight = _innerRectHeight;

		if (pt.Y < position.Y)
		{
			if (pt.X < position.X)
				return Math.Sqrt(Math.Pow(position.X - pt.X, 2) + Math.Pow(position.Y - pt.Y, 2));

			if (pt.X > position.X + width)
				return Math.Sqrt(Math.Pow(pt.X - (position.X + width), 2) + Math.Pow(position.Y - pt.Y, 2));

			return position.Y - pt.Y;
		}
		else if (pt.Y > position.Y + height)
		{
			if (pt.X < position.X)
				return Math.Sqrt(Math.Pow(position.X - pt.X, 2) + Math.Pow(pt.Y - (position.Y + height), 2));

			if (pt.X > position.X + width)
				return Math.Sqrt(Math.Pow(pt.X - (position.X + width), 2) + Math.Pow(pt.Y - (position.Y + height), 2));

			return pt.Y - (position.Y + height);
		}

		// Above the tapered part, in an inset, the distance is the horizontal gap to the column.
		if (pt.Y > position.Y + innerHeight)
		{
			if (pt.X < position.X + innerWidth)
			{
				return (position.X + innerWidth) - pt.X;
			}

			if (pt.X > position.X + width - innerWidth)
			{
				return pt.X - (position.X + width - innerWidth);
			}
		}
		else
		{
			// In the tapered part the distance is the smallest of three sample points along the
			// slanted edge: its outer end, its midpoint and its inner end, which only approximates the
			// true distance.
			double outerY = _reversed ? innerHeight : 0;
			double innerY = _reversed ? 0 : innerHeight;
			if (pt.X < position.X + innerWidth)
				return Math.Min(
					Math.Min(
						Math.Sqrt(Math.Pow(position.X - pt.X, 2) + Math.Pow(pt.Y - outerY - position.Y, 2)),
						Math.Sqrt(Math.Pow(pt.X - innerWidth / 2 - position.X, 2) + Math.Pow(pt.Y - innerHeight / 2 - position.Y, 2))),
						Math.Sqrt(Math.Pow(pt.X - innerWidth - position.X, 2) + Math.Pow(pt.Y - innerY - position.Y, 2)));

			return Math.Min(
				Math.Min(
					Math.Sqrt(Math.Pow(pt.X - width - position.X, 2) + Math.Pow(pt.Y - outerY - position.Y, 2)),
					Math.Sqrt(Math.Pow(pt.X - width + innerWidth / 2 - position.X, 2) + Math.Pow(pt.Y - innerHeight / 2 - position.Y, 2))),
					Math.Sqrt(Math.Pow(pt.X - width + innerWidth - position.X, 2) + Math.Pow(pt.Y - innerY - position.Y, 2)));
		}

		// NaN is reached only above the tapered part within the column strip, which Contains would
		// already have reported as a hit.
		return double.NaN;
	}

	/// <summary>
	/// Gets the hit area center point
	/// </summary>
	public _Point Center { get { return _topPoint; } }
}
