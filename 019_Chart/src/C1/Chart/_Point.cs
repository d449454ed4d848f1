/*
 * Double coordinates compared by exact value: == checks X and Y, != and Equals (boxed _Point only)
 * reuse it, and the hash XORs both coordinate hashes so equal points hash alike.
 */
namespace C1.Chart
{
	/// <exclude />
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public struct _Point
	{
		/// <exclude />
		public double X;
		/// <exclude />
		public double Y;

		/// <exclude />
		public _Point(double x, double y)
		{
			X = x;
			Y = y;
		}

		/// <exclude />
		public static _Point Empty;

		/// <exclude />
		public _Point Clone()
		{
			return new _Point(X, Y);
		}

		/// <exclude />
		public static bool operator ==(_Point p1, _Point p2)
		{
			// This is plain double comparison, so a point with a NaN coordinate is not equal even
			// to itself.
			return p1.X == p2.X && p1.Y == p2.Y;
		}

		/// <exclude />
		public static bool operator !=(_Point p1, _Point p2)
		{
			return !(p1 == p2);
		}

		/// <exclude />
		public override bool Equals(object obj)
		{
			return obj is _Point && this == (_Point)obj;
		}

		/// <exclude />
		public override int GetHashCode()
		{
			return X.GetHashCode() ^ Y.GetHashCode();
		}

		/// <exclude />
		public override string ToString()
		{
			return string.Format("{0},{1}", X, Y);
		}
	}
}
