/*
 * A plain width-and-height pair, such as the text sizes the renderer gets back from MeasureString.
 */
namespace C1.Chart
{
	/// <exclude />
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public struct _Size
	{
        /// <exclude />
		public _Size(double w, double h)
		{
			Width = w;
			Height = h;
		}

		/// <exclude />
		public double Width;
		/// <exclude />
		public double Height;
	}
}
