/*
 * Places and draws a data label for each pie sector that the PieRenderer supplies, skipping
 * sectors without an int Tag or with no radius. Render takes each sector's middle angle and a
 * radius chosen by the label position to find the label's anchor. It builds the text through
 * Keywords and lets the chart rewrite or cancel it with OnLabelRendering. It can then trim or hide
 * the text to fit the sector before drawing it, with an optional connecting line. In Auto
 * position, labels are first collected, spread out by _Reposition, filtered by _Arrange against
 * the chart rectangle and each other, and then drawn. AutoLabelOffset separately estimates label
 * space from the tallest label text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace C1.Chart
{
  internal class PieLabelRenderer
  {
    #region Fields

    /// <summary>
    /// The chart supplies the data label settings, the values and the rendering callbacks, while
    /// the renderer supplies the sector areas and the pie geometry.
    /// </summary>
    private IPieChart _chart;
    private PieRenderer _renderer;

    #endregion Fields

    #region Constructors

    public PieLabelRenderer(IPieChart chart, PieRenderer renderer)
    {
      _chart = chart;
      _renderer = renderer;
    }

    #endregion Constructors

    #region Methods

    /// <summary>
    /// The text style is set on the engine once, before the loop, so every label shares the same
    /// fill, stroke and font, and every MeasureString call below runs after the font is set.
    /// </summary>
    public void Render(IRenderEngine2 engine)
    {
      var areas = _renderer.Areas;
      var count = areas.Count;

      var dataLabel = _chart.DataLabel;
      var position = dataLabel.Position;
      var border = 2;

      var lineOffset = dataLabel.Offset;
      // A connecting line needs a gap to span, so a zero Offset becomes 8 whenever lines are
      // enabled. That pushes Outside labels 8 units past the rim.
      if (dataLabel.ConnectingLine && lineOffset == 0)
        lineOffset = 8;

      var textStyle = dataLabel.GetStyle(null);
      engine.SetFill(textStyle.Stroke);
      engine.SetStrokeThickness(textStyle.StrokeThickness);
      engine.SetStroke(textStyle.Stroke);
      engine.SetFont(textStyle.Font);

      var dataLabelBorderStyle = dataLabel.Border ? dataLabel.GetStyle("Border") : null;


      var labels = new List<LabelItem>();

      for (int i = 0; i < count; i++)
      {
        var area = (SectorArea)areas[i];
        // A sector is labelled only if its Tag is an int, because that Tag is later cast to the
        // data point index.
        if (area == null || !(area.Tag is int) || area.Radius <= 0)
          continue;

        var r = area.Radius;
        var theta = area.MiddleAngle;

        var theta0 = 0.0;
        var halign = ContentAlignment.Center;
        var valign = ContentAlignment.Center;

        if (position == PieLabelPosition.Center)
        {
          // This puts the label at the midpoint between the inner and outer radius, which is (R +
          // inner) / 2. For example, with R = 100 and inner = 40, r becomes 70, and a plain pie
          // with R = 100 gives 50.
          r *= 0.5 * (1 + (((area as AnnularSectorArea)?.InnerRadius ?? 0) / area.Radius));
        }
        else if (position == PieLabelPosition.Radial)
        {
          r *= 0.5 * (1 + (((area as AnnularSectorArea)?.InnerRadius ?? 0) / area.Radius));
          theta = MathUtils.ClampAngle(theta);
          // Radial text is rotated against the slice angle. Angles in the left half get an extra
          // 180 so the text is not upside down; for example, theta = 135 gives theta0 = -135 + 180
          // = 45.
          theta0 = -theta;
          if (((theta <= -90 && theta >= -180) || (theta >= 90 && theta <= 180)))
            theta0 += 180;
        }
        else if (position == PieLabelPosition.Circular)
        {
          r *= 0.5 * (1 + (((area as AnnularSectorArea)?.InnerRadius ?? 0) / area.Radius));
          theta = MathUtils.ClampAngle(theta);
          theta0 = theta;
        }

        // Angles stay in degrees up to this point for clamping and text rotation; from here on
        // they are in radians for Cos and Sin.
        theta *= MathUtils.Deg2Rad;

        // e is the text anchor's distance from the origin. Outside and Inside keep the full radius
        // and move it by the offset, and the other positions use the scaled r.
        var e = r;
        if (position == PieLabelPosition.Outside)
          e += lineOffset;
        else if (position == PieLabelPosition.Inside)
          e -= lineOffset;

        var pos = new _Point(area.Origin.X + e * Math.Cos(theta), area.Origin.Y + e * Math.Sin(theta));
        if (dataLabel.Border && (position != PieLabelPosition.Center))
        {
          if (halign == ContentAlignment.Near)
            pos.X += border;
          else if (halign == ContentAlignment.Far)
            pos.X -= border;
          if (valign == ContentAlignment.Near)
            pos.Y += border;
          else if (valign == ContentAlignment.Far)
            pos.Y -= border;
        }

        // recalculate series hit area
        var dataHit = new HitTestInfo(_chart, new _Point(area.Origin.X + r * Math.Cos(theta), area.Origin.Y + r * Math.Sin(theta)), ChartElement.SeriesSymbol);
        // The hit info points at the slice's rim in the chart. The label is produced only when the
        // tagged index resolves to a data point.
        dataHit.SetSeriesPoint(null, (int)area.Tag);

        if (dataHit.PointIndex >= 0)
        {
          var k = new Keywords(dataHit);
          var s = k.Replace(dataLabel.Content);
          if (!string.IsNullOrEmpty(s))
          {
            var pos0 = pos;
            // pos0 keeps the unadjusted anchor. The connecting line starts there, and the second
            // _Adjust restarts from it because trimming changes the text width.
            pos = _Adjust(engine, pos0, theta, s, position);

            var pie2 = (area as AnnularSectorArea);
            // The callback may replace s through ref. A false return skips the label entirely, so
            // neither drawing nor OnLabelRendered happens.
            if (_chart.OnLabelRendering(engine,
              ref s,
              area.Origin.X,
              area.Origin.Y,
              i,
              area.Radius,
              pie2?.InnerRadius ?? 0,
              area.MiddleAngle,
              area.HalfSweep))
            {
              // Outside and Auto have no trimming branch here; Auto labels are trimmed or hidden
              // later by _Arrange instead.
              if (dataLabel.Overlapping != PieLabelOverlapping.Default)
              {
                if (position == PieLabelPosition.Radial)
                {
                  s = _TrimRadial(engine, s, dataLabel.Overlapping, area);
                }
                else if (position == PieLabelPosition.Circular)
                {
                  s = _TrimCircular(engine, s, dataLabel.Overlapping, area);
                }
                else if (position == PieLabelPosition.Inside || position == PieLabelPosition.Center)
                {
                  s = _Trim(engine, s, dataLabel.Overlapping, pos, area, valign);
                }

                // The trim helpers return null to hide a label that cannot fit.
                if (string.IsNullOrEmpty(s))
                  continue;

                pos = _Adjust(engine, pos0, theta, s, position);
              }

              if (position == PieLabelPosition.Auto)
              {
                // add auto labels to the array
                var sz = engine.MeasureString(s);
                // The bounds are centred on pos0, not on the adjusted pos, because LabelLayouter
                // and _Arrange move them afterwards.
                labels.Add(new LabelItem()
                {
                  LabelPoint = pos0,
                  Anchor = new _Point(area.Origin.X + r * Math.Cos(theta), area.Origin.Y + r * Math.Sin(theta)),
                  Bounds = new _Rect(pos0.X - 0.5 * sz.Width, pos0.Y - 0.5 * sz.Height, sz.Width, sz.Height),
                  Content = s,
                  Tag = area
                });
              }
              else
              {
                // draw
                if (dataLabel.ConnectingLine)
                {
                  var slicePos = new _Point(area.Origin.X + r * Math.Cos(theta), area.Origin.Y + r * Math.Sin(theta));
                  engine.DrawLine(pos0.X, pos0.Y, slicePos.X, slicePos.Y);
                }

                // Circular text is laid along the arc of radius r around the origin, starting from
                // the clamped middle angle.
                if (position == PieLabelPosition.Circular)
                  engine.RenderCircularText(s, pos, area.Origin, theta0, r, textStyle, dataLabelBorderStyle);
                else
                  engine.RenderRotatedText(s, pos, halign, valign, pos, theta0, textStyle, dataLabelBorderStyle);

                // The callback runs only after drawing and receives the final, possibly trimmed
                // text.
                _chart.OnLabelRendered(engine, s,
                  area.Origin.X,
                  area.Origin.Y,
                  i,
                  area.Radius,
                  pie2?.InnerRadius ?? 0,
                  area.MiddleAngle,
                  area.HalfSweep);
              }
            }
          }
        }
      }

      // Auto labels are drawn in a second pass, so that layout can see every label at once.
      if (position == PieLabelPosition.Auto)
      {
        _Reposition(engine, labels);
        _Arrange(engine, labels, _renderer.ChartRect, LabelOverlappingOptions.OverlapDataPoints);


        for (var i = 0; i < labels.Count; i++)
        {
          var label = labels[i];
          // _Arrange sets Bounds to null for labels it hides.
          if (label.Bounds.HasValue)
          {
            var rect = label.Bounds.Value;
            var center = label.Bounds.Value.Center;

            //draw line
            if (dataLabel.ConnectingLine)
            {
              // The angle runs from the pie centre to the label centre, with its sign flipped. p_0
              // steps from the label centre toward the pie by half the width and height. For a
              // label straight to the right, this gives the midpoint of its left edge, which is
              // where the line attaches.
              var angle = -Math.Atan2(center.Y - _renderer.Center.Y, center.X - _renderer.Center.X);

              var h = 0.5;

              var p_0 = new _Point(center.X - h * (rect.Width) * Math.Cos(angle), center.Y + h * (rect.Height) * Math.Sin(angle));

              engine.DrawLine(label.Anchor.X, label.Anchor.Y, p_0.X, p_0.Y);
            }

            // draw text
            engine.RenderRotatedText(label.Content, center, ContentAlignment.Center, ContentAlignment.Center, label.LabelPoint, 0, textStyle, dataLabelBorderStyle);
          }
        }
      }
    }

    /// <summary>
    /// For a multi-pie with several groups, each group is sorted by descending half sweep and laid
    /// out within a square reaching 30 units past its own radius. The items list is then rebuilt in
    /// group order. A single pie is laid out within PlotRect instead.
    /// </summary>
    private void _Reposition(IRenderEngine engine, List<LabelItem> items, int iter = 100)
    {
      var chart = RenderUtils.AsMultiPie(_chart);
      if (chart != null && chart.NGroups > 1)
      {
        var n = chart.NGroups;
        var values = chart.GetValues(0);
        var len0 = values?.Length;
        var groups = new List<LabelItem>[n];
        for (var i = 0; i < n; i++)
        {
          groups[i] = new List<LabelItem>();
        }
        for (var i = 0; i < items.Count; i++)
        {
          var item = items[i];
          var area = item.Tag as SectorArea;
          if (area != null)
          {
            // The group index is the point index divided by the length of group 0; for example,
            // with 5 values a Tag of 7 falls in group 1. This assumes each group holds that many
            // values.
            groups[((int)area.Tag / len0).Value].Add(item);
          }
        }

        items.Clear();
        for (var i = 0; i < n; i++)
        {
          var list = groups[i];
          if (list.Count == 0)
            continue;
          list = list.OrderByDescending(d => Math.Abs(((SectorArea)d.Tag).HalfSweep)).ToList();
          var area0 = (SectorArea)list[0].Tag;
          var r = area0.Radius + 30;
          var repositioner = new LabelLayouter(area0.Radius);
          repositioner.Reposition(engine, list, new _Rect(area0.Origin.X - r, area0.Origin.Y - r, 2 * r, 2 * r), iter);
          items.AddRange(list);
        }
      }
      else
      {
        items = items.OrderByDescending(d => Math.Abs(((SectorArea)d.Tag).HalfSweep)).ToList();
        var repositioner = new LabelLayouter(_renderer.Radius);
        repositioner.Reposition(engine, items, _renderer.PlotRect, iter);
      }
    }

    /// <summary>
    /// Moves the anchor outward along the slice direction by half the text size plus 2 for Outside,
    /// so the text's near edge clears the anchor. Inside moves it inward by 0.6 of the size plus 2.
    /// For example, at theta 0 with width 40, Outside adds 22 to X. Other positions return p
    /// unchanged.
    /// </summary>
    _Point _Adjust(IRenderEngine engine, _Point p, double theta, string s, PieLabelPosition position)
    {
      var sz = engine.MeasureString(s);

      var dx = 0.0;
      var dy = 0.0;
      if (position == PieLabelPosition.Outside)
      {
        dx = 0.5 * sz.Width + 2;
        dy = 0.5 * sz.Height + 2;
      }
      else if (position == PieLabelPosition.Inside)
      {
        dx = -(0.6 * sz.Width + 2);
        dy = -(0.6 * sz.Height + 2);
      }

      p.X += dx * Math.Cos(theta);
      p.Y += dy * Math.Sin(theta);
      return p;
    }

    /// <summary>
    /// Radial text runs along the radius, so its room is the ring thickness: the outer radius minus
    /// the inner one, or the full radius for a plain pie. Hide drops wider text, and Trim compacts
    /// it with a trailing ellipsis.
    /// </summary>
    string _TrimRadial(IRenderEngine2 engine, string s, PieLabelOverlapping overlapping, SectorArea area)
    {
      var sz = engine.MeasureString(s);
      var r = area.Radius;

      var sca = area as AnnularSectorArea;
      if (sca != null)
        r -= sca.InnerRadius;

      if (overlapping == PieLabelOverlapping.Hide)
      {
        if (sz.Width > r)
          s = null;
      }
      else if (overlapping == PieLabelOverlapping.Trim)
      {
        s = engine.Compact(s, r, EllipsisFormat.End);
      }
      return s;
    }

    /// <summary>
    /// Circular text gets the arc at mid radius over the half sweep. For example, R = 100 with a 30
    /// degree half sweep gives r = 50 and an arc of about 26.2.
    /// </summary>
    string _TrimCircular(IRenderEngine2 engine, string s, PieLabelOverlapping overlapping, SectorArea area)
    {
      var sz = engine.MeasureString(s);
      var r = 0.5 * area.Radius;

      var sca = area as AnnularSectorArea;
      if (sca != null)
        r = 0.5 * (area.Radius + sca.InnerRadius);

      var arc = r * area.HalfSweep * MathUtils.Deg2Rad;

      if (overlapping == PieLabelOverlapping.Hide)
      {
        if (sz.Width > arc)
          s = null;
      }
      else if (overlapping == PieLabelOverlapping.Trim)
      {
        s = engine.Compact(s, arc, EllipsisFormat.End);
      }
      return s;
    }

    /// <summary>
    /// The horizontal line through the anchor, shifted by valign, is crossed with both sector edges
    /// and both circles. The nearest crossings on each side of the anchor bound the width the text
    /// can use.
    /// </summary>
    string _Trim(IRenderEngine2 engine, string s, PieLabelOverlapping overlapping, _Point anchor, SectorArea area, int valign)
    {
      var sz = engine.MeasureString(s);
      var items = new List<double>();

      // With valign at 1 this adds nothing; 0 or 2 move the test line by half the text height.
      anchor.Y += (1 - valign) * 0.5 * sz.Height;

      var angle1 = (area.MiddleAngle - area.HalfSweep) * MathUtils.Deg2Rad;
      var angle2 = (area.MiddleAngle + area.HalfSweep) * MathUtils.Deg2Rad;

      var x0 = area.Origin.X;
      var y0 = area.Origin.Y;
      var x1 = area.Origin.X + area.Radius * Math.Cos(angle1);
      var y1 = area.Origin.Y + area.Radius * Math.Sin(angle1);

      // Each x comes from the line through the origin and an edge end point, evaluated at the
      // anchor's height. A horizontal edge divides by zero, which gives NaN or a huge value, so
      // such values are filtered out.
      var x = (x1 - x0) / (y1 - y0) * (anchor.Y - y0) + x0;
      if (!double.IsNaN(x) && Math.Abs(x) < 100000)
        items.Add(x);


      var x2 = area.Origin.X + area.Radius * Math.Cos(angle2);
      var y2 = area.Origin.Y + area.Radius * Math.Sin(angle2);

      x = (x2 - x0) / (y2 - y0) * (anchor.Y - y0) + x0;
      if (!double.IsNaN(x) && Math.Abs(x) < 10000)
        items.Add(x);


      var dy = area.Origin.Y - anchor.Y;
      // The line crosses the outer circle only when the squared half chord is positive, and each
      // crossing adds two x values.
      var tmp0 = area.Radius * area.Radius - dy * dy;
      if (tmp0 > 0)
      {
        var x10 = area.Origin.X - Math.Sqrt(tmp0);
        var x12 = area.Origin.X + Math.Sqrt(tmp0);

        items.Add(x10);
        items.Add(x12);
      }

      var sa = area as AnnularSectorArea;
      if (sa != null)
      {
        var tmp1 = sa.InnerRadius * sa.InnerRadius - dy * dy;
        if (tmp1 > 0)
        {
          var x10 = area.Origin.X - Math.Sqrt(tmp1);
          var x12 = area.Origin.X + Math.Sqrt(tmp1);

          items.Add(x10);
          items.Add(x12);
        }
      }

      items.Sort();

      // find points bounding anchor in directions to and from the center
      var x3 = anchor.X;
      var x4 = anchor.X;

      // After sorting, x3 ends at the last crossing left of the anchor and x4 at the first
      // crossing to its right. If no crossing exists on a side, that bound stays at anchor.X.
      for (var i = 0; i < items.Count; i++)
      {
        if (items[i] < anchor.X)
        {
          x3 = items[i];
        }
        else if (items[i] > anchor.X)
        {
          x4 = items[i];
          break;
        }
      }

      if (overlapping == PieLabelOverlapping.Hide)
      {
        // Hide drops text that is wider than the gap or whose box corners stray from the sector.
        if (sz.Width > x4 - x3)
          s = null;

        if (!string.IsNullOrEmpty(s) && !_Fits(engine, area, anchor, s))
          s = null;
      }
      else if (overlapping == PieLabelOverlapping.Trim)
      {
        // Trim compacts the text to steadily narrower widths until its box fits. For example, a
        // 35-unit gap tries 35, 25, 15 and 5.
        for (var w = x4 - x3; w > 0; w -= 10)
        {
          s = engine.Compact(s, w, EllipsisFormat.End);
          if (_Fits(engine, area, anchor, s))
            break;
        }
      }
      return s;
    }

    /// <summary>
    /// Each of the four corners of the text box centred at center must lie within tol of the area,
    /// as measured by area.Distance.
    /// </summary>
    bool _Fits(IRenderEngine engine, SectorArea area, _Point center, string s, double tol = 10)
    {
      var sz = engine.MeasureString(s);
      var w2 = 0.5 * sz.Width;
      var h2 = 0.5 * sz.Height;

      var points = new _Point[4];
      points[0] = new _Point(center.X - w2, center.Y - h2);
      points[1] = new _Point(center.X - w2, center.Y + h2);
      points[2] = new _Point(center.X + w2, center.Y - h2);
      points[3] = new _Point(center.X + w2, center.Y + h2);

      for (var i = 0; i < 4; i++)
      {
        if (area.Distance(points[i]) > tol)
          return false;
      }

      return true;
    }

    /// <summary>
    /// Measures the label text of every value that is non-zero and not NaN, using the data label
    /// font, and returns five times the tallest label. For example, a tallest label of 14 gives 70.
    /// It returns 0 when there are no values or no labels. The engine's font stays changed
    /// afterwards.
    /// </summary>
    public double AutoLabelOffset(IRenderEngine2 engine, _Rect chartRect)
    {
      var values = _chart.GetValues();
      if (values == null)
        return 0;

      var dataLabel = _chart.DataLabel;
      var textStyle = dataLabel.GetStyle(null);

      engine.SetFont(textStyle.Font);

      var maxHeight = 0.0;

      for (var i = 0; i < values.Length; i++)
      {
        var v = values[i];
        if (v != 0 && !double.IsNaN(v))
        {
          var dataHit = new HitTestInfo(_chart, new _Point(), ChartElement.SeriesSymbol);
          dataHit.SetSeriesPoint(null, i);
          var k = new Keywords(dataHit);

          var label = k.Replace(dataLabel.Content);
          if (!string.IsNullOrEmpty(label))
          {
            var sz = engine.MeasureString(label);
            maxHeight = Math.Max(maxHeight, sz.Height);
          }
        }
      }

      return maxHeight*5;
    }

    private void _Arrange(IRenderEngine engine, List<LabelItem> labels, _Rect boundingRect, LabelOverlappingOptions options)
    {
      int n = labels.Count;

      // Each flag is true when its option bit is absent from options.
      bool exclude = (options & LabelOverlappingOptions.ExlucdeDataPoints) <= 0;
      bool overlap = (options & LabelOverlappingOptions.OverlapDataPoints) <= 0;

      var nHidden = 0;


      //hide labels that overlap with Rect or each other
      for (var i = 0; i < n; i++)
      {
        LabelItem li = labels[i];
        if (li.Bounds.HasValue)
        {
          var rectI = li.Bounds.Value;

          // Trim
          if (overlap)
          {
            var trim = _Rect.Intersect(rectI, boundingRect);
            // A label that loses more than 2 units of width to the bounding rectangle is cut down
            // to the visible part if that part is wider than 30 and Trim is selected. Otherwise it
            // is hidden. Losing more than 2 units of height always hides it.
            if (rectI.Width - trim.Width > 2) //hide only if it's a significant difference
            {
              if (trim.Width > 30 && _chart.DataLabel.Overlapping == PieLabelOverlapping.Trim)
              {
                labels[i].Bounds = trim;
                labels[i].Content = engine.Compact(labels[i].Content, trim.Width, EllipsisFormat.End);
              }
              else
              {
                labels[i].Bounds = null;
                nHidden++;
                continue;
              }
            }
            else if (rectI.Height - trim.Height > 2) //hide only if it's a significant difference
            {
              labels[i].Bounds = null;
              nHidden++;
              continue;
            }
          }

          // Exclude
          for (var j = 0; j < i; j++)
          {
            if (labels[j].Bounds.HasValue)
            {
              var rectJ = labels[j].Bounds.Value;

              if (exclude && rectI.Contains(labels[j].Anchor.X, labels[j].Anchor.Y))
              {
                labels[i].Bounds = null;
                nHidden++;
                continue;
              }

              //check rectIj not empty or too small
              var rectIj = _Rect.Intersect(rectI, rectJ);
              if (rectIj != _Rect.Empty && rectIj.Width > 4 && rectIj.Height > 4)
              {
                labels[i].Bounds = null;
                nHidden++;
              }
            }
          }
        }
      }

      // When the chart implements IMetricProvider, the hidden share of labels is reported; for
      // example, 2 of 8 labels gives 0.25.
      var hm = _chart as IMetricProvider;
      if (hm != null)
      {
        hm.SetMetric("NHiddenLabels", (double) nHidden/(double) n);
      }
    }
    #endregion Methods
  }

}
