/*
 * A mutable axis-aligned rectangle stored as left, top, width and height, with derived Right,
 * Bottom and Center. It compares equal when all four fields match and offers containment tests,
 * overlap tests and in-place inflation.
 */
using System;
using System.Linq;

namespace C1.Chart
{
	/// <exclude />
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public struct _Rect
	{
		/// <exclude />
		public double Left;
		/// <exclude />
		public double Top;
		/// <exclude />
		public double Width;
		/// <exclude />
		public double Height;

		/// <exclude />
		public double Right { get { return Left + Width; } }
		/// <exclude />
		public double Bottom { get { return Top + Height; } }

		/// <exclude />
		public _Rect(double l, double t, double w, double h)
		{
			Left = l;
			Top = t;
			Width = w;
			Height = h;
		}

		/// <exclude />
		public bool Contains(double x, double y)
		{
			// Edges count as inside, so a point on Right or Bottom is contained.
			return x >= Left && x <= Right && y >= Top && y <= Bottom;
		}

		/// <exclude />
		public static bool operator ==(_Rect rect1, _Rect rect2)
		{
			return rect1.Left == rect2.Left && rect1.Top == rect2.Top && rect1.Width == rect2.Width
				&& rect1.Height == rect2.Height;
		}

		/// <exclude />
		public static bool operator !=(_Rect rect1, _Rect rect2)
		{
			return !(rect1 == rect2);
		}

		/// <exclude />
		public override bool Equals(object obj)
		{
			if(!(obj is _Rect))
				return false;

			_Rect rect = (_Rect)obj;
			return this == rect;
		}

		/// <exclude />
		public override int GetHashCode()
		{
			// Uses the default value-type hash.
			return base.GetHashCode();
		}

		/// <exclude />
		public static _Rect Empty;

		/// <exclude />
		public bool Intersect(_Rect rect)
		{
			// Rectangles that only touch do not count as overlapping here, unlike static
			// Intersect, which returns a zero-width or zero-height rect for them.
			return rect.Left < Left + Width && Left < rect.Left + rect.Width && rect.Top < Top + Height && Top < rect.Top + rect.Height;
		}

		/// <exclude />
		public override string ToString()
		{
			return string.Format("{0},{1},{2},{3}", Left, Top, Width, Height);
		}

		/// <exclude />
		public void Inflate(double dx, double dy)
		{
			// Grows each side by dx and dy, and negative values shrink it. Because this is a
			// struct, calling it on a copy leaves the original unchanged.
			Left -= dx;
			Width += 2 * dx;
			Top -= dy;
			Height += 2 * dy;
		}

		/// <exclude />
		public static _Rect Intersect(_Rect a, _Rect b)
		{
			double left = Math.Max(a.Left, b.Left);
			double right = Math.Min(a.Right, b.Right);
			double top = Math.Max(a.Top, b.Top);
			double bottom = Math.Min(a.Bottom, b.Bottom);

			if (right >= left && bottom >= top)
			{
				return new _Rect(left, top, right - left, bottom - top);
			}
			else
			{
				// Disjoint rectangles give Empty, which is the all-zero default.
				return _Rect.Empty;
			}
		}

		/// <exclude />
		public _Point Center { get { return new _Point(Left + 0.5 * Width, Top + 0.5 * Height); } }
	}
}
