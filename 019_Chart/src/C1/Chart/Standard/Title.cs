namespace C1.Chart.Standard
{
    /// <summary>
    /// A caption shown above the <see cref="Chart"/> or an individual <see cref="Axis"/>.
    /// </summary>
    public class Title
    {
        /// <summary>
        /// Both styles are created up front and are read only, so they are never null.
        /// </summary>
        private ChartStyle _style = new ChartStyle();
        private ChartStyle _borderStyle = new ChartStyle();

        /// <summary>
        /// Gets or sets horizontal alignment.
        /// </summary>
        public HorizontalAlignment HorizontalAlignment { get; set; } = HorizontalAlignment.Center;

        /// <summary>
        /// Gets or sets the content of the <see cref="Title"/>.
        /// You can use string, UIElement object, or any other object type for this property
        /// </summary>
        public string Content { get; set; }

        /// <summary>
        /// Gets or sets a value indicates whether renders border of the <see cref="Title"/>
        /// </summary>
        public bool Border { get; set; }

        /// <summary>
        /// Gets style used to render the Title.
        /// </summary>
        public ChartStyle Style
        {
            get { return _style; }
        }

        /// <summary>
        /// Gets style used to render the border of the <see cref="Title"/>.
        /// </summary>
        public ChartStyle BorderStyle
        {
            get { return _borderStyle; }
        }
    }
}
