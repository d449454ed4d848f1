using System;
using System.Linq;
using C1.Chart;

/// <summary>
/// Represents a circular sector hit area.
/// </summary>
internal class SectorArea : IHitArea
{
	/// <summary>
	/// The center of the circular area.
	/// </summary>
	protected _Point origin;
	/// <summary>
	/// The middle angle of the circular area in degrees.
	/// </summary>
	protected double middleAngle;
	/// <summary>
	/// The half sector angle of the circular area in degrees.
	/// </summary>
	protected double halfSweep;
	/// <summary>
	/// The radius of the circular area.
	/// </summary>
	protected double radius;
	/// <summary>
	/// The square radius of the circular area.
	/// </summary>
	protected double radiusSquared;
	/// <summary>
	/// True if the circular area is fully circular.
	/// </summary>
	protected bool fullCircle;

	/// <summary>
	/// Construct a circular hit area from Center, Radius, Start Angle, and Sweep Angle.
	/// </summary>
	/// <param name="center">The center of the circular area.</param>
	/// <param name="radius">The radius of the circular area</param>
	/// <param name="startAngle">The start angle of the circular area in radians.</param>
	/// <param name="sweepAngle">The sweep angle of the circular area in radians.</param>
	public SectorArea(_Point center, double radius, double startAngle, double sweepAngle)
	{
		origin = center;
		this.radius = radius;

		// Test whether circular area is a full circle.
		if (sweepAngle >= Math.PI * 2)
			fullCircle = true;

		// Converted to degrees and halved. A start of 0 with a sweep of π/2 gives a half sweep of
		// 45° and a middle angle of 45°.
		halfSweep = 0.5 * sweepAngle * 180 / Math.PI;
		middleAngle = MathUtils.ClampAngle(startAngle * 180 / Math.PI + halfSweep);
		radiusSquared = radius * radius;
	}

