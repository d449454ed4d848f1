using System.Drawing;

namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents the customized style settings for chart elements.
    /// </summary>
    /// <example>
    ///   The following example demonstrates how to set properties for the <see cref="Series.AltStyle"/>:
    ///   <code>
    ///     _FlexChart.Series.Add(new DataSeries()
    ///     {
    ///         Binding = _CustomData.GetBinding(3),
    ///         ChartType = SeriesType.Column,
    ///         AltStyle = new ChartStyle { StrokeThickness = 5, Stroke = Color.DarkSeaGreen}
    ///     });
    ///   </code>
    /// </example>          
    public class ChartStyle
    {
        /// <summary>
        /// Gets or sets the fill color used to paint the plot area background.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.Plot.Style.Fill = Color.PaleGoldenrod;
        /// </code>
        /// </example>
        public Color? Fill { get; set; }

        /// <summary>
        /// Gets or sets the stroke color of axis lines, ticks and gridlines.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.Plot.Style.Stroke = Color.PaleGoldenrod;
        /// </code>
        /// </example>
        public Color? Stroke { get; set; }

        /// <summary>
        /// Gets or sets the stroke thickness of axis lines, ticks and gridlines.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.Plot.Style.StrokeThickness = 2;
        /// </code>
        /// </example>
        public double StrokeThickness { get; set; } = 1;

        /// <summary>
        /// Gets or sets the font of axis names.
        /// </summary>
        /// <example>
        /// <code>
        /// axis.Style.Font = new Font { FontName = "Tahoma", FontSize = 12 };
        /// </code>
        /// </example>
        public Font Font { get; set; }

        /// <summary>
        /// Converts the style settings to the internal style representation.
        /// </summary>
        public _Style ToStyle()
        {
            // Colors are stored as boxed ARGB ints and an unset color stays null. StrokeThickness
            // is copied as is, and the Font reference is shared, not copied.
            var a = new _Style();
            a.Fill = Fill == null ? null : (object)Fill.Value.ToArgb();
            a.Stroke = Stroke == null ? null : (object)Stroke.Value.ToArgb();
            a.StrokeThickness = StrokeThickness;
            a.Font = Font;
            return a;
        }

        /// <summary>
        /// This is the inverse of ToStyle. Any Fill or Stroke that is not a boxed int, null
        /// included, clears the color. A Font that is not this library's Font becomes null.
        /// styleFromContext must not be null.
        /// </summary>
        internal void ApplyStyle(_Style styleFromContext)
        {
            if (styleFromContext.Fill is int)
            {
                int c = (int)styleFromContext.Fill;
                Fill = Color.FromArgb(c);
            }
            else
                Fill = null;
            if (styleFromContext.Stroke is int)
            {
                int c = (int)styleFromContext.Stroke;
                Stroke = Color.FromArgb(c);
            }
            else
                Stroke = null;
            StrokeThickness = styleFromContext.StrokeThickness;
            Font = styleFromContext.Font as Font;
        }
    }
}
