namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents a font by its name and size.
	/// </summary>
	public class Font : IFont
	{
		/// <summary>
		/// Gets or sets the font name.
		/// </summary>
		public string FontName { get; set; }

		/// <summary>
		/// Gets or sets the font size.
		/// </summary>
		public double FontSize { get; set; }
	}
}
