/*
 * Turns a waterfall series into columns that each start where the previous value ended, then draws
 * connector lines between them. GetSymbolOrigin sets each column's base, GetSymbolStyle picks its
 * Start, Total, IntermediateTotal, Rising or Falling style, and PlotSeries draws the columns
 * through the base plotter. PlotSeries then reads their rectangles back from the hit tester, so
 * the columns must be plotted before any connector is measured.
 */
using System.ComponentModel;

namespace C1.Chart.Plotters
{
    /// <summary>
    /// Represents the plotter of <see cref="IWaterfall"/>.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class WaterfallPlotter : ColumnPlotter
    {
        /// <summary>
        /// Creates a new instance of WaterfallPlotter class.
        /// </summary>
        public WaterfallPlotter(IChart chart, DataInfo info) : base(chart, info)
        {
        }

        /// <summary>
        /// Override to determine the y value of the symbols.
        /// </summary>
        public override double GetSymbolOrigin(ISeries ser, double origin, int i, int len)
        {
            var waterfall = ser as IWaterfall;
            var yValues = waterfall.GetYValues();

            // A column's base is the previous y value, so it spans yValues[i-1] to yValues[i];
            // with yValues {10, 15, 12} and no totals, columns 1 and 2 start at 10 and 15. The
            // first column, and any shown intermediate or final total, starts at the axis origin
            // instead.
            if (i == 0)
            {
                return origin;
            }
            if (waterfall.ShowIntermediateTotal && waterfall.IsIntermediateTotal(i))
            {
                return origin;
            }
            if (i == len - 1 && waterfall.ShowTotal)
            {
                return origin;
            }
            return yValues[i - 1];
        }

        /// <summary>
        /// Overrides to set the style for waterfalls.
        /// </summary>
        public override _Style GetSymbolStyle(ISeries ser, int i, int len)
        {
            var waterfall = ser as IWaterfall;
            var yValues = waterfall.GetYValues();
            _Style symbolStyle = null;

            // When Start is set, the first column gets the Start style and returns at once;
            // otherwise index 0 falls through to the checks below.
            if (i == 0)
            {
                if (waterfall.Start != null)
                {
                    symbolStyle = waterfall.GetStyle("Start");
                    return symbolStyle;
                }
            }
            // Checks run in order: intermediate total, then final total (only with ShowTotal),
            // then first column, then direction. For example, yValues {10, 15, 12} gives Rising
            // for 15 and Falling for 12.
            if (waterfall.IsIntermediateTotal(i))
            {
                symbolStyle = waterfall.GetStyle("IntermediateTotal");
            }
            else if (i == len - 1 && waterfall.ShowTotal)
            {
                symbolStyle = waterfall.GetStyle("Total");
            }
            else if (i == 0)
            {
                // The first column has no predecessor, so its direction is judged against the
                // y-axis origin.
                var yOrigin = Chart.AxisY.Origin;
                symbolStyle = yValues[0] < yOrigin ? waterfall.GetStyle("Falling") : waterfall.GetStyle("Rising");
            }
            else if (yValues[i] < yValues[i - 1])
            {
                symbolStyle = waterfall.GetStyle("Falling");
            }
            else
            {
                symbolStyle = waterfall.GetStyle("Rising");
            }

            return symbolStyle;
        }

        /// <summary>
        /// Override to draw connector lines for Waterfall series.
        /// </summary>
        /// <param name="engine">Render engine</param>
        /// <param name="series">The Waterfall series</param>
        public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            // The columns are drawn first so that the hit tester holds the rectangles the
            // connectors are measured from.
            base.PlotSeries(engine, series);

            var waterfall = series as IWaterfall;
            var areas = HitTester.GetArea(0);
            if (areas == null) return;
            var yValues = waterfall.GetYValues();
            var ptsCount = areas.Count;

            var rotated = Chart.IsRotated();
            var yOrigin = Chart.AxisY.Origin;
            // falling holds the direction of the last connected column, starting with the first
            // column compared to the y-axis origin.
            var falling = yValues[0] < yOrigin;

            if (waterfall.ConnectorLines)
            {
                var connectStyle = waterfall.GetStyle("ConnectorLine");
                var area = areas[0];

                // Without a ConnectorLine style, the engine keeps whatever stroke and fill
                // settings are current.
                if (connectStyle != null)
                {
                    engine.SetStroke(connectStyle.Stroke);
                    engine.SetStrokePattern(connectStyle.StrokePattern);
                    engine.SetStrokeThickness(connectStyle.StrokeThickness);
                    engine.SetFill(connectStyle.Fill);
                }
                for (int i = 1; i < ptsCount; i++)
                {
                    // An intermediate total that is not the last area gets no connector and does
                    // not advance area or falling. The next line therefore runs from the column
                    // before the total.
                    if (waterfall.IsIntermediateTotal(i) && i != (ptsCount - 1))
                    {
                        continue;
                    }
                    DrawConnectorLine(engine, rotated, (area as RectArea).Rect,
                      (areas[i] as RectArea).Rect, falling);
                    area = areas[i];
                    falling = yValues[i] < yValues[i - 1];
                }
            }
        }

        /// <summary>
        /// Unrotated, this draws a horizontal line from rect1's left edge to rect2's right edge, at
        /// rect1's bottom if falling and at its top otherwise. Rotated, it draws a vertical line at
        /// rect1's left edge if falling and its right edge otherwise, from rect1's bottom to
        /// rect2's top.
        /// </summary>
        private void DrawConnectorLine(IRenderEngine engine, bool rotated, _Rect rect1, _Rect rect2, bool falling)
        {
            double x1 = 0, y1 = 0, x2 = 0, y2 = 0;

            if (rotated)
            {
                if (falling)
                {
                    x1 = rect1.Left;
                    y1 = rect1.Top + rect1.Height;
                    x2 = rect1.Left;
                    y2 = rect2.Top;
                }
                else
                {
                    x1 = rect1.Left + rect1.Width;
                    y1 = rect1.Top + rect1.Height;
                    x2 = rect1.Left + rect1.Width;
                    y2 = rect2.Top;
                }
            }
            else
            {
                if (falling)
                {
                    x1 = rect1.Left;
                    y1 = rect1.Top + rect1.Height;
                    x2 = rect2.Left + rect2.Width;
                    y2 = rect1.Top + rect1.Height;
                }
                else
                {
                    x1 = rect1.Left;
                    y1 = rect1.Top;
                    x2 = rect2.Left + rect2.Width;
                    y2 = rect1.Top;
                }
            }

            engine.DrawLine(x1, y1, x2, y2);

        }
    }
}
