/*
 * Decides whether a pixel point falls on a drawn annotation, using the bounds and outline points
 * the renderer recorded for it. ContainsPoint picks a test by the annotation's interface. Ellipses
 * and circles use their equations with the size widened by minDist. Polygons and text use
 * containment plus nearness to an edge. Lines use a band around the line. Anything else uses a box
 * widened by minDist. Points means an outline for polygons and text, but start, end and a size
 * pair for lines.
 */
using System;
using System.Linq;
using C1.Chart;
using C1.Chart.Annotation;

internal class AnnotationHitEntry
{
  public IAnnotationBase Annotation;
  public _Rect Bounds;
  public _Point[] Points;
  //calculate hit test
  public bool ContainsPoint(_Point pt, int minDist)
  {

    // Normalized squared offsets from the centre of Bounds must sum to at most 1, with each
    // semi-axis grown by minDist; e.g. width 40 and minDist 2 give a semi-axis of 22, so a point
    // 22 px right of centre scores exactly 1 and hits.
    if (Annotation is IEllipse)
    {
      //refer to the equation of an ellipse: x-coordinate=h +(a * cos(t));y-coordinate=k+(b * sin(t))
      return Math.Pow(pt.X - Bounds.Left - Bounds.Width / 2, 2) / Math.Pow(((IEllipse)Annotation).Width / 2 + minDist, 2) + Math.Pow(pt.Y - Bounds.Top - Bounds.Height / 2, 2) / Math.Pow(((IEllipse)Annotation).Height / 2 + minDist, 2) <= 1;
    }
    else if (Annotation is ICircle)
    {
      return Math.Pow(pt.X - Bounds.Left - Bounds.Width / 2, 2) + Math.Pow(pt.Y - Bounds.Top - Bounds.Width / 2, 2) <= Math.Pow(((ICircle)Annotation).Radius + minDist, 2);
    }
    else if (Annotation is IPolygon || Annotation is IText)
    {
      // Fewer than three points enclose no area, so the test falls back to the widened box.
      if (Points != null && Points.Count() > 2)
      {
        if (IsPointInPolygon(Points, pt, minDist))
        {
          return true;
        }
        // Visits every edge, including the closing edge from the last point back to the first, so
        // a point just outside the outline can still hit.
        for (int i = Points.Count(), j = 0; j <= i - 1; j++)
        {
          _Point pt1 = Points[j];
          _Point pt2 = j < i - 1 ? Points[j + 1] : Points[0];
          if (IsPointAtSegment(pt1, pt2, pt, minDist))
          {
            return true;
          }
        }
        return false;
      }
      else
      {
        return IsInsideBounds(pt, minDist);
      }
    }
    else if (Annotation is ILine)
    {
      if (Points != null && Points.Count() == 3)
      {
        // For lines the third point is not a vertex: the renderer packs stroke thickness into X
        // and text height into Y.
        double a = Points[2].X; // lineWidth
        double b = Points[2].Y; // textSizeHeight
        if (Points[0].Y == Points[1].Y)
        {
          // Horizontal Line
          _Rect rect = new _Rect(Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height);
          rect.Height -= b;
          return rect.Contains(pt.X, pt.Y);
        }
        else if (Points[0].X == Points[1].X)
        {
          // Vertical Line
          _Rect rect = new _Rect(Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height);
          rect.Left += b;
          rect.Width -= b;
          return rect.Contains(pt.X, pt.Y);
        }
        else
        {
          // y1 and y2 take the line's y at pt.X (two-point form), then widen it by minDist plus
          // half the stroke, and by the text height on the y1 side, where the label sits.
          double y1 = (0 - pt.X * (Points[0].Y - Points[1].Y) - (Points[0].X * Points[1].Y - Points[1].X * Points[0].Y)) / (Points[1].X - Points[0].X) - (minDist + a / 2 + b);
          double y2 = (0 - pt.X * (Points[0].Y - Points[1].Y) - (Points[0].X * Points[1].Y - Points[1].X * Points[0].Y)) / (Points[1].X - Points[0].X) + (minDist + a / 2);
          return y1 < pt.Y && pt.Y < y2;
        }
      }
    }
    else
    {
      return IsInsideBounds(pt, minDist);
    }

    // Line entries whose Points are missing or not exactly three end here and never hit.
    return false;
  }

  private bool IsPointAtSegment(_Point pt1, _Point pt2, _Point pt, int minDist)
  {
    //pt1 should be the left point of the two points
    if (pt1.X > pt2.X)
    {
      var temp = pt2;
      pt2 = pt1;
      pt1 = temp;
    }
    // Slope-intercept form: e.g. segment (0,0)-(10,10), minDist 3, point (5,7) gives line y 5 and
    // band 2..8, so it hits; x must also lie within the segment's span.
    double k = (pt1.Y - pt2.Y) / (pt1.X - pt2.X);
    double b = pt1.Y - k * pt1.X;
    return k * pt.X + b - minDist < pt.Y && pt.Y < k * pt.X + b + minDist && pt.X >= pt1.X && pt.X <= pt2.X;
  }
  public bool IsInsideBounds(_Point pt, int minDist)
  {
    // Inclusive box test with every side pushed out by minDist.
    return Bounds.Left-minDist <= pt.X && Bounds.Left + Bounds.Width+ minDist >= pt.X && Bounds.Top - minDist <= pt.Y && Bounds.Top + Bounds.Height + minDist >= pt.Y;
  }
  /// <summary>
  /// Even-odd ray casting: each edge crossed to the left of the point toggles inside; minDist is
  /// not used.
  /// </summary>
  static bool IsPointInPolygon(_Point[] polygon, _Point p, int minDist = 0)
  {
    bool inside = false;
    int len = polygon.Length, prev = len - 1;
    for (int i = 0; i < len; i++)
    {
      // Half-open test so a vertex lying exactly on the ray's height is counted once.
      if ((polygon[i].Y < p.Y && polygon[prev].Y >= p.Y)
        || (polygon[prev].Y < p.Y && polygon[i].Y >= p.Y))
      {
        // X where the edge crosses the ray's height; only crossings left of p toggle the result.
        if (polygon[i].X + (p.Y - polygon[i].Y) / (polygon[prev].Y - polygon[i].Y) * (polygon[prev].X - polygon[i].X) < p.X)
        {
          inside = !inside;
        }
      }
      prev = i;
    }
    return inside;
  }
}