	/// <summary>
	/// Test whether the given point is inside the circular area.
	/// </summary>
	/// <param name="pt">The point to be tested.</param>
	/// <returns>True if the given point is inside the circular area; otherwise, false.</returns>
	public virtual bool Contains(_Point pt)
	{
		var dx = pt.X - origin.X;
		var dy = pt.Y - origin.Y;

		var d = dx * dx + dy * dy;
		if (d <= radiusSquared)
		{
			// get angle in degrees
			var angle = Math.Atan2(dy, dx) * 180 / Math.PI;
			// check angle
			var da = MathUtils.ClampAngle(middleAngle - angle);
			if (fullCircle || Math.Abs(da) <= halfSweep)
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Estimate the closest distance between the given point and the circular area.
	/// </summary>
	/// <param name="pt">The point to be tested.</param>
	/// <returns>The distance, or 0 if the point is inside the area.</returns>
	public virtual double Distance(_Point pt)
	{
		if (Contains(pt))
			return 0;

		var dx = pt.X - origin.X;
		var dy = pt.Y - origin.Y;

		var d = dx * dx + dy * dy;
		// get angle in degrees
		var angle = Math.Atan2(dy, dx) * 180 / Math.PI;
		// check angle
		var da = MathUtils.ClampAngle(middleAngle - angle);
		if (fullCircle || Math.Abs(da) <= halfSweep)
		{
			// Inside the angular range but outside, so the distance runs to the arc.
			return Math.Sqrt(d) - radius;
		}
		else
		{
			// Outside the angular range the distance is the smaller of the two distances to the
			// radial edges, from the centre to each end of the arc.
			var angle1 = middleAngle * MathUtils.Deg2Rad;
			var angleOff = halfSweep * MathUtils.Deg2Rad;
			var c0 = origin;
			var c1 = new _Point(origin.X + Math.Cos(angle1 - angleOff) * radius, origin.Y + Math.Sin(angle1 - angleOff) * radius);
			var c2 = new _Point(origin.X + Math.Cos(angle1 + angleOff) * radius, origin.Y + Math.Sin(angle1 + angleOff) * radius);

			var d1 = MathUtils.DistanceToSegement(pt.X, pt.Y, c0.X, c0.Y, c1.X, c1.Y);
			var d2 = MathUtils.DistanceToSegement(pt.X, pt.Y, c0.X, c0.Y, c2.X, c2.Y);

			return Math.Min(d1, d2);
		}
	}

	/// <summary>
	/// Gets the hit area centeral point.
	/// </summary>
	public _Point Origin { get { return origin; } }

	/// <summary>
	/// Gets the radius.
	/// </summary>
	public double Radius { get { return radius; } }

	/// <summary>
	/// Gets the middle angle.
	/// </summary>
	public double MiddleAngle { get { return middleAngle; } }

	/// <summary>
	/// Gets the half sector angle.
	/// </summary>
	public double HalfSweep { get { return halfSweep; } }

	/// <summary>
	/// A user-defined Object that contains information about the circular area.
	/// </summary>
	public object Tag { get; set; }
}

/// <summary>
/// Represents a concentric doughnut area.
/// </summary>
internal class AnnularSectorArea : SectorArea
{
	private double _innerRadius;
	private double _sqrInnerRadius;

	/// <summary>
	/// Constructs a doughnut hit area from Center, Radius, Inner Radius, Start Angle, and Sweep Angle.
	/// </summary>
	/// <param name="center">The center of the doughnut hit area.</param>
	/// <param name="radius">The radius of the doughnut hit area.</param>
	/// <param name="innerRadius">The inner radius of the doughnut hit area.</param>
	/// <param name="startAngle">The start angle of the doughnut hit area in radians.</param>
	/// <param name="sweepAngle">The sweep angle of the doughnut hit area in radians.</param>
	public AnnularSectorArea(_Point center, double radius, double innerRadius, double startAngle, double sweepAngle) :
		base(center, radius, startAngle, sweepAngle)
	{
		_innerRadius = innerRadius;
		_sqrInnerRadius = innerRadius * innerRadius;
	}

	/// <summary>
	///  Test whether the given point is inside the doughnut hit area.
	/// </summary>
	/// <param name="pt">The point to be tested.</param>
	/// <returns>True if the point is inside the doughnut hit area; otherwise, false.</returns>
	public override bool Contains(_Point pt)
	{
		var dx = pt.X - origin.X;
		var dy = pt.Y - origin.Y;

		var d = dx * dx + dy * dy;
		if (d >= _sqrInnerRadius && d <= radiusSquared)
		{
			// get angle in degrees
			var angle = Math.Atan2(dy, dx) * 180 / Math.PI;
			// check angle
			var da = MathUtils.ClampAngle(middleAngle - angle);
			if (fullCircle || Math.Abs(da) <= halfSweep)
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Estimate the closest distance between the given point and the range of the 
	/// doughnut hit area.
	/// </summary>
	/// <param name="pt">The given point.</param>
	/// <returns>The distance, or 0 if the point is inside the area.</returns>
	public override double Distance(_Point pt)
	{
		if (Contains(pt))
			return 0;
		// calculate angle
		var dx = pt.X - origin.X;
		var dy = pt.Y - origin.Y;
		var sqd = dx * dx + dy * dy;
		// get angle in degrees
		var angle = Math.Atan2(dy, dx) * 180 / Math.PI;
		// check angle
		var da = MathUtils.ClampAngle(middleAngle - angle);
		if (fullCircle || Math.Abs(da) <= halfSweep)
		{
			// check distance
			var d = Math.Sqrt(sqd);
			if (d > radius)
			{
				// In the angular range but beyond the outer arc.
				return d - radius;
			}
			else if (d < _innerRadius)
			{
				// In the angular range but inside the hole.
				return _innerRadius - d;
			}
		}
		{
			// calculate distance to the sector edges
			var angle1 = middleAngle * MathUtils.Deg2Rad;
			var angleOff = halfSweep * MathUtils.Deg2Rad;
			var p1 = new _Point(origin.X + Math.Cos(angle1 - angleOff) * _innerRadius, origin.Y + Math.Sin(angle1 - angleOff) * _innerRadius);
			var p2 = new _Point(origin.X + Math.Cos(angle1 - angleOff) * radius, origin.Y + Math.Sin(angle1 - angleOff) * radius);
			var p3 = new _Point(origin.X + Math.Cos(angle1 + angleOff) * _innerRadius, origin.Y + Math.Sin(angle1 + angleOff) * _innerRadius);
			var p4 = new _Point(origin.X + Math.Cos(angle1 + angleOff) * radius, origin.Y + Math.Sin(angle1 + angleOff) * radius);

			var d1 = MathUtils.DistanceToSegement(pt.X, pt.Y, p1.X, p1.Y, p2.X, p2.Y);
			var d2 = MathUtils.DistanceToSegement(pt.X, pt.Y, p3.X, p3.Y, p4.X, p4.Y);
			return Math.Min(d1, d2);
		}
	}
	/// <summary>
	/// Gets the inner radius of the hit area.
	/// </summary>
	public double InnerRadius { get { return _innerRadius; } }
}
