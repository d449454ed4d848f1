/*
 * Draws line, spline, step and symbol series. PlotSeries converts each valid point, after optional
 * stacking, to pixel coordinates and collects them in xpts and ypts. Gaps either become NaN
 * separators that split the line or, with InterpolateNulls, are dropped and recorded so that
 * symbol positions map back to data indexes. Lines go through DrawLines, which applies the spline
 * or step flag, and symbols are drawn afterwards with selection and negative-value styles. Which
 * parts appear depends on Flags; with the spline flag, AdjustLimits first pads the value range.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart.Plotters
{
  /// <summary>
  /// Implements a Line plot.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class LinePlotter : BasePlotter
  {
    #region object model

    /// <summary>
    /// Initializes a new instance of the <see cref="LinePlotter"/> class.
    /// </summary>
    /// <param name="chart">Parent <see cref="IChart"/> control.</param>
    /// <param name="info">Data info.</param>
    public LinePlotter(IChart chart, DataInfo info) : base(chart, info)
    {
    }

    /// <summary>
    /// Adjust plot rectangle for splines configuration with additional space for spline curve along axes.
    /// </summary>
    /// <param name="plotRect">Existing plot rectangle.</param>
    public _Rect AdjustSplineLimits(_Rect plotRect)
    {
      // Pads the value range by 10% of its extent on each side so spline overshoot stays visible:
      // Top 0 and Bottom 100 become Top -10 and Height 120. Log axes (LogBase not NaN) are left
      // alone, and rotated charts pad Left and Width instead.
      var ch = Chart;
      if (ch.IsRotated())
      {
        if (double.IsNaN(ch.AxisX.LogBase))
        {
          double dmin = plotRect.Left, dmax = plotRect.Right;
          var delta = (dmax - dmin) * 0.1D;
          dmin = dmin - delta;
          dmax = dmax + delta;
          plotRect.Left = dmin;
          plotRect.Width = dmax - dmin;
        }
      }
      else
      {
        if (double.IsNaN(ch.AxisY.LogBase))
        {
          double dmin = plotRect.Top, dmax = plotRect.Bottom;
          var delta = (dmax - dmin) * 0.1D;
          dmin = dmin - delta;
          dmax = dmax + delta;
          plotRect.Top = dmin;
          plotRect.Height = dmax - dmin;
        }
      }

      return plotRect;
    }
    /// <summary>
    /// Calculates ranges for all axes.
    /// </summary>
    /// <param name="plotRect">Available plot rectangle.</param>
    /// <returns>Adjusted plot rectangle.</returns>
    public override _Rect AdjustLimits(_Rect plotRect)
    {
      // Spline padding is applied before the base adjustment.
      if ((this.Flags & PlotterFlags.Splines) != 0)
      {
        plotRect = AdjustSplineLimits(plotRect);
      }
      return base.AdjustLimits(plotRect);
    }

    #endregion

    #region overrides

    /// <summary>
    /// Plots the Line series.
    /// </summary>
    /// <param name="engine">The rendering engine.</param>
    /// <param name="series">The series to plot.</param>
    public override void PlotSeries(IRenderEngine engine, ISeries series)
    {
      // get axes
      IAxis axisX = GetAxisX(series);
      IAxis axisY = GetAxisY(series);

      // get conversion functions
      Func<double, double, double> convX = GetConvertFuncX(axisX, axisY);
      Func<double, double, double> convY = GetConvertFuncY(axisX, axisY);

      // get index
      int index = GetSeries().IndexOf(series);

      // clip to the plot rectangle (chart area)
      _Rect rect = GetClipRect(axisX, axisY);

      // get values
      double[] yvals = series.GetValues(0);
      // X values may be null, in which case the point index is used as X.
      double[] xvals = series.GetValues(1);

      // no data?
      if (yvals == null)
      {
        return;
      }

      // transform (logs, etc)
      yvals = TransformValues(yvals, AxisType.Y, series);
      xvals = TransformValues(xvals, AxisType.X, series);

      // pens, brushes
      _Style style = GetStyle(series);
      var symStyle = ((IStyleProvider)series).GetStyle("Symbol");
      var altStyle = ((IStyleProvider)series).GetStyle("AltStyle");

      int selIndex = Chart.SelectedSeries == series ? Chart.SelectedIndex : -1;
      var selSymStyle = GetSelectedSymStyle(series);
      if (selSymStyle != null && selSymStyle.Fill == null)
      {
        selSymStyle.Fill = Chart.GetColor(index);
      }

      // get length, check x
      int count = yvals.Length;
      // xOk records whether real X values exist. Without them xvals becomes an array of zeros and
      // the loop uses i instead. Only points present in both arrays are processed.
      bool xOk = true;
      if (xvals == null)
      {
        xOk = false;
        xvals = new double[count];
      }
      else
      {
        count = Math.Min(count, xvals.Length);
      }
      if (count == 0)
      {
        return;
      }

      // get symbol size
      double size = series.SymbolSize;

      // shortcuts
      bool symbols = (Flags & PlotterFlags.Symbols) != 0;
      bool lines = (Flags & PlotterFlags.Lines) != 0;

      // Without an explicit stroke and fill, both take the palette color; a selected series
      // without a fill gets a translucent palette fill. The symbol stroke and fill default to
      // these.
      object stroke = style.Stroke;
      object fill = style.Fill;
      if (stroke == null && fill == null)
      {
        stroke = fill = Chart.GetColor(index);
      }
      else if (fill == null && IsSelected(series))
      {
        fill = Chart.GetColor(index);
        fill = AddTransparency(fill);
      }
      object symStroke = symStyle.Stroke;
      if (symStroke == null)
      {
        symStroke = stroke;
      }
      object symFill = symStyle.Fill;
      if (symFill == null)
      {
        symFill = fill;
      }

      // set initial style
      engine.SetStroke(stroke);
      engine.SetStrokeThickness(style.StrokeThickness);
      engine.SetStrokePattern(style.StrokePattern);

      List<double> xpts = new List<double>();
      List<double> ypts = new List<double>();
      // The negative flags are kept only when an alternate style and symbols could use them, one
      // for each entry of xpts.
      List<bool> neg = altStyle != null && symbols ? new List<bool>() : null;
      // When nulls are interpolated, mis holds, for each dropped point, the index of the last
      // point kept before it.
      List<int> mis = new List<int>();

      bool rotated = Chart.IsRotated();
      bool isRadar = Chart is IRadarChart;

      var stacking = Chart.Stacking;
      // Stacking applies only when the series has no custom chart type. Stacked100pc also divides
      // each value by the absolute sum at its X.
      bool stacked = stacking != Stacking.None;
      bool fraction = stacking == Stacking.Stacked100pc;
      if (IsCustomChartType(series))
      {
        stacked = fraction = false;
      }
      bool missing = GetOption<bool>("InterpolateNulls", false);
      bool missed = false;

      // iterate data
      bool ok;
      var hasSymStyle = series.HasCustomSymbol;
      for (int i = 0; i < count; i++)
      {
        // get original point
        double xx = xOk ? xvals[i] : i;
        double yy = yvals[i];

        // skip invalid
        if (!DataUtils.IsValid(xx, yy))
        {
          // Invalid input: without InterpolateNulls, a NaN pair marks a break in the line and
          // keeps xpts at one entry per data index; with it, the point is dropped and its position
          // is recorded in mis.
          missed = true;
          if (!missing)
          {
            xpts.Add(double.NaN);
            ypts.Add(double.NaN);
            neg?.Add(false);
          }
          else
          {
            mis.Add(xpts.Count - 1);
          }
          continue;
        }

        // accumulate for stacked chart
        if (stacked)
        {
          // get sum at same X (in case stacking is fractional)
          if (fraction)
          {
            // For example, values 2 and -6 at the same X have an absolute sum of 8 and become 0.25
            // and -0.75.
            double? iSum = DataInfo.getStackedAbsSum(xx);
            yy = iSum != 0.0 ? (yy / iSum.Value) : 0.0;
          }

          // get previous stacked value
          if (yy >= 0)
          {
            // Positive and negative values stack separately, on running totals keyed by X in
            // stackPos and stackNeg: a prior positive total of 5 at X 3 and yy 2 give 7.
            double posVal;
            stackPos.TryGetValue(xx, out posVal);
            yy = stackPos[xx] = posVal + yy;
          }
          else
          {
            double negVal;
            stackNeg.TryGetValue(xx, out negVal);
            yy = stackNeg[xx] = negVal + yy;
          }
        }

        // calculate actual x, y coords
        DataPoint pt;
        // Rotated charts swap roles, so the value goes along X. The DataPoint keeps the
        // unconverted values in screen order.
        if (rotated)
        {
          pt = new DataPoint(index, i, yy, xx);
          var t = convX(yy, xx);
          yy = convY(yy, xx);
          xx = t;
        }
        else
        {
          pt = new DataPoint(index, i, xx, yy);
          var t = xx;
          xx = convX(t, yy);
          yy = convY(t, yy);
        }
        // Points whose converted coordinates are not valid are handled like invalid input below.
        ok = DataUtils.IsValid(xx, yy);

        // add point
        if (ok)
        {
          xpts.Add(xx);
          ypts.Add(yy);
          if (neg != null)
          {
            neg.Add(yvals[i] < 0);
          }
        }
        if (ok)
        {
          bool showSymbol = true;
          // Only when Flags is exactly Symbols (no lines) is the per-point size consulted. A NaN
          // size, or a size of zero or less, leaves the point without a hit area.
          if (Flags == PlotterFlags.Symbols)
          {
            // custom option for symbol size
            var cust = GetSymbolSize(series, i);
            if (!double.IsNaN(cust))
            {
              size = cust;
              showSymbol = size > 0.0;
            }
            else
            {
              showSymbol = false;
            }
          }
          if (showSymbol)
          {
            // The hit area is a circle of half the symbol size around the converted point.
            var ha = new CircleArea(new _Point(xx, yy), 0.5 * size);
            ha.Tag = pt;
            HitTester.Add(ha, index);
          }
        }
        else
        {
          // point is outside
          missed = true;
          if (!missing)
          {
            xpts.Add(double.NaN);
            ypts.Add(double.NaN);
            neg?.Add(false);
          }
          else
          {
            mis.Add(xpts.Count - 1);
          }
          continue;
        }
      }

      if (lines)
      {
        // The line clip grows by one pixel on each side so strokes along the plot edges are not
        // cut.
        engine.SetClipRect(new _Rect(rect.Left - 1, rect.Top - 1, rect.Width + 2, rect.Height + 2));

        // draw curve
        if (missed && !missing)
        {
          // split into several parts
          var xx = new List<double>();
          var yy = new List<double>();
          // xpts has exactly count entries here because no point was dropped, so each NaN closes
          // the current run. Runs of a single point are not drawn.
          for (int i = 0; i < count; i++)
          {
            if (double.IsNaN(xpts[i]))
            {
              if (xx.Count > 1)
              {
                DrawLines(engine, xx.ToArray(), yy.ToArray());
                HitTester.Add(new LinesArea(xx, yy), index);
              }
              xx.Clear();
              yy.Clear();
            }
            else
            {
              xx.Add(xpts[i]);
              yy.Add(ypts[i]);
            }
          }
          if (xx.Count > 1)
          {
            if (isRadar)
            {
              xpts.Add(xpts[0]);
              ypts.Add(ypts[0]);
              neg?.Add(neg[0]);
            }
            DrawLines(engine, xx, yy);
            HitTester.Add(new LinesArea(xx, yy), index);
          }
        }
        else
        {
          // Radar charts close the polygon by repeating the first point.
          if (isRadar)
          {
            xpts.Add(xpts[0]);
            ypts.Add(ypts[0]);
            neg?.Add(neg[0]);
          }
          DrawLines(engine, xpts, ypts);
          HitTester.Add(new LinesArea(xpts, ypts), index);
        }

        engine.SetClipRect(null);
      }

      // turn of stroke pattern for symbols
      engine.SetStrokePattern(null);

      // draw symbols
      var ok2 = symbols && size > 0;
      // Symbols are processed if a custom symbol hook exists, or if symbols are enabled with a
      // positive size.
      if (hasSymStyle || ok2)
      {
        engine.SetFill(symFill);
        engine.SetStroke(fill == stroke && symStroke == null ? null : symStroke);
        engine.SetStrokeThickness(symStyle.StrokeThickness);
        int len = Math.Min(xpts.Count, ypts.Count);
        // The visibility rectangle grows by 0.001 on each side so points exactly on the edge
        // survive rounding.
        rect.Left = rect.Left - 0.001;
        rect.Width = rect.Width + 0.002;
        rect.Top = rect.Top - 0.001;
        rect.Height = rect.Height + 0.002;
        // For these markers the fill is cleared for each symbol, leaving an outline.
        bool ignoreTransparent = ok2 &&
          (series.SymbolMarker == SymbolMarker.Circle
          || series.SymbolMarker == SymbolMarker.OpenTri
          || series.SymbolMarker == SymbolMarker.OpenInvertedTri
          || series.SymbolMarker == SymbolMarker.Square
          || series.SymbolMarker == SymbolMarker.OpenDiamond);
        for (int i = 0; i < len; i++)
        {
          double x = xpts[i];
          double y = ypts[i];
          int indexSel = i;
          // indexSel maps the symbol position back to the data index by counting dropped points
          // before it. With data 0, 1, 2 and point 1 invalid, mis is [0], so symbol 1 maps to data
          // index 2.
          for (int idxMis = 0; idxMis < mis.Count; idxMis++)
          {
            if (i > mis[idxMis])
            {
              indexSel++;
            }
          }
          // The base symbol style is reset on every iteration because selection or AltStyle may
          // have changed it for the previous symbol.
          engine.SetFill(symFill);
          engine.SetStroke(fill == stroke && symStroke == null ? null : symStroke);
          engine.SetStrokeThickness(symStyle.StrokeThickness);
          if (!IsValid(x, y, rect))
          {
            continue;
          }
          if (ok2)
          {
            // Selection matches by data index; negative values take AltStyle unless the point is
            // selected.
            bool selected = selSymStyle != null && selIndex == indexSel;
            // neg runs parallel to xpts, so it is indexed by symbol index and not by data index.
            bool neg1 = neg != null && neg[i];
            if (selected)
            {
              engine.SetFill(selSymStyle.Fill);
              engine.SetStroke(selSymStyle.Stroke);
              engine.SetStrokeThickness(selSymStyle.StrokeThickness);
            }
            else if (neg1)
            {
              engine.SetFill(altStyle.Fill);
              engine.SetStroke(altStyle.Stroke);
              engine.SetStrokeThickness(altStyle.StrokeThickness);
            }
            if (ignoreTransparent)
            {
              engine.SetFill(null);
            }
            if (hasSymStyle)
            {
              SymbolPoint(engine, series, indexSel, x, y, GetSymbolSize(series, indexSel), series.SymbolMarker);
            }
            else
            {
              DrawSymbol(engine, x, y, GetSymbolSize(series, indexSel), series.SymbolMarker);
            }
          }
          else
          {
            // With only a custom symbol hook and no built-in symbols, the hooks run but nothing is
            // drawn here.
            series.OnSymbolRendering(engine, indexSel, x, y);
            series.OnSymbolRendered(engine, indexSel, x, y);
          }
        }
      }
    }

    /// <summary>
    /// Get symbol size for current data point.
    /// </summary>
    /// <param name="series">Series.</param>
    /// <param name="i">Index of current data point.</param>
    /// <returns>Symbol size.</returns>
    protected virtual double GetSymbolSize(ISeries series, int i)
    {
      // Overrides may vary the size per point; PlotSeries passes the data index.
      return series.SymbolSize;
    }

    /// <summary>
    /// Draw the symbol with specific size and marker.
    /// </summary>
    /// <param name="engine">Rendering engine.</param>
    /// <param name="x">X value.</param>
    /// <param name="y">Y value.</param>
    /// <param name="sz">Symbol size.</param>
    /// <param name="marker">Symbol marker.</param>
    protected void DrawSymbol(IRenderEngine engine, double x, double y, double sz, SymbolMarker marker)
    {
      RenderUtils.DrawSymbol(engine, x, y, sz, marker);
    }

    /// <summary>
    /// A false return from OnSymbolRendering suppresses the built-in symbol; OnSymbolRendered is
    /// called either way.
    /// </summary>
    private void SymbolPoint(IRenderEngine engine, ISeries series, int i, double pointX, double pointY, double sz, SymbolMarker marker)
    {
      if (series.OnSymbolRendering(engine, i, pointX, pointY))
      {
        DrawSymbol(engine, pointX, pointY, sz, marker);
      }
      series.OnSymbolRendered(engine, i, pointX, pointY);
    }

    // check whether point is visible
    private bool IsValid(double x, double y, _Rect rect)
    {
      // True when both coordinates are valid and lie inside rect, edges included.
      return DataUtils.IsValid(x) && DataUtils.IsValid(y) &&
        rect.Left <= x && rect.Right >= x && rect.Top <= y && rect.Bottom >= y;
    }

    private void DrawLines(IRenderEngine engine, IList<double> xpts, IList<double> ypts)
    {
      int count = xpts.Count;
      int cypts = ypts.Count;
      // Mismatched lengths or fewer than two points draw nothing.
      if (count != cypts || count < 2)
      {
        return;
      }

      // optional splines and step function
      if ((Flags & PlotterFlags.Splines) != 0)
      {
        // Splines are interpolated through the points and bounded by the plot rectangle.
        var curves = new SplineInterpolator(xpts.ToArray(), ypts.ToArray());
        var points = curves.InterpolatedPoints(Chart.GetPlotRect());
        engine.DrawLines(points.XPoints, points.YPoints);
      }
      else if ((Flags & PlotterFlags.Step) != 0)
      {
        List<double> px = new List<double>(), py = new List<double>();
        for (int i = 0; i < count; i++)
        {
          px.Add(xpts.ElementAt(i));
          py.Add(ypts.ElementAt(i));
          // Step mode inserts a corner between consecutive points: (0,0),(1,5) becomes
          // (0,0),(1,0),(1,5). Rotated charts move along Y first, giving (0,0),(0,5),(1,5).
          if (i < count - 1)
          {
            if (Chart.IsRotated())
            {
              px.Add(xpts.ElementAt(i));
              py.Add(ypts.ElementAt(i + 1));
            }
            else
            {
              px.Add(xpts.ElementAt(i + 1));
              py.Add(ypts.ElementAt(i));
            }
          }
        }
        engine.DrawLines(px.ToArray(), py.ToArray());
      }
      else
      {
        engine.DrawLines(xpts.ToArray(), ypts.ToArray());
      }

    }
    #endregion
  }
}
