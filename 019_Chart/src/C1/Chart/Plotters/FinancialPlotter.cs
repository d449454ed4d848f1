/*
 * Draws financial series as candlesticks or as high-low bars with open and close ticks, and widens
 * the axis limits so the symbols fit. AdjustLimits takes the value range from the low, open and
 * close arrays of the series on the chart's main Y axis, then pads the category range by the
 * widest symbol size. PlotSeries stores a series' five value arrays in fields and applies the axis
 * transforms. It then calls the Calculate hook, so a subclass can rework the arrays through the
 * protected properties. For each point in range it builds a FinItem with GetItem and passes it to
 * DrawSymbol, which converts to pixels, draws the shape and adds a hit-test area.
 */
namespace C1.Chart.Plotters
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using C1.Chart;

    /// <summary>
    /// Reads value arrays 0, 2, 3 and 4 as high, low, open and close, and array 1 as X. The arrays
    /// are kept in fields between PlotSeries and the drawing calls, so only one series is worked on
    /// at a time.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class FinancialPlotter : BasePlotter
    {
        /// <summary>
        /// Array 0 of the series being drawn, used as each item's High. Its length also caps how
        /// many items PlotSeries draws.
        /// </summary>
        private double[] _heights;
        private double[] _lows;
        private double[] _opens;
        private double[] _closes;
        /// <summary>
        /// True: the symbol width is the series SymbolSize in pixels. False: the width is in data
        /// units, taken from DataInfo's delta X when that is positive, otherwise 1.
        /// </summary>
        private bool _isPixel = true;

        public bool IsPixel
        {
            get
            {
                return _isPixel;
            }
            set
            {
                _isPixel = value;
            }
        }

        public FinancialPlotter(IChart chart, DataInfo dataInfo)
            : base(chart, dataInfo)
        {
            // Candle is on by default. With the flag cleared, DrawSymbol draws a high-low line
            // with open and close ticks instead of a body and wicks.
            Flags = PlotterFlags.Candle;
        }

        public override _Rect AdjustLimits(_Rect plotRect)
        {
            double xmin, xmax, ymin, ymax;
            // In a rotated chart the category axis runs vertically, so the rect's vertical extent
            // is read as the X range, and the result is built back in the same swapped order.
            if (Chart.IsRotated())
            {
                xmin = plotRect.Top;
                ymin = plotRect.Left;
                xmax = plotRect.Bottom;
                ymax = plotRect.Right;
            }
            else
            {
                xmin = plotRect.Left;
                ymin = plotRect.Top;
                xmax = plotRect.Right;
                ymax = plotRect.Bottom;
            }

            DataInfo.getDeltaX();
            #region Find ymin, ymax
            IList<ISeries> seriess = Chart.Series;
            int numOfSeries = seriess.Count;
            int m = 0;
            for (int i = 0; i < numOfSeries; i++)
            {
                ISeries series = seriess[i];
                // Series bound to a Y axis other than the chart's main one have their own scale,
                // so they do not stretch this range.
                if (series.AxisY != null && series.AxisY != Chart.AxisY)
                {
                    continue;
                }

                double[] ys0 = series.GetValues(2);
                double[] ys1 = series.GetValues(3);
                double[] ys2 = series.GetValues(4);
                // Starts from the lows' length, so a series without lows keeps len at 0 and adds
                // nothing. Otherwise it is the shortest of the low, open and close arrays.
                int len = 0;
                if (ys0 != null)
                {
                    len = ys0.Length;
                }

                if (ys1 != null)
                {
                    len = Math.Min(len, ys1.Length);
                }

                if (ys2 != null)
                {
                    len = Math.Min(len, ys2.Length);
                }

                if (len > 0)
                {
                    // The largest SymbolSize among the counted series sets the pixel padding added
                    // to the category range below.
                    int size = series.SymbolSize;
                    if (size > m)
                    {
                        m = size;
                    }

                    for (int j = 0; j < len; j++)
                    {
                        List<double> list = new List<double>();
                        if (ys0 != null)
                        {
                            list.Add(ys0[j]);
                        }

                        if (ys1 != null)
                        {
                            list.Add(ys1[j]);
                        }

                        if (ys2 != null)
                        {
                            list.Add(ys2[j]);
                        }

                        foreach (double y in list)
                        {
                            if (DataUtils.IsValid(y))
                            {
                                // The NaN test lets the first valid value replace a limit that
                                // came in as NaN from plotRect.
                                if (double.IsNaN(ymin) || y < ymin)
                                {
                                    ymin = y;
                                }

                                if (double.IsNaN(ymax) || y > ymax)
                                {
                                    ymax = y;
                                }
                            }
                        }
                    }
                }
            }

            #endregion
            double dw = xmax - xmin;
            _Rect plot = this.Chart.GetPlotRect();

            if (plot != _Rect.Empty && plot.Width > 0)
            {
                // Adds m/2 + 1 pixels of room on each side, converted to data units. Example: plot
                // width 400 px, largest symbol 8 gives m = 10, so a range of 39 units becomes 400
                // / 390 * 39 = 40, and xmin moves left by 0.5.
                m += 2;
                double width = plot.Width / (plot.Width - m) * dw;
                xmin -= 0.5 * (width - dw);
                dw = width;
            }

            if (!Chart.IsRotated())
            {
                return (new _Rect(xmin, ymin, dw, ymax - ymin));
            }

            return (new _Rect(ymin, xmin, ymax - ymin, dw));
        }

        public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            // The series' palette index picks default colors and is passed on to DrawSymbol and
            // the hit tester.
            int currentIndex = Chart.Series.IndexOf(series);
            IAxis axisX = GetAxisX(series), axisY = GetAxisY(series);

            _heights = series.GetValues(0);
            double[] xVals = series.GetValues(1);
            _lows = series.GetValues(2);
            _opens = series.GetValues(3);
            _closes = series.GetValues(4);
            double w = 1;
            bool rotated = Chart.IsRotated();
            bool isCandle = (Flags & PlotterFlags.Candle) > 0;

            // Without highs there is nothing to draw. Lows, opens and closes may be null, and
            // GetItem then gives NaN for them.
            if (_heights == null)
                return;

            _heights = TransformValues(_heights, AxisType.Y, series);
            _lows = TransformValues(_lows, AxisType.Y, series);
            _opens = TransformValues(_opens, AxisType.Y, series);
            _closes = TransformValues(_closes, AxisType.Y, series);
            xVals = TransformValues(xVals, AxisType.X, series);

            // When the series has no X values, the chart-wide X values from DataInfo are used. If
            // those are also missing, the point index serves as X.
            if (xVals == null)
            {
                var vals = DataInfo.getXVals();
                if (vals != null)
                {
                    xVals = vals.ToArray();
                }
            }

            if (xVals != null)
            {
                double d = DataInfo.getDeltaX();
                // Only data-unit widths are scaled by the X step. In pixel mode w stays 1 and is
                // not used, because symSize comes from SymbolSize.
                if (d > 0 && !IsPixel)
                {
                    w *= d;
                }
            }

            int len = _heights.Length;

            bool hasX = true;
            if (xVals == null)
            {
                hasX = false;
                // A zero-filled placeholder; with hasX false the loop uses the index i as X and
                // never reads it.
                xVals = new double[len];
            }
            else
            {
                // Only indexes valid in both the highs and the X values are drawn. Lows, opens
                // and closes shorter than that come back as NaN from GetItem.
                len = Math.Min(len, xVals.Length);
            }

            // Runs after the transforms and before any drawing, with the number of items that will
            // be visited, so derived arrays can be set up first.
            Calculate(len);

            double symSize = IsPixel ? series.SymbolSize : w;
            var _symStyle = GetStyle(series);
            var _selSymStyle = GetSelectedSymStyle(series);
            if (_selSymStyle != null)
            {
                // A selected style without its own fill gets the series palette color.
                if (_selSymStyle.Fill == null)
                {
                    _selSymStyle.Fill = Chart.GetColor(currentIndex);
                }
            }

            // AltStyle colors rising items (open below close). Without it, rising items are drawn
            // hollow.
            var _altStyle = ((IStyleProvider)series).GetStyle("AltStyle");

            object _edCol = _symStyle.Stroke != null ? _symStyle.Stroke : Chart.GetColor(currentIndex);
            object _fiCol = _symStyle.Fill != null ? _symStyle.Fill : Chart.GetColor(currentIndex);

            engine.SetStroke(_edCol);
            engine.SetStrokeThickness(_symStyle.StrokeThickness);
            engine.SetStrokePattern(_symStyle.StrokePattern);

            // Despite the names, these are the category axis bounds: axisY when rotated, which
            // matches the axis swap in DrawSymbol.
            double ymin = rotated ? axisY.GetMin() : axisX.GetMin();
            double ymax = rotated ? axisY.GetMax() : axisX.GetMax();

            bool hasCustomSymbol = series.HasCustomSymbol;

            var clipRect = GetClipRect(axisX, axisY);
            // Widens the clip by 10 px left and right, so that symbols at the ends of the range,
            // which reach half their width past their X, are not cut at the plot edge.
            clipRect.Left -= 10;
            clipRect.Width += 20;
            engine.SetClipRect(clipRect);

            for (int i = 0; i < len; i++)
            {
                double x = hasX ? xVals[i] : i;
                // Points with an invalid X, or an X outside the visible category range, are
                // skipped but keep their index i.
                if (!DataUtils.IsValid(x) || (x < ymin || ymax < x))
                {
                    continue;
                }

                FinItem item = GetItem(i, x);

                if (_altStyle != null)
                {
                    // Falling or flat items (open >= close) use the main colors. A comparison with
                    // NaN is false, so an item missing open or close takes the rising branch.
                    engine.SetFill(item.Open >= item.Close ? _fiCol : _altStyle.Fill);
                    engine.SetStroke(item.Open >= item.Close ? _edCol : _altStyle.Stroke);
                }
                else
                {
                    engine.SetFill(item.Open >= item.Close ? _fiCol : null);
                    engine.SetStroke(_edCol);
                }

                // A series with a custom symbol goes through the event overload, which may draw
                // the default symbol or replace it.
                if (hasCustomSymbol)
                {
                    DrawSymbol(engine, series, axisX, axisY, currentIndex, i, symSize, item, isCandle);
                }
                else
                {
                    DrawSymbol(engine, axisX, axisY, currentIndex, i, symSize, item, isCandle);
                }
            }
            // Clears the widened clip so later drawing is not limited by it.
            engine.SetClipRect(null);
        }

        /// <summary>
        /// Draws one item and registers its hit area. ax is the category axis and ay the value axis
        /// after the swap for rotated charts, and w is a pixel width in pixel mode or a data width
        /// otherwise.
        /// </summary>
        protected virtual void DrawSymbol(IRenderEngine engine, IAxis ax, IAxis ay, int si, int pi, double w, FinItem item, bool isCandle)
        {
            double x = item.X, high = item.High, low = item.Low, open = item.Open, close = item.Close;
            RectArea rect;
            double pxTop = double.NaN, pxBottom = double.NaN;
            double symLeft = double.NaN, symRight = double.NaN;
            bool rotated = Chart.IsRotated();
            // The data point is tagged in the chart's axis order: (high, x) when rotated, (x,
            // high) otherwise.
            DataPoint dp = rotated ? new DataPoint(si, pi, high, x) : new DataPoint(si, pi, x, high);

            if (rotated)
            {
                IAxis tmpAx = ay;
                ay = ax;
                ax = tmpAx;
            }

            // A data-unit width is converted edge by edge. The edges are swapped when the axis is
            // reversed, so that symLeft <= symRight.
            if (!IsPixel)
            {
                symLeft = ax.Convert(x - w * 0.5);
                symRight = ax.Convert(x + w * 0.5);

                if (symLeft > symRight)
                {
                    double tmp = symLeft;
                    symLeft = symRight;
                    symRight = tmp;
                }
            }

            x = ax.Convert(x);

            // In pixel mode the edges are simply half the width either side of the converted
            // center.
            if (IsPixel)
            {
                symLeft = x - w * 0.5;
                symRight = x + w * 0.5;
            }

            if (isCandle)
            {
                // The body spans open to close. Without both values there is no body, no hit area
                // and, because pxTop stays NaN, no wicks.
                if (DataUtils.IsValid(open, close))
                {
                    open = ay.Convert(open);
                    close = ay.Convert(close);
                    pxTop = Math.Min(open, close);

                    // At least 1 px high, so an item with open equal to close still shows as a
                    // line.
                    double height = Math.Max(1, Math.Abs(open - close));
                    pxBottom = pxTop + height;

                    if (rotated)
                    {
                        engine.DrawRect(pxTop, symLeft, pxBottom - pxTop, symRight - symLeft);
                        rect = new RectArea(new _Rect(pxTop, symLeft, pxBottom - pxTop, symRight - symLeft));
                    }
                    else
                    {
                        engine.DrawRect(symLeft, pxTop, symRight - symLeft, pxBottom - pxTop);
                        rect = new RectArea(new _Rect(symLeft, pxTop, symRight - symLeft, pxBottom - pxTop));
                    }

                    rect.Tag = dp;
                    HitTester.Add(rect, si);
                }

                if (DataUtils.IsValid(high))
                {
                    high = ay.Convert(high);
                    if (!double.IsNaN(pxTop))
                    {
                        if (rotated)
                        {
                            // When rotated the value axis is horizontal, so the high wick leaves
                            // the body's far edge (pxBottom) and the low wick leaves its near edge
                            // (pxTop).
                            engine.DrawLine(pxBottom, x, high, x);
                        }
                        else
                        {
                            engine.DrawLine(x, pxTop, x, high);
                        }
                    }
                }

                if (DataUtils.IsValid(low))
                {
                    low = ay.Convert(low);
                    if (!double.IsNaN(pxBottom))
                    {
                        if (rotated)
                        {
                            engine.DrawLine(pxTop, x, low, x);
                        }
                        else
                        {
                            engine.DrawLine(x, pxBottom, x, low);
                        }
                    }
                }
            }
            else
            {
                // Bar mode: a line from low to high, with a hit rect as wide as the symbol and as
                // tall as the high-low span.
                if (DataUtils.IsValid(high, low))
                {
                    high = ay.Convert(high);
                    low = ay.Convert(low);
                    pxTop = Math.Min(high, low);

                    double height = Math.Abs(high - low);
                    pxBottom = pxTop + height;

                    if (rotated)
                    {
                        engine.DrawLine(low, x, high, x);
                        rect = new RectArea(new _Rect(pxTop, symLeft, pxBottom - pxTop, symRight - symLeft));
                    }
                    else
                    {
                        engine.DrawLine(x, low, x, high);
                        rect = new RectArea(new _Rect(symLeft, pxTop, symRight - symLeft, pxBottom - pxTop));
                    }

                    rect.Tag = dp;
                    HitTester.Add(rect, si);
                }


                // The open tick points left to symLeft and the close tick right to symRight. Each
                // is drawn whenever its own value is valid, even without high and low.
                if (DataUtils.IsValid(open))
                {
                    open = ay.Convert(open);
                    if (rotated)
                    {
                        engine.DrawLine(open, symLeft, open, x);
                    }
                    else
                    {
                        engine.DrawLine(symLeft, open, x, open);
                    }
                }

                if (DataUtils.IsValid(close))
                {
                    close = ay.Convert(close);
                    if (rotated)
                    {
                        engine.DrawLine(close, x, close, symRight);
                    }
                    else
                    {
                        engine.DrawLine(x, close, symRight, close);
                    }
                }
            }
        }

        /// <summary>
        /// Runs the series' symbol events around the default drawing. The center passed to them is
        /// the converted X and the pixel midpoint of high and low, swapped into screen order when
        /// the chart is rotated.
        /// </summary>
        private void DrawSymbol(IRenderEngine engine, ISeries series, IAxis axisX, IAxis axisY, int currentIndex, int i, double symSize, FinItem item, bool isCandle)
        {
            bool rotated = Chart.IsRotated();
            IAxis ax = rotated ? axisY : axisX, ay = rotated ? axisX : axisY;
            double px = ax.Convert(item.X);
            double py = (ay.Convert(item.High) + ay.Convert(item.Low)) * 0.5;
            double cx = rotated ? py : px;
            double cy = rotated ? px : py;
            // The default symbol is drawn only when OnSymbolRendering returns true, while
            // OnSymbolRendered is called in every case.
            if (series.OnSymbolRendering(engine, i, cx, cy))
            {
                DrawSymbol(engine, axisX, axisY, currentIndex, i, symSize, item, isCandle);
            }
            series.OnSymbolRendered(engine, i, cx, cy);
        }

        /// <summary>
        /// These four properties let subclasses read or replace the working arrays, typically in
        /// Calculate, before GetItem reads them.
        /// </summary>
        protected double[] Highs
        {
            get
            {
                return _heights;
            }
            set
            {
                _heights = value;
            }
        }

        protected double[] Lows
        {
            get
            {
                return _lows;
            }
            set
            {
                _lows = value;
            }
        }

        protected double[] Opens
        {
            get
            {
                return _opens;
            }
            set
            {
                _opens = value;
            }
        }

        protected double[] Closes
        {
            get
            {
                return _closes;
            }
            set
            {
                _closes = value;
            }
        }

        /// <summary>
        /// High is indexed directly, since PlotSeries caps len by the highs' length. Low, open and
        /// close become NaN when their array is null or too short.
        /// </summary>
        protected virtual FinItem GetItem(int i, double x)
        {
            return new FinItem()
            {
                X = x,
                High = _heights[i],
                Low = _lows != null && i < _lows.Length ? _lows[i] : double.NaN,
                Open = _opens != null && i < _opens.Length ? _opens[i] : double.NaN,
                Close = _closes != null && i < _closes.Length ? _closes[i] : double.NaN
            };
        }

        /// <summary>
        /// Called once per PlotSeries with the count of items to visit; empty here.
        /// </summary>
        protected virtual void Calculate(int len)
        {
        }
    }
}
