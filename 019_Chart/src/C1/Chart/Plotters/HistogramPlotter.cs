/*
 * Draws histogram and ranged-histogram series as bars. It can also draw a frequency polygon
 * through the bin centers and a bell-shaped normal curve sized to the drawn bars. AdjustLimits
 * must run before PlotSeries, because it computes the axis range from DataInfo and stores the bar
 * baseline in _origin, which PlotSeries then clamps into the axis range. Some series are not
 * histogram series and have no chart type of their own; for these, GetValues bins the raw values
 * with HistogramCalculator using chart options and records the bin width in _calculatedBinWidth,
 * while HistogramSeriesAdapter supplies their appearance settings from the same options. Each
 * drawn bar registers a RectArea with HitTester, tagged with a DataPoint.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart.Plotters
{
  /// <summary>
  /// Implements a Histogram plot.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class HistogramPlotter : BasePlotter
  {
    /// <summary>
    /// Default bin width.
    /// </summary>
    const double DefaultBinWidth = 1.0;

    /// <summary>
    /// Bar baseline in data units, taken from the value axis Origin (0 when NaN) in AdjustLimits
    /// and read by PlotSeries; it stays 0 until AdjustLimits has run.
    /// </summary>
    double _origin;

    /// <summary>
    /// Bin width computed by GetValues for series binned here, keyed by series; PlotSeries falls
    /// back to it when the series' own BinWidth is NaN.
    /// </summary>
    Dictionary<ISeries, double> _calculatedBinWidth = new Dictionary<ISeries, double>();

    #region object model

    /// <summary>
    /// Initializes a new instance of the <see cref="HistogramPlotter"/> class.
    /// </summary>
    /// <param name="chart">Parent <see cref="IChart"/> control.</param>
    /// <param name="info">Data info.</param>
    public HistogramPlotter(IChart chart, DataInfo info) : base(chart, info)
    {
    }

    /// <summary>
    /// Clears cached data.
    /// </summary>
    public override void Clear()
    {
      base.Clear();
    }

    #endregion

    #region overrides

    /// <summary>
    /// Calculates ranges for all axes.
    /// </summary>
    /// <param name="plotRect">Available plot rectangle.</param>
    /// <returns>Adjusted plot rectangle.</returns>
    public override _Rect AdjustLimits(_Rect plotRect)
    {
      // Returns the data rectangle as (left, top, width, height) in data units, with the axes
      // swapped for rotated charts. The category extent is widened by one bin dx so the last bar,
      // which starts at maxX, fits: minX 0, maxX 9 and dx 1 give width 10. When the LogBase
      // checked is NaN, the value range is stretched to include the origin so bars reach their
      // baseline: minY 5, maxY 20 and origin 0 become minY 0.
      var chart = Chart;
      var minX = DataInfo.getMinX();
      var minY = DataInfo.getMinY();
      var maxX = DataInfo.getMaxX();
      var maxY = DataInfo.getMaxY();
      // A zero or negative delta falls back to DefaultBinWidth.
      var dx = DataInfo.getDeltaX();
      if (dx <= 0.0)
      {
        dx = DefaultBinWidth;
      }

      // normally I add a margin, but for histograms should not,
      // because if I add one I lose the natural interval lines 
      // for the bars
      var marg = chart.ChartType == ChartType.Histogram ? 0.0 : DefaultBinWidth / 2;

      // origin
      if (chart.IsRotated())
      {
        _origin = double.IsNaN(chart.AxisY.Origin) ? 0 : chart.AxisY.Origin;
        if (double.IsNaN(chart.AxisX.LogBase))
        {
          if (_origin > maxY)
          {
            maxY = _origin;
          }
          else if (_origin < minY)
          {
            minY = _origin;
          }
        }
        return new _Rect(minY, minX - marg * dx, maxY - minY, maxX - minX + dx);
      }
      else
      {
        _origin = double.IsNaN(chart.AxisX.Origin) ? 0 : chart.AxisX.Origin;
        if (double.IsNaN(Chart.AxisY.LogBase))
        {
          if (_origin > maxY)
          {
            maxY = _origin;
          }
          else if (_origin < minY)
          {
            minY = _origin;
          }
        }
        return new _Rect(minX - marg * dx, minY, maxX - minX + dx, maxY - minY);
      }
    }

    /// <summary>
    /// Determine symbol origin. 
    /// By default, the symbol origin is the same for all columns/bars.
    /// </summary>
    /// <param name="ser">Series object.</param>
    /// <param name="origin">Symbol origin specified.</param>
    /// <param name="i">Index of column.</param>
    /// <param name="len">Length of data.</param>
    /// <returns>Symbol origin for index i.</returns>
    public virtual double GetSymbolOrigin(ISeries ser, double origin, int i, int len)
    {
      // The base behavior keeps one shared baseline; overrides can return a per-bar origin, which
      // PlotSeries converts separately for each bar.
      return origin;
    }

    /// <summary>
    /// Determine symbol style. 
    /// </summary>
    /// <param name="ser">Series object.</param>
    /// <param name="i">Index of column.</param>
    /// <param name="len">Length of data.</param>
    /// <returns>Symbol style for index i.</returns>
    public virtual _Style GetSymbolStyle(ISeries ser, int i, int len)
    {
      // Histogram series get no per-bar symbol style, so their bars keep the series style; other
      // series use their "Symbol" style.
      if (ser is IHistogramSeries || ser is IRangedHistogramSeries)
      {
        return null;
      }
      return ((IStyleProvider)ser).GetStyle("Symbol");
    }

    /// <summary>
    /// Plots the histogram series.
    /// </summary>
    /// <param name="engine">The rendering engine.</param>
    /// <param name="series">The series to plot.</param>
    public override void PlotSeries(IRenderEngine engine, ISeries series)
    {
      // The series' own chart type wins over the chart's. Any type other than the two histogram
      // kinds draws nothing, and a ranged histogram also needs an IRangedHistogramSeries.
      var type = series.ChartType != null ? series.ChartType : Chart?.ChartType;
      if (type != ChartType.Histogram && type != ChartType.RangedHistogram)
      {
        return;
      }
      if (type == ChartType.RangedHistogram && (series as IRangedHistogramSeries) == null)
      {
        return;
      }
      // Generic series are wrapped so that HistogramAppearance and the normal-curve option come
      // from chart options.
      var histSer = wrapGenericHistogramSeries(series);
      bool histAppearance = false, freqPolygon = false;
      // Ranged histograms leave both flags false, so they get bars but no frequency polygon or
      // normal curve.
      if (type != ChartType.RangedHistogram)
      {
        var happ = histSer.HistogramAppearance;
        // Masking with each flag enables every part that happ contains, so a combined value
        // enables both parts.
        histAppearance = (happ & HistogramAppearance.Histogram) == HistogramAppearance.Histogram;
        freqPolygon = (happ & HistogramAppearance.FrequencyPolygon) == HistogramAppearance.FrequencyPolygon;
      }
      var distrSer = type == ChartType.RangedHistogram ? (IDistributionSeries)series : (IDistributionSeries)histSer;
      var vals = GetValues(series, 1, _calculatedBinWidth);
      var cats = type == ChartType.RangedHistogram ? ((IRangedHistogramSeries)distrSer).GetXLabels() : null;
      // For ranged histograms each X value gets its text from GetXLabels, placed on the category
      // axis (the Y axis when rotated). cats needs an entry for every value, and Dictionary.Add
      // throws on a repeated X value, so X values must be distinct.
      if (vals != null && vals.Length > 0 && cats != null && cats.Length > 0)
      {
        var labels = new Dictionary<double, string>();
        for (var i = 0; i < vals.Length; ++i)
        {
          labels.Add(vals[i], cats[i]);
        }
        var axisx = series.AxisX == null ? series.Chart.AxisX : series.AxisX;
        var axisy = series.AxisY == null ? series.Chart.AxisY : series.AxisY;
        if (series.Chart.IsRotated())
        {
          axisy.CustomLabels = labels;
        }
        else
        {
          axisx.CustomLabels = labels;
        }
      }
      int index = Chart.Series.IndexOf(series);
      // Both bin widths start at 1. A Histogram scales them by the bar width, while a ranged
      // histogram keeps 1 and centers each bar on its X.
      double binWidthX = DefaultBinWidth;
      double startXOffset = 0;
      var axisX = GetAxisX(series);
      var axisY = GetAxisY(series);
      double binWidthY = binWidthX;
      double[] yvals = GetValues(series, 0, _calculatedBinWidth);//  0 for YValue
      double[] xvals = GetValues(series, 1, _calculatedBinWidth);// 1 for XValue
      // Without Y values nothing is drawn. X values may be null, in which case the bin index
      // serves as X.
      if (yvals == null) // no data
      {
        return;
      }

      // transform Y, then X to preserve YXYXYX order for logs
      yvals = TransformValues(yvals, AxisType.Y, series);
      xvals = TransformValues(xvals, AxisType.X, series);

      // styles, colors
      int istyle = Chart.Series.IndexOf(series);
      _Style style = GetStyle(series);
      _Style selSymStyle = GetSelectedSymStyle(series);
      if (selSymStyle != null && selSymStyle.Fill == null)
      {
        selSymStyle.Fill = Chart.GetColor(istyle);
      }
      // AltStyle is applied to bars with a negative value unless the selection style already
      // applies.
      _Style alSymStyle = ((IStyleProvider)series).GetStyle("AltStyle");

      // The value -1 never matches a bar index, so no bar is styled as selected unless this series
      // is the selected one.
      int selIndex = Chart.SelectedSeries == series ? Chart.SelectedIndex : -1;

      object stroke = style.Stroke;
      object fill = style.Fill;
      // With no explicit stroke or fill, the palette color for the series index becomes the stroke
      // and a translucent copy of it the fill. A selected series without a fill also gets that
      // translucent fill.
      if (stroke == null && fill == null)
      {
        stroke = fill = Chart.GetColor(istyle);
        fill = AddTransparency(fill);
      }
      else if (fill == null && IsSelected(series))
      {
        fill = Chart.GetColor(istyle);
        fill = AddTransparency(fill);
      }

      double cs = style.StrokeThickness;
      int len = yvals.Length;

      if (xvals != null)
      {
        // Only points present in both arrays are drawn.
        len = Math.Min(len, xvals.Length);
      }

      // report origin
      var origin = _origin;

      List<double> X = new List<double>();
      List<double> Y = new List<double>();
      double barWidth;
      // check custom BinWidth, if not use the one calculated
      barWidth = distrSer.BinWidth;
      // TryGetValue yields 0 when no width was recorded for this series.
      if (double.IsNaN(barWidth))
      {
        _calculatedBinWidth.TryGetValue(series, out barWidth);
      }
      if (type == ChartType.Histogram)
      {
        binWidthX *= barWidth;
        binWidthY *= barWidth;
      }

      // check symbol style
      var hasCustomStyle = series.HasCustomSymbol;

      var rotated = Chart.IsRotated();

      // setup clipping
      var rect = GetClipRect(axisX, axisY);
      engine.SetClipRect(rect);

      // normal curve
      double maxX = double.MinValue, maxY = double.MinValue, minX = double.MaxValue, minY = double.MaxValue;// for normal curve

      // Vertical bars: X runs along the category axis and bar heights run along Y, starting from
      // the clamped origin y0.
      if (!rotated) // plot vertical bars
      {
        // check origin is in range
        if (origin < axisY.GetMin()) { origin = axisY.GetMin(); }
        else if (origin > axisY.GetMax()) { origin = axisY.GetMax(); }
        double y0 = axisY.Convert(origin);
        double xmin = axisX.GetMin();
        double xmax = axisX.GetMax();
        for (int i = 0; i < len; i++)
        {
          double xx = xvals == null ? i : xvals[i];
          double yy = yvals[i];

          // Polygon vertices are collected before any skip, one per bin at the bin center, so the
          // frequency polygon has a vertex even for bins whose bar is not drawn. For xx 10 and
          // barWidth 2 the vertex sits at 11.
          X.Add(axisX.Convert(xx + barWidth / 2));
          Y.Add(axisY.Convert(yy));

          // symbol style
          var symStyle = GetSymbolStyle(series, i, len);
          // A symbol style replaces fill, stroke and thickness only if it sets a fill or stroke,
          // and the replacement carries over to later bars.
          if (symStyle != null)
          {
            if (symStyle.Fill != null || symStyle.Stroke != null)
            {
              fill = symStyle.Fill;
              stroke = symStyle.Stroke;
              cs = symStyle.StrokeThickness;
            }
          }
          // get individual bar origin, used for stacked
          y0 = axisY.Convert(GetSymbolOrigin(series, origin, i, len));

          // get individual bar fill and stroke
          engine.SetFill(fill);
          engine.SetStroke(stroke);
          engine.SetStrokeThickness(cs);
          // Bars are skipped when the appearance omits Histogram (ranged histograms excepted) or
          // when the point is not valid.
          if (!(histAppearance || type == ChartType.RangedHistogram) || !DataUtils.IsValid(xx, yy))
          {
            continue;
          }
          // bar bounds in real coordinates
          double start = type == ChartType.Histogram ? 0.0 : -0.5 * binWidthX;
          // A Histogram bar spans xx to xx plus the width, so xx 10 with width 2 gives 10 to 12. A
          // ranged bar is centered on its X, so xx 3 gives 2.5 to 3.5.
          double left = xx + start;
          double right = xx + start + binWidthY;
          // Bars lying wholly left or right of the visible X range are culled before conversion.
          if ((left < xmin && right < xmin) || (left > xmax && right > xmax))
          {
            continue;
          }
          left = axisX.Convert(left);
          right = axisX.Convert(right);
          if (!DataUtils.IsValid(left) || !DataUtils.IsValid(right))
          {
            continue;
          }

          // center of bar
          var cx = axisY.Convert(yy);
          // bar bounds in chart coordinates
          var r = new _Rect(Math.Min(left, right), Math.Min(cx, y0), Math.Abs(right - left), Math.Abs(y0 - cx));

          // trim bounds if they're wider than bars:
          if (startXOffset > 0)
          {
            var maxBarWidth = startXOffset;
            var factor = 1 - maxBarWidth / r.Width;
            if (factor < 0) factor = 0;
            var cat = axisX.Convert(xx);
            r.Left += ((cat - r.Left) * factor);
            r.Width = Math.Min(maxBarWidth, r.Width);
          }


          // hit test
          RectArea ha = new RectArea(r);
          _Style stl = null;
          // The selection style takes precedence over AltStyle; stl stays null for ordinary bars,
          // so they use the fill and stroke set above.
          if (selSymStyle != null && i == selIndex)
          {
            stl = selSymStyle;
          }
          if (alSymStyle != null && stl == null && yy < 0)
          {
            stl = alSymStyle;
          }

          // With a custom symbol, the rendering hooks receive the bar center and can suppress the
          // bar.
          if (hasCustomStyle)
          {
            PlotBarWithSymbol(engine, series, i, 0.5 * (left + right), cx, r, stl);
          }
          else
          {
            PlotBar(engine, r, stl);
          }

          // The pixel bounds of all drawn bars are accumulated to size the normal curve.
          if (maxY < r.Bottom)
          {
            maxY = r.Bottom;
          }
          if (minX > r.Left)
          {
            minX = r.Left;
          }
          if (maxX < r.Right)
          {
            maxX = r.Right;
          }
          if (minY > r.Top)
          {
            minY = r.Top;
          }

          // The hit area is tagged in data units with the bin X and its value.
          ha.Tag = new DataPoint(index, i, xx, yy);
          HitTester.Add(ha, index);
        }
      }
      else // plot horizontal bars
      {
        // check origin is in range
        if (origin < axisX.GetMin()) { origin = axisX.GetMin(); }
        else if (origin > axisX.GetMax()) { origin = axisX.GetMax(); }
        // Horizontal bars: the roles swap, so the bin value runs along Y and the bar length runs
        // along X from x0.
        double x0 = axisX.Convert(origin);

        double ymin = axisY.GetMin();
        double ymax = axisY.GetMax();
        for (int i = 0; i < len; i++)
        {
          // get value
          double xx = xvals == null ? i : xvals[i];
          double yy = yvals[i];

          // Same bin-center polygon vertices as in the vertical case, with X and Y swapped.
          X.Add(axisX.Convert(yy));
          Y.Add(axisY.Convert(xx + barWidth / 2));

          // get individual bar origin, used for stacked
          x0 = axisX.Convert(GetSymbolOrigin(series, origin, i, len));

          // symbol style
          _Style symStyle = GetSymbolStyle(series, i, len);
          // Here any non-null symbol style replaces fill and stroke, while the thickness always
          // comes from the series style.
          if (symStyle != null)
          {
            fill = symStyle.Fill;
            stroke = symStyle.Stroke;
          }

          // get individual bar fill and stroke
          engine.SetFill(fill);
          engine.SetStroke(stroke);
          engine.SetStrokeThickness(style.StrokeThickness);
          if (!(histAppearance || type == ChartType.RangedHistogram) || !DataUtils.IsValid(xx) || !DataUtils.IsValid(yy))
          {
            continue;
          }

          // bar bounds in real coordinates:
          double start = type == ChartType.Histogram ? 0.0 : -0.5 * binWidthX;
          // top and bot follow the same rule as left and right in the vertical case.
          double top = xx + start;
          double bot = xx + start + binWidthY;
          if ((top < ymin && bot < ymin) || (top > ymax && bot > ymax))
          {
            continue;
          }
          top = axisY.Convert(top);
          bot = axisY.Convert(bot);


          // center of bar
          var cy = axisX.Convert(yy);

          // bar bounds in chart coordinates
          var r = new _Rect(Math.Min(cy, x0), Math.Min(top, bot), Math.Abs(x0 - cy), Math.Abs(bot - top));

          // trim bounds if they're wider than bars:
          if (startXOffset > 0)
          {
            var maxBarWidth = startXOffset;
            var factor = 1 - maxBarWidth / r.Height;
            if (factor < 0) factor = 0;
            var cat = axisY.Convert(xx);
            r.Top += ((cat - r.Top) * factor);
            r.Height = Math.Min(maxBarWidth, r.Height);
          }


          // hit test
          RectArea ha = new RectArea(r);
          _Style stl = null;
          if (selSymStyle != null && i == selIndex)
          {
            stl = selSymStyle;
          }
          if (alSymStyle != null && stl == null && yy < 0)
          {
            stl = alSymStyle;
          }

          if (hasCustomStyle)
          {
            PlotBarWithSymbol(engine, series, i, cy, 0.5 * (top + bot), r, stl);
          }
          else
          {
            PlotBar(engine, r, stl);
          }

          if (maxY < r.Bottom)
          {
            maxY = r.Bottom;
          }
          if (minX > r.Left)
          {
            minX = r.Left;
          }
          if (maxX < r.Right)
          {
            maxX = r.Right;
          }
          if (minY > r.Top)
          {
            minY = r.Top;
          }
          // The tag stores the bar length as X and the bin value as Y, matching the rotated
          // layout.
          ha.Tag = new DataPoint(index, i, yy, xx);
          HitTester.Add(ha, index);
        }
      }

      if (freqPolygon)
      {
        // draw frequency polygon
        var style2 = GetStyle(series, histSer, "FrequencyPolygon");
        // Without its own stroke, the polygon uses the palette color at Series.Count, one past the
        // last series index.
        var stroke2 = style2.Stroke == null ? Chart.GetColor(Chart.Series.Count) : style2.Stroke;
        engine.SetStroke(stroke2);
        engine.SetStrokeThickness(style2.StrokeThickness);
        for (int i = 0; i < len; i++)
        {
          // When a series has no X values, the bin index is used as X.
          var point = new DataPoint(index, i, xvals == null ? i : xvals[i], yvals[i]);
          // Each vertex gets a circular hit area with a radius of half the bar stroke thickness,
          // and the whole polyline then gets one LinesArea.
          var ha = new CircleArea(new _Point(X[i], Y[i]), 0.5 * style.StrokeThickness);
          ha.Tag = point;
          HitTester.Add(ha, index);
        }
        engine.DrawLines(X.ToArray(), Y.ToArray());
        HitTester.Add(new LinesArea(X, Y), index);
      }
      // The curve needs the Histogram appearance and at least one drawn bar with non-zero extent.
      // If no bar was drawn, the min and max keep their sentinel values and this check fails.
      if (histAppearance && type != ChartType.RangedHistogram && maxX > minX && maxY > minY)
      {
        // draw normal curve
        var style2 = GetStyle(series, histSer, "NormalCurve");
        // A null style, which GetStyle returns when the normal-curve option is off, skips the
        // curve.
        if (style2 != null)
        {
          engine.SetStroke(style2.Stroke == null ? Chart.GetColor(index) : style2.Stroke);
          engine.SetStrokeThickness(style2.StrokeThickness);
          DrawDensity(engine, new _Rect(minX, minY, maxX - minX, maxY - minY), rotated);
        }
      }
      // Clears the clip so that later drawing is not clipped.
      engine.SetClipRect(null);
    }
    /// <summary>
    /// Draws one bar. A non-null style overrides the fill, stroke and thickness already set on the
    /// engine, and these stay set on the engine afterwards.
    /// </summary>
    private void PlotBar(IRenderEngine engine, _Rect r, _Style style)
    {
      if (style != null)
      {
        engine.SetStroke(style.Stroke);
        engine.SetFill(style.Fill);
        engine.SetStrokeThickness(style.StrokeThickness);
      }
      engine.DrawRect(r.Left, r.Top, r.Width, r.Height);
    }
    /// <summary>
    /// Same as PlotBar but wrapped in the series hooks: a false return from OnSymbolRendering skips
    /// the rectangle, and OnSymbolRendered runs either way.
    /// </summary>
    private void PlotBarWithSymbol(IRenderEngine engine, ISeries series, int i, double pointX, double pointY, _Rect r, _Style style)
    {
      if (style != null)
      {
        engine.SetStroke(style.Stroke);
        engine.SetFill(style.Fill);
        engine.SetStrokeThickness(style.StrokeThickness);
      }
      if (series.OnSymbolRendering(engine, i, pointX, pointY))
      {
        engine.DrawRect(r.Left, r.Top, r.Width, r.Height);
      }
      series.OnSymbolRendered(engine, i, pointX, pointY);
    }

    /// <summary>
    /// Draws a bell curve across rect, the union of the drawn bars in pixels. The peak height is
    /// the rect's value extent times 2.5/sqrt(2π), close to the full extent, measured from the
    /// baseline: the bottom edge, or the left edge when rotated, where t is negated so the curve
    /// grows rightwards. The loop fills both ends toward the middle with the same value, so the
    /// curve is symmetric.
    /// </summary>
    private void DrawDensity(IRenderEngine engine, _Rect rect, bool rotated = false)
    {
      double width = 0, baseline = 0, height = 0, start = 0;
      var scale = 2.5 / (Math.Sqrt(2 * Math.PI));
      if (rotated)
      {
        height = rect.Width * scale;
        width = rect.Height;
        baseline = rect.Left;
        start = rect.Top;
      }
      else
      {
        height = rect.Height * scale;
        width = rect.Width;
        baseline = rect.Bottom;
        start = rect.Left;
      }
      var end = start + width;
      // One point is placed per whole pixel of width, so widths under 2 draw nothing.
      var pointCount = (int)Math.Floor(width);
      if (pointCount > 1)
      {
        var lines = new double[pointCount];
        var values = new double[pointCount];
        lines[0] = start;
        values[0] = baseline;

        // end is stepped back so the last point lies one pixel inside the far edge, at start + 9
        // for an integer width of 10.
        lines[pointCount - 1] = --end;
        values[pointCount - 1] = baseline;

        // For width 10, bell steps by 0.8 from -4 and reaches 0 at the middle pair (indices 4 and
        // 5), where the exponential gives the peak.
        double delta = 8 / width;
        double bell = -4;
        double fit = 0;
        var k = 1;
        var p = pointCount - 2;
        while (end > start)
        {
          bell += delta;
          var t = height * Math.Exp(-0.5 * bell * bell);
          if (rotated)
          {
            t = -t;
          }
          fit = baseline - t;
          lines[k] = ++start;
          values[k] = fit;
          lines[p] = --end;
          values[p] = fit;
          ++k;
          --p;
        }
        if (rotated)
        {
          engine.DrawLines(values, lines);
        }
        else
        {
          engine.DrawLines(lines, values);
        }
      }
    }

    #endregion

    #region static values helper
    /// <summary>
    /// This method is useful if you need to match the output of a histogram to distribution range display.
    /// </summary>
    /// <param name="series">Series.</param>
    /// <param name="dim">Array dimension - 0 for YValues, 1 for XValues.</param>
    /// <param name="dict">Optional Dictionary to retrieve calculated binwidth value.</param>
    /// <returns>Calculated Array.</returns>
    public static double[] GetValues(ISeries series, int dim, Dictionary<ISeries, double> dict = null)
    {
      // Histogram series and series with their own chart type return their stored dimension
      // unchanged. Other series are binned here: their dimension-1 values are counted by
      // HistogramCalculator, using the bin width and cumulative mode read from chart options (a
      // NaN width lets the calculator choose). The width it settles on is stored in dict.
      if (series is IHistogramSeries || series.ChartType != null)
      {
        return series.GetValues(dim);
      }
      double[] yvals = series.GetValues(1);
      var hist = new HistogramCalculator();
      hist.CumulativeMode = ChartOptionReader.GetOption<bool>(series.Chart, "HistogramCumulativeMode", false);
      hist.BinWidth = ChartOptionReader.GetOption<double>(series.Chart, "HistogramBinWidth", double.NaN);
      hist.Calculate(yvals, yvals, ChartType.Histogram, null);
      if (dict != null)
      {
        dict[series] = hist.BinWidth;
      }
      // dim 0 gives counts (cumulative when that mode is on), dim 1 gives the bin X positions, and
      // any other dim gives null.
      if (dim == 0)
      {
        return hist.CumulativeMode ? hist.CumulativeValues : hist.YVals;
      }
      if (dim == 1)
      {
        return hist.XVals;
      }
      return null;
    }


    // wrap generic series to access HistogramAppearance and NormalCurve setting
    private IHistogramSeries wrapGenericHistogramSeries(ISeries generic)
    {
      // Series already implementing IHistogramSeries are used directly; others get an adapter that
      // reads chart options.
      var histSer = generic as IHistogramSeries;
      if (histSer == null)
      {
        histSer = new HistogramSeriesAdapter(generic);
      }
      return histSer;
    }

    /// <summary>
    /// Only adapter-wrapped series get special handling. NormalCurve yields AltStyle, or else the
    /// default style, when the HistogramNormalCurve option is on, and null otherwise.
    /// FrequencyPolygon yields the default style with a palette stroke filled in. All other cases
    /// return the named style from the series.
    /// </summary>
    private _Style GetStyle(ISeries srs, IHistogramSeries histSer, string s)
    {
      var hseries = histSer as HistogramSeriesAdapter;
      if (hseries != null)
      {
        if (s == "NormalCurve")
        {
          return hseries.ShowNormalCurve ? ((IStyleProvider)srs).GetStyle("AltStyle") ?? ((IStyleProvider)srs).GetStyle(null) : null;
        }
        if (s == "FrequencyPolygon")
        {
          var st = ((IStyleProvider)srs).GetStyle(null);
          if (st.Stroke == null)
          {
            st.Stroke = Chart.GetColor(Chart.Series.IndexOf(srs));
          }
          return st;
        }
      }
      return ((IStyleProvider)srs).GetStyle(s);
    }

    #endregion
  }
}

/// <summary>
/// Exposes a generic series as a histogram series whose settings are read from chart options on
/// every access. BinWidth is NaN so PlotSeries uses the calculated width, and NormalCurve is null.
/// </summary>
internal class HistogramSeriesAdapter : C1.Chart.IHistogramSeries, C1.Chart.IDistributionSeries
{
  private C1.Chart.ISeries _series;
  public HistogramSeriesAdapter(C1.Chart.ISeries series)
  {
    _series = series;
  }
  public C1.Chart.INormalCurve NormalCurve
  {
    get
    {
      return null;
    }
  }

  public bool ShowNormalCurve
  {
    get
    {
      return ChartOptionReader.GetOption<bool>(_series.Chart, "HistogramNormalCurve", false);
    }
  }
  #region members

  public C1.Chart.HistogramAppearance HistogramAppearance
  {
    get
    {
      return ChartOptionReader.GetOption<C1.Chart.HistogramAppearance>(_series.Chart, "HistogramAppearance", C1.Chart.HistogramAppearance.Histogram);
    }

  }

  public bool CumulativeMode
  {
    get
    {
      return ChartOptionReader.GetOption<bool>(_series.Chart, "HistogramCumulativeMode", false);
    }
  }

  public double BinWidth
  {
    get
    {
      return Double.NaN;
    }
  }

  #endregion
}
