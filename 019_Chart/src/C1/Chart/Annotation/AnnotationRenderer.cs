/*
 * Draws each annotation of a layer onto a render engine, clipped to the chart's plot rectangle,
 * and records one hit entry per drawn annotation so that pointer positions can later be mapped
 * back to annotations. Render must run before HitTest: it refreshes the cached plot rectangle and
 * rebuilds the scene from empty. Each render method resolves its anchor through ResolveLocation
 * and draws nothing when a coordinate is NaN. It then shifts the anchor with OffsetForPosition,
 * draws, and calls AddHitEntry. HitTest scans the scene from last to first, so the annotation
 * drawn on top wins.
 */
namespace C1.Chart.Annotation
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Linq;
  /// <include file='Annotation/doc/AnnotationRenderer.xml' path='doc/members[@name="AnnotationRenderer"]/AnnotationRenderer/*' />
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class AnnotationRenderer
  {
    // save rendered points for hit test
    private List<AnnotationHitEntry> _scene = new List<AnnotationHitEntry>();
    private IChart _chart;
    /// <summary>
    /// Refreshed at each Render; ResolveLocation reads it for Relative attachment, so it is stale
    /// or empty before the first Render.
    /// </summary>
    private _Rect _plotRect;

    /// <include file='Annotation/doc/AnnotationRenderer.xml' path='doc/members[@name="AnnotationRenderer"]/ctor/*' />
    public AnnotationRenderer(IChart chart)
    {
      _chart = chart;
    }

    #region public methods
    /// <include file='Annotation/doc/AnnotationRenderer.xml' path='doc/members[@name="AnnotationRenderer"]/Render/*' />
    public void Render(IAnnotationLayer annotationLayer, IRenderEngine engine)
    {
      if (annotationLayer == null || engine == null)
      {
        return;
      }

      // Must be read before any render method runs, because ResolveLocation uses it.
      _plotRect = _chart.GetPlotRect();
      _scene.Clear();
      // set the plot rect as the clipping rectangle
      _Rect rect = new _Rect(_plotRect.Left, _plotRect.Top, _plotRect.Width, _plotRect.Height);
      engine.SetClipRect(rect);

      // The first matching interface wins, so order matters for types implementing several; an
      // annotation matching none is skipped and gets no hit entry.
      foreach (var anno in annotationLayer.Annotations)
      {
        if (anno is IText)
        {
          RenderText((IText)anno, engine);
        }
        else if (anno is ILine)
        {
          RenderLine((ILine)anno, engine);
        }
        else if (anno is IPolygon)
        {
          RenderPolygon((IPolygon)anno, engine);
        }
        else if (anno is IImage)
        {
          RenderImage((IImage)anno, engine);
        }
        else if (anno is IShape)
        {
          RenderShape((IShape)anno, engine);
        }
      }

      // Clearing the clip keeps later drawing on this engine from being cut to the plot area.
      engine.SetClipRect(null);
    }

    /// <include file='Annotation/doc/AnnotationRenderer.xml' path='doc/members[@name="AnnotationRenderer"]/HitTest/*' />
    public IAnnotationBase HitTest(_Point pt,int minDist)
    {
      // The cheap box test runs first and gates the shape-specific test.
      for(int i= _scene.Count-1; i >= 0; i--)
      {
        if (_scene[i].IsInsideBounds(pt, minDist) && _scene[i].ContainsPoint(pt, minDist))
        {
          return _scene[i].Annotation;
        }
      }
      return null;
    }
    #endregion
    #region render annotations

    private void RenderText(IText anno, IRenderEngine engine)
    {
      var style = anno.GetStyle(null);
      engine.SetFont(style.Font);
      // Text is filled with the style's stroke colour.
      engine.SetFill(style.Stroke);

      // get related values
      _Point pt = ResolveLocation(anno);
      if (double.IsNaN(pt.X) || double.IsNaN(pt.Y))
      {
        return;
      }

      _Size size = engine.MeasureString(anno.Content);
      // set position by position property
      _Point start = this.OffsetForPosition(anno.Position, size, pt);
      // set alignment, text anchor point is (0.5,0.5)
      start = new _Point(start.X - size.Width / 2, start.Y-size.Height / 2);
      
      var angle = anno.Angle;
      if (angle == 0)
      {
        engine.DrawString(anno.Content, start);
        // No points are stored, so ContainsPoint falls back to the box test for unrotated text.
        AddHitEntry(anno, new _Rect(start.X, start.Y, size.Width, size.Height), null);
      }
      else
      {
        // show rotated text
        RenderRotatedText(engine, anno, angle, start, size);
      }
    }

    /// <summary>
    /// Turns the top-left back into a pivot on the side of the text that faces the anchor, rotates
    /// about that pivot, and records the rotated corners.
    /// </summary>
    private void RenderRotatedText(IRenderEngine engine, IText anno, double angle, _Point start, _Size size)
    {
      // parse all parameters
      var text = anno.Content;
      var position = anno.Position;      
      var textSize = engine.MeasureString(text);

      // compute rotated rect
      angle %= 360;
      if (position == AnnotationPosition.Top)
      {
        // For Top the pivot is the bottom centre of the text box, the edge nearest the anchor.
        start.X += 0.5 * size.Width;
        start.Y += size.Height;

        //reset start point when angle not be the value of 0, 90 and 270
        if (angle != 90 && angle != 270)
        {
          // Lifts the pivot by half the height times |sin|; e.g. 30° and height 20 move it up 5
          // px.
          start.Y -= 0.5 * size.Height * Math.Abs(Math.Sin(angle * Math.PI / 180));
        }
        RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Near, ContentAlignment.Center,start, angle);
        SetRotatedTextScene(0, 1, start, textSize, anno);
      }
      else if (position == AnnotationPosition.Bottom)
      {
        start.X += 0.5 * size.Width;

        //reset start point when angle not be the value of 0, 90 and 270
        if (angle != 90 && angle != 270)
        {
          start.Y += 0.5 * size.Height * Math.Abs(Math.Sin(angle * Math.PI / 180));
        }
        RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Far, ContentAlignment.Center, start, angle);
        SetRotatedTextScene(2, 1, start, textSize, anno);
      }
      else if (position == AnnotationPosition.Left)
      {
        start.X += size.Width;
        start.Y += 0.5 * size.Height;
        if(angle == 90)
        {
          RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Center, ContentAlignment.Far, start, angle);
          SetRotatedTextScene(1, 2, start, textSize, anno);
        }
        else
        {
          RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Far, ContentAlignment.Center, start, angle);
          SetRotatedTextScene(2, 1, start, textSize, anno);
        }
      }
      else if (position == AnnotationPosition.Right)
      {
        start.Y += 0.5 * size.Height;
        if (angle == 90)
        {
          RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Center, ContentAlignment.Near, start, angle);
          SetRotatedTextScene(1, 0, start, textSize, anno);
        }
        else
        {
          RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Near, ContentAlignment.Center, start, angle);
          SetRotatedTextScene(0, 1, start, textSize, anno);
        }
      }
      else
      {
        start.X += 0.5 * size.Width;
        start.Y += 0.5 * size.Height;

        RenderUtils.RenderRotatedText(engine, text, start, ContentAlignment.Center, ContentAlignment.Center, start, angle);
        SetRotatedTextScene(1, 1, start, textSize, anno);
      }
    }

    /// <summary>
    /// hor 0/1/2 places the pivot on the box's left edge, centre or right edge; ver 0/1/2 places it
    /// on the top edge, middle or bottom. E.g. hor 1, ver 1, pivot (100,100), size 40x20 gives rect
    /// (80,90,40,20). The corners are rotated about the pivot by the negated angle. Their
    /// axis-aligned extent becomes Bounds, and the four corners become the outline.
    /// </summary>
    private void SetRotatedTextScene(int hor, int ver, _Point start, _Size size, IText anno)
    {
      var px = start.X;
      var py = start.Y;
      switch (hor)
      {
        case 1:
          px -= 0.5 * size.Width;
          break;
        case 2:
          px -= size.Width;
          break;
      }
      switch (ver)
      {
        case 0:
          py += size.Height;
          break;
        case 1:
          py += 0.5*size.Height;
          break;
      }
      // calculate text position and rotation
      var rect = new _Rect(px, py - size.Height, size.Width, size.Height);
      _Point[] points = new _Point[4] {
        new _Point(rect.Left, rect.Top),
        new _Point(rect.Left, rect.Bottom),
        new _Point(rect.Right, rect.Bottom),
        new _Point(rect.Right, rect.Top)
      };
      RenderUtils.Rotate(points, start, -anno.Angle * Math.PI / 180);
      double[] xRotatedArray = points.Select(i => i.X).ToArray();
      double[] yRotatedArray = points.Select(i => i.Y).ToArray();
      rect = new _Rect(xRotatedArray.Min(), yRotatedArray.Min(), xRotatedArray.Max() - xRotatedArray.Min(), yRotatedArray.Max() - yRotatedArray.Min());
      // save text information for hit test
      AddHitEntry(anno, rect, points);
    }

    private void RenderShape(IShape anno, IRenderEngine engine)
    {
      var style = anno.GetStyle(null);
      engine.SetFont(style.Font);
      engine.SetFill(style.Fill);
      engine.SetStroke(style.Stroke);
      engine.SetStrokePattern(style.StrokePattern);
      engine.SetStrokeThickness(style.StrokeThickness);

      // get related values
      _Point pt = ResolveLocation(anno);
      if (double.IsNaN(pt.X) || double.IsNaN(pt.Y))
      {
        return;
      }

      _Point location;
      _Size size;
      size = anno.GetSize();
      location = OffsetForPosition(anno.Position, size, pt);

      var ellipse = anno as IEllipse;
      if (ellipse != null)
      {
        // The same location is passed with half of width and height as radii.
        engine.DrawEllipse(location.X, location.Y, ellipse.Width / 2, ellipse.Height / 2);
      }
      else
      {
        var circle = anno as ICircle;
        if (circle != null)
        {
          var radius = circle.Radius;
          engine.DrawEllipse(location.X, location.Y, radius,radius);
        }
        else
        {
          var square = anno as IRectangle;
          if (square != null)
          {
            // The location is the shape's centre, so half the GetSize extent is subtracted to
            // reach the top-left.
            engine.DrawRect(location.X - size.Width / 2, location.Y - size.Height / 2, square.Width, square.Height);
          }
          else
          {
            var rectangle = anno as ISquare;
            if (rectangle != null)
            {
              var length = rectangle.Length;
              engine.DrawRect(location.X - size.Width / 2, location.Y - size.Height / 2, length, length);
            }
          }          
        }
      }

      // render text at center point
      var styleContent = anno.GetStyle("Content");
      engine.SetFill(styleContent.Stroke);
      engine.SetFont(styleContent.Font);
      var textSize = engine.MeasureString(anno.Content);

      var textRelativePt = new _Point(location.X - textSize.Width / 2, location.Y - textSize.Height / 2);
      // note: ignore the text larger than itself
      if (textSize.Width <= size.Width && textSize.Height <= size.Height)
      {
        engine.DrawString(anno.Content, textRelativePt);
      }
      // No points are stored: ellipses and circles use their own equations in ContainsPoint, and
      // other shapes use the box.
      AddHitEntry(anno, new _Rect(location.X - size.Width / 2, location.Y - size.Height / 2, size.Width, size.Height));
    }

    private void RenderPolygon(IPolygon anno, IRenderEngine engine)
    {
      var style = anno.GetStyle(null);
      engine.SetFont(style.Font);
      engine.SetFill(style.Fill);
      engine.SetStroke(style.Stroke);
      engine.SetStrokePattern(style.StrokePattern);
      engine.SetStrokeThickness(style.StrokeThickness);


      var size = anno.GetSize();
      if (anno == null || anno.Points == null || anno.Points.Count == 0)
      {
        return;
      }
      
      // A deferred query: every later enumeration of points resolves each vertex again.
      var points = anno.Points.Select(x => ResolveLocation(anno, x));
      // One unresolvable vertex skips the whole polygon, including its hit entry.
      if(points.Where(x => double.IsNaN(x.X) || double.IsNaN(x.Y)).Count() > 0)
      {
        return;
      }
      double[] xArr = points.Select(x => x.X).ToArray();
      double[] yArr = points.Select(x => x.Y).ToArray();

      engine.DrawPolygon(xArr, yArr);

      var styleContent = anno.GetStyle("Content");
      engine.SetFill(styleContent.Stroke);
      engine.SetFont(styleContent.Font);
      _Size textSize = engine.MeasureString(anno.Content);
      // The fit check compares against GetSize, not the resolved vertex extent.
      if (textSize.Width <= size.Width && textSize.Height <= size.Height)
      {
        _Point start;
        if (!anno.ContentCenter.HasValue)
        {
          // default center point is middle of the Polygon object
          start = new _Point((xArr.Min() + xArr.Max()) / 2 - textSize.Width / 2,
            (yArr.Min() + yArr.Max()) / 2 - textSize.Height / 2+10); // +10px incase polygon is too small
        }
        else
        {
          // otherwise use the given center point
          var pos = ResolveLocation(anno, anno.ContentCenter.Value);
          start = new _Point(pos.X - textSize.Width / 2, pos.Y - textSize.Height / 2);
        }
        engine.DrawString(anno.Content, start);
      }
      // Resolved vertices are kept for containment and edge-proximity hit testing.
      AddHitEntry(anno, new _Rect(xArr.Min(), yArr.Min(), xArr.Max() - xArr.Min(), yArr.Max() - yArr.Min()), points.ToArray());
    }

    private void RenderLine(ILine anno, IRenderEngine engine)
    {
      var style = anno.GetStyle(null);
      engine.SetStrokeThickness(style.StrokeThickness);
      engine.SetStrokePattern(style.StrokePattern);
      engine.SetStroke(style.Stroke);

      // get related values
      _Point start = ResolveLocation(anno, anno.Start);
      _Point end = ResolveLocation(anno, anno.End);
      if (double.IsNaN(start.X) || double.IsNaN(start.Y) || double.IsNaN(end.X) || double.IsNaN(end.Y))
      {
        return;
      }
      
      // draw line
      engine.DrawLine(start.X, start.Y, end.X, end.Y);

      // A line without content returns before AddHitEntry, so it cannot be hit.
      if (string.IsNullOrEmpty(anno.Content))
      {
        return;
      }
      double x = (start.X + end.X) / 2.0;
      double y = (start.Y + end.Y) / 2.0;
      _Point textCenter = new _Point(x, y);
      // style for content
      var styleContent = anno.GetStyle("Content");
      engine.SetFont(styleContent.Font);
      engine.SetFill(styleContent.Stroke);
      _Size textSize = engine.MeasureString(anno.Content);
      double rad_line = Math.Atan2(end.Y - start.Y, end.X - start.X);
      double angle = rad_line * 180d / Math.PI; // in dgree
      // Folds the angle into [-90, 90] so the label never reads upside down; e.g. -150° becomes
      // 30°.
      angle = angle < -90 ? angle + 180 : angle > 90 ? angle - 180 : angle;
      double radius = style.StrokeThickness / 2;
      // len reaches from the midpoint to the text start: half the text width along the line and
      // half the stroke across it. rad is that offset's angle in degrees. E.g. width 60, stroke 4,
      // horizontal: len ≈ 30.07, rad ≈ 3.81°, so the point moves 30 px left and 2 px up.
      double len = Math.Sqrt(Math.Pow((textSize.Width) / 2, 2) + Math.Pow(radius, 2));
      double rad = 180 * Math.Asin(radius / len) / Math.PI;
      double rad_center = angle + rad;
      double h2 = Math.Sin(rad_center * Math.PI / 180) * len;
      double w2 = Math.Cos(rad_center * Math.PI / 180) * len;
      textCenter.Y -= h2;
      textCenter.X -= w2;
      engine.DrawStringRotated(anno.Content, textCenter, textCenter, -angle);

      // save content style scene

      double height = textSize.Height + style.StrokeThickness / 2;
      // cos(90 - angle) equals sin(angle), so steep lines widen the box in X and flat lines widen
      // it in Y; e.g. horizontal with text 14 and stroke 4 gives height 16, adding 16 px above and
      // below.
      double offsetHeight = Math.Abs(Math.Cos(Math.PI * (90 - angle) / 180d)) * height;
      double offsetWitdh = Math.Abs(Math.Cos(Math.PI * (angle) / 180d)) * height;
      _Rect rect = new _Rect(Math.Min(start.X,end.X) - offsetHeight, Math.Min(start.Y,end.Y) - offsetWitdh, Math.Abs(end.X - start.X) + offsetHeight *2, Math.Abs(end.Y - start.Y) + offsetWitdh *2);

      // The third point packs stroke thickness and text height for ContainsPoint's line branch.
      AddHitEntry(anno, rect, new _Point[] { start, end, new _Point(style.StrokeThickness, textSize.Height) });
    }

    private void RenderImage(IImage anno, IRenderEngine engine)
    {
      // get related values
      _Point pt = ResolveLocation(anno);
      if(double.IsNaN(pt.X) || double.IsNaN(pt.Y))
      {
        return;
      }

      _Size size = anno.GetSize();
      _Point location = OffsetForPosition(anno.Position, size, pt);
      // The location is the image centre; half the size gives the top-left.
      double x = location.X - size.Width / 2;
      double y = location.Y - size.Height / 2;
      
      engine.DrawImage(anno.SourceImage, x, y, size.Width, size.Height);
      AddHitEntry(anno, new _Rect(x, y, size.Width, size.Height));
    }

    #endregion

    #region helper functions

    /// <summary>
    /// Acquire mapped point coordinate relative to the chart.
    /// </summary>
    /// <param name="anno"></param>
    /// <param name="location"></param>
    /// <returns></returns>
    internal _Point ResolveLocation(IAnnotationBase anno, _Point? location = null)
    {
      // try to create related point.
      _Point pt = new _Point(double.NaN, double.NaN);
      // An explicit location (a polygon vertex, line end or content centre) overrides the
      // annotation's own Location.
      _Point loc = location == null ? anno.Location : location.Value;
      int seriesIndex = anno.SeriesIndex;
      // An index past the series count leaves series null, so data-attached annotations resolve to
      // NaN and are not drawn.
      ISeries series = (_chart.Series == null || seriesIndex > _chart.Series.Count - 1) ? null : _chart.Series[seriesIndex];
      // A series' own axes take precedence over the chart's axes.
      IAxis axisX = (series != null) ? (series.AxisX ?? _chart.AxisX) : null;
      IAxis axisY = (series != null) ? (series.AxisY ?? _chart.AxisY) : null;

      switch (anno.Attachment)
      {
        case AnnotationAttachment.Absolute:
          pt = loc;
          break;
        case AnnotationAttachment.DataIndex:  // data index only related to series, not the chart in whole
          if (series != null && axisX != null && axisY != null)
          {
            int pointIndex = anno.PointIndex;
            // Values from GetValues(1) serve as X and values from GetValues(0) as Y; when X values
            // are null, the point index itself is converted as the x value.
            double[] valsX = series.GetValues(1);
            double[] valsY = series.GetValues(0);
            if ((valsX == null || pointIndex <= valsX.Length - 1) && (valsY != null && pointIndex <= valsY.Length - 1))
            {
              // On a rotated chart the roles swap: the Y value maps through axisX and the X value
              // (or index) through axisY.
              var data = _chart.IsRotated() ? new _Point(axisX.Convert(valsY[pointIndex]), valsX == null ? axisY.Convert(pointIndex) : axisY.Convert(valsX[pointIndex]))
                : new _Point(valsX == null ? axisX.Convert(pointIndex) : axisX.Convert(valsX[pointIndex]), axisY.Convert(valsY[pointIndex]));
              // With an explicit location, DataIndex treats it as a pixel offset added to the data
              // point.
              if (location != null)
              {
                // accumulate the offset distance
                pt.X = data.X + location.Value.X;
                pt.Y = data.Y + location.Value.Y;
              }
              else
              {
                pt.X = data.X;
                pt.Y = data.Y;
              }
            }
          }
          break;
        case AnnotationAttachment.DataCoordinate:
          if (series != null && axisX != null && axisY != null)
          {
            pt.X = axisX.Convert(loc.X);
            pt.Y = axisY.Convert(loc.Y);
          }
          break;
        case AnnotationAttachment.Relative:
          // Fractions of the plot rect; e.g. plot (50,20,400,300) and loc (0.5,0.25) give
          // (250,95).
          pt.X = _plotRect.Left + _plotRect.Width * loc.X;
          pt.Y = _plotRect.Top + _plotRect.Height * loc.Y;
          break;
      }
      return pt;
    }

    /// <summary>
    /// Acquire point coordinate relative to the chart end after applying position settings.
    /// </summary>
    /// <param name="pos"></param>
    /// <param name="size"></param>
    /// <param name="init"></param>
    /// <returns></returns>
    internal _Point OffsetForPosition(AnnotationPosition pos, _Size size, _Point init)
    {
      _Point pt = init;
      // Shifts by half the size so that an item centred on the result lies on the named side of
      // the anchor; any other position leaves the point unchanged.
      switch (pos)
      {
        case AnnotationPosition.Top:
          pt.Y -= size.Height / 2;
          break;
        case AnnotationPosition.Bottom:
          pt.Y += size.Height / 2;
          break;
        case AnnotationPosition.Left:
          pt.X -= size.Width / 2;
          break;
        case AnnotationPosition.Right:
          pt.X += size.Width / 2;
          break;
        default:
          break;
      }
      return pt;
    }


    internal void AddHitEntry(IAnnotationBase anno, _Rect rect, _Point[] points = null)
    {
      // Entries are appended, preserving the draw order HitTest walks backwards.
      _scene.Add(new AnnotationHitEntry()
      {
        Annotation = anno,
        Bounds = rect,
        Points = points
      });
    }
    #endregion
  }
}
