using System.ComponentModel;

namespace C1.Chart.Standard
{
    /// <summary>
    ///     Defines options usually not used in markup.
    /// </summary>
    public class ChartOptions
    {
        /// <summary>
        /// Specifies whether FlexChart should interpolate missing data.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.InterpolateNulls = true;
        /// </code>
        /// </example>
        [DefaultValue(false)]
        public bool InterpolateNulls { get; set; }

        /// <summary>
        /// Gets or sets the cluster size for stacked bar or column charts.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.ClusterSize = new ElementSize(10d, ElementSizeType.Number);
        /// </code>
        /// </example>
        public ElementSize ClusterSize { get; set; } = new ElementSize { SizeType = ElementSizeType.Percentage, Value = 70 };

        /// <summary>
        /// Gets or sets the minimum bubble size for bubble charts.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.BubbleMinSize = 10d;
        /// </code>
        /// </example>
        [DefaultValue(5d)]
        public double BubbleMinSize { get; set; } = 5;

        /// <summary>
        /// Gets or sets the maximum bubble size for bubble charts.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.BubbleMaxSize = 10d;
        /// </code>
        /// </example>
        [DefaultValue(30d)]
        public double BubbleMaxSize { get; set; } = 30;

        /// <summary>
        /// Gets or sets the width of the funnel neck relative to width of the chart.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.FunnelNeckWidth = 0.2d;
        /// </code>
        /// </example>
        [DefaultValue(0.2)]
        public double FunnelNeckWidth { get; set; } = 0.2;

        /// <summary>
        /// Gets or sets the height of the funnel neck relative to height of the funnel area.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.FunnelNeckHeight = 0.2d;
        /// </code>
        /// </example>
        [DefaultValue(0.2)]
        public double FunnelNeckHeight { get; set; } = 0.2;

        /// <summary>
        /// Gets or sets the funnel chart type.
        /// </summary>
        /// <example>
        /// <code>
        /// chartOptions.FunnelType = FunnelChartType.Trapezoid;
        /// </code>
        /// </example>
        [DefaultValue(FunnelChartType.Default)]
        public FunnelChartType FunnelType { get; set; }

        /// <summary>
        /// Gets or sets a value determines whether each bin is filled by cumulated value.
        /// </summary>
        [DefaultValue(false)]
        public bool HistogramCumulativeMode { get; set; } = false;

        /// <summary>
        /// Gets or sets the width of a bin in a histogram series.
        /// </summary>
        [DefaultValue(double.NaN)]
        public double HistogramBinWidth { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets a value indicating whether a normal curve for histogram series should be enabled.
        /// </summary>
        [DefaultValue(false)]
        public bool HistogramNormalCurve { get; set; } = false;

        /// <summary>
        /// Gets or sets the appearance of histogram series bars.
        /// </summary>
        [DefaultValue(HistogramAppearance.Histogram)]
        public HistogramAppearance HistogramAppearance { get; set; } = HistogramAppearance.Histogram;
    }
}
