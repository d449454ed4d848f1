/*
 * Draws series as markers whose diameter scales with a third value list. AdjustLimits reads the
 * bubble size range from chart options and finds the smallest and largest size value across bubble
 * series. It then pads any non-logarithmic axis so the largest bubble fits inside the plot.
 * GetSymbolSize, called during base-class plotting, maps each value into the size range using
 * these stored extremes. When the chart itself is not a bubble chart, PlotSeries computes the
 * extremes from the one series and clears them afterwards.
 */
namespace C1.Chart.Plotters
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Describes the <see cref="IChart"/> rendering the <see cref="ISeries"/> as <see cref="Marker"/> scaled as per the Bubble <see cref="ChartType"/>.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class BubblePlotter : LinePlotter
    {
        /// <summary>
        /// Marker diameter range used when the chart options do not supply double values.
        /// </summary>
        private const double DefaultBubbleMinSize = 5,
            DefaultBubbleMaxSize = 30;

        /// <summary>
        /// The last two fields hold the extremes of the size values. NaN means no valid size was
        /// found, and GetSymbolSize then returns 0.
        /// </summary>
        private double _minSize = DefaultBubbleMinSize,
            _maxSize = DefaultBubbleMaxSize,
            _minValue,
            _maxValue;

        public BubblePlotter(IChart chart, DataInfo dataInfo)
            : base(chart, dataInfo)
        {
            Flags = PlotterFlags.Symbols;
        }

        public override _Rect AdjustLimits(_Rect plotRect)
        {
            object chartMinSize = Chart.GetOption("BubbleMinSize");
            _minSize = chartMinSize is double ? (double)chartMinSize : DefaultBubbleMinSize;
            object chartMaxSize = Chart.GetOption("BubbleMaxSize");
            _maxSize = chartMaxSize is double ? (double)chartMaxSize : DefaultBubbleMaxSize;
            var seriesList = Chart.Series;
            int n = seriesList.Count; // Number of series to display
            double minValue = double.NaN; // Smallest bubble size value
            double maxValue = double.NaN; // Largest bubble size value

            // Find the min and max of the sizes
            for (int s = 0; s < n; s++)
            {
                ISeries series = seriesList[s];
                // Series with no chart type of their own are included along with explicit bubble
                // series.
                if (series.ChartType != null && series.ChartType != ChartType.Bubble)
                    continue;

                // retrieve the "values" array - this is actually bubble size
                double[] values = series.GetValues(2);
                if (values != null)
                {
                    var vlen = values.Length;
                    for (int j = 0; j < vlen; j++)
                    {
                        if (DataUtils.IsValid(values[j]))
                        {
                            if (double.IsNaN(minValue) || values[j] < minValue)
                                minValue = values[j];
                            if (double.IsNaN(maxValue) || values[j] > maxValue)
                                maxValue = values[j];
                        }
                    }
                }
            }

            _minValue = minValue;
            _maxValue = maxValue;

            _Rect bound = base.AdjustLimits(plotRect);
            IAxis axisX = Chart.AxisX;
            IAxis axisY = Chart.AxisY;

            // Widens the bound so half of _maxSize in pixels fits at each edge. uu is pixels per
            // data unit after reserving _maxSize. For example, width 530, _maxSize 30 and bound
            // width 10 give uu 50, so Left moves 0.3 and Width grows by 0.6.
            if (axisX.LogBase <= 0)
            {
                var uu = (plotRect.Width - _maxSize) / bound.Width;
                bound.Left -= _maxSize * 0.5 / uu;
                bound.Width += _maxSize / uu;
            }

            if (axisY.LogBase <= 0)
            {
                var vv = (plotRect.Height - _maxSize) / bound.Height;
                bound.Top -= _maxSize * 0.5 / vv;
                bound.Height += _maxSize / vv;
            }

            return bound;
        }

        public override void Clear()
        {
            base.Clear();
            _minValue = _maxValue = double.NaN;
        }

        public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            // Outside a bubble chart, the extremes come from this series alone.
            if (Chart.ChartType != ChartType.Bubble)
            {
                object chartMinSize = Chart.GetOption("BubbleMinSize");
                _minSize = chartMinSize is double ? (double)chartMinSize : DefaultBubbleMinSize;
                object chartMaxSize = Chart.GetOption("BubbleMaxSize");
                _maxSize = chartMaxSize is double ? (double)chartMaxSize : DefaultBubbleMaxSize;

                double minValue = double.NaN; // Smallest bubble size value
                double maxValue = double.NaN; // Largest bubble size value

                // retrieve the "values" array - this is actually bubble size
                double[] values = series.GetValues(2);
                if (values != null)
                {
                    var vlen = values.Length;
                    for (int j = 0; j < vlen; j++)
                    {
                        if (DataUtils.IsValid(values[j]))
                        {
                            if (double.IsNaN(minValue) || values[j] < minValue)
                                minValue = values[j];
                            if (double.IsNaN(maxValue) || values[j] > maxValue)
                                maxValue = values[j];
                        }
                    }
                }

                _minValue = minValue;
                _maxValue = maxValue;
            }

            base.PlotSeries(engine, series);

            // The extremes are cleared so later calls do not reuse values from this series.
            if (Chart.ChartType != ChartType.Bubble)
            {
                _minValue = _maxValue = double.NaN;
            }
        }

        /// <summary>
        /// Maps value i to a diameter on a square-root scale. With sizes 5..30 and values 0..100, a
        /// value of 25 gives ratio 0.5 and size 17.5. Equal extremes give the maximum size, and an
        /// invalid value gives NaN. A missing value or unset extremes give 0.
        /// </summary>
        protected override double GetSymbolSize(ISeries series, int i)
        {
            var size = 0.0;
            double[] values = series.GetValues(2);
            if (values != null && i < values.Length
                && !double.IsNaN(_minValue)
                && !double.IsNaN(_maxValue))
            {
                size = values[i];
                if (DataUtils.IsValid(size))
                {
                    // Map V into the range of minSize .. maxSize
                    var ratio = (_minValue == _maxValue)
                        ? 1.0
                        : Math.Sqrt((size - _minValue) / (_maxValue - _minValue));
                    size = _minSize + (_maxSize - _minSize) * ratio;
                }
                else
                {
                    size = double.NaN;
                }
            }

            return size;
        }
    }
}
