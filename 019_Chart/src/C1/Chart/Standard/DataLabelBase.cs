namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents the base layout of the data labels.
    /// </summary>
    public abstract class DataLabelBase : IStyleProvider
    {
        /// <summary>
        /// The chart whose base style is combined into every label style. It is set only by the
        /// constructor.
        /// </summary>
        private FlexChartBase _Chart;

        internal DataLabelBase(FlexChartBase chart)
        {
            _Chart = chart;
        }

        internal FlexChartBase Chart { get; set; }

        private ChartStyle _Style = new ChartStyle();
        /// <summary>
        /// The border stroke starts at thickness 1.
        /// </summary>
        private ChartStyle _BorderStyle = new ChartStyle { StrokeThickness = 1 };

        /// <summary>
        /// Gets or sets the formatting string used to format the data label content.
        /// </summary>
        /// <example>
        ///   The following example changes the format of the data labels to show just two decimals.
        ///   <code>
        ///     chart.DataLabel.Content = "{value:.##}";
        ///   </code>
        /// </example>
        public string Content { get; set; } = "";

        /// <summary>
        /// Gets or sets whether to draw the borders for data labels.
        /// </summary>
        public bool Border { get; set; }

        /// <summary>
        /// Gets or sets whether to draw the connecting lines from data labels to corresponding points.
        /// </summary>
        /// <example>
        ///   The following example changes the connecting lines of the data labels.
        ///   <code>
        ///     chart.DataLabel.ConnectingLine = true;
        ///   </code>
        /// </example>
        public bool ConnectingLine { get; set; }

        /// <summary>
        /// Gets or sets the distance in points between data points and corresponding labels.
        /// </summary>
        /// <example>
        ///   The following example moves data labels closer to their points.
        ///   <code>
        ///     chart.DataLabel.Offset = -5;
        ///   </code>
        /// </example>
        public int Offset { get; set; }
        /// <summary>
        /// Gets the customized style settings of data labels.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.Style.Font = new Font { FontName = "Tahoma", FontSize = 12 };
        /// </code>
        /// </example>
        public ChartStyle Style
        {
            get
            {
                return _Style;
            }
        }

        /// <summary>
        /// Gets the customized style settings of data label borders.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.BorderStyle.Stroke = Color.AntiqueWhite;
        /// </code>
        /// </example>
        public ChartStyle BorderStyle
        {
            get
            {
                return _BorderStyle;
            }
        }

        _Style IStyleProvider.GetStyle(string name)
        {
            // "Border" selects the border style and any other name, null included, selects the
            // main label style. With a chart attached, the result is combined with the chart-level
            // style from ForeColor, BackColor and Font.
            var style = (name == "Border" ? BorderStyle : Style).ToStyle();
            if (_Chart != null)
            {
                return style.Combine(((IStyleProvider)_Chart).GetStyle(null));
            }
            return style;
        }

        void IStyleProvider.SetStyle(_Style styleFromContext, string name)
        {
            // Only names starting with an underscore are applied. "_Border" sets the border style,
            // "_" sets the main style, and all other names are ignored. A null style is treated as
            // an empty one, which clears both colors and the font.
            if (name != null && name.StartsWith("_"))
            {
                if (styleFromContext == null)
                {
                    styleFromContext = new _Style();
                }
                if (name == "_Border")
                {
                    BorderStyle.ApplyStyle(styleFromContext);
                } else if (name == "_")
                {
                    Style.ApplyStyle(styleFromContext);
                }
            }
        }
    }
}
