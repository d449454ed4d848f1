namespace C1.Chart.Standard
{
    /// <summary>
    /// A legend for a chart. The <see cref="Legend"/> appears as a small box listing the series 
    /// names and their corresponding symbol colors or shapes.
    /// </summary>
    public class Legend: ILegend, IStyleProvider
    {
        private FlexChartBase _chart;
        private LegendRenderer _renderer;
        private ChartStyle _style = new ChartStyle();
        private ChartStyle _borderStyle = new ChartStyle();
        private ChartStyle _titleStyle = new ChartStyle();

        /// <summary>
        /// Gets or sets the position of a <see cref="Standard.Legend"/> within a chart control.
        /// </summary>
        public Position Position { get; set; } = Position.Right;

        /// <summary>
        /// Only the chart assembly can create a legend, and each legend is bound to one chart and
        /// its own renderer for life.
        /// </summary>
        internal Legend(FlexChartBase chart)
        {
            _renderer = new LegendRenderer(chart, this);
            _chart = chart;
        }

        /// <summary>
        /// Gets or sets the maximum width of the item label, pixels beyond this distance will be trimmed.
        /// </summary>
        public int ItemMaxWidth { get; set; }

        /// <summary>
        /// Gets or sets a value that indicates whether and how the item text is wrapped.
        /// </summary>
        public TextWrapping TextWrapping { get; set; }

        /// <summary>
        /// Gets or sets a caption for the legend.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the orientation of the legend.
        /// </summary>
        public Orientation Orientation { get; set; }

        /// <summary>
        /// Gets or sets a value that indicates whether the legend order should be reversed.
        /// </summary>
        public bool Reversed { get; set; }

        /// <summary>
        /// Gets style used to render the legend.
        /// </summary>
        /// <value>
        /// The style.
        /// </value>
        public ChartStyle Style
        {
            get { return _style; }
        }

        /// <summary>
        /// Gets style used to render the border of legend.
        /// </summary>
        /// <value>
        /// The style of a border.
        /// </value>
        public ChartStyle BorderStyle
        {
            get { return _borderStyle; }
        }

        /// <summary>
        /// Gets style used to render the title of legend.
        /// </summary>
        /// <value>
        /// The title style.
        /// </value>
        public ChartStyle TitleStyle
        {
            get { return _titleStyle; }
        }

        _Size ILegend.GetDesiredSize(IRenderEngine engine, double maxWidth, double maxHeight)
        {
            // Measuring, placing, hit testing and drawing are all handed to the renderer.
            return _renderer.GetDesiredSize(engine, maxWidth, maxHeight);
        }

        Position ILegend.GetPosition(double width, double height)
        {
            return _renderer.GetPosition(width, height);
        }

        /// <summary>
        /// Styles are layered: the specific style comes first, then the legend style, then the
        /// chart's plot style, so earlier ones take precedence in Combine.
        /// </summary>
        _Style IStyleProvider.GetStyle(string name)
        {
            var style = Style.ToStyle();
            // This assumes the owning chart implements IStyleProvider; if it does not, the cast
            // throws.
            var plotStyle = ((IStyleProvider)_chart).GetStyle(null);

            if (name == "Title")
            {
                return TitleStyle.ToStyle().Combine(style).Combine(plotStyle);
            }
            else if (name == "Border")
            {
                // The border style is returned alone and takes nothing from the legend or chart
                // style.
                return BorderStyle.ToStyle();
            }

            // Any other name, null included, gives the legend style combined with the plot style.
            return style.Combine(plotStyle);
        }

        /// <summary>
        /// Gets the item index from the specified position within a Legend control.
        /// </summary>
        /// <param name="x">The x.</param>
        /// <param name="y">The y.</param>
        /// <returns>
        /// The item index.
        /// </returns>
        public int HitTest(double x, double y)
        {
            return _renderer.HitTest(new _Point(x, y));
        }

        void ILegend.Render(IRenderEngine engine, Position position, _Rect rect)
        {
            _renderer.Render(engine, position, rect);
        }

        void IStyleProvider.SetStyle(_Style style, string name)
        {
            // Only names that begin with an underscore are accepted; any other name, null
            // included, throws.
            if (name != null && name.StartsWith("_"))
            {
                if (style == null)
                {
                    // A null style is replaced by an empty one before it is assigned.
                    style = new _Style();
                }

                // "_Title" goes to the title style and "_" to the main style; other underscore
                // names are quietly ignored.
                if (name == "_Title")
                {
                    TitleStyle.ApplyStyle(style);
                }
                else if (name == "_")
                {
                    Style.ApplyStyle(style);
                }
                return;
            }
            throw new System.NotImplementedException();
        }
    }
}
