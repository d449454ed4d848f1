/*
 * A value type of four edge insets. Apply returns a copy of a rectangle shrunk by them, so
 * (0,0,100,50) with Left 10, Right 5, Top 2 and Bottom 3 gives (10,2,85,45).
 */
namespace C1.Chart
{
	/// <exclude />
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public struct _Margin
	{
        /// <exclude />
		public double Left;
        /// <exclude />
		public double Right;
        /// <exclude />
		public double Top;
        /// <exclude />
		public double Bottom;

        /// <exclude />
		public _Rect Apply(_Rect rect)
		{
			rect.Left += Left;
			rect.Top += Top;
			rect.Width -= Left + Right;
			rect.Height -= Top + Bottom;
			return rect;
		}
	}
}
